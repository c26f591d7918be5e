Imports Cylaza.Mediware.CAS.Core
Imports Xunit

''' <summary>Each job of the page, through the started site, on the tests' own data.</summary>
Public Class PageJobTests

    ''' <summary>
    ''' Doctor D2 viewing P1. D2 ordered only request 102.
    ''' </summary>
    Private Const DoctorView As String = Site.PagePath & "?pt_no=P1&DoCode=D2"

    Public Sub New()
        TestData.Reset()
    End Sub

    <Fact>
    Public Sub DoctorView_ShowsEachSubTestWithUnitNormalValueAndResultsMarkedOutOfRange()
        ' Adds a sub-test with no units and a text result, plus one whose result is null, both in
        ' request 100.
        TestData.Run("INSERT INTO sub_test VALUES ('VDRL', 'VDRL', 5, NULL), ('CRP', 'CRP', 6, 'mg/L');
            INSERT INTO lab_result (bmc_slno, bmc_cnt, pt_no, do_code, pd_code, tsc_pdcodesub, bmd_coll, tsc_result) VALUES
             (100, 2, 'P1', 'D1', 'HB', 'VDRL', current_date - 30 + time '09:15:00', 'Reactive'),
             (100, 3, 'P1', 'D1', 'HB', 'CRP', current_date - 30 + time '09:15:00', NULL)")
        Dim page As String = Site.SignIn(Site.NewClient(), Site.PagePath & "?pt_no=P1&DoCode=D1")
        ' Opened without dates, the page fills From with 365 days before today and To with today.
        Assert.Contains($"value=""{Site.Dmy(Date.Today.AddDays(-365))}""", page)
        Assert.Contains($"value=""{Site.Dmy(Date.Today)}""", page)
        Assert.Contains("<label>SGPT </label>", page)
        Assert.Contains("<td align='left'>g/dL", page)
        ' The HB range 12–16 comes from tsn_from_norm and tsn_to_norm.
        Assert.Contains("<td class='TableData'>12" & vbLf & "-16</td>", page)
        Assert.Contains("<td align='center'>13.5</td>", page)
        ' 9.8 is below 12–16 and 80 is above 10–40, so both are red; 13.5 and 30 are in range.
        Assert.Contains("<td align='center' style='color: Red'>9.8</td>", page)
        Assert.Contains("<td align='center'>30</td>", page)
        Assert.Contains("<td align='center' style='color: Red'>80</td>", page)
        ' TSH, of report type I, shows its ranges from normal_value.
        Assert.Contains("Adult" & vbLf & "0.4" & vbLf & " - " & vbLf & "4.0", page)
        Assert.Contains("<td align='center'>Reactive</td>", page)
        Assert.Contains("<label>CRP </label>", page)
        ' Three collection columns fit D1 seeing only its own orders: requests 100, 101 and 103,
        ' with D2's request 102 left out.
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(page, "<th style='white-space: normal;text-align: center;' >").Count)
    End Sub

    <Fact>
    Public Sub DoctorView_WithPdCode_ShowsOnlyThatProcedure()
        ' Apostrophes in the description and alias test encoding in attributes, in the hidden
        ' field and in the script.
        TestData.Run("UPDATE procedure_master SET pdc_desc = 'Children''s Liver Panel' WHERE pd_code = 'LFT';
            UPDATE sub_test SET alias_name = 'SGOT (AST''s)' WHERE tsc_pdcodesub = 'AST'")
        Dim page As String = Site.SignIn(Site.NewClient(), Site.PagePath & "?pt_no=P1&DoCode=D1&Pd_Code=LFT")
        Assert.Equal("Children&#39;s Liver Panel", Site.Hidden(page, "hdnPddescFilter"))
        Assert.Contains("$('#txtMedSearch').val('Children\u0027s Liver Panel');", page)
        Assert.DoesNotContain("val('Children's", page)
        Assert.Contains("<label>SGOT (AST's) </label>", page)
        Assert.Contains("value='SGOT (AST&#39;s)'/>", page)
        ' Pd_Code=LFT leaves Haemoglobin out.
        Assert.DoesNotContain("<label>Haemoglobin", page)
    End Sub

    <Fact>
    Public Sub DateWiseView_ShowsOneRowPerResultUnderItsDayWithItsTime()
        ' Turning show_timewise_tabresult on selects the date-wise layout. The added text result
        ' carries an apostrophe.
        TestData.Run("INSERT INTO hospital_settings VALUES (true);
            INSERT INTO lab_result (bmc_slno, bmc_cnt, pt_no, do_code, pd_code, tsc_pdcodesub, bmd_coll, tsc_result) VALUES
             (102, 2, 'P1', 'D2', 'HB', 'VDRL', current_date - 10 + time '23:59:00', 'Sample''s haemolysed')")
        Dim page As String = Site.SignIn(Site.NewClient(), DoctorView)
        Assert.Contains("<th>Time</th>", page)
        Assert.Contains($"{Date.Today.AddDays(-20):d MMM yyyy} </th>", page)
        ' Request 102's 23:59 collection is shown in 12-hour time.
        Assert.Contains("<td>11:59:00 PM", page)
        Assert.Contains("<td align='center'>30</td>", page)
        Assert.Contains("<td align='center' style='color: Red'>80</td>", page)
        Assert.Contains("<td align='center'>Sample's haemolysed</td>", page)
        Assert.Contains("SetDatatable();", page)
    End Sub

    <Fact>
    Public Sub Show_LoadsThePostedPeriodAndWithAllResultOtherDoctorsOrders()
        Dim client = Site.NewClient()
        Site.SignIn(client, DoctorView)
        ' From 15 to 10 days ago only request 102 (14.1) falls in range, and it is D2's own.
        Dim own As String = Site.Show(client, DoctorView, Site.Dmy(DaysAgo(15)), Site.Dmy(DaysAgo(10)))
        Assert.Contains("<td align='center'>14.1</td>", own)
        Assert.DoesNotContain("9.8", own)
        ' Request 101 is D1's, so its 9.8 appears only because ChkAllresult is posted.
        Dim all As String = Site.Show(client, DoctorView, Site.Dmy(DaysAgo(20)), Site.Dmy(DaysAgo(10)), allResult:=True)
        Assert.Contains("<td align='center' style='color: Red'>9.8</td>", all)
        Assert.Contains("<td align='center'>14.1</td>", all)
    End Sub

    <Fact>
    Public Sub Show_WarnsOfAMissingOrReversedPeriod()
        Dim client = Site.NewClient()
        Site.SignIn(client, DoctorView)
        Assert.Contains("ShowError('Warning', 'Select From date')", Site.Show(client, DoctorView, "", Site.Dmy(Date.Today)))
        Assert.Contains("ShowError('Warning', 'Select To date')", Site.Show(client, DoctorView, Site.Dmy(Date.Today), ""))
        ' A To date one day before the From date must give the ordering warning.
        Assert.Contains("ShowError('Warning', 'To date must be greater than From date')",
                        Site.Show(client, DoctorView, Site.Dmy(Date.Today), Site.Dmy(DaysAgo(1))))
    End Sub

    <Fact>
    Public Sub NoResultInThePeriod_CallsDataExist()
        Dim page As String = Site.SignIn(Site.NewClient(), Site.PagePath & "?pt_no=P9&DoCode=D1")
        Assert.Contains("DataExist();", page)
        ' With no rows, no result table is rendered.
        Assert.DoesNotContain("tblLabResult", page)
    End Sub

    <Fact>
    Public Sub PortalLink_SignsInThePortalUserOnlyWithTheRightSession()
        ' FDate and TDate are given as yyyy-MM-dd. Session is the hex HMAC of the patient number,
        ' built with the same helper and key.
        Dim link As String = Site.PagePath & $"?Page=LabResultView&Pt_No=P1&FDate={DaysAgo(25):yyyy-MM-dd}&TDate={DaysAgo(15):yyyy-MM-dd}&Session="
        Dim session As String = New GenFunction().GetHMACSHA256("P1", "ElAPISession", True)
        Dim client = Site.NewClient()
        ' No prior sign-in is made. H1 has a portal user, so P1's results from 25 to 15 days ago
        ' (9.8) appear, but the 10-day-old 14.1 does not.
        Dim page As String = Site.GetText(client, link & session & "&HoCode=H1")
        Assert.Contains("<td align='center' style='color: Red'>9.8</td>", page)
        Assert.DoesNotContain("14.1", page)
        ' The same client then reaches the doctor page, which shows that the portal sign-in set a
        ' session.
        Assert.Contains("id=""TxtFromDate""", Site.GetText(client, DoctorView))
        ' Prefixing 0 changes the Session value, so the link is refused.
        Assert.StartsWith("Authentication failed", Site.GetText(Site.NewClient(), link & "0" & session & "&HoCode=H1"))
        ' The log length is taken first so only lines written by this request are searched.
        Dim logBefore As Integer = Site.LogText().Length
        ' H9 has no portal user, so the form is hidden and the problem is logged.
        Dim unset As String = Site.GetText(Site.NewClient(), link & session & "&HoCode=H9")
        Assert.Contains("$('form').hide();", unset)
        Assert.Contains("Portal User is not configured", Site.LogText().Substring(logBefore))
    End Sub

    <Fact>
    Public Sub LabResultChart_GivesTheSubTestsResultsAndItsNormalAndPanicLines()
        Dim paramData As String = $"{{""FromDate"":""{Site.Dmy(DaysAgo(40))}"",""ToDate"":""{Site.Dmy(Date.Today)}"",""pt_no"":""P1"",""PdCode"":""HB"",""Desc"":""Haemoglobin (adult's)""}}"
        ' CheckSession's Response.End replaces the JSON answer with its plain message.
        Assert.Equal("Your session has expired. Please sign in again.", Site.PageMethod(Site.NewClient(), "LabResultChart", paramData))
        Dim client = Site.NewClient()
        Site.SignIn(client, DoctorView)
        Dim chart As String = Site.PageMethod(client, "LabResultChart", paramData)
        chart = chart.Replace("\u003c", "<").Replace("\u003e", ">").Replace("\u0027", "'")
        Assert.Contains("caption='Haemoglobin (adult&#39;s)'", chart)
        ' P1 has three HB results within 40 days, one category each, in collection order.
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(chart, "<category Label=").Count)
        Assert.Contains("<set value='13.5' /> <set value='9.8' /> <set value='14.1' />", chart)
        ' NR spans tsn_from_norm to tsn_to_norm, 12 to 16. The two PR lines below come from
        ' panic_from 7 and panic_to 20.
        Assert.Contains("<line startValue='12' endValue='16' color='#ffa500' displayValue='NR'", chart)
        Assert.Contains("<line startValue='7'  color='#ff0000' displayvalue='  PR(Min)'", chart)
        Assert.Contains("<line startValue='20'  color='#ff0000' displayvalue='  PR(Max)'", chart)
    End Sub

    <Fact>
    Public Sub ChangeViewStatus_MarksTheResultViewedInTheNextView()
        ' Points at the ALT row of request 101, count 2, under LFT, with D1 as the viewer.
        Dim paramData As String = "{""BMCSlno"":""101"",""BMCCount"":""2"",""PdCode"":""ALT"",""MainPdCode"":""LFT"",""ViewedDocode"":""D1"",""pt_no"":""P1""}"
        Assert.Equal("Your session has expired. Please sign in again.", Site.PageMethod(Site.NewClient(), "ChangeViewStatus", paramData))
        ' Before the call, no result carries a viewed note.
        Assert.DoesNotContain("(Viewed by", Site.SignIn(Site.NewClient(), Site.PagePath & "?pt_no=P1&DoCode=D1"))
        Dim client = Site.NewClient()
        Site.SignIn(client, DoctorView)
        ' The page method's True comes back as a string inside the d wrapper.
        Assert.Equal("{""d"":""True""}", Site.PageMethod(client, "ChangeViewStatus", paramData))
        ' The next load labels ALT with the name of D1 from the doctor table.
        Assert.Contains("<label>SGPT</label></br><span id='spnviewstatus1' style='color:red;'>(Viewed by Dr.Asha Rao )</span>",
                        Site.SignIn(client, Site.PagePath & "?pt_no=P1&DoCode=D1"))
    End Sub

End Class
