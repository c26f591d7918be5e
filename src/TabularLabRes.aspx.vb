Imports System.Globalization
Imports System.Web.Services
Imports System.Text
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain


''' <summary>
'''NEW EMR-Tabular view Result
''' </summary>
''' <remarks></remarks>
Partial Class EMR_TabularLabResult
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Public Function"

    ''' <summary>
    ''' Being Shared, this flag holds one value for the whole application rather than one per page
    ''' or user. Page_Load sets it from the hospital setting on every request, and
    ''' BtnShow_ServerClick reads it to choose which table builder to run.
    ''' </summary>
    Public Shared _showdatewiseresult As Boolean = False
    ''' <summary>
    ''' Builds the lab result grid as one HTML string and places it in DivTable. Each distinct test
    ''' gets one row, and each distinct collection timestamp gets one result column, after a Unit
    ''' column and a Normal Value column. The year, month and timestamp lists are all taken from the
    ''' same query result, so the header cells and body cells follow the order in which rows arrive.
    ''' </summary>
    Public Sub TabularResult()
        Dim objInv As New InvestigationBLL
        Dim DtTes As New DataTable

        Dim ArrayHeader As String()
        Dim HI As Integer

        Dim DtLabNormal As DataTable
        Dim ResDate As Date
        Dim Dr As DataRow
        Dim FlDte As Date
        Dim TnDte As Date
        Dim Cnt As Integer
        Dim Result As String
        Dim NormalTo As String
        Dim NormalFrom As String
        Dim sbheader As New StringBuilder

        Dim gen As New GenFunction
        Dim SetHead As String
        SetHead = ""
        Dim FstCol As String
        FstCol = ""
        ' Counter for type "I" normal-value entries. It is set once per call and only grows, so it
        ' counts entries across every test in the table, not per test.
        Dim ii As Integer = 1

        'Check whether all results are included
        'Figure out the dates to query for using the date range / month drop downs
        Dim Alres As String

        Try
            ' The mapping is inverted: a checked box sends "N" and an unchecked box sends "Y". The
            ' meaning of the flag belongs to LoadTabularResult.
            If ChkAllresult.Checked Then
                Alres = "N"
            Else
                Alres = "Y"
            End If
            ' The date range comes from the two text boxes in dd/MM/yyyy form and sets the bounds
            ' of the query.
            gen.ConvertToDate(TxtFromDate.Value, FlDte, "dd/MM/yyyy")
            gen.ConvertToDate(TxttoDate.Value, TnDte, "dd/MM/yyyy")

            ' The patient number and DoCode come from the query string. The procedure filter comes
            ' from the hidden field that Page_Load fills when the page is opened with a Pd_Code.
            DtTes = objInv.LoadTabularResult(Request("pt_no"), FlDte, TnDte, hdnPdcodeFilter.Value, Alres, Request.Item("DoCode"))
            ' With no rows, only an empty hidden wrapper div is written. The client's DataExist
            ' handler runs, the expand and show controls are hidden, and nothing else is built.
            If DtTes.Rows.Count = 0 Then
                sbheader.AppendLine("<div id='DivTables' class='Clshide'>")
                DivTable.InnerHtml = sbheader.ToString
                gen.RunScript(Me, "DataExist();", False)
                RunScript("$('#BtnExpand').hide();", True)
                RunScript("$('#divShow').hide();", True)
                Exit Sub
            End If

            ' The compare button needs at least two rows. The same Rows.Count > 1 test later adds
            ' the checkbox column to both header rows and to every body row, which keeps the
            ' column counts aligned.
            If DtTes.Rows.Count > 1 Then
                RunScript("$('#btnCompare').show();", True)
            End If
            RunScript("$('#tdSearch').show();", True)

            Dim IsYear() As String
            Dim IsMonth() As String
            Dim cntProCode As Integer = 0

            ' Distinct years of the collection dates, in the order they first appear in the rows.
            ' Each year becomes one spanning header cell.
            IsYear = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("yyyy", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
            ' Here this only counts distinct collection timestamps (day, month and time) for the
            ' padding check below. The variable is reassigned for each year in the header loop.
            IsMonth = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("d MMM hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()

            ' Extra empty padding cells are requested through the Count query value only when
            ' there are fewer than six distinct timestamps. Val of a missing or non-numeric Count
            ' gives 0.
            If IsMonth.Length < 6 Then
                cntProCode = Val(Request.Item("Count"))
            End If

            ' A count of 0 becomes -1 so the "0 To cntProCode" padding loops run zero times. For
            ' example, Count=3 with four timestamps gives padding loops over 0..3, so four empty
            ' cells are added to each header row and each body row.
            If cntProCode = 0 Then
                cntProCode = -1
            End If


            sbheader.AppendLine("<div id='DivTables' Style='height: 150px;' class='Clshide'>")
            ' The "min" size leaves out width:100%, so the table only takes the width its content
            ' needs.
            If Request("tblsize") = "min" Then
                sbheader.AppendLine("<table border='0' id='tblLabResult' cellpadding='1' cellspacing='1' class='CommonTable TableData dataTable' >")
            Else
                sbheader.AppendLine("<table border='0' id='tblLabResult' class='CommonTable TableData dataTable' cellpadding='1' cellspacing='1'  style='width:100%'>")
            End If
            sbheader.AppendLine("<thead>")
            sbheader.AppendLine("<tr class='headclass' style='height:30px' >")

            If DtTes.Rows.Count > 1 Then
                sbheader.AppendLine("<th class='tdColCompare' ></th>")
            End If
            sbheader.AppendLine("<th >Test </th>")
            ' "Year" spans two columns so that it sits above the Unit and Normal Value columns of
            ' the second header row. "Test" sits above "Date".
            sbheader.AppendLine("<th  colspan='2'> Year  </th>")
            For HI = 0 To IsYear.Length - 1
                ' The colspan of each year is the number of distinct timestamps whose Bmd_Year
                ' equals that year. For example, two collections at different times in one year
                ' and one in the next year give colspans of 2 and 1, which matches the
                ' per-timestamp cells below.
                IsMonth = (From row In DtTes.Select("Bmd_Year='" & IsYear(HI) & "'") Select CDate(row.Item("bmd_coll")).ToString("MMM - d hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
                If Request("tblsize") = "min" Then
                    sbheader.AppendLine("<th style='text-align: center;' colspan='" & IsMonth.Length & "' style='width:200px'>" & IsYear(HI) & "</th>")
                Else
                    sbheader.AppendLine("<th style='text-align: center;' colspan='" & IsMonth.Length & "' >" & IsYear(HI) & "</th>")
                End If

            Next
            ' Padding cells that match the Count request, added after the year headers.
            For cntHead = 0 To cntProCode
                sbheader.AppendLine("<td style='text-align: center;width:4%;'  ></td>")
            Next

            sbheader.AppendLine("</tr>")
            sbheader.AppendLine("<tr class='HeadPro' > ")
            If DtTes.Rows.Count > 1 Then
                sbheader.AppendLine("<th class='tdColCompare'></th>")
            End If
            sbheader.AppendLine("<th  >Date</th>")
            sbheader.AppendLine("<th align='center' >Unit</th>")
            sbheader.AppendLine("<th align='center' >Normal Value</th>")


            ' One header cell for each distinct collection timestamp, shown without the year. The
            ' year appears in the spanning row above.
            ArrayHeader = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("d MMM hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
            For HI = 0 To ArrayHeader.Length - 1
                sbheader.AppendLine("<th style='white-space: normal;text-align: center;' >" & ArrayHeader(HI) & "</th>")
            Next

            For cntHead = 0 To cntProCode
                sbheader.AppendLine("<td></td>")
            Next
            sbheader.AppendLine("</tr>")
            sbheader.AppendLine("</thead>")
            sbheader.AppendLine("<tbody>")

            ' Full date-time strings of the collections, in the same row order as the header list.
            ' Each one produces one result cell in every test row.
            Dim arrayCollTime() As String = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
            ' Test names and sub-codes are both sorted by ProDrOrder and then alias_name before
            ' Distinct. Index HI pairs a name with its code only while each alias_name corresponds
            ' to one tsc_pdcodesub.
            Dim arrayTestName() As String = (From row In DtTes.Rows Order By row("ProDrOrder"), row("alias_name") Select Convert.ToString(row.Item("alias_name"))).Distinct.ToArray()
            Dim arrayPdcode() As String = (From row In DtTes.Rows Order By row("ProDrOrder"), row("alias_name") Select Convert.ToString(row.Item("tsc_pdcodesub"))).Distinct.ToArray()

            SetHead = ""
            FstCol = ""


            ' One body row per test. SetHead and FstCol are cleared here, so the first pass of the
            ' inner loop writes the Unit and Normal Value cells for this row.
            For HI = 0 To arrayTestName.Length - 1
                sbheader.AppendLine("<tr class='Procedure'>")
                SetHead = ""
                FstCol = ""
                If DtTes.Rows.Count > 1 Then
                    ' The checkbox id carries the row index so client code can map a checked row
                    ' to its hidden hdnPdcode and hdnPdDesc inputs with the same index.
                    sbheader.AppendLine("<td class='tdColCompare'><input type='checkbox' id='ChkProcID" & HI & "' class='chkGenReport' style='  border-style: none;'>")
                End If

                ' First row of this test that has a result. Its doc_name, when present, adds the
                ' red "Viewed by" note under the test name.
                Dim drs() As DataRow = DtTes.Select("tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null")
                Dim LabDetails = (From row In drs Select row).FirstOrDefault

                sbheader.AppendLine("<td id='hdnPdDesc" & HI & "' style='width:200px;cursor:pointer;white-space:normal;word-break: break-word;' >")

                If Not IsNothing(LabDetails) AndAlso Not IsDBNull(LabDetails("doc_name")) Then
                    sbheader.AppendLine("<label>" & arrayTestName(HI) & "</label></br><span id='spnviewstatus" & HI & "' style='color:red;'>" & "(Viewed by Dr." & LabDetails("doc_name") & " )</span>")
                Else
                    sbheader.AppendLine("<label>" & arrayTestName(HI) & " </label></br><span id='spnviewstatus" & HI & "' style='color:red;'></span>")
                End If
                ' The hidden inputs pass the sub-code and the attribute-encoded test name to
                ' client scripts by index. The visible label above is not encoded.
                sbheader.AppendLine("<input type='hidden' id='hdnPdcode" & HI & "' value='" & arrayPdcode(HI) & "'/> <input type='hidden' id='hdnPdDesc" & HI & "' value='" & System.Web.HttpUtility.HtmlAttributeEncode(arrayTestName(HI)) & "'/></td>")
                ' Normal values are fetched again for each test and are used only inside the type
                ' "I" branch below.
                DtLabNormal = New DataTable
                Dim objLab As New LabResultBLL
                ' One pass per collection timestamp. Every pass writes one result cell. The first
                ' pass also writes the Unit and Normal Value cells first, so they come right after
                ' the test name.
                For Cnt = 0 To arrayCollTime.Length - 1
                    ' The timestamp string is parsed back into a Date so it can be joined into the
                    ' row filter below.
                    gen.ConvertToDate(arrayCollTime(Cnt), ResDate, "dd/MM/yyyy hh:mm:ss tt")
                    ' The row for this test at this exact timestamp, matched on BMD_ResultDate,
                    ' with a non-null result. Nothing here means an empty cell.
                    Dr = (From row In DtTes.Select("BMD_ResultDate='" & ResDate & "' AND tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null") Select row).FirstOrDefault
                    ' LabDetails1 and LabDetails2 are both the first row with a result for this
                    ' test, the same row as LabDetails. They are looked up again on every pass.
                    Dim drd() As DataRow = DtTes.Select("tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null")
                    Dim LabDetails1 = (From row In drd Select row).FirstOrDefault
                    Dim LabDetails2 = (From row In DtTes.Select("tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null") Select row).FirstOrDefault
                    ' FstCol is cleared at the start of each row and set only after the inner
                    ' loop, so inside the loop this test depends only on SetHead. SetHead is empty
                    ' only on the first pass.
                    If FstCol = "" And SetHead = "" Then

                        If Not IsNothing(LabDetails2) Then
                            ' The units cell also carries hidden BMC_SLNO, BMC_CNT and PD_CODE
                            ' values for the client. The ?. operators leave those values empty
                            ' when the test has no row with a result.
                            sbheader.AppendLine("<td align='left'>" & LabDetails2("Tsc_Units").ToString & "")
                        Else
                            sbheader.AppendLine("<td>")
                        End If
                        sbheader.AppendLine("<input type='hidden' id='hdnBMCSlno" & HI & "' value='" & LabDetails2?("BMC_SLNO")?.ToString & "'/> <input type='hidden' id='hdnBMCcount" & HI & "' value='" & LabDetails2?("BMC_CNT")?.ToString & "'/> <input type='hidden' id='hdnMainPdCode" & HI & "' value='" & LabDetails2?("PD_CODE")?.ToString & "'/></td>")

                        If Not IsNothing(LabDetails1) Then
                            ' Report type "I" takes its normal text from GetNormalValue, keyed by
                            ' BMC_SLNO. The result is then narrowed to this BMC_CNT and sub-code,
                            ' and each matching type "I" row adds its description, NrcVal and
                            ' numeric range to one cell.
                            If LabDetails1("PDC_REPTYPE") = "I" Then
                                DtLabNormal = objLab.GetNormalValue(LabDetails1("BMC_SLNO"), "")
                                sbheader = sbheader.AppendLine("<td>")
                                Dim DrNormal() As DataRow = DtLabNormal.Select("BMC_CNT=" & LabDetails1("BMC_CNT").ToString & " and TSC_PDCODESUB='" & LabDetails1("TSC_PDCODESUB").ToString & "'", "", DataViewRowState.CurrentRows)
                                For i As Integer = 0 To DrNormal.Length - 1
                                    If DrNormal(i).Item("PDC_REPTYPE").ToString = "I" Then
                                        If Trim(DrNormal(i).Item("IMM_NORMVAL_DESC").ToString) <> "" Then
                                            ' A line break is added before a description only once
                                            ' the counter has reached 2. Because the counter spans
                                            ' all tests, every type "I" description after the
                                            ' first one in the whole table is preceded by a break.
                                            If ii >= 2 Then
                                                sbheader = sbheader.AppendLine("<br/>")
                                            End If
                                            If IsDBNull(DrNormal(i).Item("IMM_NORMVAL_DESC")) Then
                                                sbheader = sbheader.AppendLine("")
                                            Else
                                                sbheader = sbheader.AppendLine(DrNormal(i).Item("IMM_NORMVAL_DESC"))
                                            End If
                                        End If
                                        If Trim(DrNormal(i).Item("NrcVal").ToString) <> "" Then
                                            If IsDBNull(DrNormal(i).Item("NrcVal")) Then
                                                sbheader = sbheader.AppendLine("")
                                            Else
                                                sbheader = sbheader.AppendLine(DrNormal(i).Item("NrcVal"))
                                            End If
                                        End If
                                        ' The range is written as "from - to" when both ends are
                                        ' positive, or as just the positive end when only one is
                                        ' positive. When both are zero, no range is written. For
                                        ' example, 10 and 20 give "10", "-", "20" on separate
                                        ' lines, which the browser shows as "10 - 20".
                                        If DrNormal(i).Item("IMM_NORMVAL_from") > 0 And DrNormal(i).Item("IMM_NORMVAL_to") > 0 Then
                                            sbheader = sbheader.AppendLine(DrNormal(i).Item("IMM_NORMVAL_from"))
                                            sbheader = sbheader.AppendLine(" - ")
                                            sbheader = sbheader.AppendLine(DrNormal(i).Item("IMM_NORMVAL_to"))
                                        ElseIf DrNormal(i).Item("IMM_NORMVAL_from") > 0 And DrNormal(i).Item("IMM_NORMVAL_to") = 0 Then
                                            sbheader = sbheader.AppendLine(DrNormal(i).Item("IMM_NORMVAL_from"))
                                        ElseIf DrNormal(i).Item("IMM_NORMVAL_from") = 0 And DrNormal(i).Item("IMM_NORMVAL_to") > 0 Then
                                            sbheader = sbheader.AppendLine(DrNormal(i).Item("IMM_NORMVAL_to"))
                                        End If
                                        ii = ii + 1
                                    End If
                                Next

                                sbheader = sbheader.AppendLine("</td>")
                            ElseIf Not IsDBNull(LabDetails1("TSC_RESULT")) And Not LabDetails1("TSC_RESULT").ToString.Trim = "" Then
                                sbheader = sbheader.AppendLine("<td>")
                                If IsDBNull(LabDetails1("TSC_NORMAL")) Then
                                    sbheader = sbheader.AppendLine("")
                                Else
                                    sbheader = sbheader.AppendLine(LabDetails1("TSC_NORMAL"))
                                End If
                                sbheader = sbheader.AppendLine("</td>")
                            ElseIf Not IsDBNull(LabDetails1("TSN_RESULT")) And Not LabDetails1("TSN_RESULT").ToString.Trim = "" Then
                                ' For a numeric result with numeric bounds, ###0.## keeps at most
                                ' two decimals. For example, 3.456 and 10 give "3.46-10", and a
                                ' lower bound of 0 gives "0-10". A negative upper bound shows only
                                ' that upper value.
                                If IsNumeric(LabDetails1("TSN_FROM_NORM")) And IsNumeric(LabDetails1("TSN_TO_NORM")) Then
                                    If LabDetails1("TSN_TO_NORM") >= 0 Then
                                        If LabDetails1("TSN_FROM_NORM") = 0 Then
                                            sbheader = sbheader.AppendLine("<td class='TableData'>" & "0")
                                        Else
                                            sbheader = sbheader.AppendLine("<td class='TableData'>" & Format(LabDetails1("TSN_FROM_NORM"), "###0.##"))
                                        End If

                                        sbheader = sbheader.AppendLine("-" & Format(LabDetails1("TSN_TO_NORM"), "###0.##") & "</td>")
                                    Else
                                        sbheader = sbheader.AppendLine("<td class='TableData'>" & Format(LabDetails1("TSN_TO_NORM"), "###0.##") & "</td>")
                                    End If
                                Else
                                    sbheader = sbheader.AppendLine("<td class='TableData'>" & "</td>")
                                End If
                            Else
                                sbheader = sbheader.AppendLine("<td class='TableData'>" & "</td>")
                            End If
                        Else
                            ' When the test has no row with a result, this opens an empty Normal
                            ' Value cell.
                            sbheader.AppendLine("<td>")
                        End If
                        ' Recording a timestamp in SetHead stops the Unit and Normal Value block
                        ' from running again for this row.
                        SetHead = arrayCollTime(Cnt)
                    End If
                    ' The bounds are cleared for each cell, so a timestamp with no result does not
                    ' carry over the previous cell's range.
                    NormalFrom = ""
                    NormalTo = ""
                    If Not IsNothing(Dr) Then
                        NormalFrom = Dr("TSN_FROM_NORM").ToString
                        NormalTo = Dr("TSN_TO_NORM").ToString
                        Result = Dr("Result").ToString
                        ' A "%" anywhere after the first character marks a percentage result. It
                        ' is shown as is, without a range check.
                        If Result.IndexOf("%") > 0 Then
                            sbheader.AppendLine("<td align='center'>" & Result & "</td>")
                        Else
                            ' Val reads only the leading number, and Val("") is 0. For example, a
                            ' result of 6.1 against 3.5 to 5.0 is shown in red. With both bounds
                            ' empty, any result above 0 is also shown in red.
                            If Val(Result) < Val(NormalFrom) Or Val(Result) > Val(NormalTo) Then
                                sbheader.AppendLine("<td align='center' style='color: Red'>" & Result & "</td>")
                            Else
                                sbheader.AppendLine("<td align='center'>" & Result & "</td>")
                            End If
                        End If
                        SetHead = arrayCollTime(Cnt)
                    Else
                        ' No result at this timestamp gives an empty cell, so the columns stay
                        ' aligned with the header.
                        sbheader.AppendLine("<td></td>")
                        If FstCol = "" And SetHead = "" Then
                            sbheader.AppendLine("<td></td>")
                            sbheader.AppendLine("<td></td>")
                        End If
                        SetHead = arrayCollTime(Cnt)
                    End If


                Next
                ' Holds the name of the test just written. The next row clears it again before its
                ' inner loop.
                FstCol = arrayTestName(HI)
                ' Trailing padding cells, matching the ones added to both header rows.
                For cntHead = 0 To cntProCode
                    sbheader.AppendLine("<td></td>")
                Next
                sbheader.AppendLine("</tr>")
            Next

            sbheader.AppendLine("</tbody>")

            sbheader.AppendLine("</table>")
            sbheader.AppendLine("</div>")
            ' The markup is assigned only after the whole table is built, so an exception leaves
            ' DivTable as it was.
            DivTable.InnerHtml = sbheader.ToString
        Catch ex As Exception
            ' The log records the method name, the message and the raw URL. The user sees only a
            ' generic client-side error.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript(" ShowError('Error', 'The lab results could not be shown');", True)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the alternative grid used when ShowTimeWiseTabresult is on. Each result row of a test
    ''' gets its own table row with its time of day, units and normal text, and the columns are
    ''' distinct calendar days. Only the day column that matches the result's date is filled, and
    ''' the others stay empty.
    ''' </summary>
    Public Sub TabularResultDateWIse()
        Dim objInv As New InvestigationBLL
        Dim DtTes As New DataTable

        Dim ArrayHeader As String()
        Dim HI As Integer

        Dim Dr As DataRow
        Dim FlDte As Date
        Dim TnDte As Date
        Dim ResDate As Date
        Dim Cnt As Integer
        Dim Result As String
        Dim sbheader As New StringBuilder

        Dim gen As New GenFunction

        'Figure out the dates to query for using the date range / month drop downs
        Try
            gen.ConvertToDate(TxtFromDate.Value, FlDte, "dd/MM/yyyy")
            gen.ConvertToDate(TxttoDate.Value, TnDte, "dd/MM/yyyy")


            ' This view always asks for "N" with an empty DoCode, whatever the state of the
            ' all-results checkbox.
            DtTes = objInv.LoadTabularResult(Request("pt_no"), FlDte, TnDte, hdnPdcodeFilter.Value, "N", "")
            ' The empty-result wrapper here has no Clshide class, unlike TabularResult.
            If DtTes.Rows.Count = 0 Then
                sbheader.AppendLine("<div id='DivTables' >")
                DivTable.InnerHtml = sbheader.ToString
                gen.RunScript(Me, "DataExist();", False)
                RunScript("$('#BtnExpand').hide();", True)
                RunScript("$('#divShow').hide();", True)
                Exit Sub
            End If

            If DtTes.Rows.Count > 1 Then
                RunScript("$('#btnCompare').show();", True)
            End If
            RunScript("$('#tdSearch').show();", True)

            Dim IsYear() As String
            Dim IsMonth() As String

            IsYear = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("yyyy", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()


            sbheader.AppendLine("<div id='DivTables' Style='height: 100px;overflow:hidden;' class='Clshide'>")
            If Request("tblsize") = "min" Then
                sbheader.AppendLine("<table border='0' id='tblLabResult' cellpadding='1' cellspacing='1' class='CommonTable TableData dataTable' >")
            Else
                sbheader.AppendLine("<table border='0' id='tblLabResult' cellpadding='1' cellspacing='1' class='CommonTable TableData dataTable' style='width:100%'>")
            End If
            sbheader.AppendLine("<thead>")
            sbheader.AppendLine("<tr class='headclass' style='height:30px' >")

            If DtTes.Rows.Count > 1 Then
                sbheader.AppendLine("<th class='tdColCompare' style='background-color: #BDBDBD;color: black'></th>")
            End If

            ' "Test" spans two columns, covering the blank name cell and the Time cell of the
            ' second header row.
            sbheader.AppendLine("<th style='background-color: #BDBDBD;color: black;text-align: center;' colspan='2'>Test </th>")
            sbheader.AppendLine("<th  colspan='2' style='background-color: #BDBDBD;color: black;text-align: center;'> Year  </th>")
            For HI = 0 To IsYear.Length - 1
                ' The year colspan counts distinct days ("MMM - d") in that year, because columns
                ' in this view are days rather than timestamps.
                IsMonth = (From row In DtTes.Select("Bmd_Year='" & IsYear(HI) & "'") Select CDate(row.Item("bmd_coll")).ToString("MMM - d", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
                If Request("tblsize") = "min" Then
                    sbheader.AppendLine("<th style='background-color: #BDBDBD;color: black;text-align: center;' colspan='" & IsMonth.Length & "' style='width:200px'>" & IsYear(HI) & "</th>")
                Else
                    sbheader.AppendLine("<th style='background-color: #BDBDBD;color: black;text-align: center;' colspan='" & IsMonth.Length & "' >" & IsYear(HI) & "</th>")
                End If

            Next
            sbheader.AppendLine("</tr>")
            sbheader.AppendLine("<tr class='HeadPro' style='background-color: rgb(194, 222, 238)'> ")
            If DtTes.Rows.Count > 1 Then
                sbheader.AppendLine("<th class='tdColCompare'></th>")
            End If
            sbheader.AppendLine("<th></th>")
            sbheader.AppendLine("<th>Time</th>")
            sbheader.AppendLine("<th align='center'>Unit</th>")
            sbheader.AppendLine("<th align='center'>Normal Value</th>")

            ' One header cell per distinct collection day, in row order, matching arrayDay below.
            ArrayHeader = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("d MMM yyyy ", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
            For HI = 0 To ArrayHeader.Length - 1
                sbheader.AppendLine("<th style='white-space: normal;text-align: center;' >" & ArrayHeader(HI) & "</th>")
            Next

            sbheader.AppendLine("</tr>")
            sbheader.AppendLine("</thead>")
            sbheader.AppendLine("<tbody>")

            ' Day keys in dd/MM/yyyy, compared with each result's BMD_ResultDate to pick the
            ' single cell to fill.
            Dim arrayDay() As String = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
            Dim arrayTestName() As String = (From row In DtTes.Rows Order By row("ProDrOrder"), row("alias_name") Select Convert.ToString(row.Item("alias_name"))).Distinct.ToArray()
            Dim arrayPdcode() As String = (From row In DtTes.Rows Order By row("ProDrOrder"), row("alias_name") Select Convert.ToString(row.Item("tsc_pdcodesub"))).Distinct.ToArray()


            For HI = 0 To arrayTestName.Length - 1
                ' The first row with a result for this test supplies the doctor note and the
                ' hidden BMC values. The loop below runs only when such a row exists, so these
                ' rows are not Nothing inside it.
                Dim LabDetails1 As DataRow = (From row In DtTes.Select("tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null") Select row).FirstOrDefault
                Dim LabDetails2 As DataRow = (From row In DtTes.Select("tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null") Select row).FirstOrDefault


                ' The bounds are declared per test and are not cleared per result row. If a later
                ' row's lookups find nothing, it is checked against the previous row's bounds.
                Dim NormalFrom As String = ""
                Dim NormalTo As String = ""
                Dim ITemCount As Integer = 0

                '--------Result Loop
                For Each Dr In DtTes.Select(" tsc_pdcodesub='" & arrayPdcode(HI) & "' and result is not null")
                    sbheader.AppendLine("<tr class='Procedure' style='line-height: 7px;'>")
                    If DtTes.Rows.Count > 1 Then
                        sbheader.AppendLine("<td class='tdColCompare'><input type='checkbox' id='ChkProcID" & HI & "' class='chkGenReport' style='  border-style: none; background-color: whitesmoke;'></td>")
                    End If
                    ' The cell id joins the test index and the row index, so each result row gets
                    ' its own id.
                    sbheader.AppendLine("<td id='tdPdDesc" & HI & ITemCount & "' style='width:200px;cursor:Pointer;white-space: normal;word-break: break-word;' >")
                    If Not IsDBNull(LabDetails2("doc_name")) Then
                        sbheader.AppendLine("<label>" & arrayTestName(HI) & "</label></br><span id='spnviewstatus" & HI & "' style='color:red;'>" & "(Viewed by Dr." & LabDetails2("doc_name") & " )</span>")
                    Else
                        sbheader.AppendLine("<label>" & arrayTestName(HI) & " </label></br><span id='spnviewstatus" & HI & "' style='color:red;'></span>")
                    End If
                    sbheader.AppendLine("<input type='hidden' id='hdnPdcode" & HI & "' value='" & arrayPdcode(HI) & "'/> <input type='hidden' id='hdnPdDesc" & HI & "' value='" & System.Web.HttpUtility.HtmlAttributeEncode(arrayTestName(HI)) & "'/>")
                    sbheader.AppendLine("<input type='hidden' id='hdnBMCSlno" & HI & "' value='" & LabDetails1("BMC_SLNO").ToString & "'/> <input type='hidden' id='hdnBMCcount" & HI & "' value='" & LabDetails1("BMC_CNT").ToString & "'/> <input type='hidden' id='hdnMainPdCode" & HI & "' value='" & LabDetails1("PD_CODE").ToString & "'/></td>")

                    ' The time of day of this result fills the Time column. The hidden inputs are
                    ' repeated with the row index added to their ids.
                    sbheader.AppendLine("<td>" & CDate(Dr("BMD_ResultDate")).ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "")
                    sbheader.AppendLine("<input type='hidden' id='hdnPdcode" & HI & ITemCount & "' value='" & arrayPdcode(HI) & "'/> <input type='hidden' id='hdnPdDesc" & HI & ITemCount & "' value='" & System.Web.HttpUtility.HtmlAttributeEncode(arrayTestName(HI)) & "'/></td>")

                    If Not IsDBNull(Dr("Tsc_Units")) Then
                        sbheader.AppendLine("<td align='left'>" & Dr("Tsc_Units").ToString & "</td>")
                    Else
                        sbheader.AppendLine("<td></td>")
                    End If
                    If Not IsDBNull(Dr("Normal")) Then
                        sbheader.AppendLine("<td align='left'>" & Dr("Normal").ToString & "</td>")
                    Else
                        sbheader.AppendLine("<td></td>")
                    End If

                    ' For each day column, a value is written only where the day equals this
                    ' result's date. Every other column gets an empty cell, so each row has at
                    ' most one filled result.
                    For Cnt = 0 To arrayDay.Length - 1
                        If arrayDay(Cnt) = CDate(Dr("BMD_ResultDate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) Then
                            ' Formatting and parsing the time again drops fractions of a second,
                            ' so the filter below compares whole seconds.
                            gen.ConvertToDate(CDate(Dr("BMD_ResultDate")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture), ResDate, "dd/MM/yyyy hh:mm:ss tt")
                            ' Finds a row with the same timestamp, test and result text and a
                            ' nonzero lower bound. Single quotes in the result are doubled so the
                            ' filter literal stays valid; for example, O'Neg becomes 'O''Neg'.
                            Dim LabDetails As DataRow = (From row In DtTes.Select("BMD_ResultDate='" & ResDate & "' AND tsc_pdcodesub='" & arrayPdcode(HI) & "' and tsn_from_norm<>0 and result='" & Dr.Item("Result").ToString.Replace("'", "''") & "'")).FirstOrDefault
                            If Not IsNothing(LabDetails) Then
                                NormalFrom = LabDetails("tsn_from_norm").ToString
                            End If

                            Dim LabDetailsTo As DataRow = (From row In DtTes.Select("BMD_ResultDate='" & ResDate & "' AND tsc_pdcodesub='" & arrayPdcode(HI) & "' and tsn_to_norm<>0 and result='" & Dr.Item("Result").ToString.Replace("'", "''") & "'")).FirstOrDefault
                            If Not IsNothing(LabDetailsTo) Then
                                NormalTo = LabDetailsTo("tsn_to_norm").ToString
                            End If

                            Result = Dr("Result").ToString
                            If Result.IndexOf("%") > 0 Then
                                sbheader.AppendLine("<td align='center'>" & Result & "</td>")
                            Else
                                ' Same check as TabularResult: Val of an empty bound is 0, so an
                                ' unfound upper bound makes any positive result red.
                                If Val(Result) < Val(NormalFrom) Or Val(Result) > Val(NormalTo) Then
                                    sbheader.AppendLine("<td align='center' style='color: Red'>" & Result & "</td>")
                                Else
                                    sbheader.AppendLine("<td align='center'>" & Result & "</td>")
                                End If
                            End If
                        Else

                            sbheader.AppendLine("<td></td>")
                        End If
                    Next
                    sbheader.AppendLine("</tr>")
                    ITemCount = ITemCount + 1
                Next
            Next

            sbheader.AppendLine("</tbody>")

            sbheader.AppendLine("</table>")
            sbheader.AppendLine("</div>")
            DivTable.InnerHtml = sbheader.ToString
            ' Only this variant starts the client-side table script once the markup is in place.
            RunScript("SetDatatable();", True)
        Catch ex As Exception
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript(" ShowError('Error', 'The lab results could not be shown');", True)
        End Try

    End Sub
    ''' <summary>
    ''' Registers a script for the client. addScriptTag only decides whether the code is wrapped in
    ''' a document-ready handler; the final True passed to ScriptManager adds the script element
    ''' itself.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If

        ' ScriptManager keeps only one block per type and key. The key is the current second plus
        ' a Rnd value, so several calls in the same request, and within the same second, each
        ' register their own block.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
    ''' <summary>
    ''' Simpler grid with one row per distinct pdc_descTime and one column per collection day. It
    ''' has no procedure filter, no checkbox column and no exception handling. Each day cell shows
    ''' the first result on that calendar day.
    ''' </summary>
    Public Sub TabularResultMultipleProcedure()
        Dim objInv As New InvestigationBLL
        Dim DtTes As New DataTable

        Dim ArrayHeader As String()
        Dim HI As Integer

        Dim ResDate As Date
        Dim Dr As DataRow
        Dim FlDte As Date
        Dim TnDte As Date
        Dim Cnt As Integer
        Dim Result As String
        Dim NormalTo As String
        Dim NormalFrom As String
        Dim sbheader As New StringBuilder

        Dim gen As New GenFunction
        Dim SetHead As String
        SetHead = ""
        Dim FstCol As String
        FstCol = ""

        'Figure out the dates to query for using the date range / month drop downs
        gen.ConvertToDate(TxtFromDate.Value, FlDte, "dd/MM/yyyy")
        gen.ConvertToDate(TxttoDate.Value, TnDte, "dd/MM/yyyy")

        ' Loads every test for the patient in the range: an empty filter, "N" and an empty DoCode.
        DtTes = objInv.LoadTabularResult(Request("pt_no"), FlDte, TnDte, "", "N", "")
        If DtTes.Rows.Count = 0 Then
            sbheader.AppendLine("<div id='DivTables' >")
            DivTable.InnerHtml = sbheader.ToString
            gen.RunScript(Me, "DataExist();", False)
            Exit Sub
        End If

        Dim IsYear() As String
        Dim IsMonth() As String


        IsYear = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("yyyy", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()


        sbheader.AppendLine("<div id='DivTables' Style='height: 100px;overflow:hidden;'>")
        sbheader.AppendLine("<table border='0' id='tblLabResult' class='CommonTable TableData' style='width:100%'>")
        sbheader.AppendLine("<tr style='height:30px' >")
        sbheader.AppendLine("<th style='background-color: rgb(39, 147, 246);color: white'>Test </th>")
        sbheader.AppendLine("<th  colspan='2' style='background-color: rgb(39, 147, 246);color: white'> Year  </th>")
        For HI = 0 To IsYear.Length - 1
            ' The year colspan counts distinct days in that year, matching the per-day columns.
            IsMonth = (From row In DtTes.Select("Bmd_Year='" & IsYear(HI) & "'") Select CDate(row.Item("bmd_coll")).ToString("MMM - d", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
            sbheader.AppendLine("<th style='background-color: rgb(39, 147, 246);color: white;text-align: center;' colspan='" & IsMonth.Length & "' style='width:200px'>" & IsYear(HI) & "</th>")
        Next
        sbheader.AppendLine("</tr>")
        sbheader.AppendLine("<tr >")
        sbheader.AppendLine("<td style='background-color: rgb(194, 222, 238)' >Date</td>")
        sbheader.AppendLine("<td align='center' style='background-color: rgb(194, 222, 238)' >Unit</td>")
        sbheader.AppendLine("<td align='center' style='background-color: rgb(194, 222, 238)'>Normal Value</td>")
        ArrayHeader = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("d MMM", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
        For HI = 0 To ArrayHeader.Length - 1
            sbheader.AppendLine("<td style='background-color: rgb(194, 222, 238);white-space: normal;text-align: center;' >" & ArrayHeader(HI) & "</td>")
        Next
        sbheader.AppendLine("</tr>")

        Dim arrayDay() As String = (From row In DtTes.Rows Select CDate(row.Item("bmd_coll")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)).Distinct.ToArray()
        ' Names and sub-codes are not sorted here. Pairing by index therefore depends on both
        ' lists meeting their distinct values in the same row order.
        Dim arrayTestName() As String = (From row In DtTes.Rows Select Convert.ToString(row.Item("pdc_descTime"))).Distinct.ToArray()
        Dim arrayPdcode() As String = (From row In DtTes.Rows Select Convert.ToString(row.Item("tsc_pdcodesub"))).Distinct.ToArray()
        SetHead = ""
        FstCol = ""

        For cnt1 = 0 To arrayTestName.Length - 1
            sbheader.AppendLine("<tr class='Procedure'>")
            SetHead = ""
            FstCol = ""

            sbheader.AppendLine("<td id='hdnPdDesc" & cnt1 & "' style='width:200px;cursor:Pointer;white-space: pre-wrap;' >" & arrayTestName(cnt1))
            sbheader.AppendLine("<input type='hidden' id='hdnPdcode" & cnt1 & "' value='" & arrayPdcode(cnt1) & "'/> <input type='hidden' id='hdnPdDesc" & cnt1 & "' value='" & System.Web.HttpUtility.HtmlAttributeEncode(arrayTestName(cnt1)) & "'/></td>")

            For Cnt = 0 To arrayDay.Length - 1
                gen.ConvertToDate(arrayDay(Cnt), ResDate, "dd/MM/yyyy")
                ' Matches on the calendar date of BMD_ResultDate, so only the first result of the
                ' day is shown when several exist.
                Dr = (From row In DtTes.Select("tsc_pdcodesub='" & arrayPdcode(cnt1) & "' and result is not null") Where CDate(row("BMD_ResultDate")).Date = ResDate Select row).FirstOrDefault


                Dim LabDetails1 As DataRow = (From row In DtTes.Select("tsc_pdcodesub='" & arrayPdcode(cnt1) & "' and result is not null") Select row).FirstOrDefault
                Dim LabDetails2 As DataRow = (From row In DtTes.Select("tsc_pdcodesub='" & arrayPdcode(cnt1) & "' and result is not null") Select row).FirstOrDefault

                ' Runs on the first pass of each row, writing the units and the Normal text ahead
                ' of the day cells.
                If FstCol = "" And SetHead = "" Then

                    If Not IsNothing(LabDetails2) Then
                        sbheader.AppendLine("<td align='center'>" & LabDetails2("Tsc_Units").ToString & "</td>")
                    Else
                        sbheader.AppendLine("<td></td>")
                    End If
                    If Not IsNothing(LabDetails1) Then
                        sbheader.AppendLine("<td align='center'>" & LabDetails1("Normal").ToString & "</td>")
                    Else
                        sbheader.AppendLine("<td></td>")
                    End If

                    SetHead = arrayDay(Cnt)
                End If
                NormalFrom = ""
                NormalTo = ""
                Dim NormalFromRow As DataRow
                Dim NormalToRow As DataRow
                If Not IsNothing(Dr) Then
                    ' ResDate moves from midnight of the day to the result's full timestamp, so
                    ' the bound lookups match that exact collection.
                    ResDate = Dr("BMD_ResultDate")
                    NormalFromRow = (From row In DtTes.Select("BMD_ResultDate='" & ResDate & "' AND tsc_pdcodesub='" & arrayPdcode(cnt1) & "' and tsn_from_norm<>0") Select row).FirstOrDefault
                    If Not IsNothing(NormalFromRow) Then
                        NormalFrom = NormalFromRow("tsn_from_norm").ToString
                    End If
                    NormalToRow = (From row In DtTes.Select("BMD_ResultDate='" & ResDate & "' AND tsc_pdcodesub='" & arrayPdcode(cnt1) & "' and tsn_to_norm<>0") Select row).FirstOrDefault
                    If Not IsNothing(NormalToRow) Then
                        NormalTo = NormalToRow("tsn_to_norm").ToString
                    End If

                    Result = Dr("Result").ToString

                    ' There is no percentage branch here, so Val is applied to every result. For
                    ' example, "45%" reads as 45.
                    If Val(Result) < Val(NormalFrom) Or Val(Result) > Val(NormalTo) Then
                        sbheader.AppendLine("<td align='center' style='color: Red'>" & Result & "</td>")
                    Else
                        sbheader.AppendLine("<td align='center'>" & Result & "</td>")
                    End If
                    SetHead = arrayDay(Cnt)
                Else
                    sbheader.AppendLine("<td></td>")
                    If FstCol = "" And SetHead = "" Then
                        sbheader.AppendLine("<td></td>")
                        sbheader.AppendLine("<td></td>")
                    End If
                    SetHead = arrayDay(Cnt)
                End If


            Next
            FstCol = arrayTestName(cnt1)
            sbheader.AppendLine("</tr>")
        Next


        sbheader.AppendLine("</table>")
        sbheader.AppendLine("</div>")
        DivTable.InnerHtml = sbheader.ToString

    End Sub

    ''' <summary>
    ''' Returns chart XML for one test: a category label and a data point per result row, a shaded
    ''' normal-range zone, and dashed panic lines. The client uses PdCode, Desc, pt_no and the two
    ''' dates in paramData. When the test has no rows, an empty string is returned.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Shared Function LabResultChart(ByVal paramData As Dictionary(Of String, String)) As String

        Dim gen As New GenFunction
        ' The session is checked before any data is read.
        gen.CheckSession()

        Dim objInv As New InvestigationBLL
        Dim DtTes As New DataTable
        Dim strVal As String

        Dim FlDte As Date
        Dim TnDte As Date
        Dim dr As DataRow
        Dim DtRes As DataTable

        'Variable Definitions

        Dim xmlnormalfrom As String = ""
        Dim xmlnormalto As String = ""
        Dim xmlpanicfrom As String = ""
        Dim xmlpanicTo As String = ""

        Dim chartstring As New System.Text.StringBuilder
        Dim dataset As String = ""


        gen.ConvertToDate(paramData.Item("FromDate"), FlDte, "dd/MM/yyyy")
        gen.ConvertToDate(paramData.Item("ToDate"), TnDte, "dd/MM/yyyy")
        Dim rowfilter As String
        DtTes = objInv.LoadTabularResult(paramData.Item("pt_no"), FlDte, TnDte, "", "N", "")


        ' The chart is limited to one sub-code by filtering the loaded table in memory.
        rowfilter = "tsc_pdcodesub = '" & paramData.Item("PdCode") & "'"


        ' CopyToDataTable throws on an empty sequence, so the copy only runs when the filter found
        ' rows.
        If DtTes.Select(rowfilter).Count > 0 Then
            DtRes = (DtTes.Select(rowfilter)).CopyToDataTable
            ' An empty filter selects all rows, so this holds whenever the copy above ran.
            If DtRes.Select("").Length > 0 Then

                chartstring.Append("<chart palette='2'  caption='" & System.Web.HttpUtility.HtmlAttributeEncode(paramData.Item("Desc")) & "' hovercapbg='FFCCFF' toolTipBorder='FFFF99' divLineColor='FFFFFF' divLineAlpha='80' bgcolor='FFFFFF' showShadow='2' showValues='0' canvasBgColor='FFFFFF' canvasBorderColor='FFFFFF' canvasBorderThickness='1' canvasBaseColor='FFFFFF' zeroPlaneColor='FFFFFF' canvasBaseAlpha='50' divLineIsDashed='0' divLineDashLen='0' divLineDashGap='0' numberPrefix='' numberSuffix='' chartTopMargin='30' chartBottomMargin='40'  chartLeftMargin='40'  chartRightMargin='40' useRoundEdges='2' legendBorderAlpha='1' >")

                dataset = "<dataset seriesName='" & System.Web.HttpUtility.HtmlAttributeEncode(paramData.Item("Desc")) & "' color='66FF33'>"

                'create dataset
                chartstring.Append("<categories>")
                ' Categories and data points are appended in the same row order, so the n-th label
                ' belongs to the n-th value.
                For Each row As DataRow In DtRes.Rows

                    chartstring.Append("<category Label='" & Format(row.Item("Bmd_Coll"), "dd/MM/yyyy hh:mm tt") & "'/>")
                    dataset = dataset & "<set value='" & row.Item("Result") & "' /> "
                Next
                chartstring.Append("</categories>")

                dataset = dataset + "</dataset>"

                ' The first nonzero lower and upper bounds set the normal zone. If only one is
                ' found, the other attribute is empty.
                dr = DtRes.Select("tsn_from_norm<>0", "").FirstOrDefault
                If Not IsNothing(dr) Then
                    xmlnormalfrom = dr("tsn_from_norm").ToString
                End If

                dr = DtRes.Select("tsn_to_norm<>0", "").FirstOrDefault
                If Not IsNothing(dr) Then
                    xmlnormalto = dr("tsn_to_norm").ToString
                End If

                If xmlnormalfrom <> "" Or xmlnormalto <> "" Then


                    dataset = dataset + "<trendlines>"
                    dataset = dataset + "<line startValue='" & xmlnormalfrom & "' endValue='" & xmlnormalto & "' color='#ffa500' displayValue='NR'  isTrendZone='1' />" & vbCrLf

                    dataset = dataset + "</trendlines>"
                End If

                Dim drp As DataRow
                ' Each panic bound that is found and nonzero draws its own dashed red line in a
                ' separate trendlines element.
                drp = DtRes.Select("panic_from<>0", "").FirstOrDefault
                If Not IsNothing(drp) Then
                    xmlpanicfrom = drp("panic_from").ToString

                End If
                Dim drptb As DataRow = DtRes.Select("panic_To<>0", "").FirstOrDefault
                If Not IsNothing(drptb) Then
                    xmlpanicTo = drptb("panic_To").ToString

                End If

                If xmlpanicfrom <> "" Then
                    dataset = dataset + "<trendlines>"
                    dataset = dataset & "<line startValue='" & xmlpanicfrom & "'  color='#ff0000' displayvalue='  PR(Min)'   valueOnRight ='1' dashed='1' />"
                    dataset = dataset + "</trendlines>"
                End If
                If xmlpanicTo <> "" Then
                    dataset = dataset + "<trendlines>"
                    dataset = dataset & "<line startValue='" & xmlpanicTo & "'  color='#ff0000' displayvalue='  PR(Max)'   valueOnRight ='0' dashed='1' />"
                    dataset = dataset + "</trendlines>"
                End If
                chartstring.Append(dataset & "</chart>")
            End If
        End If

        strVal = chartstring.ToString()
        Return strVal
    End Function


    <WebMethod(EnableSession:=True)>
    Public Shared Function ChangeViewStatus(ByVal paramData As Dictionary(Of String, String)) As String
        Dim gen As New GenFunction
        gen.CheckSession()

        Dim objInv As New InvestigationBLL
        Dim BmcCount As String
        Dim BMCSlno As String = paramData.Item("BMCSlno").ToString
        BmcCount = paramData.Item("BMCCount").ToString

        Dim strVal As String
        Dim PdCode As String = paramData.Item("PdCode").ToString
        Dim MainPdCode As String = paramData.Item("MainPdCode").ToString
        Dim ViewedDocode As String = paramData.Item("ViewedDocode").ToString
        Dim PtNo As String = paramData.Item("pt_no").ToString

        ' The result of ChangeViewStatus decides the reply text.
        If objInv.ChangeViewStatus(BMCSlno, BmcCount, MainPdCode, PdCode, ViewedDocode) = True Then
            strVal = True
        Else
            strVal = False
        End If
        Return strVal
    End Function

#End Region

    ''' <summary>
    ''' Page setup runs in two modes. With Page=LabResultView, the caller is checked by comparing
    ''' the Session query value with GetHMACSHA256 over Pt_No, and the user session is filled from
    ''' the portal settings of HoCode; otherwise the normal session check applies. On first load it
    ''' sets the date range and any procedure filter, then builds whichever table the hospital
    ''' setting selects.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim gen As New GenFunction
        Dim objPortalUserBLL As PortalUserBLL
        Dim drPortal As DataTable
        Dim PortalType As String = ""
        If Len(Request.Item("Page")) > 0 Then
            PortalType = Request.Item("Page")
        End If

        If PortalType = "LabResultView" Then
            ' Only when the values match are the portal settings used. Otherwise the form is
            ' hidden and the request ends with an "Authentication failed" text.
            If gen.GetHMACSHA256(Request.Item("Pt_No").ToString, "ElAPISession", True) = Request.Item("Session").ToString Then
                objPortalUserBLL = New PortalUserBLL()
                drPortal = objPortalUserBLL.GetPortalSettings(Request.Item("HoCode"))
                ' With no portal settings row, no session values are set, the form is hidden and
                ' the load stops.
                If Not IsNothing(drPortal) AndAlso drPortal.Rows.Count > 0 Then
                    Session("HoCode") = Request.Item("HoCode")
                    Session("UserName") = drPortal.Rows(0).Item("USC_NAME") & ""
                    Session("UserCode") = drPortal.Rows(0).Item("PSC_DEFPORTALUSCODE") & ""
                Else
                    gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ", APIResultPreview: Portal User is not configured in portal settings", Nothing, "", "")
                    RunScript("$('form').hide();", True)
                    Exit Sub
                End If
                ' In portal mode the toolbar and footer are hidden.
                RunScript("$('#divTools').hide();", True)
                RunScript("$('.clsFooterDiv').css('display','none');", True)

            Else
                Response.Write("Authentication failed")
                RunScript("$('form').hide();", True)
                gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ", APIResultPreview: Authentication failed. Invalid Session ", Nothing, "", "")
                Exit Sub

            End If
        Else
            gen.CheckSession()
        End If
        Dim objSettingsBLL = New SettingsBLL()
        Dim HospitalSettings = objSettingsBLL.GetHospitalSettings()
        Dim objPtBLL As New InPatientBLL
        Dim Dtproname As DataTable

        If Not IsPostBack Then
            ''First Time Load form Details
            If PortalType <> "LabResultView" Then
                ' The default range is the last 365 days up to today. Portal calls give the range
                ' in FDate and TDate.
                TxtFromDate.Value = gen.GetDateString(Date.Now.Date.AddDays(-365), "dd/MM/yyyy")
                TxttoDate.Value = gen.GetDateString(Date.Now.Date, "dd/MM/yyyy")
            Else
                TxtFromDate.Value = gen.GetDateString(CDate(Request.Item("FDate")), "dd/MM/yyyy")
                TxttoDate.Value = gen.GetDateString(CDate(Request.Item("TDate")), "dd/MM/yyyy")
            End If


            ' A Pd_Code in the query string pre-filters the grid. Its description goes into the
            ' search box and a hidden field, and the code goes into hdnPdcodeFilter, which the
            ' table builders read. It must be set before the table is built below.
            If Len(Request.Item("Pd_Code")) > 0 Then
                Dtproname = objPtBLL.GetProcedureList("", "", "", Session("HoCode"), Request.Item("Pd_Code"), "", False, "O", "", "")
                If Dtproname.Rows.Count > 0 Then
                    ' JavaScriptStringEncode keeps a description with quotes from breaking the
                    ' injected script string.
                    RunScript("$('#txtMedSearch').val('" & System.Web.HttpUtility.JavaScriptStringEncode(Dtproname.Rows(0).Item("PDC_DESC")) & "');", True)
                    hdnPddescFilter.Value = Dtproname.Rows(0).Item("PDC_DESC")
                End If

                hdnPdcodeFilter.Value = Request.Item("Pd_Code")
            End If

            ' The first render picks the variant from the hospital setting. Later postbacks choose
            ' through the shared flag set below.
            If HospitalSettings.ShowTimeWiseTabresult Then
                TabularResultDateWIse()
            Else
                TabularResult()
            End If
        End If
        ' Set on every request, including postbacks, after the first render.
        If HospitalSettings.ShowTimeWiseTabresult Then
            _showdatewiseresult = True
        Else
            _showdatewiseresult = False
        End If
        gen.RunScript(Me, "DrawDatePicker();", False)
        ' from=PP hides the title block.
        If Not IsNothing(Request.Item("from")) AndAlso Request.Item("from").Trim.Length > 0 Then
            If Request.Item("from").Trim = "PP" Then
                divtitle.Visible = False
            End If
        End If

        ' The search-box and label scripts are registered again on every request, postbacks
        ' included, whenever Pd_Code is present.
        If Len(Request.Item("Pd_Code")) > 0 Then
            RunScript("$('#tdSearch').show();", True)
            RunScript("$('#lbltest').html('Procedure');", True)
            If hdnPddescFilter.Value <> "" Then
                RunScript("$('#txtMedSearch').val('" & System.Web.HttpUtility.JavaScriptStringEncode(hdnPddescFilter.Value) & "');", True)
            End If

        End If

        If PortalType <> "LabResultView" Then
            TxtFromDate.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Checks that both dates are entered and that From is not later than To, then rebuilds the
    ''' grid with the variant chosen by the shared flag. Each failed check shows a warning and stops
    ''' before any query runs.
    ''' </summary>
    Protected Sub BtnShow_ServerClick(sender As Object, e As EventArgs) Handles BtnShow.ServerClick
        Dim gen As New GenFunction
        Dim FrDte As Date
        Dim ToDte As Date
        If TxtFromDate.Value.Trim <> "" Then
            gen.ConvertToDate(TxtFromDate.Value, FrDte, "dd/MM/yyyy")
        Else
            RunScript(" ShowError('Warning', 'Select From date');", True)
            Exit Sub
        End If
        If TxttoDate.Value.Trim <> "" Then
            gen.ConvertToDate(TxttoDate.Value, ToDte, "dd/MM/yyyy")
        Else
            RunScript(" ShowError('Warning', 'Select To date');", True)
            Exit Sub
        End If
        ' The dates are compared after parsing, so a From date later than the To date is rejected
        ' and focus moves to the To field.
        If FrDte > ToDte Then
            RunScript(" ShowError('Warning', 'To date must be greater than From date');", True)
            TxttoDate.Focus()
            Exit Sub
        End If

        If _showdatewiseresult Then
            TabularResultDateWIse()
        Else
            TabularResult()
        End If

    End Sub


End Class
