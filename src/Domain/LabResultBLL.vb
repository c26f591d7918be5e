Namespace Cylaza.Mediware.CAS.Domain

    Public Class LabResultBLL

        ''' <summary>The normal values of the request's sub-tests of report type I; limits are 0 where none is set.</summary>
        Public Function GetNormalValue(ByVal bmcSlno As Integer, ByVal arg2 As String) As DataTable
            Return Db.Query("SELECT r.bmc_cnt, r.tsc_pdcodesub, p.pdc_reptype, n.imm_normval_desc, n.nrcval," &
                            " coalesce(n.imm_normval_from, 0) AS imm_normval_from, coalesce(n.imm_normval_to, 0) AS imm_normval_to" &
                            " FROM lab_result r" &
                            " JOIN procedure_master p ON p.pd_code = r.pd_code" &
                            " JOIN normal_value n ON n.tsc_pdcodesub = r.tsc_pdcodesub" &
                            " WHERE r.bmc_slno = @slno AND p.pdc_reptype = 'I'", "slno", bmcSlno)
        End Function

    End Class

End Namespace
