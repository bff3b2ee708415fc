Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Fetches the MENU row fields (submenu id, module, main menu, URL) whose CUNIQ_ID equals the
    ''' given id, using a bound parameter rather than string concatenation.
    ''' </summary>
    Public Class MenuBLL

        Public Function GetMenuFromUniqId(ByVal sUniqId As String) As DataTable
            Return New ClassDbFunctions().GetDataTable("SELECT NSUBMENU_ID, CMODULE, NMAIN_MENU, CMENU_URL FROM MENU WHERE CUNIQ_ID = @UNIQID",
                                                       New MySqlParameter("@UNIQID", sUniqId))
        End Function

    End Class

End Namespace
