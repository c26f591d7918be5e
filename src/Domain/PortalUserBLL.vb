Namespace Cylaza.Mediware.CAS.Domain

    Public Class PortalUserBLL

        ''' <summary>The name and code of the hospital's default portal user; no row where none is set.</summary>
        Public Function GetPortalSettings(ByVal hoCode As String) As DataTable
            Return Db.Query("SELECT u.usc_name, p.psc_defportaluscode FROM portal_settings p" &
                            " JOIN app_user u ON u.usc_code = p.psc_defportaluscode WHERE p.ho_code = @ho", "ho", hoCode & "")
        End Function

    End Class

End Namespace
