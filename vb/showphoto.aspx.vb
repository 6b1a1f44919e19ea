' Serves a stored file as a JPEG image, chosen by the numeric id in the query string. Page_Load
' parses the id, and only positive ids reach OpenFileByUser. That method looks the id up in
' tbl_Files over the configured OleDb connection. When a row matches, the file named by the
' configured folder path plus the row's ID is written to the response; otherwise a plain error
' message is sent.
Imports System.Data.OleDb
Imports System.Configuration
Imports System.IO

Public Class IXDEZOShowPhotoClass
    Inherits System.Web.UI.Page
    Dim cn1 As OleDbConnection
    Dim cmd1 As OleDbCommand
    Dim myQuery1 As String
    Dim reader1 As OleDbDataReader
    Dim myConn1 As String

    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs)
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")
        Dim idNeed As Integer
        If Not IsNothing(Request("id")) Then
            ' A non-numeric id makes TryParse leave idNeed at 0, so "abc" serves nothing, and "-5"
            ' is clamped to 0 below.
            Integer.TryParse(Request("id"), idNeed)
            If idNeed < 0 Then idNeed = 0
        Else
            idNeed = 0
        End If

        If idNeed > 0 Then 'The user requested a specific file. 
            OpenFileByUser(idNeed)
        End If

    End Sub

    Public Sub OpenFileByUser(ByVal ID As Integer)
        Dim myfilePath As String
        Dim isOfUser As Boolean = False
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        myQuery1 = "Select ID,NameOfFile from tbl_Files where id=?"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        ' OleDb binds parameters by position, so the "?" name only fixes order.
        cmd1.Parameters.AddWithValue("?", ID)
        reader1 = cmd1.ExecuteReader

        Dim FileInfo As FileInfo
        Dim newID As String
        ' newID keeps the last row read; isOfUser records that at least one row matched.
        While reader1.Read
            newID = reader1.GetInt32(0)
            Dim NameOfFile As String = reader1.GetString(1)
            isOfUser = True
        End While

        reader1.Close()
        cn1.Close()
        If isOfUser Then
            ' The setting is joined directly to the id, so it must end with a path separator for
            ' "42" to name a file inside that folder.
            myfilePath = ConfigurationSettings.AppSettings("FilesPath") & newID
            FileInfo = New FileInfo(myfilePath)
            Response.Clear()
            Response.ContentType = "image/jpeg"
            Response.Flush()
            Response.WriteFile(FileInfo.FullName)
            ' Response.End stops the page, so no markup follows the file bytes.
            Response.End()
        Else
            Response.Clear()
            Response.Charset = "windows-1251"
            Response.Write("Error, file not found!")
            Response.End()
        End If
    End Sub
End Class
