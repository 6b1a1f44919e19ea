' Runs an admin page for mailing groups, and for composing and sending HTML messages to them.
' Page_Load routes each request by its "act" parameter to one of six handlers. Display handlers
' write whole pages with Response.Write. Submit handlers change the database and then redirect
' back to a list view. A group member row in tbl_mg_empl points either at an employee or, when
' issubmailgroup is set, at another group. Forms encode that choice as an option value such as "7
' (mailgroup)", which the submit handlers strip and turn back into the flag. Sending stores the
' message, its recipients and an optional file, then expands the recipients over three connections
' and calls SendSpam once per address.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Configuration
Imports System.Text
Imports System.Web
Imports System.Web.Mail
Imports System.Text.RegularExpressions

Public Class IXDEZOMailGroupsAdmClass
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The three connections share one connection string. The send handler needs all three so it
    ''' can run queries while the outer readers on cn1 and cn2 are still open inside its nested
    ''' loops.
    ''' </summary>
    Private cn1 As OleDbConnection
    Private cn2 As OleDbConnection
    Private cn3 As OleDbConnection

    ''' <summary>
    ''' Each command is rebuilt for every query rather than reused, so no parameter list carries
    ''' over from one statement to the next.
    ''' </summary>
    Private cmd1 As OleDbCommand
    Private cmd2 As OleDbCommand
    Private cmd3 As OleDbCommand

    ''' <summary>
    ''' Each holds the SQL text of the latest query run on the connection with the same number; the
    ''' text is overwritten before every command is built.
    ''' </summary>
    Private myQuery1 As String
    Private myQuery2 As String
    Private myQuery3 As String

    ''' <summary>
    ''' Readers are shared across methods and closed after each query. A connection serves one open
    ''' reader at a time, so the next query on that connection depends on the close.
    ''' </summary>
    Private reader1 As OleDbDataReader
    Private reader2 As OleDbDataReader
    Private reader3 As OleDbDataReader

    ''' <summary>
    ''' All three are filled from the same app setting in Page_Load before any handler runs, so
    ''' handlers may use them but must not be called before Page_Load.
    ''' </summary>
    Private myConn1 As String
    Private myConn2 As String
    Private myConn3 As String

    ''' <summary>
    ''' Every form posts to this page, and every redirect points back to it, so each step of the
    ''' workflow comes back through Page_Load's dispatch.
    ''' </summary>
    Private ScriptSelfName As String = "adm_ixdezo_mailgroups.aspx"

    ''' <summary>
    ''' Reads act and id from Request.Item, which searches the query string and the posted form.
    ''' This lets hidden form fields and link parameters drive the same dispatch. Exactly one
    ''' handler runs, or none when act is unknown.
    ''' </summary>
    Public Sub Page_Load(Sender As Object, E As EventArgs)
        ' The connection string comes from the application's appSettings. It is copied to the
        ' other two connection fields so the send handler can open separate connections.
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")
        myConn2 = myConn1
        myConn3 = myConn1

        Dim ACT As String

        ' With no act parameter, ACT becomes an empty string, no branch below matches, and the
        ' page returns an empty response.
        If Not (IsNothing(Request.Item("act"))) Then
            ACT = Request.Item("act")
        Else
            ACT = ""
        End If

        Dim ID As Integer
        ' Integer.Parse throws on a non-numeric id, so a bad link fails the request. A negative id
        ' is clamped to 0; for example id=-5 becomes 0 and the edit form shows as "Add new mail
        ' group". Zero is the value the forms treat as "create new".
        If Not (IsNothing(Request.Item("id"))) Then
            ID = Integer.Parse(Request.Item("id"))
            If ID < 0 Then
                ID = 0
            End If
        Else
            ID = 0
        End If

        ' newmailgroup and editmailgroup open the same form; the incoming act only decides which
        ' save action the form posts back.
        If (ACT = "newmailgroup" Or ACT = "editmailgroup") Then
            DisplayFormEditMailGroup(ACT, ID)
        ElseIf (ACT = "formcreatespam") Then
            DisplayFormSendMailToGroup(ID)
        ElseIf (ACT = "listmailgroups") Then
            DisplayListMailGroups()
        ElseIf (ACT = "listspam") Then
            DisplayListSendMailToGroup()
        ElseIf (ACT = "savenewmailgroup" Or ACT = "saveeditedmailgroup") Then
            SubmitEditMailGroupBtn(ACT, ID)
        ElseIf (ACT = "sendnewspam") Then
            SubmitSendNewSpamBtn()
        End If
    End Sub

    ''' <summary>
    ''' Builds the create/edit form for one group. It loads the stored name and description,
    ''' translates the incoming act into the matching save action, and fills two list boxes. One
    ''' list holds the group's current members; the other holds every candidate group and address.
    ''' Everything runs on cn1, which stays open until the page is written.
    ''' </summary>
    Public Sub DisplayFormEditMailGroup(TypeForm As String, ID As Integer)
        Dim myMailGroupname, myMailGroupDescription As String
        myMailGroupname = ""
        myMailGroupDescription = ""

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' When no row has this id (the usual case for id 0), both values stay empty strings and
        ' the inputs render blank.
        myQuery1 = "SELECT MailGroupName, MailGroupDescription FROM tbl_mailgroups WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            reader1.Read()
            ' Each column is checked for NULL separately, so a group with a name but no
            ' description still shows its name.
            If Not reader1.IsDBNull(0) Then
                myMailGroupname = reader1.GetString(0)
            End If
            If Not reader1.IsDBNull(1) Then
                myMailGroupDescription = reader1.GetString(1)
            End If
        End If
        reader1.Close()

        ' The hidden act field sends back the save action. For example, editmailgroup becomes
        ' saveeditedmailgroup, which makes SubmitEditMailGroupBtn run an UPDATE instead of an
        ' INSERT.
        If (TypeForm = "newmailgroup") Then
            TypeForm = "savenewmailgroup"
        ElseIf (TypeForm = "editmailgroup") Then
            TypeForm = "saveeditedmailgroup"
        End If

        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("<script language=""JavaScript"" src=""lists.js""></script>")
        Response.Write("</head>")
        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" rightmargin=""0"" bottommargin=""0"" marginwidth=""0"" marginheight=""0"">")
        ' multipart/form-data is used here too. Request.Item still finds the posted act and id
        ' because ASP.NET parses multipart fields into Request.Form.
        Response.Write("<form name=""editmailgroupform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")
        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        ' The hidden id carries the group id through the post. For a new group it is 0, and the
        ' save handler replaces it with the newly inserted id.
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' Page_Load never passes a negative id, so one of these two headings is always written.
        If (ID = 0) Then
            Response.Write("Add new mail group")
        ElseIf (ID > 0) Then
            Response.Write("View/Update mail group")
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
        Response.Write("			<tr><td width=100%> Mail group Title</td></tr>")
        ' The values are HTML-encoded because they go inside a double-quoted attribute; a quote in
        ' a stored name would otherwise end the attribute early.
        Response.Write("			<tr><td width=100%><input value=""" & HttpUtility.HtmlEncode(myMailGroupname) & """ type=""text"" id=""mailgroupname"" name=""mailgroupname"" style=""width: 100%"" maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%> Description</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & HttpUtility.HtmlEncode(myMailGroupDescription) & """ type=""text"" id=""mailgroupdescription"" name=""mailgroupdescription"" style=""width: 100%"" maxlength=250></td></tr>")

        Response.Write("		<tr><td width=100%><table width=""100%"" border=0 cellspacing=0 cellpadding=3>")
        ' mg_emails is the multi-select list of current members. Only selected options are posted,
        ' and the save button calls the script's Select on this list before submitting. The save
        ' handler rebuilds membership from whatever mg_emails values arrive, so an option that is
        ' not posted drops out of the group.
        Response.Write("			<tr><td width=100% valign=top> Selected addresses <br><select name=""mg_emails"" id=""mg_emails"" style=""width: 170px"" size=""4"" multiple=""multiple"">")
        ' Sub-group members are rows flagged issubmailgroup=TRUE whose empl_id holds a group id,
        ' so the lookup goes into tbl_mailgroups rather than tbl_employers.
        myQuery1 = "SELECT id, mailgroupname FROM tbl_mailgroups WHERE id IN (SELECT empl_id FROM tbl_mg_empl WHERE issubmailgroup=TRUE AND mailgroup_id=" & ID & ") ORDER BY mailgroupname ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    ' The " (mailgroup)" suffix marks the option as a group. For example, group 7
                    ' posts back "7 (mailgroup)", and the save handler strips the suffix and sets
                    ' the flag.
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & " (mailgroup)" & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()
        ' Employee members are the rows flagged FALSE. Their option values are bare ids such as
        ' "42", which the save handler stores with the flag False.
        myQuery1 = "SELECT id, email FROM tbl_employers WHERE id IN (SELECT empl_id FROM tbl_mg_empl WHERE issubmailgroup=FALSE AND mailgroup_id=" & ID & ") ORDER BY email ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    ' Both queries write into the same select, so sub-groups always appear first,
                    ' sorted by name, followed by employee addresses sorted by email.
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td>")
        Response.Write("			<td valign=top><INPUT name=""add_button"" onclick='add(document.editmailgroupform.mg_emails,document.editmailgroupform.all_emails);' type=button value=""Add &lt;&lt;""><BR>")
        Response.Write("			<INPUT name=""del_button"" onclick='del(document.editmailgroupform.mg_emails);' type=button value=""&gt;&gt; Remove""></td>")
        ' all_emails is a single-select candidate list. The Add and Remove buttons move entries
        ' between it and mg_emails in the browser before anything is posted.
        Response.Write("			<td width=100% valign=top> All addresses and groups <select id=""all_emails"" name=""all_emails"" style=""width: 170px"" size=""4"">")
        ' The group being edited is left out with id<>ID, so it cannot be picked as its own member
        ' from this list. For id 0 the condition removes nothing and every group is offered.
        myQuery1 = "SELECT id, mailgroupname FROM tbl_mailgroups WHERE id<>" & ID & " ORDER BY mailgroupname asc"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & " (mailgroup)" & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()
        ' LEN(email)>4 keeps empty and very short email values out of the candidates; for example
        ' "a@b" (3 characters) is not offered.
        myQuery1 = "SELECT id, email FROM tbl_employers WHERE LEN(email)>4 ORDER BY email asc"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    ' Candidate values use the same encoding as the member list, so an option
                    ' moved from one list to the other posts back in the format the save handler
                    ' parses.
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td></tr></table>")
        Response.Write("			</td></tr>")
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
        ' This image input is the form's submit control. Its onclick runs before the post so the
        ' member list's options are submitted.
        Response.Write("	<input type=""image"" id=""submitedituserbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0 onClick=""javascript:Select(document.editmailgroupform.mg_emails);"">")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        ' The return link is relative to this page, so it goes back through Page_Load to the
        ' groups list.
        Response.Write("<br><a href=""?act=listmailgroups"">Return to mail groups list</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
        Response.Write("</form>")

        ' cn1 was opened at the top and reused by all five queries above. Closing it here ends the
        ' only connection this method opens.
        cn1.Close()
    End Sub

    ''' <summary>
    ''' Writes the list of all mail groups, sorted by name. Each row links to the edit form through
    ''' ?act=editmailgroup with that group's id, and a link at the bottom opens the empty form for a
    ''' new group. The method only reads; it opens and closes its own connection around the single
    ''' query.
    ''' </summary>
    Public Sub DisplayListMailGroups()
        Response.Write("<html><head>")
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
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Mail Groups list&nbsp;</td>")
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
        Response.Write("		<td >&nbsp;Mail Group Title:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")

        ' The connection is opened only after the page header has been written, and is closed as
        ' soon as the rows are output.
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        myQuery1 = "SELECT id, mailgroupname FROM tbl_mailgroups ORDER BY mailgroupname ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        While reader1.Read()
            ' The group id appears twice: as the id parameter of the edit link, which Page_Load
            ' parses with Integer.Parse, and as the visible number in the first cell. The name is
            ' HTML-encoded before output.
            Response.Write("<tr bgcolor=#FFFFFF valign=top><td ><nobr><a href=" & ControlChars.Quote & "?act=editmailgroup&id=" & reader1.GetInt32(0) & ControlChars.Quote & "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle><a>" & reader1.GetInt32(0) & "</td><td width=2> </td><td>" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</td>")
            ' The Action column is written as an empty cell on every row.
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

        ' This link carries no id, so Page_Load sets id to 0 and the form opens in "add" mode.
        Response.Write("<br><a href=""?act=newmailgroup"">Add new mail group</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Saves one group's name and description, then replaces its whole member list with the posted
    ''' mg_emails values. The steps are: write the group row, find its id for a new group, delete
    ''' the old member rows, insert one row per posted value. The member step needs the final id, so
    ''' it must run after the insert and the MAX(id) lookup.
    ''' </summary>
    Public Sub SubmitEditMailGroupBtn(TypeSave As String, ID As Integer)
        Dim mg_empl_ids As Integer
        Dim myMailGroupDescription, myMailGroupname As String

        ' A missing field is saved as an empty string, not NULL, so the edit form later shows a
        ' blank input rather than skipping the value.
        If Not (IsNothing(Request.Item("mailgroupname"))) Then
            myMailGroupname = Request.Item("mailgroupname")
        Else
            myMailGroupname = ""
        End If

        If Not (IsNothing(Request.Item("mailgroupdescription"))) Then
            myMailGroupDescription = Request.Item("mailgroupdescription")
        Else
            myMailGroupDescription = ""
        End If

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' OleDb binds ? placeholders by position, not by name. The two AddWithValue calls must
        ' therefore stay in the same order as the placeholders: name first, then description. The
        ' names given to them are ignored.
        If (TypeSave = "saveeditedmailgroup") Then
            myQuery1 = "UPDATE tbl_mailgroups SET mailgroupname=?, mailgroupdescription=? WHERE id=" & ID
        ElseIf (TypeSave = "savenewmailgroup") Then
            myQuery1 = "INSERT INTO tbl_mailgroups (mailgroupname, mailgroupdescription) VALUES (?, ?)"
        End If
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@mailgroupname", myMailGroupname)
        cmd1.Parameters.AddWithValue("@mailgroupdescription", myMailGroupDescription)
        cmd1.ExecuteNonQuery()

        ' After an insert, the highest id in the table is taken as the new group's id. For an
        ' edit, the id posted from the form is kept.
        If (TypeSave = "savenewmailgroup") Then
            myQuery1 = "SELECT MAX(id) FROM tbl_mailgroups"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            reader1 = cmd1.ExecuteReader()
            If (reader1.HasRows) Then
                reader1.Read()
                If Not reader1.IsDBNull(0) Then
                    ID = reader1.GetInt32(0)
                End If
            End If
            reader1.Close()
        End If

        ' All existing member rows are deleted first, so the group ends up with exactly the posted
        ' members. If nothing is posted, the group is left with no members.
        myQuery1 = "DELETE FROM tbl_mg_empl WHERE MailGroup_ID=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.ExecuteNonQuery()


        mg_empl_ids = 0
        Dim bIsMailGroup As Boolean
        bIsMailGroup = False
        Dim i As Integer
        ' GetValues returns Nothing when the field was not posted at all, for example when every
        ' member was removed. The check skips the loop in that case.
        If Request.Form.GetValues("mg_emails") IsNot Nothing AndAlso Request.Form.GetValues("mg_emails").Length > 0 Then
            For i = 0 To Request.Form.GetValues("mg_emails").Length - 1
                ' For example, "7 (mailgroup)" contains the suffix, so Replace yields "7", which
                ' parses to 7 with the flag True. "42" has no suffix, so Replace changes nothing
                ' and it parses to 42 with the flag False. Any other text makes Integer.Parse
                ' throw part-way through, after the delete has already run.
                If (InStr(Request.Form.GetValues("mg_emails").GetValue(i), " (mailgroup)") > 0) Then
                    mg_empl_ids = Integer.Parse(Replace(Request.Form.GetValues("mg_emails").GetValue(i), " (mailgroup)", ""))
                    bIsMailGroup = True
                Else
                    mg_empl_ids = Integer.Parse(Replace(Request.Form.GetValues("mg_emails").GetValue(i), " (mailgroup)", ""))
                    bIsMailGroup = False
                End If

                ' The Boolean is concatenated into the SQL and renders as True or False. The same
                ' value posted twice produces two identical member rows.
                myQuery1 = "INSERT INTO tbl_mg_empl (MailGroup_ID, Empl_ID, IsSubMailGroup) VALUES (" & ID & ", " & mg_empl_ids & ", " & bIsMailGroup & ")"
                cmd1 = New OleDbCommand(myQuery1, cn1)
                cmd1.ExecuteNonQuery()
            Next
        End If

        cn1.Close()
        ' Response.Redirect ends this request and sends the browser to the group list, so nothing
        ' after it in the method runs.
        Response.Redirect(ScriptSelfName & "?act=listmailgroups")
    End Sub

    ''' <summary>
    ''' Builds the message compose form. For an id above 0 it loads that stored message's subject,
    ''' body, recipients and attachment list for viewing. The form always posts to sendnewspam,
    ''' whatever the id. Saving therefore creates and sends a new message row rather than updating
    ''' the one shown. All queries share cn1, which is closed at the end.
    ''' </summary>
    Public Sub DisplayFormSendMailToGroup(ID As Integer)
        Dim myBody, mySubject As String
        mySubject = ""
        myBody = ""

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' With id 0 no row is expected to match, so the subject and body stay empty and the editor
        ' starts blank.
        myQuery1 = "SELECT spamsubject, spambody FROM tbl_sendedspam WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            reader1.Read()
            If Not reader1.IsDBNull(0) Then
                mySubject = reader1.GetString(0)
            End If
            If Not reader1.IsDBNull(1) Then
                myBody = reader1.GetString(1)
            End If
        End If
        reader1.Close()

        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("<script language=""JavaScript"" src=""lists.js""></script>")
        Response.Write("</head>")

        ' onload calls PageTextInit, which puts the stored body into the editor once the page has
        ' loaded.
        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" rightmargin=""0"" bottommargin=""0"" marginwidth=""0"" marginheight=""0"" onload=""PageTextInit();"">")
        Response.Write("<form name=""createspamform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")
        ' The action is fixed for both new and existing ids. The hidden id below is posted but the
        ' send handler does not read it.
        Response.Write("    <input type=hidden name=""act"" value=""sendnewspam"">")
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")
        ' The hidden spambody field starts empty. The submit button's onclick copies the editor's
        ' HTML into it just before posting, and that is the only way the body reaches the server.
        Response.Write("    <input type=hidden name=""spambody"" value="""">")
        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        If (ID = 0) Then
            Response.Write("Create new spam")
        ElseIf (ID > 0) Then
            Response.Write("View/Update sended spam")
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
        Response.Write("			<tr><td width=100%> Subject</td></tr>")
        ' The subject goes into a double-quoted attribute, so it is HTML-encoded like the group
        ' form's inputs.
        Response.Write("			<tr><td width=100%><input value=""" & HttpUtility.HtmlEncode(mySubject) & """ type=""text"" id=""spamsubject"" name=""spamsubject"" style=""width: 100%"" maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%> Body</td></tr>")
        Response.Write("			<tr><td width=100%>")

        Response.Write("			<script language=""JavaScript"">")
        Response.Write("			function ge(tagName, start)")
        Response.Write("			{")
        Response.Write("				while (start && start.tagName != tagName) {")
        Response.Write("					start = start.parentElement;")
        Response.Write("				}")
        Response.Write("				return start;")
        Response.Write("			}")
        ' check_link wraps the current editor selection in an anchor. When the selection is
        ' already inside a link, that link's address is offered as the default.
        Response.Write("			function check_link(Comp){")
        Response.Write("			        var anchor = ge(""A"", Comp.DOM.selection.createRange().parentElement());")
        Response.Write("			        var link = prompt(""enter link location (eg. http://www.yahoo.com):"", anchor ? anchor.href : ""http://"");")
        Response.Write("			        if (link && link != ""http://"") {")
        Response.Write("			                var range = Comp.DOM.selection.createRange();")
        Response.Write("			                range.pasteHTML('<A HREF=""' + link + '"">'+range.text+'</A>');")
        Response.Write("			                range.select();")
        Response.Write("			        }")
        Response.Write("			}")
        Response.Write("			</script>")

        Response.Write("			<script language=""JavaScript"" src=""dhtmled.js""></script>")
        Response.Write("			<script LANGUAGE=""javascript"" FOR=""PageText"" EVENT=ShowContextMenu>")
        Response.Write("				return ShowContextMenu(document.PageTextComp1);")
        Response.Write("			</script>")
        Response.Write("			<script LANGUAGE=""javascript"" FOR=""PageText"" EVENT=ContextMenuAction(itemIndex)>")
        Response.Write("				return ContextMenuAction(itemIndex);")
        Response.Write("			</script>")
        Response.Write("			<script LANGUAGE=""javascript"" FOR=PageText EVENT=OnPaste>")
        Response.Write("				alert(""111"")")
        Response.Write("			</script>")
        Response.Write("			<script language=""JavaScript"">")
        Response.Write("			function PageTextInit(){")
        Response.Write("				document.PageTextComp1.focus();")
        ' The stored body is placed raw inside a single-quoted script string and copied into the
        ' editor after a 300 ms delay. The send handler replaces every apostrophe with &#039;
        ' before storing, so a stored body does not contain the quote character that would end
        ' this string.
        Response.Write("				setTimeout('document.PageTextComp1.DOM.body.innerHTML = \'" & myBody & "\'', 300);")
        Response.Write("			};")
        Response.Write("			</script>")
        ' This zero-size object sits next to the editor object below. The editor object,
        ' PageTextComp1, is what every toolbar link and PageTextInit act on.
        Response.Write("				<object ID=""ObjTableInfo1"" CLASSID=""clsid:47B0DFC7-B7A3-11D1-ADC5-006008A5848C"" CLASS=""PageTextEdit1"" VIEWASTEXT WIDTH=""0"" HEIGHT=""0""></object>")
        Response.Write("					<table width=100% border=0 cellpadding=0 cellspacing=0>")
        Response.Write("					<tr>")
        ' Each toolbar link runs an editing command on PageTextComp1 and then gives focus back to
        ' the editor, so typing continues in place.
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_CUT); document.PageTextComp1.focus()""><img src=""img/editor/cut.gif"" border=0 width=22 height=22 alt=""Cut""></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_COPY); document.PageTextComp1.focus()""><img src=""img/editor/copy.gif"" border=0 width=22 height=22 alt=""Copy""></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_PASTE); document.PageTextComp1.focus()""><img src=""img/editor/paste.gif"" border=0 width=22 height=22alt=""Paste""></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_BOLD); document.PageTextComp1.focus()""><img src=""img/editor/bold.gif"" border=0 alt=""Bold"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_ITALIC); document.PageTextComp1.focus()""><img src=""img/editor/italic.gif"" border=0 alt=""Cursive"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_UNDERLINE); document.PageTextComp1.focus()""><img src=""img/editor/under.gif"" border=0 alt=""Underline"" width=22 height=22></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYLEFT); document.PageTextComp1.focus()""><img src=""img/editor/aleft.gif"" border=0 alt=""Left align"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYCENTER); document.PageTextComp1.focus()""><img src=""img/editor/center.gif"" border=0 alt=""Center align"" width=22 height=22></a></td>")
        Response.Write("						<td wudth=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYRIGHT); document.PageTextComp1.focus()""><img src=""img/editor/aright.gif"" border=0 alt=""Right align"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:align_justify(document.PageTextComp1); document.PageTextComp1.focus()""><img src=""img/editor/justify.gif"" border=0 alt=""Justify"" width=22 height=22></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_UNORDERLIST,0); document.PageTextComp1.focus()""><img src=""img/editor/blist.gif"" border=0 alt=""Bullets"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_ORDERLIST,0); document.PageTextComp1.focus()""><img src=""img/editor/nlist.gif"" border=0 alt=""Numbering"" width=22 height=22></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_OUTDENT,0); document.PageTextComp1.focus()""><img src=""img/editor/ileft.gif"" border=0 alt=""Decrease Indent"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_INDENT,0); document.PageTextComp1.focus()""><img src=""img/editor/iright.gif"" border=0 alt=""Increase Indent"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_FONT, OLECMDEXECOPT_PROMPTUSER,''); document.PageTextComp1.focus()""><img src=""img/editor/font.gif"" border=0 alt=""Font"" width=22 height=22></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("						<td width=22><a href=""javascript:check_link(document.PageTextComp1);""><img src=""img/editor/wlink.gif"" border=0 alt=""Ссылка"" width=22 height=22></a></td>")
        Response.Write("						<td width=22><a href=""JavaScript:ChangeMode(document.PageTextComp1); document.PageTextComp1.focus()""><img src=""img/editor/text_html.gif"" border=0 alt=""Text <-> HTML""></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("						<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_IMAGE,0); document.PageTextComp1.focus()""><img src=""img/editor/image.gif"" border=0 alt=""Insert Image""></a></td>")
        Response.Write("						<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
        Response.Write("					</tr>")
        Response.Write("					</table>")
        Response.Write("					<table border=0 cellpadding=0 cellspacing=0 width=100%>")
        Response.Write("					<tr>")
        Response.Write("						<td>")
        ' The editor's body HTML is the message body. It reaches the server only through the
        ' hidden spambody field filled on submit.
        Response.Write("							<object ID=""PageTextComp1"" CLASSID=""clsid:2D360201-FFF5-11D1-8D03-00A0C959BC0A"" VIEWASTEXT width=100% height=200 STYLE=""position: 'relative'; left: 0; top: 0;"">")
        Response.Write("								<param name=Scrollbars value=true>")
        Response.Write("							</object>")
        Response.Write("						</td>")
        Response.Write("					</tr>")
        Response.Write("					</table>")
        Response.Write("					<br><br></td></tr>")

        Response.Write("		<tr><td width=100%><table width=""100%"" border=0 cellspacing=0 cellpadding=3>")
        ' The recipient list uses the same option encoding as the group form, so the send handler
        ' parses it the same way.
        Response.Write("			<tr><td width=100% valign=top> Selected addresses <br><select name=""mg_emails"" id=""mg_emails"" style=""width: 170px"" size=""4"" multiple=""multiple"">")
        ' In tbl_mg_spam the mailgroup_id column holds a group id when issubmailgroup is TRUE. So
        ' this query looks the rows up in tbl_mailgroups.
        myQuery1 = "SELECT id, mailgroupname FROM tbl_mailgroups WHERE id IN (SELECT mailgroup_id FROM tbl_mg_spam WHERE issubmailgroup=TRUE AND spam_id=" & ID & ") ORDER BY mailgroupname ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & " (mailgroup)" & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()
        ' Rows with issubmailgroup FALSE keep an employee id in the same mailgroup_id column, so
        ' this query reads tbl_employers instead.
        myQuery1 = "SELECT id, email FROM tbl_employers WHERE id IN (SELECT mailgroup_id FROM tbl_mg_spam WHERE issubmailgroup=FALSE AND spam_id=" & ID & ") ORDER BY email ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td>")
        Response.Write("			<td valign=top><INPUT name=""add_button"" onclick='add(document.createspamform.mg_emails,document.createspamform.all_emails);' type=button value=""Add &lt;&lt;""><BR>")
        Response.Write("			<INPUT name=""del_button"" onclick='del(document.createspamform.mg_emails);' type=button value=""&gt;&gt; Remove""></td>")
        Response.Write("			<td width=100% valign=top> All addresses and groups <select id=""all_emails"" name=""all_emails"" style=""width: 170px"" size=""4"">")
        ' Unlike the group form, no id is excluded here. A message is not a group, so every group
        ' is a valid recipient.
        myQuery1 = "SELECT id, mailgroupname FROM tbl_mailgroups ORDER BY mailgroupname asc"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & " (mailgroup)" & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()
        myQuery1 = "SELECT id, email FROM tbl_employers WHERE LEN(email)>4 ORDER BY email asc"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    Response.Write("<option value=" & ControlChars.Quote & reader1.GetInt32(0) & ControlChars.Quote)
                    Response.Write(">" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</option>")
                End If
            End While
        End If
        reader1.Close()

        Response.Write("			</select></td></tr></table>")
        Response.Write("			</td></tr>")
        ' The attachments stored earlier for this message are found through the tbl_files_spam
        ' link rows. A row is listed only when its id, name and size are all present.
        myQuery1 = "SELECT id, nameoffile, sizeoffile FROM tbl_files WHERE id IN (SELECT file_id FROM tbl_files_spam WHERE spam_id=" & ID & ") ORDER BY nameoffile ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            ' The Attachments heading and cell are written only when at least one linked file
            ' exists.
            Response.Write("	<td width=100% valign=top> Attachments</td></tr>")
            Response.Write("	<td width=100% valign=top>")
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) And Not (reader1.IsDBNull(2)) Then

                    Response.Write(HttpUtility.HtmlEncode(reader1.GetString(1)) & " (")
                    ' Sizes are in bytes and shown as whole kilobytes. For example, 3500 gives
                    ' 3.5, which rounds to 4KB. 2500 gives 2.5, which rounds to 2KB, because
                    ' Math.Round rounds halves to the even number. Any size of 1000 or less,
                    ' including 0, shows as 1KB.
                    If (reader1.GetInt32(2) > 1000) Then
                        Response.Write(Math.Round(reader1.GetInt32(2) / 1000) & "KB&nbsp;")
                    ElseIf (reader1.GetInt32(2) <= 1000) Then
                        Response.Write("1KB&nbsp;")
                    End If
                    Response.Write(")<br>")
                End If
            End While
            Response.Write("	</td></tr>")
        End If
        reader1.Close()
        Response.Write("			<tr><td width=100%> Attachment</td></tr>")
        ' This is the form's only file input. The send handler reads it as Request.Files(0), and
        ' multipart/form-data is what lets the file be uploaded.
        Response.Write("			<tr><td width=100%><input name=""spamfile1"" id=""spamfile1"" type=""file"" size=""70""></td></tr>")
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
        ' The onclick selects the recipient options and copies the editor's HTML into spambody
        ' before the image input submits. Without it, the handler would receive no recipients and
        ' an empty body.
        Response.Write("	<input type=""image"" id=""submitnewspambutton"" src=""img/submit_save.gif"" width=90 height=23 border=0 onClick=""javascript:Select(document.createspamform.mg_emails); spambody.value = document.PageTextComp1.DOM.body.innerHTML;"">")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        ' The return link goes back through Page_Load to the list of stored messages.
        Response.Write("<br><a href=""?act=listspam"">Return to sended spams</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
        Response.Write("</form>")

        cn1.Close()
    End Sub

    ''' <summary>
    ''' Writes the list of stored messages, newest first, since the query orders by id descending.
    ''' Each row shows the id, the HTML-encoded subject and the stored date. It links to the compose
    ''' form with that id. The method only reads, on a connection it opens and closes itself.
    ''' </summary>
    Public Sub DisplayListSendMailToGroup()
        Response.Write("<html><head>")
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
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Sended spams list&nbsp;</td>")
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
        Response.Write("		<td >&nbsp;Spam name:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Sended Date:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' Ordering by id rather than by spamdate relies on ids growing with each insert, so the
        ' latest sent message is at the top.
        myQuery1 = "SELECT id, spamsubject, spamdate FROM tbl_sendedspam ORDER BY id DESC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        While reader1.Read()
            ' The edit link reopens the compose form with this id, where the stored subject, body,
            ' recipients and attachments are shown.
            Response.Write("<tr bgcolor=#FFFFFF valign=top><td ><nobr><a href=" & ControlChars.Quote & "?act=formcreatespam&id=" & reader1.GetInt32(0) & ControlChars.Quote & "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle><a>" & reader1.GetInt32(0) & "</td><td width=2> </td><td>" & HttpUtility.HtmlEncode(reader1.GetString(1)) & "</td>")
            ' The date is concatenated directly, so it is formatted with the server's current
            ' culture settings.
            Response.Write("<td width=2> </td><td>" & reader1.GetDateTime(2) & "</td>")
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

        ' This link carries no id, so Page_Load passes 0 and the compose form starts blank.
        Response.Write("<br><a href=""?act=formcreatespam"">Create new spam</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Stores and sends one message in a fixed order. It reads the fields and escapes apostrophes,
    ''' inserts the message and takes its id, records the recipients, and stores an optional
    ''' uploaded file. Then it looks up the sender's address, expands every recipient into addresses
    ''' and mails each one. Each step depends on the id or rows written by the step before. An
    ''' exception while mailing leaves the database writes in place and any earlier recipients
    ''' already mailed.
    ''' </summary>
    Public Sub SubmitSendNewSpamBtn()
        Dim myRegEx As Regex
        Dim i, mg_empl_ids, last_file_id As Integer
        Dim mySpamSubject, mySpamBody As String
        Dim bIsMailGroup As Boolean

        If Not (IsNothing(Request.Item("spamsubject"))) Then
            mySpamSubject = Request.Item("spamsubject")
        Else
            mySpamSubject = ""
        End If

        ' spambody is the hidden field filled from the editor on submit. If the form was posted
        ' without that script running, the body is empty.
        If Not (IsNothing(Request.Item("spambody"))) Then
            mySpamBody = Request.Item("spambody")
        Else
            mySpamBody = ""
        End If

        ' Every apostrophe becomes &#039;. For example, "it's" is stored and sent as "it&#039;s",
        ' which an HTML mail client shows as an apostrophe. The stored body can then sit inside
        ' the compose form's single-quoted script string.
        myRegEx = New Regex("'")
        mySpamBody = myRegEx.Replace(mySpamBody, "&#039;")

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' The placeholders are bound by position, so the subject parameter must be added before
        ' the body parameter.
        myQuery1 = "INSERT INTO tbl_sendedspam (spamsubject, spambody) VALUES (?, ?)"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@spamsubject", mySpamSubject)
        cmd1.Parameters.AddWithValue("@spambody", mySpamBody)
        cmd1.ExecuteNonQuery()

        Dim spam_id As Integer
        spam_id = 0
        ' The highest id in the table is taken as the id of the row just inserted. If no row is
        ' found, spam_id stays 0.
        myQuery1 = "SELECT MAX(id) FROM tbl_sendedspam"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            reader1.Read()
            If Not reader1.IsDBNull(0) Then
                spam_id = reader1.GetInt32(0)
            End If
        End If
        reader1.Close()


        ' Any recipient rows already carrying this id are cleared before the posted ones are
        ' written.
        myQuery1 = "DELETE FROM tbl_mg_spam WHERE spam_id=" & spam_id
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.ExecuteNonQuery()

        mg_empl_ids = 0
        bIsMailGroup = False
        ' When no mg_emails values were posted, no recipient rows are written and the expansion
        ' step below sends nothing.
        If Not (Request.Form.GetValues("mg_emails") Is Nothing) Then
            If Request.Form.GetValues("mg_emails").Length > 0 Then
                For i = 0 To Request.Form.GetValues("mg_emails").Length - 1
                    ' Parsing works as in the group save handler. "7 (mailgroup)" becomes 7 with
                    ' the flag True, and "42" becomes 42 with the flag False. Any other value
                    ' makes Integer.Parse throw after the message row already exists.
                    If (InStr(Request.Form.GetValues("mg_emails").GetValue(i), " (mailgroup)") > 0) Then
                        mg_empl_ids = Integer.Parse(Replace(Request.Form.GetValues("mg_emails").GetValue(i), " (mailgroup)", ""))
                        bIsMailGroup = True
                    Else
                        mg_empl_ids = Integer.Parse(Replace(Request.Form.GetValues("mg_emails").GetValue(i), " (mailgroup)", ""))
                        bIsMailGroup = False
                    End If

                    ' mailgroup_id receives either a group id or an employee id. The
                    ' issubmailgroup flag is what tells them apart, both here and in the expansion
                    ' loop below.
                    myQuery1 = "INSERT INTO tbl_mg_spam (mailgroup_id, spam_id, issubmailgroup) VALUES (" & mg_empl_ids & ", " & spam_id & ", " & bIsMailGroup & ")"
                    cmd1 = New OleDbCommand(myQuery1, cn1)
                    cmd1.ExecuteNonQuery()
                Next
            End If
        End If

        last_file_id = 0
        Dim files As HttpFileCollection
        Dim postedFile As HttpPostedFile
        files = Request.Files
        ' The form's only file input is taken by index. When it was left empty, the posted file
        ' name is empty and the block below is skipped.
        postedFile = files(0)

        If Path.GetFileName(postedFile.FileName).Length > 0 Then
            ' ContentLength is the size in bytes that the compose form later shows in kilobytes.
            ' Only the bare file name is stored, not the client's full path.
            myQuery1 = "INSERT INTO tbl_files (NameOfFile,Description,SizeOfFile) values (?, '', " & postedFile.ContentLength & ")"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            cmd1.Parameters.AddWithValue("@nameoffile", Path.GetFileName(postedFile.FileName))
            cmd1.ExecuteNonQuery()

            ' As with the message, the highest file id is taken as the new file's id. That id then
            ' names the saved file on disk.
            myQuery1 = "SELECT MAX(id) FROM tbl_files"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            reader1 = cmd1.ExecuteReader()
            If (reader1.HasRows) Then
                reader1.Read()
                If Not reader1.IsDBNull(0) Then
                    last_file_id = reader1.GetInt32(0)
                End If
            End If
            reader1.Close()

            ' The file is saved as the FilesPath setting plus the numeric id, for example
            ' FilesPath followed by "15". No separator is added, so the setting must end with one
            ' for the file to land inside that folder.
            postedFile.SaveAs(ConfigurationSettings.AppSettings("FilesPath") & last_file_id)

            ' The matching link row is deleted before the insert, so each file is linked to this
            ' message at most once.
            myQuery1 = "DELETE FROM tbl_files_spam WHERE spam_id=" & spam_id & " AND file_id=" & last_file_id
            cmd1 = New OleDbCommand(myQuery1, cn1)
            cmd1.ExecuteNonQuery()

            myQuery1 = "INSERT INTO tbl_files_spam (file_id, spam_id) values (" & last_file_id & ", " & spam_id & ")"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            cmd1.ExecuteNonQuery()
        End If

        Dim UserEMail As String
        ' cn2 and cn3 are opened only for the nested lookups. Each inner query needs its own
        ' connection while the reader of the level above is still open.
        cn2 = New OleDbConnection(myConn2)
        cn2.Open()
        cn3 = New OleDbConnection(myConn3)
        cn3.Open()

        ' The sender address is looked up from the employee row whose winlogin matches the current
        ' user's identity name. The placeholder is bound by position.
        myQuery1 = "SELECT email FROM tbl_employers WHERE winlogin=?"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@winlogin", HttpContext.Current.User.Identity.Name)
        reader1 = cmd1.ExecuteReader

        If (reader1.HasRows) Then
            reader1.Read()
            If Not reader1.IsDBNull(0) Then
                UserEMail = reader1.GetString(0)
            End If
        End If
        reader1.Close()

        ' When no employee row matches, UserEMail is still Nothing. Visual Basic's = treats
        ' Nothing as equal to an empty string, so the fixed fallback sender is used in that case
        ' too.
        If (UserEMail = "") Then
            UserEMail = "RRProject"
        End If

        ' The recipients are expanded two levels deep. A direct employee receives one mail. A
        ' direct group mails each of its employee members, and each sub-group of it mails its own
        ' employee members. Groups nested below that sub-group are not followed. For example, with
        ' group 3 = {42, group 7 = {50, group 9}}, mail goes to 42 and 50 only. An address reached
        ' by two paths is mailed once per path.
        myQuery1 = "SELECT mailgroup_id, issubmailgroup FROM tbl_mg_spam WHERE spam_id=" & spam_id
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If (reader1.HasRows) Then
            While reader1.Read()
                If Not (reader1.IsDBNull(0)) And Not (reader1.IsDBNull(1)) Then
                    If (reader1.GetBoolean(1) = False) Then
                        ' The employee id is a number read from the database, concatenated into
                        ' the query text; at most one address is sent to per row.
                        myQuery2 = "SELECT email FROM tbl_employers WHERE id=" & reader1.GetInt32(0)
                        cmd2 = New OleDbCommand(myQuery2, cn2)
                        reader2 = cmd2.ExecuteReader()
                        If (reader2.HasRows) Then
                            reader2.Read()
                            If Not (reader2.IsDBNull(0)) Then
                                SendSpam(reader2.GetString(0), UserEMail, mySpamSubject, mySpamBody)
                            End If
                        End If
                        reader2.Close()

                    ElseIf (reader1.GetBoolean(1) = True) Then
                        ' The group's member rows are read on cn2 while reader1 stays open on cn1,
                        ' which is why a second connection is needed.
                        myQuery2 = "SELECT empl_id, issubmailgroup FROM tbl_mg_empl WHERE mailgroup_id=" & reader1.GetInt32(0)
                        cmd2 = New OleDbCommand(myQuery2, cn2)
                        reader2 = cmd2.ExecuteReader()
                        If (reader2.HasRows) Then
                            While reader2.Read()
                                If Not (reader2.IsDBNull(0)) And Not (reader2.IsDBNull(1)) Then
                                    If (reader2.GetBoolean(1) = False) Then
                                        ' A direct employee member of the group gets exactly one
                                        ' mail, looked up on cn3 while reader2 stays open on cn2.
                                        myQuery3 = "SELECT email FROM tbl_employers WHERE id=" & reader2.GetInt32(0)
                                        cmd3 = New OleDbCommand(myQuery3, cn3)
                                        reader3 = cmd3.ExecuteReader()
                                        If (reader3.HasRows) Then
                                            reader3.Read()
                                            If Not (reader3.IsDBNull(0)) Then
                                                SendSpam(reader3.GetString(0), UserEMail, mySpamSubject, mySpamBody)
                                            End If
                                        End If
                                        reader3.Close()
                                    ElseIf (reader2.GetBoolean(1) = True) Then
                                        ' The employees of a sub-group of the chosen group get the message too.
                                        myQuery3 = "SELECT email FROM tbl_employers WHERE email IS NOT NULL AND id IN (SELECT empl_id FROM tbl_mg_empl WHERE issubmailgroup=FALSE AND mailgroup_id=?)"
                                        cmd3 = New OleDbCommand(myQuery3, cn3)
                                        ' The parameter name "?" has no meaning to OleDb. The
                                        ' value binds to the single placeholder by position.
                                        cmd3.Parameters.AddWithValue("?", reader2.GetInt32(0))
                                        reader3 = cmd3.ExecuteReader()
                                        While reader3.Read()
                                            SendSpam(reader3.GetString(0), UserEMail, mySpamSubject, mySpamBody)
                                        End While
                                        reader3.Close()
                                    End If
                                End If
                            End While
                        End If
                        reader2.Close()
                    End If

                End If
            End While
        End If

        ' Readers are closed before their connections, and all three connections are closed before
        ' the redirect ends the request.
        reader1.Close()
        cn3.Close()
        cn2.Close()
        cn1.Close()

        ' Redirecting to the list view ends the request. A refresh of the list page does not
        ' re-post the form and send the message again.
        Response.Redirect(ScriptSelfName & "?act=listspam")
    End Sub

    ' Sends the message to one recipient, in HTML, from the sender's e-mail.
    Public Sub SendSpam(ToAddress As String, FromAddress As String, Subject As String, Body As String)
        Dim myMessage As MailMessage = New MailMessage
        ' The address strings are passed through as given. Each call builds one message for a
        ' single recipient, so no recipient sees the others.
        myMessage.To() = ToAddress
        myMessage.From() = FromAddress
        myMessage.Subject() = Subject
        myMessage.Priority = MailPriority.High
        ' Two line breaks are appended after the body HTML. Because the format is HTML, they do
        ' not add visible blank lines.
        myMessage.Body() = Body & vbCrLf & vbCrLf
        myMessage.BodyFormat = MailFormat.Html
        ' windows-1251 matches the charset the compose page declares, so text typed in the editor
        ' is encoded the same way in the mail.
        myMessage.BodyEncoding = System.Text.Encoding.GetEncoding("windows-1251")

        ' No SMTP server is set here, so SmtpMail uses whatever SmtpServer value the process
        ' already holds. A send failure throws straight out of the calling loop.
        SmtpMail.Send(myMessage)
    End Sub
End Class
