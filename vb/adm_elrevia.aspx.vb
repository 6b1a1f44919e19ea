' Handles four kinds of booking rows with one set of generic routines, each kind described by a
' flat string array. Page_Load matches the act value against each array's list and form names and
' passes that array to DisplayList, DisplayFormEdit or SubmitEditBtn, which build their SQL and
' HTML from its entries. Events also own interval rows, which SaveIntervals keeps in step after
' the event itself is saved. The connection, command and reader fields are shared by all the
' routines that run in one request.
Imports System.Data.OleDb
Imports System.Configuration

''' <summary>
''' Administration of booking, linked from the shell's Booking buttons: resource groups (with their
''' working hours), resources, event groups and events (with their intervals), holding the columns
''' that elrevia.aspx reads. The act request value picks a list, a form or a save. Every form posts
''' back here with act set to its save action and id in a hidden field (0 for a new row), and every
''' save redirects to the matching list.
''' </summary>
Public Class ElreViaAdmClass
    Inherits AdmPage

    ''' <summary>
    ''' These are shared across one request. SaveIntervals and SaveInterval reuse cn1 as
    ''' SubmitEditBtn left it open, so they must run before SubmitEditBtn closes it.
    ''' </summary>
    Dim cn1 As OleDbConnection
    Dim cmd1 As OleDbCommand
    Dim myQuery1 As String
    Dim reader1 As OleDbDataReader
    Dim myConn1 As String
    ''' <summary>
    ''' The form action and every save's redirect target this page.
    ''' </summary>
    Dim ScriptSelfName As String = "adm_elrevia.aspx"

    ' Each kind of row: its table, list act, form act and name column,
    ' then its form fields as column, label and type (text, int:default, date, bool or group:table:namecolumn).
    Dim ResourceGroup() As String = {"tbl_resourcesgroups", "listresourcesgroups", "resourcegroup", "resourcegroupname", _
        "resourcegroupname", "Name", "text", "resourcegroupdescription", "Description", "text", _
        "resourcegrouptimehourfrom", "Working time from, hour", "int:9", "resourcegrouptimeminutefrom", "minute", "int:0", _
        "resourcegrouptimehourto", "Working time to, hour", "int:18", "resourcegrouptimeminuteto", "minute", "int:0", _
        "isvisible", "Visible", "bool", "isdeleted", "Deleted", "bool"}
    ''' <summary>
    ''' From index 4 on, each field takes three entries, which is why every loop starts at 4 and
    ''' steps by 3. Kind(2) is the stem that the acts are built from, e.g. newresource,
    ''' editresource, savenewresource and saveeditedresource.
    ''' </summary>
    Dim Resource() As String = {"tbl_resources", "listresources", "resource", "resourcename", _
        "groupid", "Resource group", "group:tbl_resourcesgroups:resourcegroupname", "resourcename", "Name", "text", _
        "resourcedescription", "Description", "text", "resourcedatefrom", "Bookable from (yyyy-mm-dd)", "date", _
        "resourcedateto", "Bookable to (yyyy-mm-dd)", "date", "isvisible", "Visible", "bool", "isdeleted", "Deleted", "bool"}
    Dim EventGroup() As String = {"tbl_eventsgroups", "listeventsgroups", "eventgroup", "eventgroupname", _
        "eventgroupname", "Name", "text", "eventgroupdescription", "Description", "text", _
        "isvisible", "Visible", "bool", "isdeleted", "Deleted", "bool"}
    ''' <summary>
    ''' Only this kind has intervals, and the routines recognise it by its table name, tbl_events.
    ''' </summary>
    Dim EventRow() As String = {"tbl_events", "listevents", "event", "eventname", _
        "groupid", "Event group", "group:tbl_eventsgroups:eventgroupname", "eventname", "Name", "text", _
        "eventdescription", "Description", "text", "numberofpersons", "Number of persons", "int:0", _
        "eventdatefrom", "From (yyyy-mm-dd)", "date", "eventdateto", "To (yyyy-mm-dd)", "date", _
        "isMonday", "Monday", "bool", "isTuesday", "Tuesday", "bool", "isWednesday", "Wednesday", "bool", _
        "isThursday", "Thursday", "bool", "isFriday", "Friday", "bool", "isSaturday", "Saturday", "bool", _
        "isSunday", "Sunday", "bool", "isvisible", "Visible", "bool", "isdeleted", "Deleted", "bool"}
    ''' <summary>
    ''' These are the interval table's columns and also the suffixes of the posted interval fields.
    ''' Their order matches the four placeholders in SaveInterval's UPDATE.
    ''' </summary>
    Dim IntervalColumns() As String = {"intervalhourstart", "intervalminutestart", "intervalhourend", "intervalminuteend"}

    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")

        Dim pAct1 As String = ""
        Dim pID1 As Integer = 0
        ' When act is absent it stays "", which matches no kind, so the response is empty.
        If Not IsNothing(Request("act")) Then
            pAct1 = Request("act")
        End If
        If Not IsNothing(Request("id")) Then
            ' A negative id is clamped to 0, the id that means a new row. A non-numeric id makes
            ' Int32.Parse throw.
            pID1 = Int32.Parse(Request("id"))
            If pID1 < 0 Then pID1 = 0
        End If

        ' All sixteen act strings the four arrays produce are distinct, so at most one branch runs
        ' per request.
        For Each Kind() As String In New String()() {ResourceGroup, Resource, EventGroup, EventRow}
            If pAct1 = Kind(1) Then
                DisplayList(Kind)
            ElseIf (pAct1 = "new" & Kind(2)) Or (pAct1 = "edit" & Kind(2)) Then
                DisplayFormEdit(Kind, pAct1, pID1)
            ElseIf (pAct1 = "savenew" & Kind(2)) Or (pAct1 = "saveedited" & Kind(2)) Then
                SubmitEditBtn(Kind, pAct1, pID1)
            End If
        Next
    End Sub

    ' The rows of a table, newest first, each linking to its edit form.
    Sub DisplayList(ByVal Kind() As String)
        PrintHeader("List")
        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=2 bgcolor=#EFF0EB>")
        Response.Write("<tr valign=top><td>&nbsp;#:</td><td>&nbsp;Name:</td><td>&nbsp;Visible:</td><td>&nbsp;Deleted:</td></tr>")
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' GetBoolean on columns 2 and 3 relies on isvisible and isdeleted being boolean, and every
        ' kind's array lists both.
        myQuery1 = "SELECT id, " & Kind(3) & ", isvisible, isdeleted FROM " & Kind(0) & " ORDER BY id DESC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        While reader1.Read()
            Response.Write("<tr bgcolor=#FFFFFF valign=top><td><a href=""?act=edit" & Kind(2) & "&id=" & reader1.GetInt32(0) & """>" & reader1.GetInt32(0) & "</a></td>")
            Response.Write("<td>" & Server.HtmlEncode(reader1(Kind(3)).ToString()) & "</td><td>" & reader1.GetBoolean(2) & "</td><td>" & reader1.GetBoolean(3) & "</td></tr>")
        End While
        reader1.Close()
        cn1.Close()
        Response.Write("</table>")
        Response.Write("<br><a href=""?act=new" & Kind(2) & """>Add new</a>")
        Response.Write("</td></tr></table></body></html>")
    End Sub

    ' The add or edit form. A new row, or an id with no row, starts from the table's defaults (as site/schema.sql gives them).
    Sub DisplayFormEdit(ByVal Kind() As String, ByVal TypeForm As String, ByVal ID As Integer)
        Dim Values As New System.Collections.Hashtable
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' If the id is 0 or matches no row, Values stays empty, and each field then falls back to
        ' its default below.
        myQuery1 = "SELECT * FROM " & Kind(0) & " WHERE id=?"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("?", ID)
        reader1 = cmd1.ExecuteReader()
        If reader1.Read() Then
            ' Only the columns named in the array are read, by name, and they are keyed by that
            ' column name for the form loop.
            For i As Integer = 4 To Kind.Length - 1 Step 3
                Values(Kind(i)) = reader1(Kind(i))
            Next
        End If
        reader1.Close()

        PrintHeader(IIf(ID = 0, "Add new", "View/Update"))
        Response.Write("<form action=""" & ScriptSelfName & """ method=""post"">")
        ' Maps the form act to its save act: editresource posts saveeditedresource, and
        ' newresource posts savenewresource.
        Response.Write("<input type=hidden name=""act"" value=""save" & IIf(TypeForm.StartsWith("new"), "new", "edited") & Kind(2) & """>")
        Response.Write("<input type=hidden name=""id"" value=""" & ID & """>")
        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=3 bgcolor=#EFF0EB>")
        For i As Integer = 4 To Kind.Length - 1 Step 3
            Dim Value As Object = Values(Kind(i))
            Response.Write("<tr><td>" & Kind(i + 1) & "</td><td>")
            If Kind(i + 2) = "bool" Then
                Response.Write("<input type=checkbox name=""" & Kind(i) & """")
                ' With no row loaded, only isvisible starts checked. With a row, the stored value
                ' decides.
                If IsNothing(Value) Then
                    If Kind(i) = "isvisible" Then Response.Write(" checked")
                ElseIf CBool(Value) Then
                    Response.Write(" checked")
                End If
                Response.Write(">")
            ElseIf Kind(i + 2).StartsWith("group:") Then
                Dim Group() As String = Kind(i + 2).Split(":"c)
                ' The -1 of "Not selected" is saved as 0, because SubmitEditBtn clamps numbers
                ' with Math.Max(value, 0).
                Response.Write("<select name=""" & Kind(i) & """><option value=""-1"">Not selected</option>")
                ' Deleted groups are left out, so a row that points at a deleted group shows no
                ' matching option and is saved with whichever option the browser submits.
                cmd1 = New OleDbCommand("SELECT id, " & Group(2) & " FROM " & Group(1) & " WHERE isdeleted=FALSE ORDER BY " & Group(2) & " ASC", cn1)
                reader1 = cmd1.ExecuteReader()
                While reader1.Read()
                    Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                    If Not IsNothing(Value) AndAlso Value.ToString() = reader1.GetInt32(0).ToString() Then Response.Write(" selected")
                    Response.Write(">" & Server.HtmlEncode(reader1(Group(2)).ToString()) & "</option>")
                End While
                reader1.Close()
                Response.Write("</select>")
            Else
                ' Substring(4) drops the "int:" prefix, so "int:9" shows 9. This applies only when
                ' no row was loaded; a stored NULL is DBNull, not Nothing, and shows blank.
                If IsNothing(Value) And Kind(i + 2).StartsWith("int:") Then Value = Kind(i + 2).Substring(4)
                ' The DBNull check keeps CDate off NULL dates. The yyyy-MM-dd text matches the
                ' label and parses back with DateTime.Parse on save.
                If Kind(i + 2) = "date" And Not IsNothing(Value) And Not IsDBNull(Value) Then
                    Value = CDate(Value).ToString("yyyy-MM-dd")
                End If
                Response.Write("<input type=text name=""" & Kind(i) & """ value=""" & Server.HtmlEncode(Convert.ToString(Value)) & """ style=""width: 100%"">")
            End If
            Response.Write("</td></tr>")
        Next
        If Kind(0) = "tbl_events" Then
            ' The event's intervals, then an empty row that adds one when its start hour is filled.
            Response.Write("<tr><td colspan=2>Intervals (hour, minute from - hour, minute to):</td></tr>")
            ' NewID never returns 0, so a new event with ID 0 lists no intervals.
            myQuery1 = "SELECT id, intervalhourstart, intervalminutestart, intervalhourend, intervalminuteend FROM tbl_eventsintervals WHERE eventid=? ORDER BY intervalhourstart, intervalminutestart ASC"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            cmd1.Parameters.AddWithValue("?", ID)
            reader1 = cmd1.ExecuteReader()
            While reader1.Read()
                Response.Write("<tr><td colspan=2>")
                For j As Integer = 0 To 3
                    ' The interval's id is built into each field name, e.g.
                    ' interval7_intervalhourstart, and SaveInterval reads the field back with that
                    ' same prefix.
                    Response.Write("<input type=text size=3 name=""interval" & reader1.GetInt32(0) & "_" & IntervalColumns(j) & """ value=""" & reader1(IntervalColumns(j)) & """> ")
                Next
                Response.Write("</td></tr>")
            End While
            reader1.Close()
            Response.Write("<tr><td colspan=2>")
            For j As Integer = 0 To 3
                ' The blank row uses prefix interval0_, which no stored interval can carry because
                ' ids start at 1.
                Response.Write("<input type=text size=3 name=""interval0_" & IntervalColumns(j) & """> ")
            Next
            Response.Write("</td></tr>")
        End If
        ' cn1 is closed only here, after the group selects and the interval reader have used it.
        cn1.Close()
        Response.Write("<tr><td colspan=2><input type=submit value=""Save""></td></tr>")
        Response.Write("</table></form>")
        Response.Write("<br><a href=""?act=" & Kind(1) & """>Return to list</a>")
        Response.Write("</td></tr></table></body></html>")
    End Sub

    ' Saves the posted form: an unchecked box posts nothing and saves FALSE, a group left at "Not
    ' selected" and an empty number save 0, an empty date saves NULL. A new row gets MAX(id)+1.
    Sub SubmitEditBtn(ByVal Kind() As String, ByVal TypeSave As String, ByVal ID As Integer)
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' For a new row, any posted id is ignored and the next id comes from the table.
        If TypeSave.StartsWith("savenew") Then
            ID = NewID(cn1, Kind(0))
        End If
        Dim Columns As String = ""
        Dim Marks As String = ""
        Dim Values As New System.Collections.ArrayList
        For i As Integer = 4 To Kind.Length - 1 Step 3
            ' Request returns Nothing for a field that was not posted. For an unchecked box that
            ' gives False.
            Dim Posted As String = Request(Kind(i))
            Dim Value As Object
            If Kind(i + 2) = "bool" Then
                Value = (Posted = "on")
            ElseIf Kind(i + 2) = "text" Then
                Value = IIf(IsNothing(Posted), "", Posted)
            ElseIf Kind(i + 2) = "date" Then
                Value = DBNull.Value
                ' Trim of Nothing returns "", so a missing or blank date saves NULL. A date that
                ' does not parse makes DateTime.Parse throw.
                If Trim(Posted) <> "" Then Value = DateTime.Parse(Posted)
            Else
                Value = 0
                ' Negative numbers are raised to 0, so "-1" saves 0 and "12" saves 12. Non-numeric
                ' text makes Int32.Parse throw.
                If Trim(Posted) <> "" Then Value = Math.Max(Int32.Parse(Posted), 0)
            End If
            ' For a new row this builds "a, b" for INSERT; for an edit it builds "a=?, b=?" for
            ' UPDATE. Marks is used only by the INSERT.
            Columns = Columns & IIf(Columns = "", "", ", ") & Kind(i) & IIf(TypeSave.StartsWith("savenew"), "", "=?")
            Marks = Marks & IIf(Marks = "", "", ", ") & "?"
            Values.Add(Value)
        Next
        ' OLE DB placeholders are positional, so the values follow the column order and the id
        ' goes last. That fits both the trailing ", ?" of the INSERT and "WHERE id=?" of the
        ' UPDATE.
        Values.Add(ID)
        If TypeSave.StartsWith("savenew") Then
            myQuery1 = "INSERT INTO " & Kind(0) & " (" & Columns & ", id) VALUES (" & Marks & ", ?)"
        Else
            myQuery1 = "UPDATE " & Kind(0) & " SET " & Columns & " WHERE id=?"
        End If
        cmd1 = New OleDbCommand(myQuery1, cn1)
        For Each Value As Object In Values
            cmd1.Parameters.AddWithValue("?", Value)
        Next
        cmd1.ExecuteNonQuery()

        If Kind(0) = "tbl_events" Then
            ' ID is now the saved event's id, new or edited, so its intervals attach to it. This
            ' runs before cn1 is closed because SaveIntervals uses cn1.
            SaveIntervals(ID)
        End If
        cn1.Close()
        ' The redirect reaches a client as a 3xx answer whose Location header points at the list.
        Response.Redirect(ScriptSelfName & "?act=" & Kind(1))
    End Sub

    ' Updates the event's intervals from their posted fields and adds the new one when it is filled.
    Sub SaveIntervals(ByVal EventID As Integer)
        ' The existing ids are read before the new interval is inserted. Otherwise the loop below
        ' would also update the new interval from interval<newid>_ fields that were never posted,
        ' setting it to zeros.
        Dim IDs As New System.Collections.ArrayList
        cmd1 = New OleDbCommand("SELECT id FROM tbl_eventsintervals WHERE eventid=?", cn1)
        cmd1.Parameters.AddWithValue("?", EventID)
        reader1 = cmd1.ExecuteReader()
        While reader1.Read()
            IDs.Add(reader1.GetInt32(0))
        End While
        reader1.Close()
        ' A new interval is added only when its start hour is filled. Its row is inserted with
        ' just an id and the event id, and SaveInterval then fills in the times.
        If Trim(Request("interval0_intervalhourstart")) <> "" Then
            Dim NewInterval As Integer = NewID(cn1, "tbl_eventsintervals")
            cmd1 = New OleDbCommand("INSERT INTO tbl_eventsintervals (id, eventid) VALUES (?, ?)", cn1)
            cmd1.Parameters.AddWithValue("?", NewInterval)
            cmd1.Parameters.AddWithValue("?", EventID)
            cmd1.ExecuteNonQuery()
            SaveInterval(NewInterval, "interval0_")
        End If
        ' Each stored interval is rewritten from its posted fields, so blank fields save 0.
        For Each IntervalID As Integer In IDs
            SaveInterval(IntervalID, "interval" & IntervalID & "_")
        Next
    End Sub

    Sub SaveInterval(ByVal IntervalID As Integer, ByVal Prefix As String)
        cmd1 = New OleDbCommand("UPDATE tbl_eventsintervals SET intervalhourstart=?, intervalminutestart=?, intervalhourend=?, intervalminuteend=? WHERE id=?", cn1)
        For j As Integer = 0 To 3
            ' Val takes the leading number of the text, so "12abc" saves 12 and a blank or missing
            ' field saves 0.
            cmd1.Parameters.AddWithValue("?", CInt(Val(Request(Prefix & IntervalColumns(j)))))
        Next
        ' The id is added last to match the final placeholder, WHERE id=?.
        cmd1.Parameters.AddWithValue("?", IntervalID)
        cmd1.ExecuteNonQuery()
    End Sub
End Class
