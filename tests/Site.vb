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
    ' The pages' encoding, in which a browser posts their forms.
    Public Shared ReadOnly Windows1251 As Encoding = Encoding.GetEncoding(1251)
    ' The user whom requests are signed in as unless a test names another ("" for none).
    Public Const SignedIn As String = "DOM\admin"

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
        info.EnvironmentVariables("NOBUILD") = "1"
        Using p As Process = Process.Start(info)
            p.WaitForExit(120000)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Shell("stop", "")
    End Sub

    ' A request to the site, signed in as the user when one is given (HTTP Basic, as the sign-in stand-in reads it).
    Private Function Open(ByVal pathAndQuery As String, ByVal user As String) As HttpWebRequest
        Dim request As HttpWebRequest = DirectCast(WebRequest.Create("http://127.0.0.1:" & Port & "/" & pathAndQuery), HttpWebRequest)
        If user <> "" Then request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":x"))
        Return request
    End Function

    Private Function Send(ByVal request As HttpWebRequest) As String
        request.AllowAutoRedirect = False
        request.Timeout = 60000
        Dim response As HttpWebResponse
        Try
            response = DirectCast(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = DirectCast(ex.Response, HttpWebResponse)
        End Try
        Using response
            Using reader As New StreamReader(response.GetResponseStream(), Windows1251)
                Dim body As String = reader.ReadToEnd()
                If response.StatusCode >= 300 And response.StatusCode < 400 Then Return "REDIRECT " & response.Headers("Location")
                If response.StatusCode >= 400 Then Throw New Exception(CStr(CInt(response.StatusCode)) & ": " & body)
                Return body
            End Using
        End Using
    End Function

    Public Function [Get](ByVal pathAndQuery As String, Optional ByVal user As String = SignedIn) As String
        Return Send(Open(pathAndQuery, user))
    End Function

    ' Posts the fields as a form; pairs are name, value, name, value...
    Public Function Post(ByVal pathAndQuery As String, ByVal fields() As String, Optional ByVal user As String = SignedIn) As String
        Dim body As New StringBuilder
        For i As Integer = 0 To fields.Length - 1 Step 2
            If body.Length > 0 Then body.Append("&")
            body.Append(Web.HttpUtility.UrlEncode(fields(i), Windows1251) & "=" & Web.HttpUtility.UrlEncode(fields(i + 1), Windows1251))
        Next
        Return PostBody(pathAndQuery, "application/x-www-form-urlencoded", Encoding.ASCII.GetBytes(body.ToString()), user)
    End Function

    ' Posts the fields and one file as multipart/form-data, as a browser posts a form with a file input.
    Public Function PostFile(ByVal pathAndQuery As String, ByVal fields() As String, ByVal fileField As String, ByVal fileName As String,
                             ByVal file() As Byte, Optional ByVal user As String = SignedIn) As String
        Dim boundary As String = "----intranet-test"
        Dim text As New StringBuilder
        For i As Integer = 0 To fields.Length - 1 Step 2
            text.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fields(i) & """" & vbCrLf & vbCrLf & fields(i + 1) & vbCrLf)
        Next
        text.Append("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf &
                    "Content-Type: image/jpeg" & vbCrLf & vbCrLf)
        Dim body As New MemoryStream
        Dim head() As Byte = Windows1251.GetBytes(text.ToString())
        Dim tail() As Byte = Encoding.UTF8.GetBytes(vbCrLf & "--" & boundary & "--" & vbCrLf)
        body.Write(head, 0, head.Length)
        body.Write(file, 0, file.Length)
        body.Write(tail, 0, tail.Length)
        Return PostBody(pathAndQuery, "multipart/form-data; boundary=" & boundary, body.ToArray(), user)
    End Function

    ' A JPEG of the given size, to upload as a photo.
    Public Shared Function Jpeg(ByVal width As Integer, ByVal height As Integer) As Byte()
        Using picture As New Drawing.Bitmap(width, height), stream As New MemoryStream
            picture.Save(stream, Drawing.Imaging.ImageFormat.Jpeg)
            Return stream.ToArray()
        End Using
    End Function

    ' Gets a picture that a page serves.
    Public Function GetImage(ByVal pathAndQuery As String) As Drawing.Image
        Dim picture As New MemoryStream
        Using response As WebResponse = Open(pathAndQuery, SignedIn).GetResponse()
            response.GetResponseStream().CopyTo(picture)
            Return Drawing.Image.FromStream(picture)
        End Using
    End Function

    Private Function PostBody(ByVal pathAndQuery As String, ByVal contentType As String, ByVal data() As Byte, ByVal user As String) As String
        Dim request As HttpWebRequest = Open(pathAndQuery, user)
        request.Method = "POST"
        request.ContentType = contentType
        request.ContentLength = data.Length
        Using s As Stream = request.GetRequestStream()
            s.Write(data, 0, data.Length)
        End Using
        Return Send(request)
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
