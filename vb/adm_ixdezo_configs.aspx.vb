' An admin settings page in which Page_Load opens one OLE DB connection and uses the act request
' value to pick one of three forms to show or its save to run, then closes the connection. Each
' form goes through PrintForm and PrintFooter, which post back to this page with a hidden act that
' names the save. After a save, the page redirects to the matching list act. All methods share the
' connection, command and reader fields, so they rely on cn1 being open, which holds only between
' Open and Close in Page_Load.
Imports System.Data.OleDb
Imports System.Configuration
Imports System.IO

''' <summary>
''' Settings, linked from the shell's Settings buttons: the chairman at the top of the employee tree
''' (tbl_configs.chairmanid), the working time of each day of the week (tbl_work_time) and the
''' header picture of the main page (tbl_configs.filemainheaderID). The act request value picks a
''' form or its save, and every save redirects to its form.
''' </summary>
Public Class IxdezoConfigsClass
    Inherits AdmPage

    Dim cn1 As OleDbConnection
    Dim cmd1 As OleDbCommand
    Dim myQuery1 As String
    Dim reader1 As OleDbDataReader
    Dim myConn1 As String
    Dim ScriptSelfName As String = "adm_ixdezo_configs.aspx"
    ''' <summary>
    ''' Indexed by dayofweekid, so id 0 shows as Sunday; an id outside 0 to 6 raises an index error
    ''' in DisplayCompany.
    ''' </summary>
    Dim DayNames() As String = {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"}
    ''' <summary>
    ''' The order matches the first four placeholders of the save's UPDATE and the first four inputs
    ''' of each row in DisplayCompany.
    ''' </summary>
    Dim TimeColumns() As String = {"hourstart", "minutestart", "hourend", "minuteend"}

    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")

        Dim pAct1 As String = ""
        If Not IsNothing(Request("act")) Then
            pAct1 = Request("act")
        End If

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' A missing or unknown act writes nothing and does not redirect.
        If pAct1 = "listconfigsemployees" Then
            DisplayEmployees()
        ElseIf pAct1 = "saveconfigsemployees" Then
            cmd1 = New OleDbCommand("UPDATE tbl_configs SET chairmanid=?", cn1)
            ' Int32.Parse throws on a missing or non-numeric value; the form's "Not selected"
            ' option posts 0. With no WHERE clause, every tbl_configs row gets the value.
            cmd1.Parameters.AddWithValue("?", Int32.Parse(Request("chairmanid")))
            cmd1.ExecuteNonQuery()
        ElseIf pAct1 = "listconfigscompany" Then
            DisplayCompany()
        ElseIf pAct1 = "saveconfigscompany" Then
            ' Runs one UPDATE for each day from 0 to 6; a day without a tbl_work_time row is left
            ' unchanged, since nothing inserts it.
            For Day As Integer = 0 To 6
                cmd1 = New OleDbCommand("UPDATE tbl_work_time SET hourstart=?, minutestart=?, hourend=?, minuteend=?, isworkday=? WHERE dayofweekid=?", cn1)
                For Each Column As String In TimeColumns
                    ' OLE DB placeholders are positional, so parameters must be added in the order
                    ' of the ? marks. Val yields 0 for blank text and reads only a leading number,
                    ' so "8h" becomes 8; CInt rounds "7.6" to 8.
                    cmd1.Parameters.AddWithValue("?", CInt(Val(Request(Column & Day))))
                Next
                ' Browsers leave an unchecked checkbox out of the post, and a checked one without
                ' a value posts "on", so absence gives False.
                cmd1.Parameters.AddWithValue("?", Request("isworkday" & Day) = "on")
                cmd1.Parameters.AddWithValue("?", Day)
                cmd1.ExecuteNonQuery()
            Next
        ElseIf pAct1 = "listconfigsdesign" Then
            DisplayDesign()
        ElseIf pAct1 = "saveconfigsdesign" Then
            SaveHeaderPicture()
        End If
        cn1.Close()
        ' For example, "saveconfigsdesign" loses its first four characters and redirects to
        ' act=listconfigsdesign.
        If pAct1.StartsWith("save") Then
            Response.Redirect(ScriptSelfName & "?act=list" & pAct1.Substring(4))
        End If
    End Sub

    ''' <summary>
    ''' Encoding is inserted into the form tag as given; the design form passes a multipart enctype,
    ''' which Request.Files needs. The form and table are left open for PrintFooter to close.
    ''' </summary>
    Sub PrintForm(ByVal Title As String, ByVal SaveAct As String, ByVal Encoding As String)
        PrintHeader(Title)
        Response.Write("<form action=""" & ScriptSelfName & """ method=""post""" & Encoding & ">")
        Response.Write("<input type=hidden name=""act"" value=""" & SaveAct & """>")
        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=3 bgcolor=#EFF0EB>")
    End Sub

    Sub PrintFooter()
        Response.Write("<tr><td colspan=6><input type=submit value=""Save""></td></tr>")
        Response.Write("</table></form></td></tr></table></body></html>")
    End Sub

    ' The chairman, picked among the employees.
    Sub DisplayEmployees()
        Dim ChairmanID As Integer = 0
        cmd1 = New OleDbCommand("SELECT chairmanid FROM tbl_configs", cn1)
        reader1 = cmd1.ExecuteReader()
        ' Only the first tbl_configs row is read; no row or a null leaves 0, which selects "Not
        ' selected".
        If reader1.Read() Then
            If reader1.IsDBNull(0) = False Then ChairmanID = reader1.GetInt32(0)
        End If
        reader1.Close()
        PrintForm("Employees", "saveconfigsemployees", "")
        Response.Write("<tr><td>Chairman</td><td><select name=""chairmanid""><option value=""0"">Not selected</option>")
        cmd1 = New OleDbCommand("SELECT id, lname, fname, mname FROM tbl_employers ORDER BY lname, fname ASC", cn1)
        reader1 = cmd1.ExecuteReader()
        While reader1.Read()
            Response.Write("<option value=""" & reader1.GetInt32(0) & """" & IIf(reader1.GetInt32(0) = ChairmanID, " selected", "") & ">")
            ' Null name parts turn into empty text through ToString before encoding.
            Response.Write(Server.HtmlEncode(reader1("lname").ToString() & " " & reader1("fname").ToString() & " " & reader1("mname").ToString()) & "</option>")
        End While
        reader1.Close()
        Response.Write("</select></td></tr>")
        PrintFooter()
    End Sub

    ' The working time of each day of the week.
    Sub DisplayCompany()
        PrintForm("Company work hours", "saveconfigscompany", "")
        Response.Write("<tr><td>Day</td><td>Hour from</td><td>Minute from</td><td>Hour to</td><td>Minute to</td><td>Work day</td></tr>")
        cmd1 = New OleDbCommand("SELECT dayofweekid, hourstart, minutestart, hourend, minuteend, isworkday FROM tbl_work_time ORDER BY dayofweekid ASC", cn1)
        reader1 = cmd1.ExecuteReader()
        While reader1.Read()
            Dim Day As Integer = reader1.GetInt32(0)
            Response.Write("<tr><td>" & DayNames(Day) & "</td>")
            For j As Integer = 0 To 3
                ' Names join the column and the day, such as hourstart3 for Wednesday, which is
                ' the key the save reads back.
                Response.Write("<td><input type=text size=3 name=""" & TimeColumns(j) & Day & """ value=""" & reader1(TimeColumns(j)) & """></td>")
            Next
            Response.Write("<td><input type=checkbox name=""isworkday" & Day & """" & IIf(reader1.GetBoolean(5), " checked", "") & "></td></tr>")
        End While
        reader1.Close()
        PrintFooter()
    End Sub

    ' The header picture shown on the main page, and a field to upload another.
    Sub DisplayDesign()
        PrintForm("View of site", "saveconfigsdesign", " enctype=""multipart/form-data""")
        cmd1 = New OleDbCommand("SELECT filemainheaderID FROM tbl_configs", cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.Read() Then
            If reader1.IsDBNull(0) = False Then
                ' The picture is served by showphoto.aspx with the tbl_files id.
                Response.Write("<tr><td colspan=2><img src=""showphoto.aspx?id=" & reader1.GetInt32(0) & """></td></tr>")
            End If
        End If
        reader1.Close()
        Response.Write("<tr><td>Header picture</td><td><input type=file name=""headerfile""></td></tr>")
        PrintFooter()
    End Sub

    ' Stores the upload as the file MAX(id)+1 of tbl_files under FilesPath and makes it the header.
    Sub SaveHeaderPicture()
        Dim PostedFile As System.Web.HttpPostedFile = Request.Files("headerfile")
        ' With no file chosen, the posted file name is empty, so nothing changes, yet Page_Load
        ' still redirects.
        If IsNothing(PostedFile) OrElse Path.GetFileName(PostedFile.FileName).Length = 0 Then Exit Sub
        Dim IDFile As Integer = NewID(cn1, "tbl_files")
        ' The file is named by its id alone, with no extension, and FilesPath is joined without a
        ' separator, so it must end with one.
        PostedFile.SaveAs(ConfigurationSettings.AppSettings("FilesPath") & IDFile)
        cmd1 = New OleDbCommand("INSERT INTO tbl_files (id, NameOfFile, Description, SizeOfFile) VALUES (?, ?, '', ?)", cn1)
        cmd1.Parameters.AddWithValue("?", IDFile)
        cmd1.Parameters.AddWithValue("?", Path.GetFileName(PostedFile.FileName))
        cmd1.Parameters.AddWithValue("?", PostedFile.ContentLength)
        cmd1.ExecuteNonQuery()
        ' With no WHERE clause, every tbl_configs row points to the new file.
        cmd1 = New OleDbCommand("UPDATE tbl_configs SET filemainheaderID=?", cn1)
        cmd1.Parameters.AddWithValue("?", IDFile)
        cmd1.ExecuteNonQuery()
    End Sub
End Class
