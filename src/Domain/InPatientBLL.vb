Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Gives procedure rows for one hospital; only the hospital and procedure codes reach the
    ''' query.
    ''' </summary>
    Public Class InPatientBLL

        ''' <summary>The procedure of that code in that hospital (PDC_DESC); the other arguments narrow nothing.</summary>
        Public Function GetProcedureList(ByVal arg1 As String, ByVal arg2 As String, ByVal arg3 As String, ByVal hoCode As String,
                                         ByVal pdCode As String, ByVal arg6 As String, ByVal arg7 As Boolean, ByVal arg8 As String,
                                         ByVal arg9 As String, ByVal arg10 As String) As DataTable
            ' Appending an empty string binds a Nothing code as an empty string rather than a
            ' database null, so the query still runs.
            Return Db.Query("SELECT pd_code, pdc_desc FROM procedure_master WHERE ho_code = @ho AND pd_code = @pd",
                            "ho", hoCode & "", "pd", pdCode & "")
        End Function

    End Class

End Namespace
