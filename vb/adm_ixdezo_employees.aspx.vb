' Serves a web page that lists, adds and edits employees and three lookup tables (statuses,
' departments, locations) by writing raw HTML with Response.Write. Page_Load reads the act and id
' request values and dispatches to one display or save method. Each of the four forms posts back
' to this same page with a save act in a hidden field, and each save method writes through OLE DB
' and then redirects to the matching list. Every display and save method opens its own connection
' into the shared cn1 field and closes it before returning, reusing cmd1, reader1 and myQuery1 as
' scratch state. Employee saves also resize an uploaded photo, write it to a numbered file and
' track it in tbl_files.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration

Imports System.Web
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Convert

Imports System.Data.SqlClient

''' <summary>
''' Keeps no state between requests beyond the fields below, and every display and save method
''' reassigns them: cn1, cmd1, reader1 and myQuery1 are scratch slots reused by each query in turn.
''' A method must therefore close reader1 before it builds the next command on the same connection,
''' and must not rely on values left in these fields by an earlier call. myConn1 and ScriptSelfName
''' are the only fields read across methods as inputs.
''' </summary>
Public Class IXDEZOEmployeesAdmClass
    Inherits System.Web.UI.Page

    'Declare your connection, command, and reader objects.
    Dim cn1 As OleDbConnection
    ''' <summary>
    ''' Reassigned for every query; each new OleDbCommand is bound to whatever connection cn1 holds
    ''' at that moment.
    ''' </summary>
    Dim cmd1 As OleDbCommand
    ''' <summary>
    ''' Holds the SQL text of the latest command. Numeric ids are concatenated into it as digits,
    ''' while free text from the request is left as ? markers filled from parameters.
    ''' </summary>
    Dim myQuery1 As String
    ''' <summary>
    ''' Only one reader is kept open at a time: every method closes it before running the next
    ''' command on the connection.
    ''' </summary>
    Dim reader1 As OleDbDataReader
    ''' <summary>
    ''' Filled from the ConnectionString app setting at the top of Page_Load, so every display and
    ''' save method depends on Page_Load running first; calling one before that passes Nothing to
    ''' the new connection.
    ''' </summary>
    Dim myConn1 As String
    ''' <summary>
    ''' Used as the form action and as the redirect target after saving, so it must match the page's
    ''' own file name for posts and redirects to come back to Page_Load.
    ''' </summary>
    Dim ScriptSelfName As String

    ''' <summary>
    ''' Sets the page name once per instance; nothing else in the class writes it.
    ''' </summary>
    Public Sub New()
        ScriptSelfName = "adm_ixdezo_employees.aspx"
    End Sub
    ''' <summary>
    ''' Runs once per request and picks at most one handler from act. Request(...) searches the
    ''' query string and the posted form alike, so both the ?act=... links and the hidden act field
    ''' of the forms arrive here. The new and edit acts show a form, the list acts show a table, and
    ''' the save acts write to the database and redirect. An absent or unrecognised act matches no
    ''' branch, so nothing is written to the response by this code and no database work happens.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        'Your SQL Data Source file path is ready to be obtained!
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")


        'declare and prepare variables
        Dim pAct1 As String
        ' pID1 is the record id for forms and saves; 0 means no existing record, which the forms
        ' show as adding a new one.
        Dim pID1 As Integer
        'test Request parameters
        If Not IsNothing(Request("act")) Then
            pAct1 = Request("act")
        Else
            ' An absent act becomes an empty string, which none of the dispatch branches match.
            pAct1 = ""
        End If

        ' The id text must be a whole number: Int32.Parse throws a FormatException on other text,
        ' such as an empty value, and an OverflowException beyond the Int32 range. Negative
        ' numbers are clamped, so id=-7 is handled as id=0.
        If Not IsNothing(Request("id")) Then
            ' Parsing happens before any handler runs, so a malformed id fails the request before
            ' any database work.
            pID1 = Int32.Parse(Request("id"))
            If pID1 < 0 Then
                pID1 = 0
            End If
        Else
            ' Without an id, a new act opens an empty form: the form methods look up WHERE id=0,
            ' and when that finds no row every field keeps its blank default.
            pID1 = 0
        End If

        'act variables are processed here
        If (pAct1 = "newuser") Or (pAct1 = "edituser") Then
            'display form edit user or add new user (id = 0)
            DisplayFormEditUser(pAct1, pID1)

        ElseIf (pAct1 = "newstatus") Or (pAct1 = "editstatus") Then
            'display form edit status or add new status (id = 0)
            DisplayFormEditStatus(pAct1, pID1)

        ElseIf (pAct1 = "newlocation") Or (pAct1 = "editlocation") Then
            'display form edit location or add new location (id = 0)
            DisplayFormEditLocation(pAct1, pID1)

        ElseIf (pAct1 = "newdept") Or (pAct1 = "editdept") Then
            'display form edit department or add new department (id = 0)
            DisplayFormEditDept(pAct1, pID1)

        ElseIf pAct1 = "listusers" Then
            'display list of users
            DisplayListUsers()

        ElseIf pAct1 = "listdepts" Then
            'display list of departments
            DisplayListDepts()

        ElseIf pAct1 = "liststatus" Then
            'display list of statuses
            DisplayListStatus()

        ElseIf pAct1 = "listlocations" Then
            'display list of locations
            DisplayListLocations()

        ElseIf (pAct1 = "savenewuser") Or (pAct1 = "saveediteduser") Then
            'update or add user in database
            SubmitEditUserBtn(pAct1, pID1)

        ElseIf (pAct1 = "savenewstatus") Or (pAct1 = "saveeditedstatus") Then
            'update or add status in database
            SubmitEditStatusBtn(pAct1, pID1)

        ElseIf (pAct1 = "savenewlocation") Or (pAct1 = "saveeditedlocation") Then
            'update or add location in database
            SubmitEditLocationBtn(pAct1, pID1)

        ElseIf (pAct1 = "savenewdept") Or (pAct1 = "saveediteddept") Then
            'update or add department in database
            SubmitEditDeptBtn(pAct1, pID1)

        End If


    End Sub

    'Display form edit or add new user '**********************************************************************
    Public Sub DisplayFormEditUser(TypeForm As String, ID As Integer)
        'prepare variables for form
        Dim IDDepartment, IDStatus, IDLocation, IDFile As Integer
        ' Builds the employee form in three steps over one open connection: read the employee row
        ' for ID into local variables, load the status, department, location and line-manager
        ' choices from their tables, and write the HTML with those values filled in. Every field
        ' starts blank or 0, so a new employee, or an id with no row, renders an empty form. The
        ' posted form is later read by SubmitEditUserBtn, which depends on the same field names
        ' used here (empl_lname, empl_status, photofile1 and so on).
        Dim LMID As Integer
        Dim LName, MName, FName, UTabNumber, UEmail, UPosition, UPhone, UWinLogin As String

        ' Defaults that survive when the row is missing or a column is NULL; 0 in the id fields
        ' later matches no select option, so each dropdown falls back to its first, 'Not selected'
        ' entry.
        LMID = 0
        LName = ""
        MName = ""
        FName = ""
        IDDepartment = 0
        IDLocation = 0
        IDStatus = 0
        UTabNumber = ""
        UEmail = ""
        UPosition = ""
        UPhone = ""
        UWinLogin = ""
        IDFile = 0

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        ' The connection stays open across the employee lookup and all four option lists and is
        ' closed only after the last HTML is written.
        cn1.Open()

        'query to database
        myQuery1 = "SELECT linemanagerid, lname, fname, mname, " & _
            "deptid, statusid, locationid, tabnumber, email, eposition, ephone, winlogin, photoid " & _
            "FROM tbl_employers WHERE id=" & ID
        ' Column positions in the SELECT fix the reader indexes used below: 0 linemanagerid, 1
        ' lname, 2 fname, 3 mname, 4 deptid, 5 statusid, 6 locationid, 7 tabnumber, 8 email, 9
        ' eposition, 10 ephone, 11 winlogin, 12 photoid. Reordering the list means updating every
        ' index that follows.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' Only the first row is read; the id is expected to select at most one employee.
        If reader1.HasRows = True Then
            'get data from database about this funmber and put to the variables
            reader1.Read()
            ' Each column is read only when not NULL, since GetInt32 and GetString throw on a NULL
            ' value; a NULL leaves the default from above.
            If reader1.IsDBNull(0) = False Then
                LMID = reader1.GetInt32(0)
            End If
            If reader1.IsDBNull(1) = False Then
                LName = reader1.GetString(1)
            End If
            If reader1.IsDBNull(1) = False Then
                LName = reader1.GetString(1)
            End If
            If reader1.IsDBNull(2) = False Then
                FName = reader1.GetString(2)
            End If
            If reader1.IsDBNull(3) = False Then
                MName = reader1.GetString(3)
            End If
            If reader1.IsDBNull(4) = False Then
                ' GetInt32 expects these id columns to hold 32-bit integers; a column of another
                ' type makes the typed getter throw instead of converting.
                IDDepartment = reader1.GetInt32(4)
            End If
            If reader1.IsDBNull(5) = False Then
                IDStatus = reader1.GetInt32(5)
            End If
            If reader1.IsDBNull(6) = False Then
                IDLocation = reader1.GetInt32(6)
            End If
            If reader1.IsDBNull(7) = False Then
                UTabNumber = reader1.GetString(7)
            End If
            If reader1.IsDBNull(8) = False Then
                UEmail = reader1.GetString(8)
            End If
            If reader1.IsDBNull(9) = False Then
                UPosition = reader1.GetString(9)
            End If
            If reader1.IsDBNull(10) = False Then
                UPhone = reader1.GetString(10)
            End If
            If reader1.IsDBNull(11) = False Then
                UWinLogin = reader1.GetString(11)
            End If
            If reader1.IsDBNull(12) = False Then
                ' A photoid above 0 later shows the current photo; 0, from NULL or a stored zero,
                ' shows only the upload field.
                IDFile = reader1.GetInt32(12)
            End If
        End If
        ' Closed before the next ExecuteReader because the reader field and the connection are
        ' reused for the option lists.
        reader1.Close()

        'prepare link where we will process form
        If TypeForm = "newuser" Then
            ' Turns the display act into the save act written into the hidden field, so the
            ' post-back reaches SubmitEditUserBtn with savenewuser or saveediteduser; that value
            ' later decides between INSERT and UPDATE.
            TypeForm = "savenewuser"
        ElseIf TypeForm = "edituser" Then
            TypeForm = "saveediteduser"
        End If


        'display form
        Response.Write("<html><head>")
        ' The page writes its whole HTML by hand. The past expiry date and the no-cache headers
        ' tell the browser not to reuse a cached copy, so a form opened again after a save shows
        ' the stored values.
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")


        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" " & _
            "bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" " & _
            "rightmargin=""0"" bottommargin=""0"" " & _
            "marginwidth=""0"" marginheight=""0"">")

        ' Posts back to this same page. multipart/form-data is needed for the photofile1 upload to
        ' reach Request.Files, and Request(...) still exposes the text fields from such a post.
        Response.Write("<form name=""edituserform"" action=""" & ScriptSelfName & """ " & _
            "enctype=""multipart/form-data"" method=""post"">")
        ' The form's action URL has no query string, so these hidden fields are the only source of
        ' act and id on the save request.
        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' The heading follows ID alone, while the save mode was chosen from TypeForm above; the
        ' two are set independently.
        If ID = 0 Then
            Response.Write("Add new employeer")
        ElseIf ID > 0 Then
            Response.Write("View/Update employeer info")
        End If
        Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=""100%"" background=""img/f_passive_blank.gif""><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=""0"" cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("		<table width=""100%"" border=0 cellspacing=0 cellpadding=3>")

        Response.Write("			<tr><td width=100%> Last Name</td></tr>")
        ' HtmlEncode turns quotes and angle brackets into entities, so a stored name containing a
        ' double quote cannot end the value attribute early.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(LName) & """ type=""text"" " & _
            "id=""empl_lname"" name=""empl_lname"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        Response.Write("			<tr><td width=100%> First Name</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(FName) & """ type=""text"" " & _
            "id=""empl_fname"" name=""empl_fname"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        Response.Write("			<tr><td width=100%> Middle Name</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(MName) & """ type=""text"" " & _
            "id=""empl_mname"" name=""empl_mname"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        ' The -1 'Not selected' option is how the form sends no status; SubmitEditUserBtn clamps
        ' any negative choice to 0 before saving, so a saved 0 comes back here as no selection.
        Response.Write("			<tr><td width=100%> Employeer status " & _
                "<select id=""empl_status"" name=""empl_status"">")
        Response.Write("			<option value=""-1"">Not selected</option>")

        'by "open" selects options
        myQuery1 = "SELECT id, statusname FROM tbl_status ORDER BY statusname asc"
        cmd1 = New OleDbCommand(myQuery1, cn1)

        ' Options come sorted by name; the one whose id equals the stored statusid gets the
        ' selected attribute.
        reader1 = cmd1.ExecuteReader()
        ' HasRows guards the loop; with an empty status table only the 'Not selected' option is
        ' written, and saving then stores statusid 0.
        If reader1.HasRows = True Then
            While reader1.Read()
                ' Rows with a NULL id or name are skipped, because GetInt32 and GetString below
                ' would throw on them.
                If reader1.IsDBNull(0) = False And reader1.IsDBNull(1) = False Then
                    Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                    If reader1.GetInt32(0) = IDStatus Then
                        Response.Write(" selected")
                    End If
                    Response.Write(">" & Server.HtmlEncode(reader1.GetString(1)) & "</option>")

                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td></tr>")


        Response.Write("			<tr><td width=100%> Department " & _
                "<select id=""empl_dept"" name=""empl_dept"">")
        Response.Write("			<option value=""-1"">Not selected</option>")

        'by "open" selects options
        myQuery1 = "SELECT id, deptname FROM tbl_depts ORDER BY deptname asc"
        ' Same pattern as the status list: sorted by name, the stored deptid preselected, NULL
        ' rows skipped.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows = True Then
            While reader1.Read()
                If reader1.IsDBNull(0) = False And reader1.IsDBNull(1) = False Then
                    Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                    If reader1.GetInt32(0) = IDDepartment Then
                        Response.Write(" selected")
                    End If
                    Response.Write(">" & Server.HtmlEncode(reader1.GetString(1)) & "</option>")

                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td></tr>")

        Response.Write("			<tr><td width=100%> Location " & _
                "<select id=""empl_location"" name=""empl_location"">")
        Response.Write("			<option value=""-1"">Not selected</option>")

        'by "open" selects options
        myQuery1 = "SELECT id, locationname FROM tbl_locations ORDER BY locationname asc"
        ' Same pattern again for locations, with the stored locationid preselected.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows = True Then
            While reader1.Read()
                If reader1.IsDBNull(0) = False And reader1.IsDBNull(1) = False Then
                    Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                    If reader1.GetInt32(0) = IDLocation Then
                        Response.Write(" selected")
                    End If
                    Response.Write(">" & Server.HtmlEncode(reader1.GetString(1)) & "</option>")

                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td></tr>")

        Response.Write("			<tr><td width=100%> Position</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(UPosition) & """ type=""text"" " & _
            "id=""empl_position"" name=""empl_position"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%> Phone</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(UPhone) & """ type=""text"" " & _
            "id=""empl_phone"" name=""empl_phone"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%> NT Login</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(UWinLogin) & """ type=""text"" " & _
            "id=""empl_winlogin"" name=""empl_winlogin"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        Response.Write("			<tr><td width=100%> Line manager " & _
                "<select id=""empl_line_manager"" name=""empl_line_manager"">")
        Response.Write("			<option value=""-1"">Not selected</option>")

        'by "open" selects options
        myQuery1 = "SELECT id, lname, fname, mname FROM " & _
            "tbl_employers WHERE id<>" & ID & " ORDER BY lname ASC"
        ' The employee being edited is left out with id<>ID, so no one can be picked as their own
        ' line manager; for a new employee ID is 0 and the filter only removes a row whose id is
        ' 0.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' Each remaining employee becomes an option whose value is its id; the linemanagerid read
        ' by the first query decides which one is preselected.
        If reader1.HasRows = True Then
            While reader1.Read()
                ' Only id and lname are checked for NULL; fname and mname are read with GetString
                ' as well, so they must also hold text for the row to render.
                If reader1.IsDBNull(0) = False And reader1.IsDBNull(1) = False Then
                    Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                    If reader1.GetInt32(0) = LMID Then
                        Response.Write(" selected")
                    End If
                    ' The label is lname plus the first letter of fname and of mname: lname Ab,
                    ' fname Cd, mname Ef gives 'Ab C.E'. Left returns an empty string for an empty
                    ' name, so an empty fname renders as 'Ab .E'.
                    Response.Write(">" & Server.HtmlEncode(reader1.GetString(1) & " " & _
                        Left(reader1.GetString(2), 1) & "." & Left(reader1.GetString(3), 1)) & "</option>")

                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td></tr>")
        Response.Write("			<tr><td width=100%> Tab. number</td></tr>")
        ' tabnumber is limited to 50 characters in the browser and the other text boxes to 250;
        ' the save method applies no length check of its own before writing.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(UTabNumber) & """ type=""text"" " & _
            "id=""empl_tabno"" name=""empl_tabno"" size=""20"" " & _
            "maxlength=50></td></tr>")

        Response.Write("			<tr><td width=100%> Email</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(UEmail) & """ type=""text"" " & _
            "id=""empl_email"" name=""empl_email"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        Response.Write("			<tr><td width=100%> Photo</td></tr>")
        ' The current photo is shown only when a photo record is linked; the image is requested
        ' from showphoto.aspx with the file id.
        If IDFile > 0 Then
            Response.Write("			<tr><td width=100%><img src=""showphoto.aspx?id=" & IDFile & """></td></tr>")
        End If
        ' SubmitEditUserBtn reads this upload as Request.Files(0), so it relies on this being the
        ' first file input in the form.
        Response.Write("			<tr><td width=100%><input name=""photofile1"" id=""photofile1"" type=""file"" size=""60""></td></tr>")

        Response.Write("			<tr><td width=100%> Line manager recomendations</td></tr>")
        Response.Write("			<tr><td width=100%><textarea " & _
            "id=""linemanagerrecomendation"" name=""linemanagerrecomendation"" rows=""5"" style=""width: 100%"">" & _
            "</textarea></td></tr>")

        Response.Write("		</table>")

        Response.Write("	</td></tr>")
        Response.Write("	</table>	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td rowspan=3><img src=""img/sbar_left.gif"" width=5 height=38 border=0></td>")
        Response.Write("	<td width=""100%"" background=""img/sbar_top.gif""><img src=""img/pix.gif"" width=10 height=4 border=0></td>")
        Response.Write("	<td rowspan=3><img src=""img/sbar_right.gif"" width=5 height=38 border=0></td>")
        Response.Write("	<td><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr valign=middle>")
        Response.Write("	<td width=""100%"" background=""img/sbar_bg.gif"" align=right><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/pix.gif"" width=2 height=20 hspace=3 border=0>")
        ' The image input acts as the form's submit button.
        Response.Write("	<input type=""image"" id=""submitedituserbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        ' A plain link back; leaving through it discards unsaved edits.
        Response.Write("<br><a href=""?act=listusers"">Return to employees list</a><br><br>")

        Response.Write("</td></tr>")
        Response.Write("</table>")
        Response.Write("</form>")

        'close connection
        cn1.Close()
    End Sub

    ''' <summary>
    ''' Handles the post from the employee form in a fixed order: read and normalise the fields,
    ''' open the connection, store any uploaded photo (a file on disk plus a tbl_files row), then
    ''' INSERT or UPDATE tbl_employers and redirect to the list. TypeSave is savenewuser or
    ''' saveediteduser, as Page_Load routes them; ID is the hidden id from the form. The photo step
    ''' runs first because a new employee's row needs the photo number computed there.
    ''' </summary>
    Public Sub SubmitEditUserBtn(TypeSave As String, ID As Integer)
        'prepare variables for query
        Dim IDDepartment As Integer
        Dim UEmail, FName, LName As String
        ' Each text field falls back to an empty string when it is absent from the request, so the
        ' SQL never receives Nothing for these parameters.
        If Not IsNothing(Request("empl_lname")) Then
            LName = Request("empl_lname")
        Else
            LName = ""
        End If
        If Not IsNothing(Request("empl_fname")) Then
            FName = Request("empl_fname")
        Else
            FName = ""
        End If
        Dim MName As String
        If Not IsNothing(Request("empl_mname")) Then
            MName = Request("empl_mname")
        Else
            MName = ""
        End If
        Dim UPhone, UPosition, UTabNumber, UWinLogin As String
        ' Only assigned when a photo is uploaded, and closed inside the photo block.
        Dim fs As FileStream = Nothing
        Dim LMID, IDLocation, IDFile As Integer
        Dim PostedFile As HttpPostedFile
        Dim PostedFiles As HttpFileCollection
        Dim ImgStream As Stream
        Dim IDStatus As Integer
        ' Dropdown values are parsed as integers and the 'Not selected' value -1 clamps to 0:
        ' empl_status=-1 saves statusid 0, while empl_status=3 saves 3. Text that is not a number
        ' makes Int32.Parse throw before anything is written.
        If Not IsNothing(Request("empl_status")) Then
            IDStatus = Int32.Parse(Request("empl_status"))
            If IDStatus < 0 Then
                IDStatus = 0
            End If
        Else
            IDStatus = 0
        End If
        If Not IsNothing(Request("empl_dept")) Then
            IDDepartment = Int32.Parse(Request("empl_dept"))
            If IDDepartment < 0 Then
                IDDepartment = 0
            End If
        Else
            IDDepartment = 0
        End If
        If Not IsNothing(Request("empl_location")) Then
            IDLocation = Int32.Parse(Request("empl_location"))
            If IDLocation < 0 Then
                IDLocation = 0
            End If
        Else
            IDLocation = 0
        End If
        ' The manager choice follows the same rule: -1 becomes 0, which the edit form shows again
        ' as 'Not selected'.
        If Not IsNothing(Request("empl_line_manager")) Then
            LMID = Int32.Parse(Request("empl_line_manager"))
            If LMID < 0 Then
                LMID = 0
            End If
        Else
            LMID = 0
        End If
        If Not IsNothing(Request("empl_tabno")) Then
            UTabNumber = Request("empl_tabno")
        Else
            UTabNumber = ""
        End If
        If Not IsNothing(Request("empl_email")) Then
            UEmail = Request("empl_email")
        Else
            UEmail = ""
        End If
        If Not IsNothing(Request("empl_position")) Then
            UPosition = Request("empl_position")
        Else
            UPosition = ""
        End If
        If Not IsNothing(Request("empl_phone")) Then
            UPhone = Request("empl_phone")
        Else
            UPhone = ""
        End If
        If Not IsNothing(Request("empl_winlogin")) Then
            UWinLogin = Request("empl_winlogin")
        Else
            UWinLogin = ""
        End If

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        ' Opened before the photo work because the photo step itself reads and writes tbl_files
        ' and tbl_employers.
        cn1.Open()

        IDFile = 0
        ' Request.Files(0) is the photofile1 input. It is indexed without a count check, so this
        ' method expects a multipart post that contains the file field, which the employee form
        ' sends even when no file is chosen.
        PostedFiles = Request.Files
        PostedFile = PostedFiles(0)
        Dim NewImage As Bitmap
        Dim NewHeight As Integer
        Dim Gr As Graphics
        Dim OrigImage As Image
        Dim NewWidth As Integer
        Dim ex As Exception
        ' With no file chosen the posted name is empty, so the whole photo block is skipped and
        ' IDFile stays 0. GetFileName drops any directory part a browser sends with the name.
        If Path.GetFileName(PostedFile.FileName).Length > 0 Then
            'resize uploaded photo
            NewWidth = 0
            ' NewWidth 0 marks the side to derive: the height is fixed at 200 pixels and the width
            ' follows from the aspect ratio below.
            NewHeight = 200
            ' The upload is read straight from the request stream; it is never written to disk in
            ' its original form, only as the resized copy.
            ImgStream = PostedFile.InputStream
            ' A post whose file is not a readable image makes Image.FromStream throw here, before
            ' any file or row has been written.
            OrigImage = Image.FromStream(ImgStream)
            ' With the values set above only the width branch runs; the height branch would handle
            ' the opposite setup of a fixed width.
            If NewWidth <= 0 OrElse NewHeight <= 0 Then
                If NewWidth <= 0 Then
                    ' Width equals the original width divided by (original height / 200). For an
                    ' 800x600 upload: 600/200 = 3, 800/3 = 266.67, and CInt rounds that to 267,
                    ' giving 267x200. A 1200x1600 portrait gives 1200/8 = 150, so 150x200.
                    NewWidth = CInt(OrigImage.Width / (OrigImage.Height / NewHeight))
                ElseIf NewHeight <= 0 Then
                    NewHeight = CInt(OrigImage.Height / (OrigImage.Width / NewWidth))
                End If
            End If
            ' The new bitmap has the target size; the original is drawn onto it scaled, not
            ' cropped.
            NewImage = New Bitmap(NewWidth, NewHeight)
            NewImage.MakeTransparent()
            NewImage.MakeTransparent(Color.Black)
            Gr = Graphics.FromImage(NewImage)
            ' The canvas is cleared before drawing; HighQualityBicubic interpolation and
            ' HighQuality compositing smooth the downscale.
            Gr.Clear(Color.FromArgb(0, 255, 255, 255))
            Gr.CompositingQuality = CompositingQuality.HighQuality
            Gr.InterpolationMode = InterpolationMode.HighQualityBicubic
            ' Stretches the whole original into NewWidth x NewHeight in one call; because the
            ' width kept the aspect ratio, the picture is not distorted beyond the rounding of one
            ' pixel.
            Gr.DrawImage(OrigImage, 0, 0, NewWidth, NewHeight)
            If TypeSave = "savenewuser" Then
                ' For a new employee the photo number is one above the highest id in tbl_files,
                ' the id that the INSERT below gives its row. That number names the file on disk
                ' and is stored as the employee's photoid.
                myQuery1 = "SELECT MAX(id) FROM tbl_files"
                cmd1 = New OleDbCommand(myQuery1, cn1)
                reader1 = cmd1.ExecuteReader()
                ' MAX over an empty table still returns one row holding NULL, so IDFile stays 0
                ' and the first photo ever stored gets number 1.
                If reader1.HasRows = True Then
                    reader1.Read()
                    If reader1.IsDBNull(0) = False Then
                        IDFile = reader1.GetInt32(0)
                    End If
                End If
                reader1.Close()
                ' Worked through: MAX(id) 41 gives IDFile 42, the file is written as FilesPath
                ' followed by 42, and 42 goes into the new employee's photoid.
                IDFile = IDFile + 1
                ' The file name is the bare number with no extension, appended directly to the
                ' FilesPath setting, so that setting has to end with a directory separator.
                ' FileMode.Create overwrites any file already at that name.
                fs = New FileStream(ConfigurationSettings.AppSettings("FilesPath") & IDFile, FileMode.Create, FileAccess.Write)
                ' Saved as JPEG whatever format was uploaded.
                NewImage.Save(fs, ImageFormat.Jpeg)
                ' fs.Length is read after Save, so SizeOfFile records the byte size of the resized
                ' JPEG, not of the upload; Description is stored empty.
                myQuery1 = "INSERT INTO tbl_files (NameOfFile,Description,SizeOfFile) values (?, '', " & _
                    fs.Length & ")"
                cmd1 = New OleDbCommand(myQuery1, cn1)
                ' NameOfFile keeps the uploaded file's own name, passed as a ? parameter because
                ' it is text from the request.
                cmd1.Parameters.Add(New OleDbParameter("@NameOfFile", Path.GetFileName(PostedFile.FileName)))
                cmd1.ExecuteNonQuery()
            ElseIf TypeSave = "saveediteduser" Then
                ' An edit reuses the existing photoid. The new image overwrites the same numbered
                ' file and the tbl_files row with that id is updated. An employee without a photo
                ' (photoid 0 or empty) first gets a new tbl_files row, linked through photoid.
                myQuery1 = "SELECT photoid FROM tbl_employers WHERE id=" & ID
                ' Reads the photo id linked to this employee; for a missing row or a NULL it stays
                ' 0.
                cmd1 = New OleDbCommand(myQuery1, cn1)
                reader1 = cmd1.ExecuteReader()
                If reader1.HasRows = True Then
                    reader1.Read()
                    If reader1.IsDBNull(0) = False Then IDFile = reader1.GetInt32(0)
                End If
                reader1.Close()
                ' Sequence when photoid is 0: insert a blank row, read MAX(id), say 57, set
                ' photoid to 57, and then the file and row are filled in below exactly as for an
                ' existing photo.
                If IDFile = 0 Then
                    ' The placeholder row has an empty name and description and size 0 until the
                    ' UPDATE further down fills in name and size.
                    myQuery1 = "INSERT INTO tbl_files (NameOfFile,Description,SizeOfFile) values ('', '', 0)"
                    cmd1 = New OleDbCommand(myQuery1, cn1)
                    cmd1.ExecuteNonQuery()
                    ' Its id is taken back as MAX(id), the highest id in tbl_files right after the
                    ' insert.
                    myQuery1 = "SELECT MAX(id) FROM tbl_files"
                    cmd1 = New OleDbCommand(myQuery1, cn1)
                    reader1 = cmd1.ExecuteReader()
                    reader1.Read()
                    ' Read without a HasRows or NULL check; the insert just above leaves the table
                    ' non-empty, so MAX(id) returns a value.
                    IDFile = reader1.GetInt32(0)
                    reader1.Close()
                    ' OLE DB binds ? markers by position, so @photoid must be added before @id;
                    ' their names play no part in the matching.
                    myQuery1 = "UPDATE tbl_employers SET photoid=? WHERE id=?"
                    cmd1 = New OleDbCommand(myQuery1, cn1)
                    cmd1.Parameters.Add(New OleDbParameter("@photoid", IDFile))
                    cmd1.Parameters.Add(New OleDbParameter("@id", ID))
                    cmd1.ExecuteNonQuery()
                End If
                Try
                    ' Any exception from deleting the old file is caught and discarded, so the
                    ' write below goes ahead regardless.
                    File.Delete(ConfigurationSettings.AppSettings("FilesPath") & IDFile)
                Catch ex
                End Try
                ' Writes the new JPEG under the same number, so the employee keeps the same
                ' photoid and the same showphoto.aspx link.
                fs = New FileStream(ConfigurationSettings.AppSettings("FilesPath") & IDFile, FileMode.Create, FileAccess.Write)
                NewImage.Save(fs, ImageFormat.Jpeg)
                ' Refreshes the stored name and byte size of the existing tbl_files row; its
                ' Description is left as it was.
                myQuery1 = "UPDATE tbl_files SET NameOfFile=?, SizeOfFile=" & _
                    fs.Length & " WHERE id=" & IDFile
                cmd1 = New OleDbCommand(myQuery1, cn1)
                cmd1.Parameters.Add(New OleDbParameter("@NameOfFile", Path.GetFileName(PostedFile.FileName)))
                cmd1.ExecuteNonQuery()
            End If
            ' Releases the file handle and the drawing objects once the photo is stored; these
            ' lines run only when an upload was processed.
            fs.Close()
            NewImage.Dispose()
            OrigImage.Dispose()
            Gr.Dispose()
        End If

        ' An edit leaves photoid here, since the photo was already handled through the file,
        ' tbl_files and photoid above. An insert stores IDFile, which is 0 when the form came
        ' without a photo.
        If TypeSave = "saveediteduser" Then
            ' The UPDATE rewrites every other employee column from the form, blanks included, so
            ' clearing a box in the form clears that column. Ids are concatenated as digits, text
            ' goes through the ? markers.
            myQuery1 = "UPDATE tbl_employers SET linemanagerid=" & LMID & _
                ", lname=?, fname=?, mname=?, statusid=" & IDStatus & _
                ", deptid=" & IDDepartment & ", locationid=" & IDLocation & _
                ", tabnumber=?, email=?, eposition=?, ephone=?, winlogin=? WHERE id=" & ID
        ElseIf TypeSave = "savenewuser" Then
            ' Column list and VALUES line up one to one; the eight ? markers sit at lname, fname,
            ' mname and at tabnumber through winlogin, matching the parameter order below.
            myQuery1 = "INSERT INTO tbl_employers (linemanagerid, lname, fname, mname, statusid, " & _
                "deptid, locationid, tabnumber, email, eposition, ephone, winlogin, photoid) VALUES (" & _
                LMID & ", ?, ?, ?, " & IDStatus & ", " & IDDepartment & ", " & IDLocation & _
                ", ?, ?, ?, ?, ?, " & IDFile & ")"
        End If
        cmd1 = New OleDbCommand(myQuery1, cn1)
        ' Parameters bind by position to the ? markers, so this add order (lname, fname, mname,
        ' tabnumber, email, eposition, ephone, winlogin) must match both the UPDATE and the INSERT
        ' text; the @ names are not used for matching.
        cmd1.Parameters.Add(New OleDbParameter("@lname", LName))
        cmd1.Parameters.Add(New OleDbParameter("@fname", FName))
        cmd1.Parameters.Add(New OleDbParameter("@mname", MName))
        cmd1.Parameters.Add(New OleDbParameter("@tabnumber", UTabNumber))
        cmd1.Parameters.Add(New OleDbParameter("@email", UEmail))
        cmd1.Parameters.Add(New OleDbParameter("@eposition", UPosition))
        cmd1.Parameters.Add(New OleDbParameter("@ephone", UPhone))
        cmd1.Parameters.Add(New OleDbParameter("@winlogin", UWinLogin))
        cmd1.ExecuteNonQuery()

        ' Closed before the redirect, since Response.Redirect ends the request and code after it
        ' does not run.
        cn1.Close()

        ' The redirect ends this request and sends the browser to the list with a GET, so
        ' reloading the list does not post the form again.
        Response.Redirect(ScriptSelfName & "?act=listusers")

    End Sub

    'Display form edit or add new user '**********************************************************************

        'Display form edit or add new status '**********************************************************************
        Public Sub DisplayFormEditStatus(TypeForm As String, ID As Integer)
            'prepare variables for form
            Dim StatusName As String
            ' Shows the one-field status form with the same steps as the employee form: read
            ' statusname for ID, map newstatus or editstatus to its save act, and write the form
            ' with the value encoded. The post goes to SubmitEditStatusBtn under the field name
            ' statusname.
            StatusName = ""

            'prepare database connection
            cn1 = New OleDbConnection(myConn1)
            cn1.Open()

            'query to database
            myQuery1 = "SELECT statusname FROM tbl_status WHERE id=" & ID
            ' For ID 0 or an id with no row nothing is read and the field stays empty.
            cmd1 = New OleDbCommand(myQuery1, cn1)

            reader1 = cmd1.ExecuteReader()
            If reader1.HasRows = True Then
                'get data from database about this funmber and put to the variables
                reader1.Read()
                If reader1.IsDBNull(0) = False Then
                    StatusName = reader1.GetString(0)
                End If
            End If
            ' Closed before the form is written; the connection itself stays open until the end of
            ' the method.
            reader1.Close()

            'prepare link where we will process form
            If TypeForm = "newstatus" Then
                ' newstatus becomes savenewstatus and editstatus becomes saveeditedstatus;
                ' Page_Load routes both to SubmitEditStatusBtn.
                TypeForm = "savenewstatus"
            ElseIf TypeForm = "editstatus" Then
                TypeForm = "saveeditedstatus"
            End If


            'display form
            Response.Write("<html><head>")
            Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
            Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
            Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
            Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
            Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
            Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
            Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
            Response.Write("</head>")


            Response.Write("<body vlink=""black"" alink=""black"" link=""black"" " & _
                "bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" " & _
                "rightmargin=""0"" bottommargin=""0"" " & _
                "marginwidth=""0"" marginheight=""0"">")

            ' Same multipart post back to this page as the employee form; it carries no file, so
            ' only the text field and the hidden values are read.
            Response.Write("<form name=""editstatusform"" action=""" & ScriptSelfName & """ " & _
                "enctype=""multipart/form-data"" method=""post"">")
            ' The hidden act and id are the only carriers of mode and record on the post.
            Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
            Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

            Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
            Response.Write("<tr>")
            Response.Write("<td>")
            Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
            Response.Write("<tr>")
            Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
            Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
            ' The heading depends only on ID, as in the employee form.
            If ID = 0 Then
                Response.Write("Add new status")
            ElseIf ID > 0 Then
                Response.Write("View/Update status")
            End If
            Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td>")
            Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
            Response.Write("<td width=""100%"" background=""img/f_passive_blank.gif""><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
            Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
            Response.Write("</tr>")
            Response.Write("</table>")

            Response.Write("<table width=""100%"" border=""0"" cellspacing=0 cellpadding=0>")
            Response.Write("<tr>")
            Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
            Response.Write("	<td width=100%>")

            Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
            Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

            Response.Write("		<table width=""100%"" border=0 cellspacing=0 cellpadding=3>")

            Response.Write("			<tr><td width=100%> Status Name</td></tr>")
            ' The input name statusname must match the key read in SubmitEditStatusBtn.
            Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(StatusName) & """ type=""text"" " & _
                "id=""statusname"" name=""statusname"" style=""width: 100%"" " & _
                "maxlength=250></td></tr>")

            Response.Write("		</table>")

            Response.Write("	</td></tr>")
            Response.Write("	</table>	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
            Response.Write("</tr>")
            Response.Write("<tr>")
            Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
            Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
            Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
            Response.Write("</tr>")
            Response.Write("</table>")

            Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
            Response.Write("<tr>")
            Response.Write("	<td rowspan=3><img src=""img/sbar_left.gif"" width=5 height=38 border=0></td>")
            Response.Write("	<td width=""100%"" background=""img/sbar_top.gif""><img src=""img/pix.gif"" width=10 height=4 border=0></td>")
            Response.Write("	<td rowspan=3><img src=""img/sbar_right.gif"" width=5 height=38 border=0></td>")
            Response.Write("	<td><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
            Response.Write("</tr>")
            Response.Write("<tr valign=middle>")
            Response.Write("	<td width=""100%"" background=""img/sbar_bg.gif"" align=right><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/pix.gif"" width=2 height=20 hspace=3 border=0>")
            Response.Write("	<input type=""image"" id=""submitedituserbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
            Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
            Response.Write("</tr>")
            Response.Write("<tr>")
            Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
            Response.Write("</tr>")
            Response.Write("</table>")

            ' Leads back to the status list without saving.
            Response.Write("<br><a href=""?act=liststatus"">Return to status list</a><br><br>")

            Response.Write("</td></tr>")
            Response.Write("</table>")
            Response.Write("</form>")

            'close connection
            cn1.Close()
        End Sub

    ''' <summary>
    ''' Saves one status name: an UPDATE of row ID for saveeditedstatus, or an INSERT for
    ''' savenewstatus, then redirects to the status list. An empty or absent name is stored as an
    ''' empty string rather than rejected.
    ''' </summary>
    Public Sub SubmitEditStatusBtn(TypeSave As String, ID As Integer)
        'prepare variables for query
        Dim StatusName As String

        If Not IsNothing(Request("statusname")) Then
            StatusName = Request("statusname")
        Else
            StatusName = ""
        End If

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' The id is concatenated as digits and the name goes through the single ? marker; when no
        ' row has that id the UPDATE changes nothing and the redirect still happens.
        If TypeSave = "saveeditedstatus" Then
            myQuery1 = "UPDATE tbl_status SET statusname=? WHERE id=" & ID
        ElseIf TypeSave = "savenewstatus" Then
            myQuery1 = "INSERT INTO tbl_status (statusname) VALUES (?)"
        End If
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.Add(New OleDbParameter("@statusname", StatusName))
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' The redirect ends the request, and the browser loads the status list with a GET.
        Response.Redirect(ScriptSelfName & "?act=liststatus")

    End Sub
        'Display form edit or add new status '**********************************************************************

    'Display form edit or add new location '**********************************************************************
    Public Sub DisplayFormEditLocation(TypeForm As String, ID As Integer)
        'prepare variables for form
        Dim LocationName As String
        ' Mirrors the status form for tbl_locations: read locationname for ID, switch newlocation
        ' or editlocation to its save act, and write a one-field form posting locationname to
        ' SubmitEditLocationBtn.
        LocationName = ""

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        'query to database
        myQuery1 = "SELECT locationname FROM tbl_locations WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' Only the first row is used, and a NULL name leaves the field empty.
        If reader1.HasRows = True Then
            'get data from database about this funmber and put to the variables
            reader1.Read()
            If reader1.IsDBNull(0) = False Then
                LocationName = reader1.GetString(0)
            End If
        End If
        reader1.Close()

        'prepare link where we will process form
        If TypeForm = "newlocation" Then
            ' The save act sent in the hidden field decides INSERT versus UPDATE in
            ' SubmitEditLocationBtn.
            TypeForm = "savenewlocation"
        ElseIf TypeForm = "editlocation" Then
            TypeForm = "saveeditedlocation"
        End If


        'display form
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")


        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" " & _
            "bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" " & _
            "rightmargin=""0"" bottommargin=""0"" " & _
            "marginwidth=""0"" marginheight=""0"">")

        ' Posted back to this page like the other forms; act and id travel only in the hidden
        ' fields.
        Response.Write("<form name=""editlocationform"" action=""" & ScriptSelfName & """ " & _
            "enctype=""multipart/form-data"" method=""post"">")
        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' The heading reads 'Add new location' for ID 0 and 'View/Update location' for a positive
        ' ID.
        If ID = 0 Then
            Response.Write("Add new location")
        ElseIf ID > 0 Then
            Response.Write("View/Update location")
        End If
        Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=""100%"" background=""img/f_passive_blank.gif""><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=""0"" cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("		<table width=""100%"" border=0 cellspacing=0 cellpadding=3>")

        Response.Write("			<tr><td width=100%> Location Name (City)</td></tr>")
        ' The value is HTML-encoded so quotes in a stored name stay inside the attribute; the name
        ' locationname is the key the save method reads.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(LocationName) & """ type=""text"" " & _
            "id=""locationname"" name=""locationname"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        Response.Write("		</table>")

        Response.Write("	</td></tr>")
        Response.Write("	</table>	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td rowspan=3><img src=""img/sbar_left.gif"" width=5 height=38 border=0></td>")
        Response.Write("	<td width=""100%"" background=""img/sbar_top.gif""><img src=""img/pix.gif"" width=10 height=4 border=0></td>")
        Response.Write("	<td rowspan=3><img src=""img/sbar_right.gif"" width=5 height=38 border=0></td>")
        Response.Write("	<td><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr valign=middle>")
        Response.Write("	<td width=""100%"" background=""img/sbar_bg.gif"" align=right><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/pix.gif"" width=2 height=20 hspace=3 border=0>")
        Response.Write("	<input type=""image"" id=""submitedituserbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        ' Returns to the locations list without saving.
        Response.Write("<br><a href=""?act=listlocations"">Return to locations list</a><br><br>")

        Response.Write("</td></tr>")
        Response.Write("</table>")
        Response.Write("</form>")

        'close connection
        cn1.Close()
    End Sub

    ''' <summary>
    ''' Writes one location name, as an UPDATE of row ID or an INSERT of a new row, and redirects to
    ''' the locations list; a missing field saves an empty name.
    ''' </summary>
    Public Sub SubmitEditLocationBtn(TypeSave As String, ID As Integer)
        'prepare variables for query
        Dim LocationName As String

        If Not IsNothing(Request("locationname")) Then
            LocationName = Request("locationname")
        Else
            LocationName = ""
        End If

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' Same split as the status save: the act picks the statement, the id is concatenated, and
        ' the text is the single positional parameter.
        If TypeSave = "saveeditedlocation" Then
            myQuery1 = "UPDATE tbl_locations SET locationname=? WHERE id=" & ID
        ElseIf TypeSave = "savenewlocation" Then
            myQuery1 = "INSERT INTO tbl_locations (locationname) VALUES (?)"
        End If
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.Add(New OleDbParameter("@locationname", LocationName))
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' Sends the browser to the list with listlocations, ending this request.
        Response.Redirect(ScriptSelfName & "?act=listlocations")

    End Sub

    'Display form edit or add new location '**********************************************************************

    'Display form edit or add new dept '**********************************************************************
    Public Sub DisplayFormEditDept(TypeForm As String, ID As Integer)
        'prepare variables for form
        Dim DeptName As String
        ' Same pattern for tbl_depts: read deptname for ID, map newdept or editdept to its save
        ' act, and write a form whose deptname field posts to SubmitEditDeptBtn.
        DeptName = ""

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        'query to database
        myQuery1 = "SELECT deptname FROM tbl_depts WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' A missing row or NULL name leaves DeptName empty, which is how a new department form
        ' starts.
        If reader1.HasRows = True Then
            'get data from database about this funmber and put to the variables
            reader1.Read()
            If reader1.IsDBNull(0) = False Then
                DeptName = reader1.GetString(0)
            End If
        End If
        reader1.Close()

        'prepare link where we will process form
        If TypeForm = "newdept" Then
            ' savenewdept and saveediteddept are the acts Page_Load routes to SubmitEditDeptBtn.
            TypeForm = "savenewdept"
        ElseIf TypeForm = "editdept" Then
            TypeForm = "saveediteddept"
        End If


        'display form
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")


        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" " & _
            "bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" " & _
            "rightmargin=""0"" bottommargin=""0"" " & _
            "marginwidth=""0"" marginheight=""0"">")

        ' The form posts back here with multipart encoding; only the hidden act and id and the
        ' deptname field are read from it.
        Response.Write("<form name=""editlocationform"" action=""" & ScriptSelfName & """ " & _
            "enctype=""multipart/form-data"" method=""post"">")
        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' As in the other forms, the heading depends on ID alone.
        If ID = 0 Then
            Response.Write("Add new Department")
        ElseIf ID > 0 Then
            Response.Write("View/Update Department")
        End If
        Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=""100%"" background=""img/f_passive_blank.gif""><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=""0"" cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("		<table width=""100%"" border=0 cellspacing=0 cellpadding=3>")

        Response.Write("			<tr><td width=100%> Department Name</td></tr>")
        ' deptname must stay in step with the key SubmitEditDeptBtn reads.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(DeptName) & """ type=""text"" " & _
            "id=""deptname"" name=""deptname"" style=""width: 100%"" " & _
            "maxlength=250></td></tr>")

        Response.Write("		</table>")

        Response.Write("	</td></tr>")
        Response.Write("	</table>	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td rowspan=3><img src=""img/sbar_left.gif"" width=5 height=38 border=0></td>")
        Response.Write("	<td width=""100%"" background=""img/sbar_top.gif""><img src=""img/pix.gif"" width=10 height=4 border=0></td>")
        Response.Write("	<td rowspan=3><img src=""img/sbar_right.gif"" width=5 height=38 border=0></td>")
        Response.Write("	<td><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr valign=middle>")
        Response.Write("	<td width=""100%"" background=""img/sbar_bg.gif"" align=right><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/hrv.gif"" width=2 height=20 hspace=3 border=0><img src=""img/pix.gif"" width=2 height=20 hspace=3 border=0>")
        Response.Write("	<input type=""image"" id=""submitedituserbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        ' Goes back to the departments list without saving.
        Response.Write("<br><a href=""?act=listdepts"">Return to departments list</a><br><br>")

        Response.Write("</td></tr>")
        Response.Write("</table>")
        Response.Write("</form>")

        'close connection
        cn1.Close()
    End Sub

    ''' <summary>
    ''' Stores one department name as an UPDATE of row ID or an INSERT, then redirects to the
    ''' departments list; an absent field saves an empty name.
    ''' </summary>
    Public Sub SubmitEditDeptBtn(TypeSave As String, ID As Integer)
        'prepare variables for query
        Dim DeptName As String

        If Not IsNothing(Request("deptname")) Then
            DeptName = Request("deptname")
        Else
            DeptName = ""
        End If

        'prepare database connection
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' The act chooses the statement; the name binds to the one ? marker and ID enters as its
        ' digits.
        If TypeSave = "saveediteddept" Then
            myQuery1 = "UPDATE tbl_depts SET deptname=? WHERE id=" & ID
        ElseIf TypeSave = "savenewdept" Then
            myQuery1 = "INSERT INTO tbl_depts (deptname) VALUES (?)"
        End If
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.Add(New OleDbParameter("@deptname", DeptName))
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' Redirects with listdepts so the browser shows the list that now holds the saved name.
        Response.Redirect(ScriptSelfName & "?act=listdepts")

    End Sub

    'Display form edit or add new dept '**********************************************************************


    'Display list of User '**********************************************************************
    Public Sub DisplayListUsers()

        'displayform
        Response.Write("<html><head>")
        ' Writes the employee table: page head and styles, column headers, then one row per
        ' employee from a single query, then the pager strip and an add link. The connection is
        ' opened only after the header HTML is written and closed right after the rows, so it is
        ' held just while rows are read.
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")

        ' Inline styles take the place of the tree.css and explorer.css links that the form pages
        ' use.
        Response.Write("	<style>")
        Response.Write("	body, td, input, submit, select {")
        Response.Write("	scrollbar-arrow-color : white;")
        Response.Write("	scrollbar-base-color : #4182D7;")
        Response.Write("	scrollbar-face-color : #4182D7;")
        Response.Write("	scrollbar-highlight-color : #FFFFFF;")
        Response.Write("	scrollbar-shadow-color : white;")
        Response.Write("	}")
        Response.Write("	</style>")

        Response.Write("	<style>")
        Response.Write("	body, td {font: 8pt Tahoma}")
        Response.Write("	a.white {color: white}")
        Response.Write("	big {font: bold 11pt Tahoma;}")
        Response.Write("	td.form {")
        Response.Write("		background-image: url(img/bg_form.gif);")
        Response.Write("		background-attachment : fixed;")
        Response.Write("		background-position : center;")
        Response.Write("		background-repeat : no-repeat;")
        Response.Write("	}")
        Response.Write(".blue {")
        Response.Write("	background-color: white;")
        Response.Write("	font-size : 10pt;")
        Response.Write("	border : solid 1;")
        Response.Write("	border-color : #4183D6;")
        Response.Write("}	")
        Response.Write("</style>")
        Response.Write("<script language=""JavaScript"" src=""listMove.js""></script>")

        Response.Write("</head>")
        Response.Write("<body alink=""#000000"" vlink=""#000000"" link=""#000000"" bgcolor=""#DCEBF6"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("	<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Employees list&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=100% background=""img/f_passive_blank.gif"" ><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table><table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr><td bgcolor=white width=100% align=right class=medium>&nbsp;</td></tr>")
        Response.Write("	</table>")


        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        ' Header cells alternate with 2-pixel separator cells; each data row below writes the same
        ' ten-cell pattern so the columns line up.
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr valign=top>")
        Response.Write("		<td >&nbsp;#:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Name:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Dept:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Status:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        ' colspan=100 spans any number of columns, so this 1-pixel divider needs no change if
        ' columns are added.
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")
        'creating connection with database

        cn1 = New OleDbConnection(myConn1)
        ' Opened here, after the static header, and closed right after the last row.
        cn1.Open()
        'now we will read list of employees, from last to first
        myQuery1 = "SELECT id, lname, fname, mname, (SELECT deptname FROM " & _
            "tbl_depts WHERE tbl_depts.id=deptid) AS deptname, (SELECT statusname FROM " & _
            "tbl_status WHERE tbl_status.id=statusid) AS statusname FROM tbl_employers " & _
            "ORDER BY id DESC"

        ' Department and status names come from correlated subqueries on deptid and statusid; when
        ' no row has that id the subquery yields NULL, which is shown as 'Not Filled'. ORDER BY id
        ' DESC puts the highest ids first.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' With no employees the loop never runs and only the headers and footer are written. Each
        ' row needs non-NULL lname, fname and mname, read unchecked with GetString; they render as
        ' 'Ab C.E.' for lname Ab, fname Cd, mname Ef.
        While reader1.Read()
            'put data in cycles (about employee) in the table
            Response.Write("<tr bgcolor=#FFFFFF valign=top>" & _
                "<td >" & _
                "<nobr><a href=""?act=edituser&id=" & reader1.GetInt32(0) & """" & _
                "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle>" & _
                "<a>" & reader1.GetInt32(0) & "</td>" & _
                "<td width=2> </td><td>" & Server.HtmlEncode(reader1.GetString(1) & _
                " " & Left(reader1.GetString(2), 1) & "." & _
                Left(reader1.GetString(3), 1) & ".") & _
                "</td><td width=2> </td><td>")
            ' Column 4 is the subquery's department name; NULL, whether deptid is NULL or matches
            ' no department, prints 'Not Filled'.
            If reader1.IsDBNull(4) = False Then
                Response.Write(Server.HtmlEncode(reader1.GetString(4)))
            Else
                Response.Write("Not Filled")
            End If
            Response.Write("</td><td width=2> </td><td>")
            ' Same fallback for the status name in column 5.
            If reader1.IsDBNull(5) = False Then
                Response.Write(Server.HtmlEncode(reader1.GetString(5)))
            Else
                Response.Write("Not Filled")
            End If

            Response.Write("</td>")
            ' The Action column is written blank for every row; editing goes through the link on
            ' the id.
            Response.Write("<td width=2> </td><td nowrap width=5%>&nbsp; </td><td width=2> </td></tr>")
        End While
        ' Reader and connection are both closed before the rest of the page is written.
        reader1.Close()
        cn1.Close()


        Response.Write("				</table>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")


        Response.Write("	</td></tr>")
        Response.Write("	</table>")
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")

        Response.Write("    <table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("    <tr>")
        ' The pager icons link back to listusers; the list itself is written in full, since the
        ' query has no row limit.
        Response.Write("      <td bgcolor=white nowrap><img src=""img/ico_rr_on.gif"" width=16 height=16 border=0><img src=""img/ico_r_on.gif"" width=16 height=16 border=0><img src=""img/ico_blue_line.gif"" width=16 height=16 border=0><a href=""?act=listusers""><img src=""img/ico_f_on.gif"" width=16 height=16 border=0></a><a href=""?act=listusers""><img src=""img/ico_ff_on.gif"" width=16 height=16 border=0></a></td><td bgcolor=white nowrap></td>")
        Response.Write("	      <td bgcolor=white width=100%></td>")
        Response.Write("	    </tr>")
        Response.Write("	    </table>")

        Response.Write("	</td>")
        Response.Write("	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" >")
        Response.Write("<td>")
        Response.Write("</td>")
        Response.Write("<td align=""right"">")
        Response.Write("</td>")
        Response.Write("</table>")
        ' Opens the employee form with act=newuser and no id, which Page_Load turns into id 0.
        Response.Write("<br><a href=""?act=newuser"">Add new employeer</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")

    End Sub
    'Display list of Users '**********************************************************************

    'Display list of Department '**********************************************************************
    Public Sub DisplayListDepts()

        'displayform
        Response.Write("<html><head>")
        ' Writes the departments table with the same head, styles and frame as the employee list;
        ' each row shows the id with an edit link to act=editdept and the encoded name.
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")

        Response.Write("	<style>")
        Response.Write("	body, td, input, submit, select {")
        Response.Write("	scrollbar-arrow-color : white;")
        Response.Write("	scrollbar-base-color : #4182D7;")
        Response.Write("	scrollbar-face-color : #4182D7;")
        Response.Write("	scrollbar-highlight-color : #FFFFFF;")
        Response.Write("	scrollbar-shadow-color : white;")
        Response.Write("	}")
        Response.Write("	</style>")

        Response.Write("	<style>")
        Response.Write("	body, td {font: 8pt Tahoma}")
        Response.Write("	a.white {color: white}")
        Response.Write("	big {font: bold 11pt Tahoma;}")
        Response.Write("	td.form {")
        Response.Write("		background-image: url(img/bg_form.gif);")
        Response.Write("		background-attachment : fixed;")
        Response.Write("		background-position : center;")
        Response.Write("		background-repeat : no-repeat;")
        Response.Write("	}")
        Response.Write(".blue {")
        Response.Write("	background-color: white;")
        Response.Write("	font-size : 10pt;")
        Response.Write("	border : solid 1;")
        Response.Write("	border-color : #4183D6;")
        Response.Write("}	")
        Response.Write("</style>")
        Response.Write("<script language=""JavaScript"" src=""listMove.js""></script>")

        Response.Write("</head>")
        Response.Write("<body alink=""#000000"" vlink=""#000000"" link=""#000000"" bgcolor=""#DCEBF6"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("	<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Departments list&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=100% background=""img/f_passive_blank.gif"" ><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table><table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr><td bgcolor=white width=100% align=right class=medium>&nbsp;</td></tr>")
        Response.Write("	</table>")


        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr valign=top>")
        Response.Write("		<td >&nbsp;#:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Department:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")
        'creating connection with database

        cn1 = New OleDbConnection(myConn1)
        ' Opened only for the single department query and closed right after the rows.
        cn1.Open()
        'now we will read list of departments, by name
        myQuery1 = "SELECT id, deptname FROM tbl_depts ORDER BY deptname ASC"

        ' Names are sorted ascending; rows are not filtered for NULL, so GetInt32 and GetString
        ' below expect both id and name to be present.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' With no departments the loop body never runs and only the frame is written.
        While reader1.Read()
            'put data in cycles (about department) in the table
            Response.Write("<tr bgcolor=#FFFFFF valign=top>" & _
                "<td >" & _
                "<nobr><a href=""?act=editdept&id=" & reader1.GetInt32(0) & """" & _
                "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle>" & _
                "<a>" & reader1.GetInt32(0) & "</td>" & _
                "<td width=2> </td><td>" & Server.HtmlEncode(reader1.GetString(1)) & "</td>")
            Response.Write("<td width=2> </td><td nowrap width=5%>&nbsp; </td><td width=2> </td></tr>")
        End While
        reader1.Close()
        cn1.Close()


        Response.Write("				</table>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")


        Response.Write("	</td></tr>")
        Response.Write("	</table>")
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")

        Response.Write("    <table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("    <tr>")
        Response.Write("      <td bgcolor=white nowrap><img src=""img/ico_rr_on.gif"" width=16 height=16 border=0><img src=""img/ico_r_on.gif"" width=16 height=16 border=0><img src=""img/ico_blue_line.gif"" width=16 height=16 border=0><a href=""?act=listusers""><img src=""img/ico_f_on.gif"" width=16 height=16 border=0></a><a href=""?act=listusers""><img src=""img/ico_ff_on.gif"" width=16 height=16 border=0></a></td><td bgcolor=white nowrap></td>")
        Response.Write("	      <td bgcolor=white width=100%></td>")
        Response.Write("	    </tr>")
        Response.Write("	    </table>")

        Response.Write("	</td>")
        Response.Write("	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" >")
        Response.Write("<td>")
        Response.Write("</td>")
        Response.Write("<td align=""right"">")
        Response.Write("</td>")
        Response.Write("</table>")
        ' Opens an empty department form with act=newdept, which reaches DisplayFormEditDept with
        ' id 0.
        Response.Write("<br><a href=""?act=newdept"">Add new department</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")


    End Sub
    'Display list of Department '**********************************************************************

    'Display list of status '**********************************************************************
    Public Sub DisplayListStatus()

        'displayform
        Response.Write("<html><head>")
        ' Writes the status table in the same layout as the other lists, one row per status with
        ' an edit link to act=editstatus.
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")

        Response.Write("	<style>")
        Response.Write("	body, td, input, submit, select {")
        Response.Write("	scrollbar-arrow-color : white;")
        Response.Write("	scrollbar-base-color : #4182D7;")
        Response.Write("	scrollbar-face-color : #4182D7;")
        Response.Write("	scrollbar-highlight-color : #FFFFFF;")
        Response.Write("	scrollbar-shadow-color : white;")
        Response.Write("	}")
        Response.Write("	</style>")

        Response.Write("	<style>")
        Response.Write("	body, td {font: 8pt Tahoma}")
        Response.Write("	a.white {color: white}")
        Response.Write("	big {font: bold 11pt Tahoma;}")
        Response.Write("	td.form {")
        Response.Write("		background-image: url(img/bg_form.gif);")
        Response.Write("		background-attachment : fixed;")
        Response.Write("		background-position : center;")
        Response.Write("		background-repeat : no-repeat;")
        Response.Write("	}")
        Response.Write(".blue {")
        Response.Write("	background-color: white;")
        Response.Write("	font-size : 10pt;")
        Response.Write("	border : solid 1;")
        Response.Write("	border-color : #4183D6;")
        Response.Write("}	")
        Response.Write("</style>")
        Response.Write("<script language=""JavaScript"" src=""listMove.js""></script>")

        Response.Write("</head>")
        Response.Write("<body alink=""#000000"" vlink=""#000000"" link=""#000000"" bgcolor=""#DCEBF6"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("	<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Employees status list&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=100% background=""img/f_passive_blank.gif"" ><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table><table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr><td bgcolor=white width=100% align=right class=medium>&nbsp;</td></tr>")
        Response.Write("	</table>")


        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr valign=top>")
        Response.Write("		<td >&nbsp;#:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Status name:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")
        'creating connection with database

        cn1 = New OleDbConnection(myConn1)
        ' As in the other lists, the connection lives only around the one query.
        cn1.Open()
        'now we will read list of statuses, by name
        myQuery1 = "SELECT id, statusname FROM tbl_status ORDER BY statusname ASC"

        ' Sorted by statusname, the same order the employee form uses for its status dropdown.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' Each row needs a non-NULL id and name, which GetInt32 and GetString read unchecked; the
        ' name is HTML-encoded before it is written.
        While reader1.Read()
            'put data in cycles (about status) in the table
            Response.Write("<tr bgcolor=#FFFFFF valign=top>" & _
                "<td >" & _
                "<nobr><a href=""?act=editstatus&id=" & reader1.GetInt32(0) & """" & _
                "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle>" & _
                "<a>" & reader1.GetInt32(0) & "</td>" & _
                "<td width=2> </td><td>" & Server.HtmlEncode(reader1.GetString(1)) & "</td>")
            Response.Write("<td width=2> </td><td nowrap width=5%>&nbsp; </td><td width=2> </td></tr>")
        End While
        reader1.Close()
        cn1.Close()


        Response.Write("				</table>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")


        Response.Write("	</td></tr>")
        Response.Write("	</table>")
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")

        Response.Write("    <table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("    <tr>")
        Response.Write("      <td bgcolor=white nowrap><img src=""img/ico_rr_on.gif"" width=16 height=16 border=0><img src=""img/ico_r_on.gif"" width=16 height=16 border=0><img src=""img/ico_blue_line.gif"" width=16 height=16 border=0><a href=""?act=listusers""><img src=""img/ico_f_on.gif"" width=16 height=16 border=0></a><a href=""?act=listusers""><img src=""img/ico_ff_on.gif"" width=16 height=16 border=0></a></td><td bgcolor=white nowrap></td>")
        Response.Write("	      <td bgcolor=white width=100%></td>")
        Response.Write("	    </tr>")
        Response.Write("	    </table>")

        Response.Write("	</td>")
        Response.Write("	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" >")
        Response.Write("<td>")
        Response.Write("</td>")
        Response.Write("<td align=""right"">")
        Response.Write("</td>")
        Response.Write("</table>")
        ' Starts a new status through act=newstatus, which shows the empty status form.
        Response.Write("<br><a href=""?act=newstatus"">Add new status</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")


    End Sub
    'Display list of status '**********************************************************************


    'Display list of location '**********************************************************************
    Public Sub DisplayListLocations()

        'displayform
        Response.Write("<html><head>")
        ' Writes the locations table in the shared list layout, one row per location linking to
        ' act=editlocation with its id.
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")

        Response.Write("	<style>")
        Response.Write("	body, td, input, submit, select {")
        Response.Write("	scrollbar-arrow-color : white;")
        Response.Write("	scrollbar-base-color : #4182D7;")
        Response.Write("	scrollbar-face-color : #4182D7;")
        Response.Write("	scrollbar-highlight-color : #FFFFFF;")
        Response.Write("	scrollbar-shadow-color : white;")
        Response.Write("	}")
        Response.Write("	</style>")

        Response.Write("	<style>")
        Response.Write("	body, td {font: 8pt Tahoma}")
        Response.Write("	a.white {color: white}")
        Response.Write("	big {font: bold 11pt Tahoma;}")
        Response.Write("	td.form {")
        Response.Write("		background-image: url(img/bg_form.gif);")
        Response.Write("		background-attachment : fixed;")
        Response.Write("		background-position : center;")
        Response.Write("		background-repeat : no-repeat;")
        Response.Write("	}")
        Response.Write(".blue {")
        Response.Write("	background-color: white;")
        Response.Write("	font-size : 10pt;")
        Response.Write("	border : solid 1;")
        Response.Write("	border-color : #4183D6;")
        Response.Write("}	")
        Response.Write("</style>")
        Response.Write("<script language=""JavaScript"" src=""listMove.js""></script>")

        Response.Write("</head>")
        Response.Write("<body alink=""#000000"" vlink=""#000000"" link=""#000000"" bgcolor=""#DCEBF6"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("	<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Locations list&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=100% background=""img/f_passive_blank.gif"" ><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table><table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr><td bgcolor=white width=100% align=right class=medium>&nbsp;</td></tr>")
        Response.Write("	</table>")


        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=2>")
        Response.Write("	<tr valign=top>")
        Response.Write("		<td >&nbsp;#:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Location Name:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")
        'creating connection with database

        cn1 = New OleDbConnection(myConn1)
        ' Opened after the static header is written and closed once the rows are out.
        cn1.Open()
        'now we will read list of locations, by name
        myQuery1 = "SELECT id, locationname FROM tbl_locations ORDER BY locationname ASC"

        ' Sorted by locationname, matching the order of the location dropdown on the employee
        ' form.
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        ' An empty table writes no rows; otherwise id and name must be non-NULL for the unchecked
        ' getters.
        While reader1.Read()
            'put data in cycles (about location) in the table
            Response.Write("<tr bgcolor=#FFFFFF valign=top>" & _
                "<td >" & _
                "<nobr><a href=""?act=editlocation&id=" & reader1.GetInt32(0) & """" & _
                "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle>" & _
                "<a>" & reader1.GetInt32(0) & "</td>" & _
                "<td width=2> </td><td>" & Server.HtmlEncode(reader1.GetString(1)) & "</td>")
            Response.Write("<td width=2> </td><td nowrap width=5%>&nbsp; </td><td width=2> </td></tr>")
        End While
        reader1.Close()
        cn1.Close()


        Response.Write("				</table>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")


        Response.Write("	</td></tr>")
        Response.Write("	</table>")
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("	<tr><td bgcolor=#cccccc><img src=""img/pix.gif"" width=1 height=1 border=0></td></tr>")
        Response.Write("	</table>")

        Response.Write("    <table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("    <tr>")
        Response.Write("      <td bgcolor=white nowrap><img src=""img/ico_rr_on.gif"" width=16 height=16 border=0><img src=""img/ico_r_on.gif"" width=16 height=16 border=0><img src=""img/ico_blue_line.gif"" width=16 height=16 border=0><a href=""?act=listusers""><img src=""img/ico_f_on.gif"" width=16 height=16 border=0></a><a href=""?act=listusers""><img src=""img/ico_ff_on.gif"" width=16 height=16 border=0></a></td><td bgcolor=white nowrap></td>")
        Response.Write("	      <td bgcolor=white width=100%></td>")
        Response.Write("	    </tr>")
        Response.Write("	    </table>")

        Response.Write("	</td>")
        Response.Write("	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" >")
        Response.Write("<td>")
        Response.Write("</td>")
        Response.Write("<td align=""right"">")
        Response.Write("</td>")
        Response.Write("</table>")
        ' Links to act=newlocation, which opens the empty location form with id 0.
        Response.Write("<br><a href=""?act=newlocation"">Add new location</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
    End Sub
    'Display list of location '**********************************************************************

End Class
