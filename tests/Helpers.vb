Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Xunit

' The tests share one database and one started site: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Fills the database with the tests' own data, dated relative to today.</summary>
Public Module TestData

    ''' <summary>
    ''' Runs raw SQL on its own connection with the site's MainDb connection string. Reset sends
    ''' several statements separated by semicolons in this one command.
    ''' </summary>
    Public Sub Run(ByVal sql As String)
        Using conn As New NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("MainDb").ConnectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Truncates every table the tests read and reloads fixed rows. P1 has six results: 30, 20
    ''' (three rows), 10 and 5 days before today. P2 has one result 20 days ago. Request 102 is the
    ''' only one ordered by D2. HB's normal range is 12–16 with panic limits 7 and 20, so 9.8 is
    ''' low. AST's range is 10–40, so 80 is high. Neither LFT row has panic limits. TSH has no
    ''' stored range; its ranges come only from normal_value. Only hospital H1 has a portal user.
    ''' </summary>
    Public Sub Reset()
        Run("TRUNCATE doctor, procedure_master, sub_test, lab_result, normal_value, app_user, portal_settings, hospital_settings;
            INSERT INTO doctor VALUES ('D1', 'Asha Rao'), ('D2', 'Ben Cole');
            INSERT INTO procedure_master VALUES ('HB', 'H1', 'Haemoglobin', 'N'), ('LFT', 'H1', 'Liver Function Test', 'N'), ('TSH', 'H1', 'Thyroid Profile', 'I');
            INSERT INTO sub_test VALUES ('HB', 'Haemoglobin', 1, 'g/dL'), ('ALT', 'SGPT', 2, 'U/L'), ('AST', 'SGOT', 3, 'U/L'), ('TSH', 'TSH', 4, 'mIU/L');
            INSERT INTO lab_result (bmc_slno, bmc_cnt, pt_no, do_code, pd_code, tsc_pdcodesub, bmd_coll, tsn_result, tsn_from_norm, tsn_to_norm, panic_from, panic_to) VALUES
             (100, 1, 'P1', 'D1', 'HB', 'HB', current_date - 30 + time '09:15:00', 13.5, 12, 16, 7, 20),
             (101, 1, 'P1', 'D1', 'HB', 'HB', current_date - 20 + time '10:20:30', 9.8, 12, 16, 7, 20),
             (101, 2, 'P1', 'D1', 'LFT', 'ALT', current_date - 20 + time '10:20:30', 30, 7, 56, NULL, NULL),
             (101, 2, 'P1', 'D1', 'LFT', 'AST', current_date - 20 + time '10:20:30', 80, 10, 40, NULL, NULL),
             (102, 1, 'P1', 'D2', 'HB', 'HB', current_date - 10 + time '23:59:00', 14.1, 12, 16, 7, 20),
             (103, 1, 'P1', 'D1', 'TSH', 'TSH', current_date - 5 + time '07:00:00', 2.5, NULL, NULL, NULL, NULL),
             (104, 1, 'P2', 'D1', 'HB', 'HB', current_date - 20 + time '08:00:00', 11, 12, 16, 7, 20);
            INSERT INTO normal_value VALUES ('TSH', 'Adult', NULL, 0.4, 4.0), ('TSH', 'Neonatal', NULL, NULL, 10);
            INSERT INTO app_user VALUES ('PORTAL', 'Portal User');
            INSERT INTO portal_settings VALUES ('H1', 'PORTAL');")
    End Sub

    ''' <summary>
    ''' Midnight of the day that many days before today, matching current_date - n in Reset.
    ''' </summary>
    Public Function DaysAgo(ByVal days As Integer) As Date
        Return Date.Today.AddDays(-days)
    End Function

End Module

