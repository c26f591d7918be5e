Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Carries the hospital-wide display switches read by SettingsBLL.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property ShowTimeWiseTabresult As Boolean
    End Class

    Public Class SettingsBLL

        ''' <summary>The hospital settings row; defaults where there is none.</summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' A new object has ShowTimeWiseTabresult False, and that default is kept when the
            ' table is empty.
            Dim settings As New HospitalSettingsDto
            Dim table As DataTable = Db.Query("SELECT show_timewise_tabresult FROM hospital_settings LIMIT 1")
            If table.Rows.Count > 0 Then
                ' CBool throws on a database null, so the column must hold true or false.
                settings.ShowTimeWiseTabresult = CBool(table.Rows(0)("show_timewise_tabresult"))
            End If
            Return settings
        End Function

    End Class

End Namespace
