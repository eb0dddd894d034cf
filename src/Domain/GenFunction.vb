Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web.Hosting

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Date conversion and error logging shared by the page's actions.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Reads the trimmed value in the trimmed format, day first. On False, result keeps the
        ''' value it had, so a caller's fallback date stands.
        ''' </summary>
        Public Function ConvertToDate(ByVal value As String, ByRef result As Date, ByVal format As String) As Boolean
            Dim parsed As Date
            If String.IsNullOrEmpty(value) OrElse Not Date.TryParseExact(value.Trim, format.Trim, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
                Return False
            End If
            result = parsed
            Return True
        End Function

        ''' <summary>
        ''' The date in the given format, or "" for DBNull and Nothing.
        ''' </summary>
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends a dated line to the log file named by the LogFile setting. A failure to write is
        ''' swallowed, since every caller is already handling an exception.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, Optional ByVal p3 As String = "", Optional ByVal p4 As String = "")
            Try
                File.AppendAllText(HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile")),
                                   Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & message & " " & Convert.ToString(ex) & Environment.NewLine)
            Catch
            End Try
        End Sub

    End Class

End Namespace