''' <summary>Calls the site that the test command started (SITE_URL, by default http://127.0.0.1:8080/).</summary>
Public Module Site

    ''' <summary>
    ''' Read once, on the module's first use. The default is used when the variable is unset.
    ''' </summary>
    Public ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Public Const PagePath As String = "EMR/TabularLabResult.aspx"

    Public Function NewClient() As HttpClient
        ' Each client has its own cookie container, so a sign-in's session cookie stays with that
        ' client only. A new client therefore acts as signed out.
        Return New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri(BaseUrl)}
    End Function

    Public Function GetText(ByVal client As HttpClient, ByVal url As String) As String
        ' Blocks on the task. GetStringAsync throws when the status is not a success code.
        Return client.GetStringAsync(url).Result
    End Function

    ''' <summary>The stand-in sign-in's address, redirecting to returnUrl.</summary>
    Public Function SignInUrl(ByVal returnUrl As String) As String
        ' The return path is made root-relative and escaped as one query value, so its own ? and &
        ' stay inside ReturnUrl.
        Return BaseUrl & "SignIn.ashx?UserCode=U1&UserName=Doctor&HoCode=H1&ReturnUrl=" & Uri.EscapeDataString("/" & returnUrl)
    End Function

    ''' <summary>Signs in through the stand-in sign-in and returns the page it redirects to.</summary>
    Public Function SignIn(ByVal client As HttpClient, ByVal returnUrl As String) As String
        Return GetText(client, SignInUrl(returnUrl))
    End Function

    ''' <summary>BtnShow's partial postback, as the browser sends it, from the page at that address.</summary>
    Public Function Show(ByVal client As HttpClient, ByVal url As String, ByVal fromDate As String, ByVal toDate As String,
                         Optional ByVal allResult As Boolean = False) As String
        ' Loads the page first so the posted view state and event validation are the ones the
        ' server issued for this client.
        Dim page As String = GetText(client, url)
        ' The ScriptManager1 value names the update panel and the triggering button. Together with
        ' __ASYNCPOST and the header below, this asks for a partial-render delta rather than a
        ' whole page.
        Dim fields As New Dictionary(Of String, String) From {
            {"ScriptManager1", "UpdatePanel1|BtnShow"}, {"__EVENTTARGET", "BtnShow"}, {"__EVENTARGUMENT", ""},
            {"__VIEWSTATE", Hidden(page, "__VIEWSTATE")}, {"__EVENTVALIDATION", Hidden(page, "__EVENTVALIDATION")},
            {"TxtFromDate", fromDate}, {"TxttoDate", toDate}, {"hdnPdcodeFilter", ""}, {"hdnPddescFilter", ""}, {"__ASYNCPOST", "true"}}
        ' Browsers do not post an unchecked checkbox, so the field is added only when it is set.
        If allResult Then fields.Add("ChkAllresult", "on")
        Dim request As New HttpRequestMessage(HttpMethod.Post, url) With {.Content = New FormUrlEncodedContent(fields)}
        request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Return client.SendAsync(request).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Calls a page method with its paramData; returns the JSON answer.</summary>
    Public Function PageMethod(ByVal client As HttpClient, ByVal name As String, ByVal paramData As String) As String
        ' paramData is pasted in as raw JSON, so callers pass an object literal, not a quoted
        ' string.
        Dim content As New StringContent("{""paramData"":" & paramData & "}", Text.Encoding.UTF8, "application/json")
        Return client.PostAsync(PagePath & "/" & name, content).Result.Content.ReadAsStringAsync().Result
    End Function

    Public Function Hidden(ByVal page As String, ByVal name As String) As String
        ' Reads the value attribute only when it follows the id inside the same tag. The value is
        ' left HTML-encoded, and an empty string comes back when nothing matches.
        Return Regex.Match(page, "id=""" & name & """[^>]*value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>The site's log file (the LogFile setting of src/Web/web.config).</summary>
    Public Function LogText() As String
        ' The path is resolved from the test binary's directory to the web project's App_Data. A
        ' missing file reads as empty, so length comparisons still work before the first log line.
        Dim logPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/Web/App_Data/TabularLabResult.log")
        Return If(File.Exists(logPath), File.ReadAllText(logPath), "")
    End Function

    Public Function Dmy(ByVal value As Date) As String
        ' Uses the invariant culture so the slashes stay literal on any machine; this is the form
        ' the page's date boxes take.
        Return value.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
