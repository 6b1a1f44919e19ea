' Starts the site as ./start does, on its own ports, with its own fresh database, files and mail
' folder, and stops it when the tests are done. Helpers send real HTTP requests to it.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Text

Public Class Site
    Implements IDisposable

    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Site).Assembly.Location), "..", ".."))
    Public ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "intranet-tests-" & Process.GetCurrentProcess().Id)
    Public ReadOnly Port As Integer = 18080
    Public ReadOnly SmtpPort As Integer = 18025

    Public Sub New()
        If Directory.Exists(Run) Then Directory.Delete(Run, True)
        Shell("start", "")
        Me.Get("Default.aspx")
    End Sub

    Private Sub Shell(ByVal script As String, ByVal args As String)
        Dim info As New ProcessStartInfo("bash", Path.Combine(Root, script) & " " & args)
        info.UseShellExecute = False
        info.EnvironmentVariables("RUN") = Run
        info.EnvironmentVariables("PORT") = CStr(Port)
        info.EnvironmentVariables("SMTP_PORT") = CStr(SmtpPort)
        info.EnvironmentVariables("NOBUILD") = "1"
        Using p As Process = Process.Start(info)
            p.WaitForExit(120000)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Shell("stop", "")
    End Sub

    Private Function Send(ByVal request As HttpWebRequest, ByVal user As String) As String
        request.AllowAutoRedirect = False
        request.Timeout = 60000
        If user <> "" Then request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":x"))
        Dim response As HttpWebResponse
        Try
            response = DirectCast(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = DirectCast(ex.Response, HttpWebResponse)
        End Try
        Using response
            Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Dim body As String = reader.ReadToEnd()
                If response.StatusCode >= 300 And response.StatusCode < 400 Then Return "REDIRECT " & response.Headers("Location")
                If response.StatusCode >= 400 Then Throw New Exception(CStr(CInt(response.StatusCode)) & ": " & body)
                Return body
            End Using
        End Using
    End Function

    Public Function [Get](ByVal pathAndQuery As String, Optional ByVal user As String = "") As String
        Return Send(DirectCast(WebRequest.Create("http://127.0.0.1:" & Port & "/" & pathAndQuery), HttpWebRequest), user)
    End Function

    ' Posts the fields as a form; pairs are name, value, name, value...
    Public Function Post(ByVal pathAndQuery As String, ByVal fields() As String, Optional ByVal user As String = "") As String
        Dim body As New StringBuilder
        For i As Integer = 0 To fields.Length - 1 Step 2
            If body.Length > 0 Then body.Append("&")
            body.Append(Uri.EscapeDataString(fields(i)) & "=" & Uri.EscapeDataString(fields(i + 1)))
        Next
        Return PostBody(pathAndQuery, "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(body.ToString()), user)
    End Function

    Private Function PostBody(ByVal pathAndQuery As String, ByVal contentType As String, ByVal data() As Byte, ByVal user As String) As String
        Dim request As HttpWebRequest = DirectCast(WebRequest.Create("http://127.0.0.1:" & Port & "/" & pathAndQuery), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = contentType
        request.ContentLength = data.Length
        Using s As Stream = request.GetRequestStream()
            s.Write(data, 0, data.Length)
        End Using
        Return Send(request, user)
    End Function

    ' Runs SQL on the test database with sqlite3 and returns its rows, one line each, columns joined by |.
    Public Function Sql(ByVal statement As String) As String
        Dim info As New ProcessStartInfo("sqlite3", """" & Path.Combine(Run, "intranet.db") & """")
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            p.StandardInput.WriteLine(".timeout 10000")
            p.StandardInput.WriteLine(statement)
            p.StandardInput.Close()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
