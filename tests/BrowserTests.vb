Imports Xunit

''' <summary>The served page in Debian's headless chromium, its scripts run.</summary>
Public Class BrowserTests

    ''' <summary>
    ''' Runs headless chromium against the sign-in address, which redirects to the page, and returns
    ''' the DOM after the page's scripts have run. Each call gets a new random profile directory, so
    ''' cookies and cache never carry over between calls.
    ''' </summary>
    Private Shared Function DumpDom(ByVal pageUrl As String) As String
        Dim profile As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim start As New ProcessStartInfo("/usr/bin/chromium",
            "--headless --no-sandbox --disable-gpu --disable-quic --no-first-run --disable-background-networking " &
            $"--disable-component-update --disable-sync --user-data-dir={profile} --virtual-time-budget=5000 --dump-dom ""{Site.SignInUrl(pageUrl)}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using chromium As Process = Process.Start(start)
            ' Stderr is drained asynchronously so a full error pipe cannot stall chromium while
            ' stdout is read to the end.
            chromium.BeginErrorReadLine()
            Dim dom As String = chromium.StandardOutput.ReadToEnd()
            chromium.WaitForExit()
            ' The profile is deleted only after exit, once chromium has released it.
            IO.Directory.Delete(profile, True)
            Return dom
        End Using
    End Function

    <Fact>
    Public Sub Page_AttachesTheDatePickersAndSaysWhenNoResultExists()
        TestData.Reset()
        Dim withResults As String = DumpDom(Site.PagePath & "?pt_no=P1&DoCode=D1")
        ' The hasDatepicker class is added only by the jQuery UI date picker, so this checks that
        ' the scripts ran and not just the served markup.
        Assert.Contains("id=""TxtFromDate"" type=""text"" class=""Mandatory hasDatepicker""", withResults)
        Assert.Contains("id=""TxttoDate"" type=""text"" class=""Mandatory hasDatepicker""", withResults)
        ' Patient P9 has no row in TestData.
        Assert.Contains("No lab result exists for the selected period.", DumpDom(Site.PagePath & "?pt_no=P9&DoCode=D1"))
    End Sub

End Class
