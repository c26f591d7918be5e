Imports Cylaza.Mediware.CAS.Domain
Imports Xunit

Public Class DataLayerTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from freshly reset data.
    ''' </summary>
    Public Sub New()
        TestData.Reset()
    End Sub

    ''' <summary>
    ''' Takes dates as days before today, matching the current_date offsets in TestData. By default
    ''' there is no filter and no restriction, and the patient is P1.
    ''' </summary>
    Private Shared Function Load(ByVal fromDays As Integer, ByVal toDays As Integer, Optional ByVal filter As String = "",
                                 Optional ByVal restrict As String = "N", Optional ByVal doCode As String = "",
                                 Optional ByVal ptNo As String = "P1") As DataTable
        Return New InvestigationBLL().LoadTabularResult(ptNo, DaysAgo(fromDays), DaysAgo(toDays), filter, restrict, doCode)
    End Function

    Private Shared Function Column(ByVal table As DataTable, ByVal name As String) As String()
        Return (From row In table.Rows Select Convert.ToString(row(name))).ToArray()
    End Function

    <Fact>
    Public Sub LoadTabularResult_TakesThePatientsResultsToTheEndOfTheLastDay()
        ' From 20 to 10 days ago, the 30-day and 5-day results fall outside. The HB result at
        ' 23:59 on day 10 is included because the upper bound is midnight of the following day.
        Dim table As DataTable = Load(20, 10)
        ' Rows are ordered by collection time, then by pro_dr_order: HB (1), ALT (2) and AST (3)
        ' on day 20, then HB on day 10.
        Assert.Equal({"HB", "ALT", "AST", "HB"}, Column(table, "tsc_pdcodesub"))
        ' tsc_result is null in these rows, so result falls back to tsn_result as text.
        Assert.Equal({"9.8", "30", "80", "14.1"}, Column(table, "result"))
        Dim lastDay As DataRow = table.Rows(3)
        Assert.Equal(DaysAgo(10).AddHours(23).AddMinutes(59), CDate(lastDay("bmd_coll")))
        ' DataRow column lookup ignores case, so BMD_ResultDate finds the bmd_resultdate alias.
        Assert.Equal(lastDay("bmd_coll"), lastDay("BMD_ResultDate"))
        Assert.Equal("11", Load(20, 20, ptNo:="P2").Rows(0)("result").ToString)
        ' P2's only result is 20 days old, so a period from 9 days ago to today is empty.
        Assert.Equal(0, Load(9, 0, ptNo:="P2").Rows.Count)
    End Sub

    <Fact>
    Public Sub LoadTabularResult_FiltersByProcedureCodesSeparatedByTilde()
        ' Splitting "~LFT" gives a blank part and LFT; the blank part is dropped.
        Assert.Equal({"ALT", "AST"}, Column(Load(40, 0, "~LFT"), "tsc_pdcodesub"))
        Assert.Equal({"ALT", "AST"}, Column(Load(40, 0, "ALL~LFT"), "tsc_pdcodesub"))
        ' The blank and space-only parts are dropped, leaving TSH and HB.
        Assert.Equal({"HB", "TSH"}, Column(Load(40, 0, "~TSH~ ~HB"), "pd_code").Distinct.OrderBy(Function(c) c).ToArray())
        ' "ALL~" leaves no codes, so nothing is filtered and all six P1 rows within 40 days come
        ' back.
        Assert.Equal(6, Load(40, 0, "ALL~").Rows.Count)
    End Sub

    <Fact>
    Public Sub LoadTabularResult_RestrictsToTheDoctorsOrdersOnlyWithYAndADoctor()
        ' Only request 102 was ordered by D2.
        Assert.Equal({"102"}, Column(Load(40, 0, "", "Y", "D2"), "bmc_slno"))
        Assert.Equal(6, Load(40, 0, "", "N", "D2").Rows.Count)
        ' "Y" without a doctor code adds no condition.
        Assert.Equal(6, Load(40, 0, "", "Y", "").Rows.Count)
    End Sub

    <Fact>
    Public Sub ChangeViewStatus_MarksTheResultForLoadTabularResultAndRefusesNoFit()
        Dim inv As New InvestigationBLL
        ' Request 101, count 2, main code LFT and sub-test ALT match exactly one row. doc_name
        ' then comes from the doctor join on viewed_docode.
        Assert.True(inv.ChangeViewStatus(101, 2, "LFT", "ALT", "D2"))
        Dim viewed = Load(20, 20).Select("tsc_pdcodesub = 'ALT'")(0)
        Assert.Equal("Ben Cole", viewed("doc_name"))
        ' AST in the same request was not touched, so its left join finds no doctor.
        Assert.True(IsDBNull(Load(20, 20).Select("tsc_pdcodesub = 'AST'")(0)("doc_name")))
        ' With a main code that does not match, no row is updated, so the result is False.
        Assert.False(inv.ChangeViewStatus(101, 2, "HB", "ALT", "D2"))
        Assert.False(inv.ChangeViewStatus(999, 1, "HB", "HB", "D2"))
    End Sub

    <Fact>
    Public Sub GetNormalValue_GivesTypeINormalValuesWithZeroForMissingLimits()
        Dim lab As New LabResultBLL
        Dim table As DataTable = lab.GetNormalValue(103, "")
        Assert.Equal({"Adult", "Neonatal"}, Column(table, "IMM_NORMVAL_DESC").OrderBy(Function(d) d).ToArray())
        Dim neonatal = table.Select("IMM_NORMVAL_DESC = 'Neonatal'")(0)
        ' The Neonatal lower limit is null and is coalesced to 0.
        Assert.Equal(0D, CDec(neonatal("IMM_NORMVAL_from")))
        Assert.Equal(10D, CDec(neonatal("IMM_NORMVAL_to")))
        Assert.Equal("I", neonatal("PDC_REPTYPE"))
        ' Request 101 holds HB and LFT, both of report type N, so nothing is returned.
        Assert.Equal(0, lab.GetNormalValue(101, "").Rows.Count)
    End Sub

    <Fact>
    Public Sub GetPortalSettings_GivesTheHospitalsPortalUserOrNoRow()
        Dim portal As New PortalUserBLL
        Dim row As DataRow = portal.GetPortalSettings("H1").Rows(0)
        Assert.Equal("Portal User", row("USC_NAME"))
        Assert.Equal("PORTAL", row("PSC_DEFPORTALUSCODE"))
        ' H9 has no portal_settings row.
        Assert.Equal(0, portal.GetPortalSettings("H9").Rows.Count)
    End Sub

    <Fact>
    Public Sub GetHospitalSettings_ReadsTheSettingsRowAndIsOffWithoutOne()
        ' Reset leaves hospital_settings empty, so the default applies.
        Assert.False(New SettingsBLL().GetHospitalSettings().ShowTimeWiseTabresult)
        TestData.Run("INSERT INTO hospital_settings VALUES (true)")
        Assert.True(New SettingsBLL().GetHospitalSettings().ShowTimeWiseTabresult)
    End Sub

    <Fact>
    Public Sub GetProcedureList_NarrowsByHospitalAndProcedure()
        Dim inPatient As New InPatientBLL
        Assert.Equal("Liver Function Test", inPatient.GetProcedureList("", "", "", "H1", "LFT", "", False, "O", "", "").Rows(0)("PDC_DESC"))
        Assert.Equal(0, inPatient.GetProcedureList("", "", "", "H9", "LFT", "", False, "O", "", "").Rows.Count)
    End Sub

End Class
