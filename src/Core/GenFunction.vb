Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' General helpers the pages call: dates, client scripts, the log file, hashes and the session check.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>Parses text in exactly the given format, culture-invariant.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Registers a startup script that runs on the first load and after each partial postback.</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal addDocumentReady As Boolean)
            If addDocumentReady Then
                script = "$(document).ready(function() {   " & script & "});"
            End If
            ScriptManager.RegisterStartupScript(page, page.GetType(), script, script, True)
        End Sub

        ''' <summary>Appends a dated line to the log file named by the LogFile setting.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal arg3 As String, ByVal arg4 As String)
            Dim logPath As String = Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings("LogFile"))
            Dim line As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message
            If ex IsNot Nothing Then
                line &= " | " & ex.ToString()
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(logPath))
            File.AppendAllText(logPath, line & Environment.NewLine)
        End Sub

        ''' <summary>HMAC-SHA256 of the value under the key: lower-case hex where asHex, else Base64.</summary>
        Public Function GetHMACSHA256(ByVal value As String, ByVal key As String, ByVal asHex As Boolean) As String
            Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes(key))
                Dim hash As Byte() = hmac.ComputeHash(Encoding.UTF8.GetBytes(value))
                If Not asHex Then
                    Return Convert.ToBase64String(hash)
                End If
                Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

        ''' <summary>Ends the request with a short message where the session holds no signed-in user.</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If Convert.ToString(context.Session("UserCode")) = "" Then
                context.Response.Clear()
                context.Response.Write("Your session has expired. Please sign in again.")
                context.Response.End()
            End If
        End Sub

    End Class

End Namespace
