' Binds the InsAjaxRequest page logic to the ~/Insurance/InsAjaxRequest.aspx path, then sets up
' culture and input validation during framework initialization.
Namespace ASP

    Public Class insurance_insajaxrequest_aspx
        Inherits Global.InsAjaxRequest

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/Insurance/InsAjaxRequest.aspx"
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' Returning False means Page_Load-style handlers are not wired to page events
                ' automatically by name.
                Return False
            End Get
        End Property

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            InitializeCulture()
            Request.ValidateInput()
        End Sub

    End Class

End Namespace
