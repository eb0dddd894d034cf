Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The application's menu entries.
    ''' </summary>
    Public Class MenuBLL

        ''' <summary>
        ''' The menu row with that unique id, from which the page builds its links.
        ''' </summary>
        Public Function GetMenuFromUniqId(ByVal uniqueId As String, ByVal p2 As String) As DataTable
            Return DataAccess.GetTable("SELECT nsubmenu_id, cmodule, nmain_menu, cmenu_url FROM menu WHERE cuniq_id = @p0", uniqueId)
        End Function

    End Class

End Namespace
