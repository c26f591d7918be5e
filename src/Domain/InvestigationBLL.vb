Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationBLL

        ''' <summary>
        ''' One row per sub-test result of the patient collected from fromDate to the end of toDate.
        ''' pdCodeFilter: procedure codes separated by "~" (blank parts and ALL are no codes; none means all);
        ''' restrict "Y" with a doctor code: only results that this doctor ordered.
        ''' </summary>
        Public Function LoadTabularResult(ByVal ptNo As String, ByVal fromDate As Date, ByVal toDate As Date,
                                          ByVal pdCodeFilter As String, ByVal restrict As String, ByVal doCode As String) As DataTable
            Dim sql As String =
                "SELECT r.bmd_coll, r.bmd_coll AS bmd_resultdate, to_char(r.bmd_coll, 'YYYY') AS bmd_year," &
                " r.pd_code, r.tsc_pdcodesub, p.pdc_desc," &
                " coalesce(s.alias_name, p.pdc_desc) AS pdc_desctime," &
                " coalesce(s.alias_name, p.pdc_desc) AS alias_name, coalesce(s.pro_dr_order, 0) AS prodrorder," &
                " coalesce(r.tsc_result, r.tsn_result::text) AS result, r.tsc_result, r.tsn_result, r.tsc_normal," &
                " r.tsn_from_norm, r.tsn_to_norm, coalesce(r.tsc_normal, r.tsn_from_norm || ' - ' || r.tsn_to_norm) AS normal," &
                " r.panic_from, r.panic_to, s.tsc_units, coalesce(p.pdc_reptype, '') AS pdc_reptype," &
                " r.bmc_slno, r.bmc_cnt, v.do_name AS doc_name" &
                " FROM lab_result r" &
                " JOIN procedure_master p ON p.pd_code = r.pd_code" &
                " LEFT JOIN sub_test s ON s.tsc_pdcodesub = r.tsc_pdcodesub" &
                " LEFT JOIN doctor v ON v.do_code = r.viewed_docode" &
                " WHERE r.pt_no = @pt AND r.bmd_coll >= @from AND r.bmd_coll < @to"
            Dim codes As String() = (From code In (pdCodeFilter & "").Split("~"c)
                                     Where code.Trim <> "" AndAlso code.Trim.ToUpper <> "ALL"
                                     Select code.Trim).ToArray()
            If codes.Length > 0 Then
                sql &= " AND r.pd_code = ANY(@codes)"
            End If
            If restrict = "Y" AndAlso doCode <> "" Then
                sql &= " AND r.do_code = @do"
            End If
            sql &= " ORDER BY r.bmd_coll, prodrorder, alias_name"
            Return Db.Query(sql, "pt", ptNo & "", "from", fromDate.Date, "to", toDate.Date.AddDays(1), "codes", codes, "do", doCode & "")
        End Function

        ''' <summary>Records that the doctor viewed that sub-test's result; False where no result fits.</summary>
        Public Function ChangeViewStatus(ByVal bmcSlno As Integer, ByVal bmcCount As Integer, ByVal mainPdCode As String,
                                         ByVal pdCode As String, ByVal viewedDoCode As String) As Boolean
            Return Db.Execute("UPDATE lab_result SET viewed_docode = @do" &
                              " WHERE bmc_slno = @slno AND bmc_cnt = @cnt AND pd_code = @main AND tsc_pdcodesub = @sub",
                              "do", viewedDoCode, "slno", bmcSlno, "cnt", bmcCount, "main", mainPdCode, "sub", pdCode) > 0
        End Function

    End Class

End Namespace
