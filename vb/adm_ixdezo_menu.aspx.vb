' Runs an admin page for a menu tree in tbl_main_menu, where each row names its parent by parentid
' and 0 marks the top level. Page_Load reads act, id and parentid and hands control to one
' handler: the edit form, the tree listing, the save or the soft delete. The form posts back here
' with a save action, and save and delete redirect to the listing, whose links lead back to the
' form and the delete. The form and the listing walk up to four levels with nested readers, which
' is why there are four shared connections and readers.
Imports System.Data.OleDb
Imports System.Web.UI


''' <summary>
''' Only one handler runs per request, and each handler opens and closes its own connections from
''' the shared fields below. A handler must therefore be done with a reader before it reuses the
''' same field for another query.
''' </summary>
Public Class IXDEZOMenuAdmClass
    Inherits Page

    ''' <summary>
    ''' One connection per tree level. In ADO.NET an open data reader keeps its connection busy, so
    ''' the nested loops in the form and the listing need a separate connection for each reader that
    ''' is open at the same time.
    ''' </summary>
    Dim cn1, cn2, cn3, cn4 As OleDbConnection
    ''' <summary>
    ''' Commands, query texts and readers are numbered to match the connection they run on. Level 2
    ''' always uses cmd2, myQuery2, reader2 and cn2.
    ''' </summary>
    Dim cmd1, cmd2, cmd3, cmd4 As OleDbCommand
    Dim myQuery1, myQuery2, myQuery3, myQuery4 As String
    Dim reader1, reader2, reader3, reader4 As OleDbDataReader
    ''' <summary>
    ''' All four hold the same connection string, which Page_Load copies from myConn1.
    ''' </summary>
    Dim myConn1, myConn2, myConn3, myConn4 As String

    'define ScriptSelfName
    Dim ScriptSelfName As String = "adm_ixdezo_menu.aspx"

    ''' <summary>
    ''' Used only by DisplayListMenu. i is the next free slot in ids and starts at zero with each
    ''' new page instance.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' The ID path of the selected item, from the item itself up to the root of the walk.
    ''' </summary>
    Dim ids() As Integer

    ''' <summary>
    ''' Parses the request and calls exactly one handler. When act matches none of the known values
    ''' it writes nothing and the response stays empty.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As EventArgs)

        ' Read once per request. The copies let each level's connection be built from its own
        ' variable.
        myConn1 = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString")
        myConn2 = myConn1
        myConn3 = myConn1
        myConn4 = myConn1

        'define variables
        Dim TypeAction As String
        Dim ItemID, ParentItemID As Integer

        ' Request searches the query string and the posted form, so act comes either from a link
        ' or from the hidden field of the edit form.
        If Not IsNothing(Request("act")) Then
            TypeAction = Request("act")
        Else
            TypeAction = ""
        End If

        If Not IsNothing(Request("id")) Then
            ' Integer.Parse throws on an empty or non-numeric value, so a malformed id ends the
            ' request here before any handler runs. Negative values are clamped to 0, which the
            ' form treats as a new item and the listing as the plain top level.
            ItemID = Integer.Parse(Request("id"))
            If ItemID < 0 Then
                ItemID = 0
            End If
        Else
            ItemID = 0
        End If

        If Not IsNothing(Request("parentid")) Then
            ' Parsed like id. Only the form uses it, where it preselects the parent when no
            ' existing row is loaded, as the Add Subitem links of the listing do.
            ParentItemID = Integer.Parse(Request("parentid"))
            If ParentItemID < 0 Then
                ParentItemID = 0
            End If
        Else
            ParentItemID = 0
        End If

        ' Move has no handler of its own. It opens the ordinary edit form, and choosing another
        ' parent there and saving rewrites parentid, which moves the item.
        If TypeAction = "movemenu" Then TypeAction = "editmenu"
        ' The two form actions differ only in the save action the form posts back. The two save
        ' actions differ only in INSERT versus UPDATE.
        If ((TypeAction = "newmenu") Or (TypeAction = "editmenu")) Then
            Call DisplayFormEditMenu(TypeAction, ItemID, ParentItemID)
        ElseIf (TypeAction = "listmenu") Then
            Call DisplayListMenu(ItemID)
        ElseIf ((TypeAction = "savenewmenu") Or (TypeAction = "saveeditedmenu")) Then
            Call SubmitEditMenuBtn(TypeAction, ItemID)
        ElseIf (TypeAction = "deletemenu") Then
            Call DeleteMenuBtn(ItemID)
        End If

    End Sub

    ''' <summary>
    ''' Writes the add/edit form. It loads the row for ID if one exists, fills the fields from it
    ''' and builds a parent drop-down from the first four tree levels. The form posts back to this
    ''' page with the matching save action.
    ''' </summary>
    Sub DisplayFormEditMenu(ByVal TypeForm As String, ByVal ID As Integer, ByVal ParentID As Integer)

        Dim intParentIDCurrent As Integer = 0
        Dim strItemnameCurrent As String = ""
        Dim strItemurlCurrent As String = ""
        Dim strItemisdisableCurrent As String = ""
        Dim strItemisvisibleCurrent As String = ""

        ' Default for the preselected parent when no row is loaded. For example, ID 0 with
        ' parentid 5 from an Add Subitem link preselects item 5. A loaded row overrides this with
        ' its own stored parent.
        intParentIDCurrent = ParentID

        ' All four connections stay open until the end of the method because the parent drop-down
        ' nests four readers at once.
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        cn2 = New OleDbConnection(myConn2)
        cn2.Open()
        cn3 = New OleDbConnection(myConn3)
        cn3.Open()
        cn4 = New OleDbConnection(myConn4)
        cn4.Open()

        'get info about current menu item if edit
        myQuery1 = "SELECT parentid, itemname, itemurl, isdisable, isvisible FROM tbl_main_menu WHERE isdeleted=FALSE AND id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        ' With no matching row, as for ID 0 or a deleted item, every field keeps its empty default
        ' and only the parent from the request remains.
        If reader1.HasRows Then

            reader1.Read()
            ' Each column is read only when not NULL, so a NULL name or link shows as an empty box
            ' instead of throwing.
            If Not reader1.IsDBNull(0) Then intParentIDCurrent = reader1.GetInt32(0)
            If Not reader1.IsDBNull(1) Then strItemnameCurrent = reader1.GetString(1)
            If Not reader1.IsDBNull(2) Then strItemurlCurrent = reader1.GetString(2)
            ' The marker is spliced straight into the input tag. A true flag renders the box
            ' checked, while false or NULL leaves it unchecked.
            If Not reader1.IsDBNull(3) Then If reader1.GetBoolean(3) = True Then strItemisdisableCurrent = " checked"
            If Not reader1.IsDBNull(4) Then If reader1.GetBoolean(4) = True Then strItemisvisibleCurrent = " checked"

        End If
        ' Must close here because reader1 and cn1 are reused for the parent list below.
        reader1.Close()

        ' Maps the display action to the save action the form posts back, which Page_Load then
        ' routes to SubmitEditMenuBtn.
        If TypeForm = "newmenu" Then
            TypeForm = "savenewmenu"
        ElseIf TypeForm = "editmenu" Then
            TypeForm = "saveeditedmenu"
        End If

        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IOS Intranet Organizer System CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("<script language=""JavaScript"" src=""lists.js""></script>")
        Response.Write("</head>")
        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" rightmargin=""0"" bottommargin=""0"" marginwidth=""0"" marginheight=""0"">")

        'show form
        Response.Write("<form name=""editmenuform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")
        ' Carries the save action chosen above back through the post.
        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        ' Keeps the item's ID across the post so the save updates the same row. For a new item it
        ' is 0.
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")

        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' ID was clamped to zero or more, so one of the two titles is always written.
        If ID = 0 Then
            Response.Write("Add new menu item")
        ElseIf ID > 0 Then
            Response.Write("View/Update menu item")
        End If

        Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=""100%"" background=""img/f_passive_blank.gif""><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        ' BODY
        Response.Write("<table width=""100%"" border=""0"" cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")

        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=5>")
        Response.Write("	<tr><td bgcolor=#EFF0EB width=100%>")

        Response.Write("		<table width=""100%"" border=0 cellspacing=0 cellpadding=3>")
        Response.Write("			<tr><td width=100%> Menu item title</td></tr>")
        ' HtmlEncode lets a stored name that contains quotes or angle brackets show as text inside
        ' the value attribute.
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(strItemnameCurrent) & """ type=""text"" id=""menuname"" name=""menuname"" style=""width: 100%"" maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%> Parent menu item <select id=""menu_parent_id"" name=""menu_parent_id"">")

        ' -1 stands for the top level, because SubmitEditMenuBtn clamps any negative parent to 0.
        ' Browsers show the first option when no later option is marked selected, which happens
        ' when the current parent is 0.
        Response.Write("			<option value=""-1"">Not selected</option>")

        ' Level 1 of the parent list: live items directly under the top, sorted by name.
        myQuery1 = "SELECT id, parentid, itemname FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=0 ORDER BY itemname ASC"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows Then

            While reader1.Read()

                'selfinalize values
                If Not reader1.IsDBNull(0) And Not reader1.IsDBNull(1) And Not reader1.IsDBNull(2) Then

                    ' The edited item is left out so it cannot become its own parent. Its children
                    ' are still queried below so the exclusion can follow them down.
                    If reader1.GetInt32(0) <> ID Then
                        Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                        If reader1.GetInt32(0) = intParentIDCurrent Then Response.Write(" selected")
                        Response.Write(">" & Server.HtmlEncode(reader1.GetString(2)) & "</option>")
                    End If

                    'loop by 2nd level
                    myQuery2 = "SELECT id, parentid, itemname FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=" & reader1.GetInt32(0) & " ORDER BY itemname ASC"
                    cmd2 = New OleDbCommand(myQuery2, cn2)
                    reader2 = cmd2.ExecuteReader()
                    If reader2.HasRows Then
                        While reader2.Read()

                            'selfinalize values
                            If Not reader2.IsDBNull(0) And Not reader2.IsDBNull(1) And Not reader2.IsDBNull(2) Then

                                ' A level-2 row is written only when neither it nor its level-1
                                ' parent is the edited item, which keeps the edited item's subtree
                                ' out of the choices. For example, editing item 4 hides 4 and
                                ' every child of 4.
                                If reader2.GetInt32(0) <> ID And reader1.GetInt32(0) <> ID Then
                                    Response.Write("<option value=""" & reader2.GetInt32(0) & """")
                                    If reader2.GetInt32(0) = intParentIDCurrent Then Response.Write(" selected")
                                    ' Four non-breaking spaces per level indent the option text,
                                    ' the only sign of depth in a plain select.
                                    Response.Write(">&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(reader2.GetString(2)) & "</option>")
                                End If

                                'loop by 3rd level
                                myQuery3 = "SELECT id, parentid, itemname FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=" & reader2.GetInt32(0) & " ORDER BY itemname ASC"
                                cmd3 = New OleDbCommand(myQuery3, cn3)
                                reader3 = cmd3.ExecuteReader()
                                If reader3.HasRows Then
                                    While reader3.Read()

                                        'selfinalize values
                                        If Not reader3.IsDBNull(0) And Not reader3.IsDBNull(1) And Not reader3.IsDBNull(2) Then

                                            ' Same exclusion, now checking the row and its two
                                            ' ancestors.
                                            If reader3.GetInt32(0) <> ID And reader2.GetInt32(0) <> ID And reader1.GetInt32(0) <> ID Then
                                                Response.Write("<option value=""" & reader3.GetInt32(0) & """")
                                                If reader3.GetInt32(0) = intParentIDCurrent Then Response.Write(" selected")
                                                Response.Write(">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(reader3.GetString(2)) & "</option>")
                                            End If

                                            'loop by 4rd level
                                            myQuery4 = "SELECT id, parentid, itemname FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=" & reader3.GetInt32(0) & " ORDER BY itemname ASC"
                                            ' Deepest level offered. Items at level 5 and below
                                            ' never appear as parent choices, and their subtrees
                                            ' are not queried.
                                            cmd4 = New OleDbCommand(myQuery4, cn4)
                                            reader4 = cmd4.ExecuteReader()
                                            If reader4.HasRows Then
                                                While reader4.Read()

                                                    'selfinalize values
                                                    If Not reader4.IsDBNull(0) And Not reader4.IsDBNull(1) And Not reader4.IsDBNull(2) Then

                                                        ' Written only when neither the row nor any of its
                                                        ' three ancestors is the edited item.
                                                        If reader4.GetInt32(0) <> ID And reader3.GetInt32(0) <> ID And reader2.GetInt32(0) <> ID And reader1.GetInt32(0) <> ID Then
                                                            Response.Write("<option value=""" & reader4.GetInt32(0) & """")
                                                            If reader4.GetInt32(0) = intParentIDCurrent Then Response.Write(" selected")
                                                            Response.Write(">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(reader4.GetString(2)) & "</option>")
                                                        End If

                                                    End If
                                                End While
                                            End If
                                            ' Each inner reader is closed before the outer reader
                                            ' moves to its next row, so the same connection is
                                            ' free for the next child query.
                                            reader4.Close()

                                        End If
                                    End While
                                End If
                                reader3.Close()

                            End If
                        End While
                    End If
                    reader2.Close()

                End If
            End While
        End If
        reader1.Close()

        ' Closes the select after all levels have been written.
        Response.Write("			</select></td></tr>")
        Response.Write("			<tr><td width=100%> Menu item Link</td></tr>")
        Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(strItemurlCurrent) & """ type=""text"" id=""menu_url"" name=""menu_url"" style=""width: 100%"" maxlength=250></td></tr>")
        Response.Write("			<tr><td width=100%> Is menu item disabled</td></tr>")
        ' The checkbox has no value attribute, so a checked box is posted as on, which
        ' SubmitEditMenuBtn tests for.
        Response.Write("			<tr><td width=100%><input type=checkbox id=""menuisdisabled"" name=""menuisdisabled""" & strItemisdisableCurrent & "> (Need check if you want users view this menu item as disabled, othewise menu item will be enabled)</td></tr>")
        Response.Write("			<tr><td width=100%> Is Menu item visible</td></tr>")
        Response.Write("			<tr><td width=100%><input type=checkbox id=""menuisvisible"" name=""menuisvisible""" & strItemisvisibleCurrent & "> (Need check if you want users view this menu item, othewise menu item dont be displayed)</td></tr>")
        Response.Write("		</table>")

        Response.Write("	</td></tr>")
        Response.Write("	</table>")


        ' /BODY
        Response.Write("	<td background=""img/f_right_bg.gif""><img src=""img/pix.gif"" width=6 height=1 border=0></td>")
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
        ' An image input submits the form like a submit button, posting to ScriptSelfName with the
        ' hidden act and id.
        Response.Write("	<input type=""image"" id=""submiteditmenubutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("<br><a href=""?act=listmenu"">Return to menu tree</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
        Response.Write("</form>")

        ' Connections close in reverse order of opening. Every reader is already closed at this
        ' point.
        cn4.Close()
        cn3.Close()
        cn2.Close()
        cn1.Close()

    End Sub

    ''' <summary>
    ''' Draws the menu tree as nested tables. The top level is always shown, and only the branch
    ''' leading to ID is expanded, down to four levels. Each row links to listing, editing,
    ''' deleting, moving and, above level 4, adding a subitem.
    ''' </summary>
    Sub DisplayListMenu(ByVal ID As Integer)

        ' Same no-cache headers as the form, so browsers are told not to cache the tree that save
        ' and delete redirect to.
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IOS Intranet Organizer System CMS</TITLE>")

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
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;Menu tree&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td width=100% background=""img/f_passive_blank.gif"" ><img src=""img/pix.gif"" width=1 height=30 border=0></td>")
        Response.Write("<td><img src=""img/f_corner_right.gif"" width=6 height=30 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        Response.Write("<table width=""100%"" border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("	<td background=""img/f_left_bg.gif""><img src=""img/pix.gif"" width=5 height=1 border=0></td>")
        Response.Write("	<td width=100%>")
        Response.Write("	<table width=""100%"" border=0 cellspacing=0 cellpadding=12>")
        Response.Write("	<tr><td bgcolor=white width=100% align=left class=medium>&nbsp;")

        ' cn1 alone serves the path walk. The other three connections are only needed for the
        ' nested expansion below.
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        'add current (selected) id position to ID-path arry variable
        Dim currentID As Integer = ID
        ' ids(0) holds the selected item itself, and the loop appends each ancestor after it.
        ReDim Preserve ids(0)
        ids(0) = currentID
        ' i now points at the next free slot of ids.
        i = i + 1

        'generate ID-path (buidl arry with id path form top element to current element
        While currentID > 0
            myQuery1 = "SELECT id, parentid FROM tbl_main_menu WHERE isdeleted=FALSE AND id=" & currentID
            cmd1 = New OleDbCommand(myQuery1, cn1)
            reader1 = cmd1.ExecuteReader()
            If reader1.HasRows Then
                reader1.Read()
                currentID = reader1.GetInt32(1)
                ReDim Preserve ids(i)
                ids(i) = currentID
                i = i + 1
            Else
                currentID = 0
            End If
            reader1.Close()
        End While

        'Отображение меню по его ID-пути (каждый массив id ID-пути будет для этого браться как родительский параметр и отображаться текущее положение в дереве)
        cn2 = New OleDbConnection(myConn2)
        ' The three extra connections are opened only after the path walk, which needs just cn1.
        cn2.Open()
        cn3 = New OleDbConnection(myConn3)
        cn3.Open()
        cn4 = New OleDbConnection(myConn4)
        cn4.Open()

        Dim textlistmenu As String = ""

        'Number of menu elements
        myQuery1 = "SELECT COUNT(*) FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=" & ids(UBound(ids))
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        reader1.Read()
        Dim table1count As Integer = reader1.GetInt32(0)
        reader1.Close()

        ' The third column counts each row's live children and picks between a folder icon that
        ' expands that item and a document icon that opens its form. The COUNT above uses the same
        ' filter, so it equals the number of rows read here.
        myQuery1 = "SELECT a.id, a.itemname, (SELECT COUNT(*) FROM tbl_main_menu b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_main_menu a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids))
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows Then

            'start of menu
            textlistmenu = textlistmenu & vbCrLf & "<table border=0 cellspacing=0 cellpadding=0>" & vbCrLf

            'List through the results
            While reader1.Read()

                'If not last section - draw vertical lines for previous levels
                table1count = table1count - 1

                ' table1count counts down to 0 on the last row. Example: with three top-level
                ' items the rows see 2, 1 and 0, giving two T connectors and a closing L.
                textlistmenu = textlistmenu & vbCrLf & "<tr valign=top>" & vbCrLf & "    <td nowrap>" & vbCrLf & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbCrLf & "      <td>"

                If table1count = 0 Then
                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bLline.gif"" border=0><td>"
                Else
                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bTline.gif"" border=0><td>"
                End If

                'Root drop-down button
                If reader1.GetInt32(2) > 0 Then
                    'Has have children menu items
                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=listmenu&ID=" & reader1.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""img/tickets/diropen.gif"") onMouseOut=(this.src=""img/tickets/dir.gif"") border=0></A>"
                Else
                    'No children menu items
                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&ID=" & reader1.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""img/tickets/reddoc.gif"") onMouseOut=(this.src=""img/tickets/bluedoc.gif"") border=0></A>"
                End If

                'Folder description
                textlistmenu = textlistmenu & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader1.GetInt32(0) & """>" & Server.HtmlEncode(reader1.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"
                ' The name link and the edit icon both open the form. The icon links above spell
                ' ID in capitals, which still reaches Page_Load because request keys are matched
                ' without regard to case.
                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader1.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=deletemenu&id=" & reader1.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=movemenu&id=" & reader1.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                ' Add Subitem passes this row as parentid and no id, so the new form preselects
                ' this row as parent.
                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=newmenu&parentid=" & reader1.GetInt32(0) & """><img src=""img/tickets/add.gif"" border=0 alt=""Add Subitem""></a>"
                textlistmenu = textlistmenu & vbCrLf & "        </tr></table>"

                'Вывод дочернего подменю - таблица level2
                'если только подменю данного пункта является активным
                If UBound(ids) >= 1 Then
                    ' Expands this row only when it is the next step on the path, since
                    ' ids(UBound(ids) - 1) is the level-1 ancestor of the selected item or the
                    ' item itself. With ids = {7, 3, 0}, item 3 is expanded.
                    If reader1.GetInt32(0) = ids(UBound(ids) - 1) Then

                        'Количество записей в таблице level2
                        myQuery2 = "SELECT COUNT(*) FROM tbl_main_menu a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 1)
                        ' Child count of the expanded item, used like table1count to place the
                        ' closing L at level 2.
                        cmd2 = New OleDbCommand(myQuery2, cn2)
                        reader2 = cmd2.ExecuteReader()
                        reader2.Read()
                        Dim table2count As Integer = reader2.GetInt32(0)
                        reader2.Close()

                        myQuery2 = "SELECT id, itemname, (SELECT COUNT(*) FROM tbl_main_menu b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_main_menu a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 1)
                        cmd2 = New OleDbCommand(myQuery2, cn2)
                        reader2 = cmd2.ExecuteReader()

                        If reader2.HasRows Then
                            'List through the results
                            While reader2.Read()

                                'If not last section - draw vertical lines for previous levels
                                table2count = table2count - 1

                                textlistmenu = textlistmenu & vbCrLf & "<tr valign=top>" & vbCrLf & "    <td nowrap>" & vbCrLf & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbCrLf & "      <td>"

                                textlistmenu = textlistmenu & "<td>"
                                ' Left column for level 1: a vertical line while table1count shows
                                ' more level-1 siblings below the expanded item, otherwise blank.
                                ' Example: when the expanded item is the second of three,
                                ' table1count is 1 and its children get the line.
                                If table1count > 0 Then
                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                Else
                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                End If

                                ' The last child at this level gets the L connector, the others
                                ' get T.
                                If table2count = 0 Then
                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bLline.gif"" border=0><td>"
                                Else
                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bTline.gif"" border=0><td>"
                                End If

                                'Root drop-down button
                                If reader2.GetInt32(2) > 0 Then
                                    'Has have children menu items
                                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=listmenu&ID=" & reader2.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""img/tickets/diropen.gif"") onMouseOut=(this.src=""img/tickets/dir.gif"") border=0></A>"
                                Else
                                    'No children menu items
                                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&ID=" & reader2.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""img/tickets/reddoc.gif"") onMouseOut=(this.src=""img/tickets/bluedoc.gif"") border=0></A>"
                                End If

                                'Folder description
                                textlistmenu = textlistmenu & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader2.GetInt32(0) & """>" & Server.HtmlEncode(reader2.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"
                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader2.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=deletemenu&id=" & reader2.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=movemenu&id=" & reader2.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=newmenu&parentid=" & reader2.GetInt32(0) & """><img src=""img/tickets/add.gif"" border=0 alt=""Add Subitem""></a>"
                                textlistmenu = textlistmenu & vbCrLf & "        </tr></table>"

                                'Вывод дочернего подменю - таблица level3
                                'если только подменю данного пункта является активным
                                If UBound(ids) >= 2 Then
                                    ' Level 3 opens under the level-2 row equal to ids(UBound(ids)
                                    ' - 2). With ids = {7, 3, 0}, that is item 7 itself, so its
                                    ' children show.
                                    If reader2.GetInt32(0) = ids(UBound(ids) - 2) Then

                                        'Количество записей в таблице level3
                                        myQuery3 = "SELECT COUNT(*) FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=" & ids(UBound(ids) - 2)
                                        cmd3 = New OleDbCommand(myQuery3, cn3)
                                        reader3 = cmd3.ExecuteReader()
                                        reader3.Read()
                                        Dim table3count As Integer = reader3.GetInt32(0)
                                        reader3.Close()

                                        myQuery3 = "SELECT id, itemname, (SELECT COUNT(*) FROM tbl_main_menu b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_main_menu a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 2)
                                        cmd3 = New OleDbCommand(myQuery3, cn3)
                                        reader3 = cmd3.ExecuteReader()

                                        If reader3.HasRows Then
                                            'List through the results
                                            While reader3.Read()

                                                'If not last section - draw vertical lines for previous levels
                                                table3count = table3count - 1

                                                textlistmenu = textlistmenu & vbCrLf & "<tr valign=top>" & vbCrLf & "    <td nowrap>" & vbCrLf & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbCrLf & "      <td>"

                                                textlistmenu = textlistmenu & "<td>"
                                                ' The ancestor columns reuse the counters of the
                                                ' enclosing loops, which still hold their values for
                                                ' the row being expanded.
                                                If table1count > 0 Then
                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                Else
                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                End If

                                                If table2count > 0 Then
                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                Else
                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                End If

                                                If table3count = 0 Then
                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bLline.gif"" border=0><td>"
                                                Else
                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bTline.gif"" border=0><td>"
                                                End If

                                                'Root drop-down button
                                                If reader3.GetInt32(2) > 0 Then
                                                    'Has have children menu items
                                                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=listmenu&ID=" & reader3.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""img/tickets/diropen.gif"") onMouseOut=(this.src=""img/tickets/dir.gif"") border=0></A>"
                                                Else
                                                    'No children menu items
                                                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&ID=" & reader3.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""img/tickets/reddoc.gif"") onMouseOut=(this.src=""img/tickets/bluedoc.gif"") border=0></A>"
                                                End If

                                                'Folder description
                                                textlistmenu = textlistmenu & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader3.GetInt32(0) & """>" & Server.HtmlEncode(reader3.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"
                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader3.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=deletemenu&id=" & reader3.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=movemenu&id=" & reader3.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=newmenu&parentid=" & reader3.GetInt32(0) & """><img src=""img/tickets/add.gif"" border=0 alt=""Add Subitem""></a>"
                                                textlistmenu = textlistmenu & vbCrLf & "        </tr></table>"

                                                'Вывод дочернего подменю - таблица level4
                                                'если только подменю данного пункта является активным
                                                If UBound(ids) >= 3 Then
                                                    ' Deepest expansion, which needs at least four
                                                    ' entries in ids. Only the first four levels along
                                                    ' the path are drawn, even when the selected item
                                                    ' lies deeper.
                                                    If reader3.GetInt32(0) = ids(UBound(ids) - 3) Then

                                                        'Количество записей в таблице level4
                                                        myQuery4 = "SELECT COUNT(*) FROM tbl_main_menu WHERE isdeleted=FALSE AND parentid=" & ids(UBound(ids) - 3)
                                                        cmd4 = New OleDbCommand(myQuery4, cn4)
                                                        reader4 = cmd4.ExecuteReader()
                                                        reader4.Read()
                                                        Dim table4count As Integer = reader4.GetInt32(0)
                                                        reader4.Close()

                                                        myQuery4 = "SELECT a.id, a.itemname, (SELECT COUNT(*) FROM tbl_main_menu b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_main_menu a WHERE a.isdeleted=FALSE AND a.parentid=" & ids(UBound(ids) - 3)
                                                        cmd4 = New OleDbCommand(myQuery4, cn4)
                                                        reader4 = cmd4.ExecuteReader()

                                                        If reader4.HasRows Then
                                                            'List through the results
                                                            While reader4.Read()

                                                                'If not last section - draw vertical lines for previous levels
                                                                table4count = table4count - 1

                                                                textlistmenu = textlistmenu & vbCrLf & "<tr valign=top>" & vbCrLf & "    <td nowrap>" & vbCrLf & "    <table border=0 cellspacing=0 cellpadding=0><tr>" & vbCrLf & "      <td>"

                                                                textlistmenu = textlistmenu & "<td>"
                                                                ' Three ancestor columns at this depth, each a line
                                                                ' or blank according to whether that ancestor level
                                                                ' still has siblings to come.
                                                                If table1count > 0 Then
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                                Else
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                                End If

                                                                If table2count > 0 Then
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                                Else
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                                End If

                                                                If table3count > 0 Then
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/biline.gif"" border=0>"
                                                                Else
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/noline.gif"" border=0>"
                                                                End If

                                                                If table4count = 0 Then
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bLline.gif"" border=0><td>"
                                                                Else
                                                                    textlistmenu = textlistmenu & "<IMG src=""img/tickets/bTline.gif"" border=0><td>"
                                                                End If

                                                                'Root drop-down button
                                                                If reader4.GetInt32(2) > 0 Then
                                                                    'Has have children menu items
                                                                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=listmenu&ID=" & reader4.GetInt32(0) & """><IMG src=""img/tickets/dir.gif"" onMouseOver=(this.src=""img/tickets/diropen.gif"") onMouseOut=(this.src=""img/tickets/dir.gif"") border=0></A>"
                                                                Else
                                                                    'No children menu items
                                                                    textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&ID=" & reader4.GetInt32(0) & """><IMG src=""img/tickets/bluedoc.gif"" onMouseOver=(this.src=""img/tickets/reddoc.gif"") onMouseOut=(this.src=""img/tickets/bluedoc.gif"") border=0></A>"
                                                                End If

                                                                'Folder description
                                                                textlistmenu = textlistmenu & "<td valign=bottom nowrap>&nbsp;<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader4.GetInt32(0) & """>" & Server.HtmlEncode(reader4.GetString(1)) & "</a> &middot; &nbsp;&nbsp;&nbsp;&nbsp;"
                                                                ' Level-4 rows get edit, delete and move links but
                                                                ' no Add Subitem link, so the tree offers no way to
                                                                ' add a fifth level. A folder icon still links to
                                                                ' the listing when the row has children.
                                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=editmenu&id=" & reader4.GetInt32(0) & """><img src=""img/tickets/edit.gif"" border=0 alt=""Edit""></a>"
                                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=deletemenu&id=" & reader4.GetInt32(0) & """><img src=""img/tickets/delete.gif"" border=0 alt=""Delete""></a>"
                                                                textlistmenu = textlistmenu & "<a href=""" & ScriptSelfName & "?act=movemenu&id=" & reader4.GetInt32(0) & """><img src=""img/tickets/move.gif"" border=0 alt=""Move""></a>"
                                                                textlistmenu = textlistmenu & vbCrLf & "        </tr></table>"

                                                            End While
                                                        End If
                                                        ' Closed before reader3 advances so cn4 is free for
                                                        ' the next expansion.
                                                        reader4.Close()

                                                    End If
                                                End If

                                            End While
                                        End If
                                        reader3.Close()

                                    End If
                                End If

                            End While
                        End If
                        reader2.Close()

                    End If
                End If

            End While

            ' The outer table is opened and closed only when there is at least one top-level row.
            ' With none, textlistmenu stays empty and the frame is drawn blank.
            textlistmenu = textlistmenu & vbCrLf & "</table>"

        End If
        reader1.Close()

        ' The whole tree goes out in a single write after all readers are done.
        Response.Write("" & textlistmenu)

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

        ' Opens a blank form with parent 0, so the top level is the default for the new item.
        Response.Write("<br><a href=""?act=newmenu"">Add new menu item</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")

        ' Closes in reverse order of opening. cn2 to cn4 were opened after the path walk.
        cn4.Close()
        cn3.Close()
        cn2.Close()
        cn1.Close()

    End Sub

    ''' <summary>
    ''' Stores the posted form: an UPDATE of row ID for saveeditedmenu or an INSERT of a new row for
    ''' savenewmenu, followed by a redirect to the tree listing.
    ''' </summary>
    Sub SubmitEditMenuBtn(ByVal TypeSave As String, ByVal ID As Integer)

        Dim ParentItemID As Integer = 0
        Dim strItemname As String = ""
        Dim strItemurl As String = ""
        Dim IsVisible As Boolean = False
        Dim IsDisabled As Boolean = False

        If Not IsNothing(Request("menu_parent_id")) Then
            ' -1 from the Not selected option becomes 0, a top-level item. Integer.Parse throws on
            ' a non-numeric value, ending the request before anything is written.
            ParentItemID = Integer.Parse(Request("menu_parent_id"))
            If ParentItemID < 0 Then
                ParentItemID = 0
            End If
        Else
            ParentItemID = 0
        End If

        ' An absent field is stored as an empty string, not as NULL.
        If Not IsNothing(Request("menuname")) Then
            strItemname = Request("menuname")
        Else
            strItemname = ""
        End If

        If Not IsNothing(Request("menu_url")) Then
            strItemurl = Request("menu_url")
        Else
            strItemurl = ""
        End If

        ' Browsers leave an unchecked checkbox out of the post entirely, so absence means False
        ' and only the value on means True.
        If Not IsNothing(Request("menuisvisible")) Then
            If Request("menuisvisible") = "on" Then
                IsVisible = True
            End If
        Else
            IsVisible = False
        End If

        If Not IsNothing(Request("menuisdisabled")) Then
            If Request("menuisdisabled") = "on" Then
                IsDisabled = True
            End If
        Else
            IsDisabled = False
        End If

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        If TypeSave = "saveeditedmenu" Then
            ' The update rewrites every editable column, parentid included, which is how a move
            ' takes effect. The flags are concatenated as VB Boolean text, True or False, matching
            ' the TRUE/FALSE literals used by the other queries.
            myQuery1 = "UPDATE tbl_main_menu SET parentid=" & ParentItemID & ", itemname=?, itemurl=?, isvisible=" & IsVisible & ", isdisable=" & IsDisabled & " WHERE id=" & ID
        ElseIf TypeSave = "savenewmenu" Then
            ' The new row gets no explicit isdeleted value.
            myQuery1 = "INSERT INTO tbl_main_menu (parentid, itemname, itemurl, isvisible, isdisable) VALUES (" & ParentItemID & ", ?, ?, " & IsVisible & ", " & IsDisabled & ")"
        End If
        ' OleDb binds the ? placeholders by position, not by name. The two AddWithValue calls must
        ' stay in the order itemname, itemurl to match both statements.
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@itemname", strItemname)
        cmd1.Parameters.AddWithValue("@itemurl", strItemurl)
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' Response.Redirect ends this request and sends the browser to the top of the tree,
        ' without the id of the saved item.
        Response.Redirect(ScriptSelfName & "?act=listmenu")

    End Sub

    ''' <summary>
    ''' Soft-deletes one item by flagging it, so its row stays in the table.
    ''' </summary>
    Sub DeleteMenuBtn(ByVal ID As Integer)

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' Children are not flagged. However, every tree query starts at parentid 0 and follows
        ' only undeleted rows, so they drop out of both the listing and the parent drop-down.
        myQuery1 = "UPDATE tbl_main_menu SET isdeleted=TRUE, isvisible=FALSE WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.ExecuteNonQuery()

        cn1.Close()

        ' Returns to the top-level listing, ending this request.
        Response.Redirect(ScriptSelfName & "?act=listmenu")
    End Sub

End Class
