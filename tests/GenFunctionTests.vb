Imports Cylaza.Mediware.CAS.Core
Imports Xunit

Public Class GenFunctionTests

    <Fact>
    Public Sub ConvertToDate_ReadsThePagesTwoFormatsAndRejectsOtherText()
        ' dd/MM/yyyy reads the day first, so 05/12/2026 is 5 December.
        Dim gen As New GenFunction
        Dim value As Date
        Assert.True(gen.ConvertToDate("05/12/2026", value, "dd/MM/yyyy"))
        Assert.Equal(New Date(2026, 12, 5), value)
        ' hh together with tt turns 03 PM into hour 15.
        Assert.True(gen.ConvertToDate("05/12/2026 03:04:05 PM", value, "dd/MM/yyyy hh:mm:ss tt"))
        Assert.Equal(New Date(2026, 12, 5, 15, 4, 5), value)
        ' ISO-ordered text and a month of 31 both fail the exact format, so the call returns
        ' False.
        Assert.False(gen.ConvertToDate("2026-12-05", value, "dd/MM/yyyy"))
        Assert.False(gen.ConvertToDate("13/31/2026", value, "dd/MM/yyyy"))
    End Sub

    <Fact>
    Public Sub GetHMACSHA256_MatchesAValueComputedElsewhere()
        ' printf %s P1 | openssl dgst -sha256 -hmac ElAPISession
        Assert.Equal("15752dcc9a2a2dd68a236f69ba750a72defb1239f431bc422e31cf2730529c65",
                     New GenFunction().GetHMACSHA256("P1", "ElAPISession", True))
    End Sub

    <Fact>
    Public Sub CheckSession_RefusesThePageWithoutSignInAndServesItAfter()
        TestData.Reset()
        Dim url As String = Site.PagePath & "?pt_no=P1&DoCode=D1"
        Dim client = Site.NewClient()
        Dim refused As String = Site.GetText(client, url)
        Assert.Contains("session has expired", refused)
        Assert.DoesNotContain("TxtFromDate", refused)
        Assert.Contains("id=""TxtFromDate""", Site.SignIn(client, url))
    End Sub

End Class
