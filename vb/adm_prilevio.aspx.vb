' Serves an admin page for a ticket system's category tree and priority list, running one action
' per request chosen by the act parameter. List and form actions write whole HTML pages straight
' to the response, while save and delete actions change a table and redirect back to the matching
' list. Categories form a tree through parentid and are walked at most four levels deep by nested
' loops, each level using its own connection, command and reader fields so the outer readers can
' stay open. Every form posts back to this page with a hidden act field that names its save
' action, which Page_Load then routes to the matching Submit method.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Public Class PrileVioAdmClass
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Level n of a nested loop uses cn n, cmd n and reader n, so an outer reader stays open on its
    ''' own connection while the inner one runs. Each method opens the connections it needs and
    ''' closes them before it returns.
    ''' </summary>
    Dim cn1, cn2, cn3, cn4 As OleDbConnection
    Dim cmd1, cmd2, cmd3, cmd4 As OleDbCommand
    Dim myQuery1, myQuery2, myQuery3, myQuery4 As String
    Dim reader1, reader2, reader3, reader4 As OleDbDataReader
    ''' <summary>
    ''' Page_Load sets all four to the same configured connection string, so every other method
    ''' depends on Page_Load having run first in the same request.
    ''' </summary>
    Dim myConn1, myConn2, myConn3, myConn4 As String
    ''' <summary>
    ''' Target of every form action, link and redirect on the page, so the page file and this value
    ''' must match.
    ''' </summary>
    Dim ScriptSelfName As String = "adm_prilevio.aspx"

    ''' <summary>
    ''' Shared field: it is the loop counter in the form's select builders, and in
    ''' DisplayListCategories it is the next free slot in ids. A new page object serves each
    ''' request, so it starts at 0, and only one display method runs per request.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Slot 0 is an empty entry so that indexes 1 to 24 map to the texts "00" to "23". The option
    ''' values post these texts, and SubmitEditCategoryBtn parses them back to the numbers 0 to 23.
    ''' </summary>
    Dim Hours() As String = New String() {"", "00", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23"}
    ''' <summary>
    ''' Same layout as Hours: indexes 1 to 12 give "00" to "55" in steps of five. A stored minute
    ''' count that is not a multiple of five matches no option, so the browser shows the first
    ''' option, "00", and the next save stores 0.
    ''' </summary>
    Dim Minutes() As String = New String() {"", "00", "05", "10", "15", "20", "25", "30", "35", "40", "45", "50", "55"}

    ''' <summary>
    ''' Path from the requested category up to the top of the tree, filled by DisplayListCategories:
    ''' ids(0) is the requested id, and the last element is the parent value that ended the walk,
    ''' normally 0.
    ''' </summary>
    Dim ids() As Integer

    ''' <summary>
    ''' Request(name) looks in the query string, posted form, cookies and server variables, so the
    ''' same parsing serves both tree links and posted forms. If act is missing or unknown, no
    ''' branch matches and the response stays empty.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs)

        'Connections to db
        myConn1 = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString")
        myConn2 = myConn1
        myConn3 = myConn1
        myConn4 = myConn1

        Dim act As String
        Dim id As Integer
        Dim parentid As Integer

        If Not IsNothing(Request("act")) Then
            act = Request("act")
        Else
            act = ""
        End If

        If Not IsNothing(Request("id")) Then
            ' Integer.Parse throws on empty or non-numeric text, which ends the request with an
            ' error. Negative values are clamped to 0, and 0 means a new record to the forms and
            ' the top level to the tree view.
            id = Integer.Parse(Request("id"))
            If id < 0 Then id = 0
        Else
            id = 0
        End If

        If Not IsNothing(Request("parentid")) Then
            ' Only the newcategory branch uses this value, and the Add Subcategory links send it
            ' so the new category's parent is preselected.
            parentid = Integer.Parse(Request("parentid"))
            If parentid < 0 Then parentid = 0
        Else
            parentid = 0
        End If

        ' Moving a category is done through the edit form's parent select, so the move link reuses
        ' that form. The form then maps editcategory to the saveeditedcategory action.
        If act = "movecategory" Then act = "editcategory"
        If act = "newcategory" Or act = "editcategory" Then
            DisplayFormEditCategory(act, id, parentid)
        ElseIf act = "newprior" Or act = "editprior" Then
            DisplayFormEditPrior(act, id)
        ElseIf act = "listcategories" Then
            DisplayListCategories(id)
        ElseIf act = "listprior" Then
            DisplayListPrior()
        ElseIf act = "savenewcategory" Or act = "saveeditedcategory" Then
            SubmitEditCategoryBtn(act, id)
        ElseIf act = "savenewprior" Or act = "saveeditedprior" Then
            SubmitEditPriorBtn(act, id)
        ElseIf act = "deletecategory" Then
            ' Reached from the Delete icon links in the tree, with no confirmation step in
            ' between.
            DeleteCategoryBtn(id)
        End If

    End Sub

    ''' <summary>
    ''' Writes the add or edit form for one category. ID selects the stored row (0 for a new
    ''' category), and ParentID seeds the parent select when a new subcategory is added. The form
    ''' posts back with act set to the matching save action.
    ''' </summary>
    Public Sub DisplayFormEditCategory(ByVal TypeForm As String, ByVal ID As Integer, ByVal ParentID As Integer)

        Dim categorydays As Integer
        Dim categorydescription As String
        Dim categoryhours As Integer
        Dim categoryisvisible As String
        Dim categoryminutes As Integer
        Dim categoryname As String

        'Default values
        Dim curr_parent_id As Integer = 0
        categoryname = ""
        categorydescription = ""
        categoryisvisible = ""
        categorydays = 0
        categoryhours = 0
        categoryminutes = 0
        ' For a new category the preselected parent comes from the link's parentid. For an
        ' existing category the stored parentid replaces it at the row read below.
        curr_parent_id = ParentID

        ' All four connections are opened up front because the parent select below nests four
        ' readers, one per connection.
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        cn2 = New OleDbConnection(myConn2)
        cn2.Open()

        cn3 = New OleDbConnection(myConn3)
        cn3.Open()

        cn4 = New OleDbConnection(myConn4)
        cn4.Open()

        'edit category display
        myQuery1 = "SELECT parentid, cname, cdescription, ndays, nhours, nminutes, isvisible FROM tbl_tickets_categories WHERE isdeleted=FALSE AND id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows Then
            reader1.Read()
            ' Each column is checked for null separately so that a null value keeps its default
            ' and does not make the Get call throw.
            If Not reader1.IsDBNull(0) Then curr_parent_id = reader1.GetInt32(0)
            If Not reader1.IsDBNull(1) Then categoryname = reader1.GetString(1)
            If Not reader1.IsDBNull(2) Then categorydescription = reader1.GetString(2)

            If Not reader1.IsDBNull(3) Then
                categorydays = reader1.GetInt32(3)
            End If

            If Not reader1.IsDBNull(4) Then
                categoryhours = reader1.GetInt32(4)
                For i = 1 To 24
                    ' The comparison converts the text entry to a number, so a stored 7 matches
                    ' "07".
                    If Hours(i) = categoryhours Then
                        categoryhours = Hours(i)
                    End If
                Next
            End If

            If Not reader1.IsDBNull(5) Then
                categoryminutes = reader1.GetInt32(5)
                For i = 1 To 12
                    If Minutes(i) = categoryminutes Then
                        categoryminutes = Minutes(i)
                    End If
                Next
            End If

            If Not reader1.IsDBNull(6) Then
                ' This holds the text appended to the checkbox tag further down, not a Boolean, so
                ' a visible category renders with the box checked.
                If reader1.GetBoolean(6) = True Then categoryisvisible = " checked"
            End If

        End If
        reader1.Close()

        ' The form's hidden act carries the save action, so posting the form leads Page_Load to
        ' SubmitEditCategoryBtn with an insert for a new category or an update for an existing
        ' one.
        If TypeForm = "newcategory" Then
            TypeForm = "savenewcategory"
        ElseIf TypeForm = "editcategory" Then
            TypeForm = "saveeditedcategory"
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
        ' Posted as multipart/form-data; Request still reads the fields from the parsed form
        ' collection, so the Submit methods read them by name.
        Response.Write("<form name=""editcategoryform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")

        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        ' The save step uses this id only in the UPDATE's WHERE clause, so for a new category its
        ' value of 0 has no effect.
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' After Page_Load's clamping, ID is never negative, so one of these two headings is always
        ' written.
        If ID = 0 Then
            Response.Write("Add new category")
        ElseIf ID > 0 Then
            Response.Write("View/Update category")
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

        Response.Write("			<tr><td width=100%>" & " Category Name" & "</td></tr>")
        ' HtmlEncode keeps quotes and angle brackets in a stored name from ending the value
        ' attribute early.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(categoryname) & """ type=""text"" id=""categoryname"" name=""categoryname"" style=""width: 100%"" maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%>" & " Description" & "</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(categorydescription) & """ type=""text"" id=""categorydescription"" name=""categorydescription"" style=""width: 100%"" maxlength=250></td></tr>")

        Response.Write("			<tr><td width=100%>" & " Parent category <select id=""category_parent_id"" name=""category_parent_id"">")
        ' Root posts -1, which SubmitEditCategoryBtn clamps to 0, the parentid of top-level
        ' categories. When the current parent is 0, no option gets "selected", so the browser
        ' falls back to this first option.
        Response.Write("			<option value=""-1"">Root</option>")

        'Beg of cycle here: fill categories

        myQuery1 = "SELECT id, parentid, cname FROM tbl_tickets_categories WHERE isdeleted=FALSE AND parentid=0 ORDER BY cname ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows Then
            Do While reader1.Read()
                ' A row with a null id, parentid or name is skipped together with its whole
                ' subtree, because the child query sits inside this check.
                If Not reader1.IsDBNull(0) And Not reader1.IsDBNull(1) And Not reader1.IsDBNull(2) Then
                    ' Leaves out the category being edited. The checks at the deeper levels also
                    ' test every enclosing row, so the edited category's descendants are left out
                    ' as well. Example: editing 3, whose child is 7, hides 3 at this level and
                    ' hides 7 at the next because reader1's id is 3.
                    If reader1.GetInt32(0) <> ID Then
                        Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                        ' Marks the option that matches the current or preselected parent so the
                        ' select opens on it.
                        If reader1.GetInt32(0) = curr_parent_id Then Response.Write(" selected")
                        Response.Write(">" & Server.HtmlEncode(reader1.GetString(2)) & "</option>")
                    End If

                    ' The child query still runs for a row that was left out, so its descendants
                    ' are reached and then left out by the checks below. It runs on cn2 while
                    ' reader1 stays open on cn1.
                    myQuery2 = "SELECT id, parentid, cname FROM tbl_tickets_categories WHERE isdeleted=FALSE AND parentid=" & reader1.GetInt32(0) & " ORDER BY cname ASC"
                    cmd2 = New OleDbCommand(myQuery2, cn2)
                    reader2 = cmd2.ExecuteReader()
                    If reader2.HasRows Then
                        Do While reader2.Read()
                            If Not reader2.IsDBNull(0) And Not reader2.IsDBNull(1) And Not reader2.IsDBNull(2) Then
                                ' The outer reader's id is tested as well, so children of the
                                ' edited category are not offered as its new parent.
                                If reader2.GetInt32(0) <> ID And reader1.GetInt32(0) <> ID Then
                                    Response.Write("<option value=""" & reader2.GetInt32(0) & """")
                                    If reader2.GetInt32(0) = curr_parent_id Then Response.Write(" selected")
                                    Response.Write(">&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(reader2.GetString(2)) & "</option>")
                                End If

                                ' Third level, on cn3, while reader1 and reader2 stay open.
                                myQuery3 = "SELECT id, parentid, cname FROM tbl_tickets_categories WHERE isdeleted=FALSE AND parentid=" & reader2.GetInt32(0) & " ORDER BY cname ASC"
                                cmd3 = New OleDbCommand(myQuery3, cn3)
                                reader3 = cmd3.ExecuteReader()

                                If reader3.HasRows Then
                                    Do While reader3.Read()
                                        If Not reader3.IsDBNull(0) And Not reader3.IsDBNull(1) And Not reader3.IsDBNull(2) Then
                                            ' Any of the three ids equal to the edited one hides
                                            ' this option, so nothing below the edited category is
                                            ' offered.
                                            If reader3.GetInt32(0) <> ID And reader2.GetInt32(0) <> ID And reader1.GetInt32(0) <> ID Then
                                                Response.Write("<option value=""" & reader3.GetInt32(0) & """")
                                                If reader3.GetInt32(0) = curr_parent_id Then Response.Write(" selected")
                                                Response.Write(">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(reader3.GetString(2)) & "</option>")
                                            End If

                                            ' Fourth and last level; no query runs below it, so
                                            ' categories at a fifth level never appear in this
                                            ' select.
                                            myQuery4 = "SELECT id, parentid, cname FROM tbl_tickets_categories WHERE isdeleted=FALSE AND parentid=" & reader3.GetInt32(0) & " ORDER BY cname ASC"
                                            cmd4 = New OleDbCommand(myQuery4, cn4)
                                            reader4 = cmd4.ExecuteReader()
                                            If reader4.HasRows Then
                                                Do While reader4.Read()
                                                    If Not reader4.IsDBNull(0) And Not reader4.IsDBNull(1) And Not reader4.IsDBNull(2) Then
                                                        ' All four ids are tested, so a fourth-level
                                                        ' category is hidden when it or any of its ancestors
                                                        ' is the one being edited.
                                                        If reader4.GetInt32(0) <> ID And reader3.GetInt32(0) <> ID And reader2.GetInt32(0) <> ID And reader1.GetInt32(0) <> ID Then
                                                            Response.Write("<option value=""" & reader4.GetInt32(0) & """")
                                                            If reader4.GetInt32(0) = curr_parent_id Then Response.Write(" selected")
                                                            Response.Write(">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(reader4.GetString(2)) & "</option>")
                                                        End If
                                                    End If
                                                Loop
                                            End If
                                            ' Each inner reader is closed before the outer
                                            ' reader's next Read, because the next row reuses the
                                            ' same field and connection for a new command.
                                            reader4.Close()

                                        End If
                                    Loop
                                End If
                                reader3.Close()

                            End If
                        Loop
                    End If
                    reader2.Close()
                End If
            Loop
        End If
        ' After this close, all four readers are closed, so the connections can be shut at the end
        ' of the method.
        reader1.Close()
        'End of cycle, strings added to query should doing into last cycle (if you add self level code you should remove codes marked line and refresh cycle steps)

        Response.Write("			</select></td></tr>")
        ' The three selects below split the stored solve time into separate day, hour and minute
        ' numbers, and the save step stores them in the same three columns.
        Response.Write("			<tr><td width=100%>" & " Time to solve category problem:<br>")

        Response.Write("<select id=""category_days"" name=""category_days"">")
        ' Days run from 0 to 31, and the option values are the plain numbers, so a stored day
        ' count above 31 matches nothing and shows as 0.
        For i = 0 To 31
            Response.Write("<option value=""" & i & """")
            If i = categorydays Then Response.Write(" selected")
            Response.Write(">" & i & "</option>")
        Next
        Response.Write("			</select> Days ")

        Response.Write(" <select id=""category_hours"" name=""category_hours"">")
        For i = 1 To 24
            Response.Write("<option value=""" & Hours(i) & """")
            ' The text is compared with the integer, so a stored nhours of 5 selects the option
            ' "05". A value outside 0 to 23 matches no option, and the browser shows "00".
            If Hours(i) = categoryhours Then Response.Write(" selected")
            Response.Write(">" & Hours(i) & "</option>")
        Next
        Response.Write("			</select> hours ")

        Response.Write(" <select id=""category_minutes"" name=""category_minutes"">")
        For i = 1 To 12
            Response.Write("<option value=""" & Minutes(i) & """")
            ' Same matching as the hours: a stored 15 selects "15", and a stored 7 selects
            ' nothing, so the form shows "00".
            If Minutes(i) = categoryminutes Then Response.Write(" selected")
            Response.Write(">" & Minutes(i) & "</option>")
        Next
        Response.Write("			</select> minutes")
        Response.Write("			</td></tr>")

        Response.Write("			<tr><td width=100%>" & " Category visible" & "</td></tr>")
        ' The browser posts "on" for this box only when it is checked and leaves the field out
        ' otherwise, which is what SubmitEditCategoryBtn tests.
        Response.Write("			<tr><td width=100%><input type=checkbox id=""categoryisvisible"" name=""categoryisvisible""" & categoryisvisible & "> (Need check if you want users can views this category, othewise category dont be displayed)</td></tr>")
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
        ' An image input submits the form. The act and id that drive the save come from the hidden
        ' fields, not from this button.
        Response.Write("	<input type=""image"" id=""submiteditresourcegroupbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        ' The link has no id, so the tree opens at the top level rather than at this category.
        Response.Write("<br><a href=""?act=listcategories"">Return to category tree</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")

        Response.Write("</form>")

        ' Closed in reverse order of opening; every reader on them has already been closed above.
        cn4.Close()
        cn3.Close()
        cn2.Close()
        cn1.Close()

    End Sub


    ''' <summary>
    ''' Writes the category tree as nested HTML tables, expanded along the path from the top level
    ''' down to category ID, and that category's children are shown too. ID 0 shows only the
    ''' top-level categories, with folder links for the ones that have children.
    ''' </summary>
    Public Sub DisplayListCategories(ByVal ID As Integer)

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
        Response.Write("<link rel=stylesheet type=text/css href=style.css>")
        Response.Write("</head>")
        Response.Write("<body alink=""#000000"" vlink=""#000000"" link=""#000000"" bgcolor=""#DCEBF6"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("	<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Category tree&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=100% background=""img/f_passive_blank.gif"" ><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table><table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=12>")
        Response.Write("	<tr><td bgcolor=white width=100% align=left class=medium>&nbsp;")

        'Beg of cycle here (if you add self level code you should remove codes marked line and refresh cycle steps)
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        Dim curr_id As Integer = ID
        ' ReDim Preserve on the still-empty field creates a one-element array, and the requested
        ' id goes into slot 0.
        ReDim Preserve ids(0)
        ids(0) = curr_id
        ' After this line i is 1, the next slot for the walk below.
        i = i + 1

        ' Climbs from the requested category to the top, appending each parent. Example: 7 has
        ' parent 3, and 3 has parent 0. The walk gives ids = {7, 3, 0}, UBound 2, and the loop
        ' stops once 0 has been appended.
        Do While curr_id > 0
            myQuery1 = "SELECT id, parentid FROM tbl_tickets_categories WHERE isdeleted=FALSE AND id=" & curr_id
            cmd1 = New OleDbCommand(myQuery1, cn1)
            reader1 = cmd1.ExecuteReader()

            ' A missing or deleted id stops the walk without appending anything. If the requested
            ' id itself is not found, ids stays {ID}, and the top level then lists the rows whose
            ' parentid is ID.
            If reader1.HasRows Then
                reader1.Read()
                curr_id = reader1.GetInt32(1)
                ReDim Preserve ids(i)
                ids(i) = curr_id
                i = i + 1
            Else
                curr_id = 0
            End If
            reader1.Close()
        Loop

        'End of cycle: printing data
        cn2 = New OleDbConnection(myConn2)
        cn2.Open()

        cn3 = New OleDbConnection(myConn3)
        cn3.Open()

        cn4 = New OleDbConnection(myConn4)
        cn4.Open()

        Dim tree As String = ""
        Dim icount1, icount2, icount3, icount4 As Integer

        '1 level
        myQuery1 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE isdeleted=FALSE AND parentid=" & ids(UBound(ids))
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        reader1.Read()
        icount1 = reader1.GetInt32(0)
        reader1.Close()

        ' The third column is each row's count of undeleted children, taken by a correlated
        ' subquery on the alias b.
        myQuery1 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids))
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows Then
            ' The table opens only when this level has rows, so an empty tree writes nothing after
            ' the leading &nbsp;.
            tree = tree & vbNewLine & "<table border=0 cellspacing=0 cellpadding=0>" & vbNewLine

            Do While reader1.Read()
                ' Counting down marks the last sibling. Example: with 3 top-level rows, icount1
                ' becomes 2, 1 and 0, so the first two rows get the tee image and the third gets
                ' the corner image.
                icount1 = icount1 - 1

                tree = tree & vbNewLine & "<tr valign=top>" & vbNewLine & "    <td nowrap>" & vbNewLine & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbNewLine & "      <td>"

                If icount1 = 0 Then
                    tree = tree & "<IMG src=""" & "img/tickets/bLline.gif" & """ border=0><td>"
                Else
                    tree = tree & "<IMG src=""" & "img/tickets/bTline.gif" & """ border=0><td>"
                End If

                ' A row with children gets a folder icon that reopens the tree at that row, which
                ' expands it. A row without children gets a document icon that opens its edit
                ' form.
                If reader1.GetInt32(2) > 0 Then
                    tree = tree & "<a href=""" & ScriptSelfName & "?act=listcategories&ID=" & reader1.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""" & "img/tickets/diropen.gif" & """) onMouseOut=(this.src=""" & "img/tickets/dir.gif" & """) border=0></A>"
                Else
                    tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&ID=" & reader1.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""" & "img/tickets/reddoc.gif" & """) onMouseOut=(this.src=""" & "img/tickets/bluedoc.gif" & """) border=0></A>"
                End If

                ' The name links to the edit form, just like the Edit icon that follows.
                tree = tree & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader1.GetInt32(0) & """>" & Server.HtmlEncode(reader1.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"

                tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader1.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                tree = tree & "<a href=""" & ScriptSelfName & "?act=deletecategory&id=" & reader1.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                ' Move opens the same edit form, because Page_Load maps movecategory to
                ' editcategory.
                tree = tree & "<a href=""" & ScriptSelfName & "?act=movecategory&id=" & reader1.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                ' Passes this row as parentid so the new-category form preselects it as the
                ' parent.
                tree = tree & "<a href=""" & ScriptSelfName & "?act=newcategory&parentid=" & reader1.GetInt32(0) & """><img src=""img/tickets/add.gif"" border=0 alt=""Add Subcategory""></a>"

                tree = tree & vbNewLine & "        </tr></table>"

                '2 level
                If UBound(ids) >= 1 Then
                    ' Only the row on the path is expanded. With ids = {7, 3, 0}, the top-level
                    ' row 3 matches ids(1) and its children are listed below it.
                    If reader1.GetInt32(0) = ids(UBound(ids) - 1) Then

                        ' The count is taken before the rows are read, for the same last-sibling
                        ' test used at the top level.
                        myQuery2 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 1)
                        cmd2 = New OleDbCommand(myQuery2, cn2)
                        reader2 = cmd2.ExecuteReader()
                        reader2.Read()
                        icount2 = reader2.GetInt32(0)
                        reader2.Close()

                        myQuery2 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 1)
                        cmd2 = New OleDbCommand(myQuery2, cn2)
                        reader2 = cmd2.ExecuteReader()
                        If reader2.HasRows Then

                            Do While reader2.Read()
                                icount2 = icount2 - 1

                                tree = tree & vbNewLine & "<tr valign=top>" & vbNewLine & "    <td nowrap>" & vbNewLine & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbNewLine & "      <td>"

                                ' An extra cell is opened before the connector images, the same
                                ' pattern used at levels three and four.
                                tree = tree & "<td>"

                                ' icount1 still holds how many top-level siblings come after the
                                ' expanded parent. If any remain, a vertical line carries down
                                ' past these child rows; if none remain, a blank spacer is used.
                                If icount1 > 0 Then
                                    tree = tree & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                Else
                                    tree = tree & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                End If

                                ' Same corner-or-tee choice as the top level, counted among this
                                ' level's siblings.
                                If icount2 = 0 Then
                                    tree = tree & "<IMG src=""" & "img/tickets/bLline.gif" & """ border=0><td>"
                                Else
                                    tree = tree & "<IMG src=""" & "img/tickets/bTline.gif" & """ border=0><td>"
                                End If

                                If reader2.GetInt32(2) > 0 Then
                                    tree = tree & "<a href=""" & ScriptSelfName & "?act=listcategories&ID=" & reader2.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""" & "img/tickets/diropen.gif" & """) onMouseOut=(this.src=""" & "img/tickets/dir.gif" & """) border=0></A>"
                                Else
                                    tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&ID=" & reader2.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""" & "img/tickets/reddoc.gif" & """) onMouseOut=(this.src=""" & "img/tickets/bluedoc.gif" & """) border=0></A>"
                                End If

                                tree = tree & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader2.GetInt32(0) & """>" & Server.HtmlEncode(reader2.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"

                                tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader2.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                                tree = tree & "<a href=""" & ScriptSelfName & "?act=deletecategory&id=" & reader2.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                                tree = tree & "<a href=""" & ScriptSelfName & "?act=movecategory&id=" & reader2.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                                tree = tree & "<a href=""" & ScriptSelfName & "?act=newcategory&parentid=" & reader2.GetInt32(0) & """><img src=""img/tickets/add.gif"" border=0 alt=""Add Subcategory""></a>"

                                tree = tree & vbNewLine & "        </tr></table>"

                                '3 level
                                If UBound(ids) >= 2 Then
                                    ' Third level: continuing the example, row 7 matches ids(0)
                                    ' and its children are listed, so the requested category shows
                                    ' its contents.
                                    If reader2.GetInt32(0) = ids(UBound(ids) - 2) Then

                                        ' Read on cn3 while reader1 and reader2 stay open, which
                                        ' is why each level has its own connection.
                                        myQuery3 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 2)
                                        cmd3 = New OleDbCommand(myQuery3, cn3)
                                        reader3 = cmd3.ExecuteReader()
                                        reader3.Read()
                                        icount3 = reader3.GetInt32(0)
                                        reader3.Close()

                                        myQuery3 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 2)
                                        cmd3 = New OleDbCommand(myQuery3, cn3)
                                        reader3 = cmd3.ExecuteReader()
                                        If reader3.HasRows Then

                                            Do While reader3.Read()
                                                icount3 = icount3 - 1

                                                tree = tree & vbNewLine & "<tr valign=top>" & vbNewLine & "    <td nowrap>" & vbNewLine & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbNewLine & "      <td>"

                                                tree = tree & "<td>"

                                                ' One guide image per ancestor level: a line where
                                                ' that ancestor still has later siblings, and a
                                                ' blank where it was the last child.
                                                If icount1 > 0 Then
                                                    tree = tree & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                Else
                                                    tree = tree & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                End If

                                                If icount2 > 0 Then
                                                    tree = tree & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                Else
                                                    tree = tree & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                End If

                                                If icount3 = 0 Then
                                                    tree = tree & "<IMG src=""" & "img/tickets/bLline.gif" & """ border=0><td>"
                                                Else
                                                    tree = tree & "<IMG src=""" & "img/tickets/bTline.gif" & """ border=0><td>"
                                                End If

                                                If reader3.GetInt32(2) > 0 Then
                                                    tree = tree & "<a href=""" & ScriptSelfName & "?act=listcategories&ID=" & reader3.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""" & "img/tickets/diropen.gif" & """) onMouseOut=(this.src=""" & "img/tickets/dir.gif" & """) border=0></A>"
                                                Else
                                                    tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&ID=" & reader3.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""" & "img/tickets/reddoc.gif" & """) onMouseOut=(this.src=""" & "img/tickets/bluedoc.gif" & """) border=0></A>"
                                                End If

                                                tree = tree & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader3.GetInt32(0) & """>" & Server.HtmlEncode(reader3.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"

                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader3.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=deletecategory&id=" & reader3.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=movecategory&id=" & reader3.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=newcategory&parentid=" & reader3.GetInt32(0) & """><img src=""img/tickets/add.gif"" border=0 alt=""Add Subcategory""></a>"

                                                tree = tree & vbNewLine & "        </tr></table>"

                                                '4 level
                                                If UBound(ids) >= 3 Then
                                                    ' Fourth and deepest level. For a path longer than
                                                    ' four levels, the levels shown are the top four
                                                    ' along the path, counted from the root end of ids.
                                                    If reader3.GetInt32(0) = ids(UBound(ids) - 3) Then

                                                        myQuery4 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 3)
                                                        cmd4 = New OleDbCommand(myQuery4, cn4)
                                                        reader4 = cmd4.ExecuteReader()
                                                        reader4.Read()
                                                        icount4 = reader4.GetInt32(0)
                                                        reader4.Close()

                                                        myQuery4 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 3)
                                                        cmd4 = New OleDbCommand(myQuery4, cn4)
                                                        reader4 = cmd4.ExecuteReader()
                                                        If reader4.HasRows Then

                                                            ' Rows at this level get no Add Subcategory link,
                                                            ' and their children are never listed. Opening a
                                                            ' fourth-level folder therefore shows the same four
                                                            ' levels again.
                                                            Do While reader4.Read()
                                                                icount4 = icount4 - 1

                                                                tree = tree & vbNewLine & "<tr valign=top>" & vbNewLine & "    <td nowrap>" & vbNewLine & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbNewLine & "      <td>"

                                                                tree = tree & "<td>"

                                                                If icount1 > 0 Then
                                                                    tree = tree & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                                Else
                                                                    tree = tree & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                                End If

                                                                If icount2 > 0 Then
                                                                    tree = tree & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                                Else
                                                                    tree = tree & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                                End If

                                                                If icount3 > 0 Then
                                                                    tree = tree & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                                Else
                                                                    tree = tree & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                                End If

                                                                ' Same last-sibling test at the deepest level, using
                                                                ' this level's own count.
                                                                If icount4 = 0 Then
                                                                    tree = tree & "<IMG src=""" & "img/tickets/bLline.gif" & """ border=0><td>"
                                                                Else
                                                                    tree = tree & "<IMG src=""" & "img/tickets/bTline.gif" & """ border=0><td>"
                                                                End If

                                                                If reader4.GetInt32(2) > 0 Then
                                                                    tree = tree & "<a href=""" & ScriptSelfName & "?act=listcategories&ID=" & reader4.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""" & "img/tickets/diropen.gif" & """) onMouseOut=(this.src=""" & "img/tickets/dir.gif" & """) border=0></A>"
                                                                Else
                                                                    tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&ID=" & reader4.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""" & "img/tickets/reddoc.gif" & """) onMouseOut=(this.src=""" & "img/tickets/bluedoc.gif" & """) border=0></A>"
                                                                End If

                                                                tree = tree & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader4.GetInt32(0) & """>" & Server.HtmlEncode(reader4.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"

                                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=editcategory&id=" & reader4.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=deletecategory&id=" & reader4.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                                                                tree = tree & "<a href=""" & ScriptSelfName & "?act=movecategory&id=" & reader4.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"

                                                                tree = tree & vbNewLine & "        </tr></table>"

                                                            Loop
                                                        End If
                                                        ' Each reader is closed before its parent reader
                                                        ' moves on, since the same field and connection are
                                                        ' reused for the next sibling's children.
                                                        reader4.Close()

                                                    End If
                                                End If

                                            Loop
                                        End If
                                        reader3.Close()

                                    End If
                                End If

                            Loop
                        End If
                        reader2.Close()

                    End If
                End If
                'End of cycle, strings added to query should doing into last cycle (if you add self level code you should remove codes marked line and refresh cycle steps)

            Loop
            ' Closes the table that was opened only when the top level had rows.
            tree = tree & vbNewLine & "</table>"
        End If
        reader1.Close()

        ' The whole tree is built as one string and written only after every query has finished.
        Response.Write(tree)
        Response.Write("	</td></tr>")
        Response.Write("	</table>")

        Response.Write("	</td>")
        Response.Write("	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_left_bg.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
        Response.Write("	<td bgcolor=#919B9D><img src=""img/f_right_bg.gif"" width=6 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        ' This link has no parentid, so the new category's parent select opens on Root.
        Response.Write("<br><a href=""?act=newcategory"">Add new category</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")

        ' cn1 is closed last because it carried both the walk up the tree and the top-level
        ' readers.
        cn4.Close()
        cn3.Close()
        cn2.Close()
        cn1.Close()

    End Sub


    ''' <summary>
    ''' Reads the posted category fields, inserts or updates the row according to TypeSave, and
    ''' redirects back to the tree. ID is used only by the UPDATE.
    ''' </summary>
    Public Sub SubmitEditCategoryBtn(ByVal TypeSave As String, ByVal ID As Integer)

        Dim categorydays As Integer
        Dim categorydescription As String
        Dim categoryhours As Integer
        Dim categoryisvisible As Boolean
        Dim categoryminutes As Integer
        Dim categoryname As String

        'Default values
        Dim curr_parent_id As Integer = 0
        categoryname = ""
        categorydescription = ""
        categoryisvisible = False
        categorydays = 0
        categoryhours = 0
        categoryminutes = 0

        If Not IsNothing(Request("category_parent_id")) Then
            ' The Root option posts -1, which becomes 0 here and puts the category at the top
            ' level. Non-numeric text makes Integer.Parse throw and ends the request.
            curr_parent_id = Integer.Parse(Request("category_parent_id"))
            If curr_parent_id < 0 Then curr_parent_id = 0
        Else
            curr_parent_id = 0
        End If

        If Not IsNothing(Request("categoryname")) Then
            categoryname = Request("categoryname")
        Else
            categoryname = ""
        End If

        If Not IsNothing(Request("categorydescription")) Then
            categorydescription = Request("categorydescription")
        Else
            categorydescription = ""
        End If

        If Not IsNothing(Request("categoryisvisible")) Then
            ' Browsers post "on" for a checked box and leave out the field when the box is
            ' unchecked, so a missing field means not visible.
            If Request("categoryisvisible") = "on" Then
                categoryisvisible = True
            End If
        Else
            categoryisvisible = False
        End If

        If Not IsNothing(Request("category_days")) Then
            ' Only negative values are clamped; no upper bound is checked, so values outside the
            ' select's range are stored as posted.
            categorydays = Integer.Parse(Request("category_days"))
            If categorydays < 0 Then categorydays = 0
        Else
            categorydays = 0
        End If

        If Not IsNothing(Request("category_hours")) Then
            ' Hours post as the texts "00" to "23" from the form, and Integer.Parse turns "07"
            ' into 7.
            categoryhours = Integer.Parse(Request("category_hours"))
            If categoryhours < 0 Then categoryhours = 0
        Else
            categoryhours = 0
        End If

        If Not IsNothing(Request("category_minutes")) Then
            ' Minutes post as "00" to "55" in steps of five and are stored as the parsed numbers.
            categoryminutes = Integer.Parse(Request("category_minutes"))
            If categoryminutes < 0 Then categoryminutes = 0
        Else
            categoryminutes = 0
        End If

        'to db
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        If TypeSave = "saveeditedcategory" Then
            ' The numbers and the Boolean are written into the SQL text; the Boolean becomes the
            ' word True or False. The UPDATE does not filter on isdeleted, and the posted parent
            ' is not checked against the tree.
            myQuery1 = "UPDATE tbl_tickets_categories SET parentid=" & curr_parent_id & ", cname=?, cdescription=?, ndays=" & categorydays & ", nhours=" & categoryhours & ", nminutes=" & categoryminutes & ", isvisible=" & categoryisvisible & " WHERE id=" & ID
        ElseIf TypeSave = "savenewcategory" Then
            ' A new row gets no id or isdeleted value from this statement, and the tree lists it
            ' only when isdeleted reads as FALSE.
            myQuery1 = "INSERT INTO tbl_tickets_categories (parentid, cname, cdescription, ndays, nhours, nminutes, isvisible) VALUES (" & curr_parent_id & ", ?, ?, " & categorydays & ", " & categoryhours & ", " & categoryminutes & ", " & categoryisvisible & ")"
        End If
        ' OleDb matches ? placeholders by position, not by name, so the two AddWithValue calls
        ' must stay in the order name, then description, which is the order both statements use.
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@cname", categoryname)
        cmd1.Parameters.AddWithValue("@cdescription", categorydescription)
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' Response.Redirect ends the response, so nothing runs after it, and the browser reloads
        ' the tree showing the saved change.
        Response.Redirect(ScriptSelfName & "?act=listcategories")

    End Sub

    ''' <summary>
    ''' Deletion only sets the flag. Child rows keep their parentid and are not flagged, but the
    ''' tree and the parent select reach categories only through undeleted parents, so those
    ''' children stop appearing there.
    ''' </summary>
    Public Sub DeleteCategoryBtn(ByVal ID As Integer)

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' The id comes from the Delete link's query string after Page_Load's parsing, and the row
        ' is left in the table.
        myQuery1 = "UPDATE tbl_tickets_categories SET isdeleted=TRUE WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.ExecuteNonQuery()

        cn1.Close()

        Response.Redirect(ScriptSelfName & "?act=listcategories")

    End Sub


    ''' <summary>
    ''' Lists every priority row ordered by id, each with a link to its edit form. This query has no
    ''' isdeleted filter, while DisplayFormEditPrior loads only undeleted rows.
    ''' </summary>
    Public Sub DisplayListPrior()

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
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Prior list&nbsp;</td>")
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
        Response.Write("		<td >&nbsp;Prior Code:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Description:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Color:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' All three text columns are read with GetString, so each row is expected to have a name,
        ' description and color.
        myQuery1 = "SELECT id, name, description, color FROM tbl_tickets_priorities ORDER BY id ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()

        Do While reader1.Read()
            ' Stored values may hold &#039; from SubmitEditPriorBtn. HtmlDecode first turns that
            ' back into an apostrophe, then HtmlEncode escapes the text once for output, so the
            ' entity is not shown literally.
            Response.Write("<tr bgcolor=#FFFFFF valign=top><td ><nobr><a href=""?act=editprior&id=" & reader1.GetInt32(0) & """>" & _
            "<img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle><a>" & reader1.GetInt32(0) & "</td><td width=2> </td><td>" & _
            Server.HtmlEncode(Server.HtmlDecode(reader1.GetString(1))) & "</td><td width=2> </td><td>" & _
            Server.HtmlEncode(Server.HtmlDecode(reader1.GetString(2))) & "</td><td width=2> </td><td>" & _
            Server.HtmlEncode(Server.HtmlDecode(reader1.GetString(3))) & "</td>")
            ' The Action column is written empty; editing is reached through the link on the id.
            Response.Write("<td width=2> </td><td nowrap width=5%>&nbsp; </td><td width=2> </td></tr>")
        Loop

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
        ' These icons are fixed images and links; the list itself is not split into pages.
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
        ' Opens the priority form with no id, so Page_Load passes 0 and the form starts empty as a
        ' new priority.
        Response.Write("<br><a href=""?act=newprior"">Add prior</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")

    End Sub


    ''' <summary>
    ''' Writes the add or edit form for one priority. ID 0 finds no row and leaves the fields empty,
    ''' and the hidden act leads the post to SubmitEditPriorBtn.
    ''' </summary>
    Public Sub DisplayFormEditPrior(ByVal TypeForm As String, ByVal ID As Integer)

        Dim priorname, priordescription, priorcolor As String

        priorname = ""
        priordescription = ""
        priorcolor = ""

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' Only undeleted rows load. Any other id gives empty fields, and a save with that id then
        ' updates whatever row has it.
        myQuery1 = "SELECT name, description, color FROM tbl_tickets_priorities WHERE isdeleted=FALSE AND id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()

        If reader1.HasRows Then
            reader1.Read()
            ' Each column is null-checked so that a missing value keeps its empty default.
            If Not reader1.IsDBNull(0) Then priorname = reader1.GetString(0)
            If Not reader1.IsDBNull(1) Then priordescription = reader1.GetString(1)
            If Not reader1.IsDBNull(2) Then priorcolor = reader1.GetString(2)
        End If

        reader1.Close()

        ' The save action goes into the hidden act field below, and Page_Load routes it to
        ' SubmitEditPriorBtn.
        If TypeForm = "newprior" Then
            TypeForm = "savenewprior"
        ElseIf TypeForm = "editprior" Then
            TypeForm = "saveeditedprior"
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
        ' Posts back to this page as multipart/form-data, and the save step reads the fields
        ' through Request by name.
        Response.Write("<form name=""editresourceform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")

        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        ' Used only in the UPDATE's WHERE clause; for a new priority the 0 is ignored.
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        If ID = 0 Then
            Response.Write("Add new prior")
        ElseIf ID > 0 Then
            Response.Write("View/Update prior")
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

        Response.Write("			<tr><td width=100%>" & " Prior Code (shot name)" & "</td></tr>")
        ' Decoding first turns a stored &#039; back into an apostrophe, and encoding then makes
        ' the value fit inside the quoted attribute, so the field shows the text as typed.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(Server.HtmlDecode(priorname)) & """ type=""text"" id=""priorname"" name=""priorname"" style=""width: 100%"" maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%>" & " Description" & "</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(Server.HtmlDecode(priordescription)) & """ type=""text"" id=""priordescription"" name=""priordescription"" style=""width: 100%"" maxlength=250></td></tr>")

        Response.Write("			<tr><td width=100%>" & " Color" & "</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(Server.HtmlDecode(priorcolor)) & """ type=""text"" id=""priorcolor"" name=""priorcolor"" style=""width: 100%"" maxlength=250></td></tr>")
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
        Response.Write("	<input type=""image"" id=""submiteditresourcebutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        ' Returns to the list without saving; only the image button posts the form.
        Response.Write("<br><a href=""?act=listprior"">Return to prior list</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")

        Response.Write("</form>")

        ' The only reader was closed right after the load, so the connection can close here.
        cn1.Close()

    End Sub

    ''' <summary>
    ''' Reads the posted priority fields, turns apostrophes into entities, inserts or updates the
    ''' row according to TypeSave, and redirects to the list. ID is used only by the UPDATE.
    ''' </summary>
    Public Sub SubmitEditPriorBtn(ByVal TypeSave As String, ByVal ID As Integer)

        Dim priorname, priordescription, priorcolor As String

        'Default values
        priorname = ""
        priordescription = ""
        priorcolor = ""

        If Not IsNothing(Request("priorname")) Then
            priorname = Request("priorname")
        Else
            priorname = ""
        End If

        If Not IsNothing(Request("priordescription")) Then
            priordescription = Request("priordescription")
        Else
            priordescription = ""
        End If

        If Not IsNothing(Request("priorcolor")) Then
            priorcolor = Request("priorcolor")
        Else
            priorcolor = ""
        End If

        'remove single quoutes
        Dim exp_remove_ampersand As Regex = New Regex("'")
        priorname = exp_remove_ampersand.Replace(priorname, "&#039;")
        priordescription = exp_remove_ampersand.Replace(priordescription, "&#039;")
        priorcolor = exp_remove_ampersand.Replace(priorcolor, "&#039;")

        'to db
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        If TypeSave = "saveeditedprior" Then
            ' Unlike the category save, all three text values go in through placeholders.
            myQuery1 = "UPDATE tbl_tickets_priorities SET name=?, description=?, color=? WHERE id=" & ID
        ElseIf TypeSave = "savenewprior" Then
            myQuery1 = "INSERT INTO tbl_tickets_priorities (name, description, color) VALUES (?, ?, ?)"
        End If

        cmd1 = New OleDbCommand(myQuery1, cn1)
        ' OleDb binds these by position, so their order must match the ? order, name, description
        ' and color, in both statements.
        cmd1.Parameters.AddWithValue("@name", priorname)
        cmd1.Parameters.AddWithValue("@description", priordescription)
        cmd1.Parameters.AddWithValue("@color", priorcolor)
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' Response.Redirect ends the response, so the browser reloads the priority list and
        ' nothing after this runs.
        Response.Redirect(ScriptSelfName & "?act=listprior")

    End Sub

End Class
