' Produces the organizer's main page by writing raw HTML and script through Response.Write instead
' of server controls. Page_Load first reads the connection string, then GetMainMenuItems walks
' tbl_main_menu from the top-level rows, ParentID 0. For every item whose GetParent check finds
' visible children it recurses through GetMenuItems, and all the generated markup gathers in the
' shared field lb_MenuText. PrintMainMenuPage then writes the head, the client scripts, the header
' image chosen in tbl_configs, the collected menu markup, the constructor call that builds the
' client menu over that markup, and the central_frame iframe that menu clicks load pages into. The
' build must finish before printing, and the markup must come before the constructor call, because
' the client code reads element ids and rm* attributes back out of the document.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Configuration

''' <summary>
''' Page whose whole response is written by hand; its fields carry the connection string and the
''' finished menu markup from the build step in Page_Load to the print step.
''' </summary>
Public Class IOSClass
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Connection, command, query and reader used only by PrintMainMenuPage for the header-image
    ''' lookup; the menu helpers declare their own locals, so their nested readers never share these
    ''' objects.
    ''' </summary>
    Dim cn1 As OleDbConnection, cmd1 As OleDbCommand, myQuery1 As String, reader1 As OleDbDataReader
    ''' <summary>
    ''' Filled from the ConnectionString app setting in Page_Load; every other method builds its
    ''' OleDbConnection from it, so it must be set before any of them runs.
    ''' </summary>
    Dim myConn1 As String
    ''' <summary>
    ''' Grows as each submenu span and finally the top-level span are appended; it starts as
    ''' Nothing, which &amp;= treats as an empty string, and PrintMainMenuPage writes it out whole.
    ''' </summary>
    Dim lb_MenuText As String
    ''' <summary>
    ''' The number appended to Radmenu to name both the root span and the single client object,
    ''' Radmenu172, that every generated handler calls.
    ''' </summary>
    Dim NumMenu As Integer = 172

    ''' <summary>
    ''' Runs two phases in a fixed order: build all menu markup into lb_MenuText, then emit the page
    ''' around it.
    ''' </summary>
    Sub Page_Load(Sender As Object, E As EventArgs)
        'инициализация переменных и подключения к БД
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")

        ' Top-level rows have ParentID 0, as adm_ixdezo_menu.aspx saves them; NumMenu is the id
        ' suffix, so the root span becomes Radmenu172 and its items Radmenu172_i0,
        ' Radmenu172_i1 and so on. The Integer suffix is converted to a String by the call.
        GetMainMenuItems(0, NumMenu)

        ' Must come after the build, because it writes lb_MenuText exactly as it stands at this
        ' point.
        PrintMainMenuPage()

    End Sub
    '---------------------------------------------------------------------------------------------------------- 
    'пишем код страницы
    Sub PrintMainMenuPage()
        ' Writes the complete HTML document in a fixed order: head, scripts, header image, menu
        ' markup, the script that creates the client menu over that markup, the content frame and
        ' the footer. Nothing is rendered by server controls, so the order of these writes is the
        ' order of the page.
        Response.Write("<html><head>")
        'обявляем таблицы стилей
        Response.Write("<link rel=""stylesheet"" type=""text/css"" href=""menu.css"">" & vbCrLf)
        Response.Write("<link rel=""stylesheet"" type=""text/css"" href=""mian.css"">" & vbCrLf)

        ' Declares windows-1251 as the page's character set; browsers use it to decode the menu
        ' names and other text written below.
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<title>IOS - Intranet Organizer</title>")

        Response.Write("</head>")

        ' After load, widens the menu's top table, written with a fixed 700px width, to the top
        ' window's body scroll width minus 100; for example a scrollWidth of 1124 gives 1024. It
        ' finds the table by the MainMenuTable id that GetMainMenuItems writes.
        Response.Write("<body " & _
          "onload=""top.document.getElementById('MainMenuTable').style.width=top.docume" & _
          "nt.body.scrollWidth-100;"">")
        ' Plain HTML form with no runat attribute; the client ShowOverlay code inserts its overlay
        ' frames into document.forms[0] when a form exists, and this is that form.
        Response.Write("<form>")


        ' Both script blocks only define functions and prototypes, so they can come before the
        ' markup; the constructor call that uses them is written later, after the menu markup.
        DisplayRadMenuJS()

        DisplayRadNavigationJS()


        ' Stays 0 when tbl_configs has no row or the column is NULL, and the image request below
        ' then asks showphoto.aspx for id 0.
        Dim ID_Img As Integer = 0

        'открчываем соединение,читаем из таблицы настроек id фала заголовка
        cn1 = New OleDbConnection(myConn1)
        ' Opens its own connection from myConn1; every connection used by the menu build has
        ' already been closed by then.
        cn1.Open()
        myQuery1 = "SELECT filemainheaderID FROM tbl_configs"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()

        ' Only one row is read. If tbl_configs holds several, the first one the provider returns
        ' is used, and the query has no ORDER BY to decide which one that is.
        If reader1.HasRows Then
            reader1.Read()
            If Not reader1.IsDBNull(0) Then
                ' GetInt32 expects the column to already hold a 32-bit integer; another numeric
                ' type raises an InvalidCastException here instead of being converted.
                ID_Img = reader1.GetInt32(0)
            End If
        End If
        reader1.Close()
        cn1.Close()

        Response.Write("<table width=80% align=center><tr><td width=100%>")
        ' The header image is served by showphoto.aspx and addressed by the id just read; the
        ' number is concatenated straight into the query string.
        Response.Write("<img align=center src=""showphoto.aspx?id=" & ID_Img & """>")
        Response.Write("</td></tr></table>")

        ' This second table holds the menu: the submenu spans first, in the order the recursion
        ' appended them, then the root span with the bar, all taken from lb_MenuText.
        Response.Write("<table width=80% cellspacing=5 cellpadding=5 align=center><tr><td width=100%>")

        'пищем главное меню
        Response.Write(lb_MenuText)

        ' Creates the client menu only after lb_MenuText is in the document, because the RadMenu
        ' constructor calls PopulateGroup, which looks up Radmenu172 and every rmChild id with
        ' getElementById. The three false arguments turn off context mode, overlay frames and
        ' output-cache mode, so the keyboard handler is installed. ShadowColor takes effect only
        ' when ShadowWidth is above zero on a browser detected as IE6, and the constructor leaves
        ' ShadowWidth at -1.
        Response.Write(vbCrLf & _
        "<script language=""javascript"">var Radmenu" & NumMenu & " = new RadMenu('Radmenu" & NumMenu & "',false,false,false);" & _
        "Radmenu" & NumMenu & ".ShadowColor = 'Black';</script>" & vbCrLf)

        Response.Write("</td></tr></table>")


        ' Pages open in the frame named central_frame, because every item's OnClick assigns
        ' central_frame.location, so its name and id must stay as written. It starts at height 0
        ' with scrolling off and first loads garsalor.aspx.
        Response.Write("<iframe align=center id=""central_frame"" name=""central_frame""" & _
        " src=""garsalor.aspx"" width=95% height=0 scrolling=""no"" frameborder=""0"">")
        Response.Write("</iframe>")

        Response.Write("<p align=center><font size=1 face=arial><a href=http://www.organizer-help.example/ios/intranet_organizer_help.html>Internet" & _
        " Organizer</a> - 2006</font></p>")

        Response.Write("</form>")
        Response.Write("</body>")
        Response.Write("</html>")
    End Sub
    '---------------------------------------------------------------------------------------------------------- 
    Sub GetMainMenuItems(ByVal ParentID As Integer, ByVal Suffix As String)
        ' Builds the top-level horizontal bar from the rows whose ParentID is the given value.
        ' Each row becomes one cell holding a small table whose id, rm* attributes and mouse
        ' handlers the client script relies on; an item with visible children first gets its
        ' submenu span from GetMenuItems. The cells are gathered in a local string, and the root
        ' span is appended to lb_MenuText only after the loop, so every submenu span comes before
        ' the bar in the page.
        Dim cn As OleDbConnection, Cmd As OleDbCommand
        Dim i As Integer, myQuery As String, dr As OleDbDataReader
        ' Holds GetParent's result for each row; only the test against zero is used, and a
        ' positive value means the item has at least one visible child.
        Dim LastChildID As Integer = 0
        cn = New OleDbConnection(myConn1)
        cn.Open()

        ' Lists only visible rows, in ascending Ordr; a hidden item's whole subtree is left out
        ' too, because GetMenuItems is reached only through a listed parent. Column positions
        ' matter: index 0 is ID and index 6 is IsDisable, read below with GetInt32 and GetBoolean.
        myQuery = "SELECT ID,ParentID,Type,ItemName,ItemImage,ItemUrl,IsDisable" & _
        " FROM tbl_main_menu WHERE ParentID=" & ParentID & " and IsVisible=True ORDER BY Ordr asc"
        Cmd = New OleDbCommand(myQuery, cn)
        dr = Cmd.ExecuteReader()

        Dim text As String

        ' i starts at the Integer default of 0 and counts the written items, so the cell ids run
        ' Radmenu172_i0, Radmenu172_i1 and on, in Ordr order.
        While dr.Read()
            ' GetParent opens its own connection, so this method's reader stays open on cn while
            ' the check runs.
            LastChildID = GetParent(dr.GetInt32(0))

            If LastChildID > 0 Then
                ' The submenu span is produced before this item's cell and goes straight into
                ' lb_MenuText. The current index i is passed so that the span's rmParent names
                ' this item's cell id.
                GetMenuItems(dr.GetInt32(0), Suffix, i)
            End If

            ' Each top-level item is its own table inside one td of the bar's single row; its
            ' onmouseout always calls Out, which starts the delayed unselect.
            text &= vbCrLf & "		<td><table id=""Radmenu" & Suffix & "_i" & i & """" & _
            " onmouseout=""Radmenu" & Suffix & ".Out(this);"

            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                ' Leaving the item starts the delayed hide of its submenu. The submenu's name is
                ' Radmenu, the suffix, an underscore and the item ID, for example Radmenu172_15
                ' for ID 15, which is the same id GetMenuItems gives that span.
                text &= "Radmenu" & Suffix & ".HideGroup(this,'Radmenu" & Suffix & "_" & dr.GetInt32(0) & "');"
            End If

            ' Disabled rows (IsDisable true) get MenuItemDisabled as both the stored rmCss and the
            ' current class, and other rows get MenuItem; UnSelectUnconditional later restores the
            ' class from rmCss.
            text &= """ rmCss=""" & _
            IIf(dr.GetBoolean(6), "MenuItemDisabled", "MenuItem") & _
            """ rmLab=""File"" class=""" & IIf(dr.GetBoolean(6), "MenuItemDisabled", "MenuItem") & _
            """ onmouseover=""Radmenu" & Suffix & ".Over(this);"


            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                text &= "Radmenu" & Suffix & ".ShowGroup(this,'Radmenu" & Suffix & "_" & dr.GetInt32(0) & "');"
            End If

            ' For a disabled item, the chosen string closes the rmCssOver value early and adds
            ' rmDisabled="true", and the quote appended after IIf closes that attribute; the
            ' result reads rmCssOver="MenuItemDisabled" rmDisabled="true". PopulateGroup reads the
            ' attribute into Disabled, and Select then skips highlighting. Enabled items get
            ' rmCssOver="MenuItemOver".
            text &= """ cellspacing=""0"" rmCssOver=""" & IIf(dr.GetBoolean(6), "MenuItemDisabled"" rmDisabled=""true", "MenuItemOver") & """"


            ' rmChild alone links the item to its submenu on the client, because PopulateGroup
            ' creates child groups only from this attribute. It is written only for enabled items,
            ' and only when GetMenuItems has produced the span it names.
            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                text &= " rmChild=""Radmenu" & Suffix & "_" & dr.GetInt32(0) & """"
            End If

            text &= " cellpadding=""0"">" & vbCrLf

            text &= "			<tr>" & vbCrLf

            text &= "			<td align=""Left"" width=""10px"">&nbsp;&nbsp;</td>" & vbCrLf

            ' Clicking the name cell loads ItemUrl into central_frame. Both values are written
            ' exactly as stored: the URL sits inside a single-quoted script string, so it must not
            ' contain an apostrophe, and ItemName goes in as raw HTML.
            text &= "			<td nowrap=""nowrap"" OnClick=""central_frame.location='" & dr("ItemUrl") & "';"">" & dr("ItemName") & "</td>" & vbCrLf


            text &= "			<td width=""10px"" align=""Right"">&nbsp;&nbsp;</td>" & vbCrLf
            text &= "			</tr>" & vbCrLf

            text &= "		</table>" & vbCrLf
            text &= "		</td>" & vbCrLf

            i = i + 1

        End While
        ' Reader and connection are closed before the filler and wrapper are added; nothing below
        ' reads the database.
        dr.Close()
        cn.Close()

        'для распределении итемов по всей длине пустой (без текста итем)
        text &= vbCrLf & "		<td width=""80%""><table cellspacing=""0"" class=""MenuItem"" cellpadding=""0"">" & vbCrLf
        ' The filler table has no id and no mouse handlers. PopulateGroup still turns it into an
        ' item of the root group with an empty ID, but nothing on it calls Over or Out.
        text &= "			<tr>" & vbCrLf
        text &= "			<td align=""Left"" width=""10px"">&nbsp;</td>" & vbCrLf
        text &= "			<td nowrap=""nowrap"">&nbsp;</td>" & vbCrLf
        text &= "			<td width=""10px"" align=""Right"">&nbsp;</td>" & vbCrLf
        text &= "			</tr>" & vbCrLf
        text &= "		</table>" & vbCrLf
        text &= "		</td>" & vbCrLf


        ' The root span's id is Radmenu plus Suffix, i.e. Radmenu172, the root group id passed
        ' to the client constructor. Its rmExpDir is not read, because PopulateGroup reads
        ' rmExpDir only from child group containers. The first table inside the span is
        ' MainMenuTable, which PopulateGroup skips by starting at index 1, so this wrapper must
        ' stay the first table in the span.
        lb_MenuText &= vbCrLf & "<SPAN id=""Radmenu" & Suffix & """ rmExpDir=""right"" onmouseout=""" & _
        "Radmenu" & Suffix & ".HideGroup(this,'Radmenu" & Suffix & "');"">" & vbCrLf & _
        "	<table " & _
        "name=""MainMenuTable"" id=""MainMenuTable"" align=""center"" class=""MenuGroupTop"" cellpadding=""0"" cellspacing=""0"" style="
        ' The bar starts at a fixed 700px width; the body onload handler replaces it with a width
        ' based on the window.
        lb_MenuText &= """width:700px;height:0px;"">" & vbCrLf

        lb_MenuText &= "	<tr>" & vbCrLf
        ' The item cells collected above, followed by the filler cell, form the bar's single row.
        lb_MenuText &= text
        lb_MenuText &= "	</tr>" & vbCrLf

        lb_MenuText &= "	</table>" & vbCrLf
        lb_MenuText &= "</SPAN>" & vbCrLf
    End Sub
    '---------------------------------------------------------------------------------------------------------- 
    Function GetParent(ByVal ParentID As Integer) As Integer
        'проверяем есть ли у данного итема дочерние итемы 
        Dim cn As OleDbConnection, Cmd As OleDbCommand, myQuery As String, dr As OleDbDataReader
        ' Tells whether an item has visible children. It lists them in Ordr order and returns the
        ' ID of the last one, or 0 when there are none. Callers only test for a value above 0, so
        ' this relies on menu IDs being positive. It opens its own connection and is called once
        ' for each listed item by both menu builders.
        Dim LastChildID As Integer = 0
        cn = New OleDbConnection(myConn1)
        cn.Open()

        ' Uses the same filter as the builders' item queries, a ParentID match and visible rows
        ' only, so its answer agrees with what GetMenuItems will list.
        myQuery = "SELECT ID,ParentID FROM tbl_main_menu WHERE ParentID=" & ParentID & " and IsVisible=True ORDER BY Ordr asc"
        Cmd = New OleDbCommand(myQuery, cn)
        dr = Cmd.ExecuteReader()

        While dr.Read()
            LastChildID = dr.GetInt32(0)
        End While

        dr.Close()
        cn.Close()

        GetParent = LastChildID
    End Function
    '---------------------------------------------------------------------------------------------------------- 
    Function GetParentExpDir(ByVal ParentID As Integer) As String
        'получаем направление раскрытия итема
        Dim cn As OleDbConnection, Cmd As OleDbCommand, myQuery As String, dr As OleDbDataReader
        ' Reads the rmExpDir column of the row whose ID is given, which is the parent of the
        ' submenu being built, so the opening direction is stored on the parent row. With several
        ' matches the last one wins. With none, ExpDir stays Nothing and the span gets rmExpDir="",
        ' which PopulateGroup ignores, leaving the client default of down. CalcExpandX and
        ' CalcExpandY handle down, right, up and left.
        Dim ExpDir As String
        cn = New OleDbConnection(myConn1)
        cn.Open()

        ' Filters on ID rather than ParentID, and requires the parent row itself to be visible.
        myQuery = "SELECT rmExpDir FROM tbl_main_menu WHERE ID=" & ParentID & " and IsVisible=True"
        Cmd = New OleDbCommand(myQuery, cn)
        dr = Cmd.ExecuteReader()

        While dr.Read()
            ExpDir = dr("rmExpDir").ToString()
        End While

        dr.Close()
        cn.Close()

        GetParentExpDir = ExpDir
    End Function
    '---------------------------------------------------------------------------------------------------------- 
    Function GetParentIsBgLine(ByVal ParentID As Integer) As Boolean
        'получаем наличие горизонтальной линии
        Dim cn As OleDbConnection, Cmd As OleDbCommand, myQuery As String, dr As OleDbDataReader
        ' Reads the IsBgLine flag of the row with the given ID, the parent of the submenu being
        ' built, so the striped look is chosen per submenu on its parent row.
        Dim IsBgLine As Boolean
        cn = New OleDbConnection(myConn1)
        cn.Open()

        myQuery = "SELECT IsBgLine FROM tbl_main_menu WHERE ID=" & ParentID & " and IsVisible=True"
        Cmd = New OleDbCommand(myQuery, cn)
        dr = Cmd.ExecuteReader()

        While dr.Read()
            IsBgLine = dr.GetBoolean(0)
        End While

        dr.Close()
        cn.Close()

        GetParentIsBgLine = IsBgLine
    End Function
    '---------------------------------------------------------------------------------------------------------- 
    Sub GetMenuItems(ByVal ParentID As Integer, ByVal Suffix As String, ByVal ParentCount As Integer)
        ' Builds one hidden, absolutely positioned submenu span for the visible children of
        ' ParentID. The recursive call for a child runs before that child's row is written, so the
        ' spans of deeper submenus reach lb_MenuText before this one. Suffix carries the path of
        ' parent IDs above this level, and ParentCount is the index of the top-level cell this
        ' branch hangs under.
        Dim cn As OleDbConnection, Cmd As OleDbCommand
        Dim i As Integer, myQuery As String, dr As OleDbDataReader
        Dim LastChildID As Integer = 0, ExpDir As String

        'получаем имеет ли итем горизонтальную линию
        Dim IsBgLine As Boolean = GetParentIsBgLine(ParentID)

        ' The parent's flag has already been read on its own connection, which is closed by the
        ' time this connection opens.
        cn = New OleDbConnection(myConn1)
        cn.Open()

        ' Same column list and order as the top-level query, so index 1 is ParentID and index 6 is
        ' IsDisable.
        myQuery = "SELECT ID,ParentID,Type,ItemName,ItemImage,ItemUrl,IsDisable" & _
        " FROM tbl_main_menu WHERE ParentID=" & ParentID & " and IsVisible=True ORDER BY Ordr asc"
        Cmd = New OleDbCommand(myQuery, cn)
        dr = Cmd.ExecuteReader()

        Dim text As String

        While dr.Read()
            LastChildID = GetParent(dr.GetInt32(0))

            ' Descends only for enabled items with visible children; a disabled item with children
            ' gets the greyed arrow below but no submenu span.
            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                ' The new suffix appends this row's ParentID column, which equals the current
                ' ParentID. Traced: under top item 15 this method runs with Suffix 172. For child
                ' 40 it recurses with Suffix 172_15, and that call names its span
                ' Radmenu172_15_40, the same string written as rmChild for item 40 below.
                ' ParentCount passes down unchanged.
                GetMenuItems(dr.GetInt32(0), Suffix & "_" & dr.GetInt32(1), ParentCount)
            End If

            text &= vbCrLf & "		<tr>" & vbCrLf

            ' Item ids take the form Radmenu, Suffix, an underscore, ParentID, _i and the index,
            ' for example Radmenu172_15_i2. Because the parent path is part of the id, the ids
            ' stay unique. The handlers call Radmenu plus NumMenu, the single client object,
            ' because nested levels have no object of their own.
            text &= "			<td><table id=""Radmenu" & Suffix & "_" & ParentID & "_i" & i & """ onmouseout=""Radmenu" & NumMenu & ".Out(this);"


            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                ' The group name matches the span id produced by the recursive call, for example
                ' Radmenu172_15_40.
                text &= "Radmenu" & NumMenu & ".HideGroup(this,'Radmenu" & Suffix & "_" & dr.GetInt32(1) & "_" & dr.GetInt32(0) & "');"
            End If

            text &= """"

            ' In striped submenus each item gets rmLeft and rmLeftOver, so Highlight and
            ' UnSelectUnconditional swap the item's first image, the cut.gif in its left cell,
            ' between cut.gif and cut_over.gif.
            If IsBgLine = True Then
                text &= " rmLeftOver=""img/menu/cut_over.gif"" rmLeft=""img/menu/cut.gif"""
            End If

            text &= " width=""100%"" rmCss=""" & _
            IIf(dr.GetBoolean(6), "MenuItemDisabled", "MenuItem") & _
            """ rmLab=""File"" class=""" & IIf(dr.GetBoolean(6), "MenuItemDisabled", "MenuItem") & _
            """ onmouseover=""Radmenu" & NumMenu & ".Over(this);"

            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                text &= "Radmenu" & NumMenu & ".ShowGroup(this,'Radmenu" & Suffix & "_" & dr.GetInt32(1) & "_" & dr.GetInt32(0) & "');"
            End If

            text &= """ cellspacing=""0"" rmCssOver=""" & IIf(dr.GetBoolean(6), "MenuItemDisabled"" rmDisabled=""true", "MenuItemOver") & """"

            If LastChildID > 0 And Not dr.GetBoolean(6) Then
                ' Written under the same condition as the recursive call above, so every rmChild
                ' names a span that exists.
                text &= " rmChild=""Radmenu" & Suffix & "_" & dr.GetInt32(1) & "_" & dr.GetInt32(0) & """"
            End If

            text &= " cellpadding=""0"">" & vbCrLf

            text &= "				<tr>" & vbCrLf

            ' The left cell is 30px wide and holds cut.gif in striped submenus, or is a 5px blank
            ' otherwise. That image must stay the first img in the item table for the rmLeft swap
            ' to reach it.
            text &= "					<td align=""Left"" width=""" & IIf(IsBgLine = True, "30", "5") & "px"">" & IIf(IsBgLine = True, "<img src=""img/menu/cut.gif"" />", "&nbsp;") & "</td>" & vbCrLf


            text &= "					<td nowrap=""nowrap"" OnClick=""central_frame.location='" & dr("ItemUrl") & "';"">" & dr("ItemName") & "</td>" & vbCrLf


            ' In the right cell, an enabled item with children shows arrow_right.gif, a disabled
            ' item with children shows arrow_right_disable.gif, and a leaf shows a blank. IIf
            ' evaluates both branches, which is harmless here because each is a constant string.
            ' No rmRight is written, so the client never swaps the arrow.
            text &= "					<td width=""5px"" align=""Right"">" & _
            IIf(LastChildID > 0 And Not dr.GetBoolean(6), "<img src=""img/menu/arrow_right.gif"">", _
            IIf(LastChildID > 0 And dr.GetBoolean(6), "<img src=""img/menu/arrow_right_disable.gif"">", _
            "&nbsp;")) & "</td>" & vbCrLf
            text &= "				</tr>" & vbCrLf
            text &= "			</table>" & vbCrLf
            text &= "			</td>" & vbCrLf
            text &= "		</tr>" & vbCrLf
            i = i + 1
        End While
        dr.Close()
        cn.Close()

        ' Read after this method's reader is closed; the direction applies to the whole span.
        ExpDir = GetParentExpDir(ParentID)

        ' The span id, Radmenu plus Suffix, an underscore and ParentID, matches the rmChild
        ' written on the parent row. rmParent is built from ParentCount, so deeper spans also name
        ' the top-level cell, and the shown script does not read rmParent. position:absolute with
        ' visibility:hidden keeps the span out of the flow until Show sets its left, top and
        ' visibility; z-index 901 places it above the 500 used for overlay frames.
        lb_MenuText &= vbCrLf & "<SPAN id=""Radmenu" & Suffix & "_" & ParentID & """ rmParent=""Radmenu" & Suffix & "_i" & ParentCount & _
        """ rmExpDir=""" & ExpDir & """ onmouseout=" & _
        """Radmenu" & NumMenu & ".HideGroup(this,'Radmenu" & Suffix & "_" & ParentID & "');"" style=""position:absolute;visibility:hidden;z-index:901;"">" & vbCrLf & _
        "	<table class=""" & IIf(IsBgLine = True, "StripeGroup", "MenuGroup") & _
        """ cellpadding=""0"" cellspacing=""0"" style=""width:80px;"">" & vbCrLf

        lb_MenuText &= text
        lb_MenuText &= "	</table>" & vbCrLf
        lb_MenuText &= "</SPAN>" & vbCrLf
    End Sub
    '---------------------------------------------------------------------------------------------------------- 
    '				****************************************************************  
    'процедура выводит Java-скрипт                                              **
    'этот Java-скрипт необходим для показа горизонтального меню,меню навигации  **
    'этот Java-скрипт содет функции показа подменю                              **
    'этот Java-скрипт повышает удобство пользования меню                        **
    '				****************************************************************  
    '---------------------------------------------------------------------------------------------------------- 
    Sub DisplayRadMenuJS()
        ' Emits the client menu library as one script block. RadMenuItem stands for one item
        ' table, RadMenuGroup for one span of items, and RadMenu rebuilds the tree from the markup
        ' and routes the inline handlers to the right object. Hover state is kept with timers:
        ' leaving an item or group schedules a delayed unselect or hide, and entering a related
        ' item cancels it.
        Response.Write("<script language=""javascript"">")
        ' Global handle to the menu for the keydown handler. OnKeyPress is attached to
        ' document.onkeydown, where this is not the menu, so it reaches the items through this
        ' variable.
        Response.Write("var tlrkKeyboard = null;" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Item state object; PopulateGroup fills it from the item table's rm* attributes, and
        ' Container points at that table.
        Response.Write("function RadMenuItem(parentGroup, id)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.Image = null;" & vbCrLf)
        Response.Write("	this.ImageOver = null;" & vbCrLf)
        Response.Write("	this.PassOverState = false;" & vbCrLf)
        Response.Write("	this.Selected = false;" & vbCrLf)
        Response.Write("	this.Container = null;" & vbCrLf)
        Response.Write("	this.ParentGroup = parentGroup;	" & vbCrLf)
        Response.Write("	this.ChildGroup = null;" & vbCrLf)
        Response.Write("	this.Css = '';" & vbCrLf)
        Response.Write("	this.CssOver = '';" & vbCrLf)
        Response.Write("	this.CssClick = null;" & vbCrLf)
        Response.Write("	this.StatusBarTip = null;" & vbCrLf)
        Response.Write("	this.Left = null;" & vbCrLf)
        Response.Write("	this.LeftOver = null;" & vbCrLf)
        Response.Write("	this.Right = null;" & vbCrLf)
        Response.Write("	this.RightOver = null;" & vbCrLf)
        Response.Write("	this.ID = id;" & vbCrLf)
        Response.Write("	this.Key = null;" & vbCrLf)
        Response.Write("	this.Alt = false;" & vbCrLf)
        Response.Write("	this.Ctrl = false;" & vbCrLf)
        Response.Write("	this.Disabled = false;" & vbCrLf)
        Response.Write("	this.CancelAction = false;" & vbCrLf)
        Response.Write("	this.Label = null;" & vbCrLf)
        Response.Write("	this.Value = null;" & vbCrLf)
        Response.Write("	this.Category = null;" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	this.HrefAction = null;" & vbCrLf)
        Response.Write("	this.PostbackAction = null;	" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Called from RadMenu.Over. It first cancels any pending hide of this item's submenu, of
        ' its own group and of the group one level up, so moving the pointer from a parent item
        ' into its submenu keeps the chain open. Then, if the item is not already selected or
        ' disabled, it closes the sibling submenus, unselects the previously selected sibling and
        ' highlights itself.
        Response.Write("RadMenuItem.prototype.Select = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	this.PassOverState = false;" & vbCrLf)
        ' Returning to the parent item cancels the hide that leaving it had scheduled for its own
        ' submenu.
        Response.Write("	if (this.ChildGroup != null)" & vbCrLf)
        Response.Write("		if (this.ChildGroup.HideTimeoutId)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			window.clearTimeout(this.ChildGroup.HideTimeoutId);" & vbCrLf)
        Response.Write("			this.ChildGroup.HideTimeoutId = 0;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        ' Example: when the pointer leaves a top item toward its submenu, onmouseout calls
        ' HideGroup, which schedules the submenu's hide 500 ms later. Over on the first submenu
        ' item then clears that timer here, because the submenu is that item's own group.
        Response.Write("	if (this.ParentGroup.HideTimeoutId)	" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		window.clearTimeout(this.ParentGroup.HideTimeoutId);" & vbCrLf)
        Response.Write("		this.ParentGroup.HideTimeoutId = 0;	" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        ' Clears a hide pending on the group that holds this group's parent item, such as one
        ' queued by ScheduleParentForHiding.
        Response.Write("	if (this.ParentGroup.ParentItem != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		var parentGroup = this.ParentGroup.ParentItem.ParentGroup;" & vbCrLf)
        Response.Write("		if (parentGroup.HideTimeoutId)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			window.clearTimeout(parentGroup.HideTimeoutId);" & vbCrLf)
        Response.Write("			parentGroup.HideTimeoutId = 0;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        ' Disabled comes from the rmDisabled attribute string or null; the string true is truthy,
        ' so disabled items are never highlighted.
        Response.Write("	if (!this.Selected && (!this.Disabled))" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		this.ParentGroup.CloseChildGroups();		" & vbCrLf)
        Response.Write("		this.Selected = true;" & vbCrLf)
        Response.Write("		if (this.ParentGroup.LastSelected != null)" & vbCrLf)
        Response.Write("			if (this.ParentGroup.LastSelected != this)" & vbCrLf)
        Response.Write("				this.ParentGroup.LastSelected.UnSelectUnconditional();" & vbCrLf)
        Response.Write("		this.Highlight();		" & vbCrLf)
        Response.Write("		this.ParentGroup.LastSelected = this;		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' When ImageOver is set, only the first img is swapped. Otherwise the class becomes
        ' CssOver and the left and right images switch to their over variants. The right image is
        ' img index 1 when a left image exists and index 0 otherwise, matching the cell order of
        ' the item table.
        Response.Write("RadMenuItem.prototype.Highlight = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	if (this.ImageOver != null)" & vbCrLf)
        Response.Write("	{		" & vbCrLf)
        Response.Write("		this.Container.getElementsByTagName(""img"")[0].src = this.ImageOver;		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	else" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		this.Container.className = this.CssOver;		" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		if (this.LeftOver != null)" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			this.Container.getElementsByTagName(""img"")[0].src = this.LeftOver;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		if (this.RightOver != null)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			if (this.Left != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				this.Container.getElementsByTagName(""img"")[1].src = this.RightOver;" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			else" & vbCrLf)
        Response.Write("			{				" & vbCrLf)
        Response.Write("				this.Container.getElementsByTagName(""img"")[0].src = this.RightOver;" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("		}	" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	if (this.StatusBarTip != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		window.status = this.StatusBarTip;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        ' An optional hook named by OnClientItemHighlight runs through eval with the item as its
        ' argument; the constructor leaves it null.
        Response.Write("	if (this.ParentGroup.ParentMenu.OnClientItemHighlight != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		var s = this.ParentGroup.ParentMenu.OnClientItemHighlight + ""(this);"";		" & vbCrLf)
        Response.Write("		eval(s);		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Called from RadMenu.Out. It marks the item as left and checks again 10 ms later. A
        ' Select in between, for example when mouseout fires as the pointer moves between cells of
        ' the same item table, resets PassOverState, and the item stays selected.
        Response.Write("RadMenuItem.prototype.UnSelect = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.PassOverState = true;" & vbCrLf)
        ' setTimeout with a code string runs in global scope, so the object is first stored in a
        ' global named after its ID plus _callBack. The ID must therefore be a valid JavaScript
        ' identifier, which generated ids such as Radmenu172_i0 are.
        Response.Write("	eval(this.ID + ""_callBack = "" + ""this;"");	" & vbCrLf)
        Response.Write("	window.setTimeout( this.ID + ""_callBack.UnSelectTimeout()"", 10);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuItem.prototype.UnSelectTimeout = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	if (this.PassOverState && this.Selected)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		this.UnSelectUnconditional();" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Clears Selected but keeps the over look while the item's submenu is visible. HideTimeout
        ' calls this again on the parent item after setting the submenu's Visible to false, and
        ' the look is restored then.
        Response.Write("RadMenuItem.prototype.UnSelectUnconditional = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.Selected = false;" & vbCrLf)
        Response.Write("	if (this.ChildGroup != null && this.ChildGroup.Visible)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	else" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.Image != null)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			this.Container.getElementsByTagName(""img"")[0].src = this.Image;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		else" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			if (this.Left != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				this.Container.getElementsByTagName(""img"")[0].src = this.Left;" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (this.Right != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				if (this.Left != null)" & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					this.Container.getElementsByTagName(""img"")[1].src = this.Right;" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				else" & vbCrLf)
        Response.Write("				{					" & vbCrLf)
        Response.Write("					this.Container.getElementsByTagName(""img"")[0].src = this.Right;" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			" & vbCrLf)
        Response.Write("			this.Container.className = this.Css;						" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		if (this.StatusBarTip != null)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			window.status = """";" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}	" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Runs the OnClientClick hook, which may set CancelAction to stop the rest, and then runs
        ' the item's rmHfAction or rmPbAction code through eval, closing all groups after each.
        ' With CausesValidation on, the postback code runs only when Page_ClientValidate is absent
        ' or returns true.
        Response.Write("RadMenuItem.prototype.Click = function(e)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	if (this.CssClick != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		this.Container.className = this.CssClick;" & vbCrLf)
        Response.Write("	}	" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	if (this.ParentGroup.ParentMenu.OnClientClick != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		var s = this.ParentGroup.ParentMenu.OnClientClick + ""(this);"";" & vbCrLf)
        Response.Write("		this.CancelAction = false;" & vbCrLf)
        Response.Write("		eval(s);" & vbCrLf)
        Response.Write("		this.ParentGroup.ParentMenu.CloseAllGroups();" & vbCrLf)
        Response.Write("		if (this.CancelAction)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			return;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}	" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	if (this.HrefAction != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		eval(this.HrefAction);" & vbCrLf)
        Response.Write("		this.ParentGroup.ParentMenu.CloseAllGroups();" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	if (this.PostbackAction != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.ParentGroup.ParentMenu.CausesValidation)" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate())" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				eval(this.PostbackAction);	" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		else" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			eval(this.PostbackAction);" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		this.ParentGroup.ParentMenu.CloseAllGroups();" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("// **********************" & vbCrLf)
        Response.Write("//		RadMenuGroup" & vbCrLf)
        Response.Write("// **********************" & vbCrLf)
        ' One submenu span. HideTimeoutId and ScrollTimeoutId hold pending timer ids, with 0
        ' meaning none; ExpandDirection defaults to down and is overwritten from rmExpDir.
        Response.Write("function RadMenuGroup()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.ParentMenu = null;" & vbCrLf)
        Response.Write("	this.HideTimeoutId = 0;" & vbCrLf)
        Response.Write("	this.ScrollTimeoutId = 0;" & vbCrLf)
        Response.Write("	this.ID = '';" & vbCrLf)
        Response.Write("	this.Container = null;" & vbCrLf)
        Response.Write("	this.Visible = false;" & vbCrLf)
        Response.Write("	this.ExpandDirection = ""down"";" & vbCrLf)
        Response.Write("	this.Items = new Array();" & vbCrLf)
        Response.Write("	this.ParentItem = null;" & vbCrLf)
        Response.Write("	this.OffsetX = 0;" & vbCrLf)
        Response.Write("	this.OffsetY = 0;" & vbCrLf)
        Response.Write("	this.Scroll = 0;" & vbCrLf)
        Response.Write("	this.ExpandEffect = null;" & vbCrLf)
        Response.Write("	this.LastSelected = null;" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.AddItem = function(item)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.Items[this.Items.length] = item;" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Returns the page x where the group opens, measured from the item table it opens from.
        ' Example: for an item at x 100 that is 120px wide, right gives 220, while left subtracts
        ' the group's own width instead. Any other direction value returns undefined.
        Response.Write("RadMenuGroup.prototype.CalcExpandX = function(container)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	switch (this.ExpandDirection)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		case ""down""  : return this.ParentMenu.getx(container);" & vbCrLf)
        Response.Write("		case ""right"" : return this.ParentMenu.getx(container) + container.offsetWidth;" & vbCrLf)
        Response.Write("		case ""up""    : return this.ParentMenu.getx(container);" & vbCrLf)
        Response.Write("		case ""left""  : return this.ParentMenu.getx(container) - this.Container.offsetWidth;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.CalcExpandY = function(container)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	switch (this.ExpandDirection)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        ' Vertical counterpart: down places the group under the item, up places it so its bottom
        ' meets the item's top, and right and left align the tops.
        Response.Write("		case ""down""  : return this.ParentMenu.gety(container) + container.offsetHeight;" & vbCrLf)
        Response.Write("		case ""right"" : return this.ParentMenu.gety(container);" & vbCrLf)
        Response.Write("		case ""up""    : return this.ParentMenu.gety(container) - this.Container.offsetHeight;" & vbCrLf)
        Response.Write("		case ""left""  : return this.ParentMenu.gety(container);" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Acts only after the document has finished loading, and only when the menu was created
        ' with overlay on and the browser was detected as IE6. It creates an empty iframe with id
        ' group ID plus _over, once per group, then places it at the group's position and size
        ' with zero opacity and z-index 500, under the group's span.
        Response.Write("RadMenuGroup.prototype.ShowOverlay = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	if (document.readyState == 'complete') " & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.ParentMenu.Overlay && this.ParentMenu.Browser == ""IE6"")" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			var overID = this.ID + ""_over"";" & vbCrLf)
        Response.Write("			if (!document.getElementById(overID))" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				var elem = null;" & vbCrLf)
        Response.Write("				if (document.forms.length > 0)" & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					elem = document.forms[0];" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				else" & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					elem = document.body;" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				elem.insertAdjacentHTML(""beforeEnd"",""<iframe id='"" + overID + ""' src='about:blank' + style='position:absolute;left:0px;top:0x;z-index:500;display:none' scrolling='no' frameborder='0'></iframe>"");" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (document.getElementById(overID))" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				var overs = document.getElementById(overID).style;" & vbCrLf)
        Response.Write("				overs.top = this.Container.style.top;" & vbCrLf)
        Response.Write("				overs.left = this.Container.style.left;" & vbCrLf)
        Response.Write("				overs.width = this.Container.offsetWidth;" & vbCrLf)
        Response.Write("				overs.height = this.Container.offsetHeight;" & vbCrLf)
        Response.Write("				overs.filter = 'progid:DXImageTransform.Microsoft.Alpha(style=0,opacity=0)';" & vbCrLf)
        Response.Write("				overs.display = 'block';" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.HideOverlay = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	if (this.ParentMenu.Overlay && this.ParentMenu.Browser == ""IE6"")" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		var overID = this.ID + ""_over"";" & vbCrLf)
        Response.Write("		if (document.getElementById(overID))" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			var overs = document.getElementById(overID).style;" & vbCrLf)
        Response.Write("			overs.display = 'none';" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Opens the group beside the given item table; calls made while it is already Visible do
        ' nothing.
        Response.Write("RadMenuGroup.prototype.Show = function(container)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	if (!this.Visible)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        ' In click-to-open mode nothing opens until ClickToOpenFlag is set; the constructor sets
        ' both to false.
        Response.Write("		if (this.ParentMenu.ClickToOpen && !this.ParentMenu.ClickToOpenFlag)" & vbCrLf)
        Response.Write("			return;" & vbCrLf)
        Response.Write("						" & vbCrLf)
        ' Scroll holds the rmScroll height. The generated spans carry no rmScroll, so it stays 0
        ' on this page and the scroll branches are skipped.
        Response.Write("		if (this.Scroll)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			document.getElementById(this.ID + ""_inner"").style.top = ""0px"";" & vbCrLf)
        Response.Write("			this.DisableTopScrollImage();" & vbCrLf)
        Response.Write("			this.EnableBottomScrollImage();" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		" & vbCrLf)
        ' IE6 only: rebuilds the filter chain from ExpandEffect, opacity and shadow. Apply here
        ' and Play after the group is displayed let the first filter animate the opening.
        Response.Write("		if (this.ParentMenu.Browser == ""IE6"")" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			this.Container.style.filter = null;" & vbCrLf)
        Response.Write("			if (this.ExpandEffect)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				this.Container.style.filter = this.ExpandEffect;" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (this.ParentMenu.Opacity > 0)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				this.Container.style.filter += "" progid:DXImageTransform.Microsoft.Alpha(Opacity=""+ this.ParentMenu.Opacity + "");""" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (this.ParentMenu.ShadowWidth > 0)" & vbCrLf)
        Response.Write("			{			" & vbCrLf)
        Response.Write("				this.Container.style.filter += "" progid:DXImageTransform.Microsoft.Shadow(Direction=135, Strength=""+ this.ParentMenu.ShadowWidth + "",color="" + this.ParentMenu.ShadowColor + "");""" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (this.Container.filters[0] != null)" & vbCrLf)
        Response.Write("				this.Container.filters[0].Apply();" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		" & vbCrLf)
        ' Runs while this group's Visible is still false. When the loop reaches this group itself,
        ' HideTimeout finds it hidden and does nothing, and every group that is not an ancestor
        ' closes at once.
        Response.Write("		this.HideNonParentGroups();" & vbCrLf)
        Response.Write("		this.Visible = true;		" & vbCrLf)
        Response.Write("		var x = this.CalcExpandX(container);" & vbCrLf)
        Response.Write("		var y = this.CalcExpandY(container);" & vbCrLf)
        ' The offsets arrive as strings from rmOffsetX and rmOffsetY, hence parseInt; both are 0
        ' when the attributes are absent.
        Response.Write("		this.Container.style.left = (parseInt(x) + parseInt(this.OffsetX)) + 'px';" & vbCrLf)
        Response.Write("		this.Container.style.top = (parseInt(y) + parseInt(this.OffsetY)) + 'px';		" & vbCrLf)
        Response.Write("		this.Container.style.visibility = 'visible';		" & vbCrLf)
        Response.Write("		this.Container.style.display = 'block';" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		if (this.Scroll)" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			var _w = document.getElementById(this.ID + ""_inner"").firstChild.offsetWidth;" & vbCrLf)
        Response.Write("			document.getElementById(this.ID + ""_bottom"").firstChild.style.width = _w;" & vbCrLf)
        Response.Write("			document.getElementById(this.ID + ""_top"").firstChild.style.width = _w;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		this.ShowOverlay();" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		if (this.ParentMenu.Browser == ""IE6"")" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			if (this.Container.filters[0] != null)" & vbCrLf)
        Response.Write("			{			" & vbCrLf)
        Response.Write("				this.Container.filters[0].Play();			" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Schedules the real hide GroupHideDelay ms later, 500 by default, unless one is already
        ' pending. Select on an item in this group or in one of its child groups clears the timer
        ' and keeps the group open.
        Response.Write("RadMenuGroup.prototype.Hide = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	if (!this.HideTimeoutId)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		eval(this.ID + ""_callBack = "" + ""this;"");	" & vbCrLf)
        Response.Write("		this.HideTimeoutId = window.setTimeout( this.ID + ""_callBack.HideTimeout(true)"", this.ParentMenu.GroupHideDelay);		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Performs the hide: hides the overlay and the span, then resets the parent item's look.
        ' With scheduleParent true, the parent group is queued for its own delayed hide, so
        ' leaving a deep submenu closes the chain one level per delay unless the pointer comes
        ' back. Child groups close immediately, and 200 ms later the menu checks whether
        ' click-to-open mode should reset.
        Response.Write("RadMenuGroup.prototype.HideTimeout = function(scheduleParent)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	if (this.Visible)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		this.HideOverlay();" & vbCrLf)
        Response.Write("		this.Container.style.visibility = 'hidden';		" & vbCrLf)
        Response.Write("		this.Visible = false;" & vbCrLf)
        Response.Write("		this.ParentItem.UnSelectUnconditional();" & vbCrLf)
        Response.Write("		if (scheduleParent)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			this.ScheduleParentForHiding();			" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		this.CloseChildGroups();" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("		eval(this.ID + ""_callBack = "" + ""this;"");	" & vbCrLf)
        Response.Write("		window.setTimeout( this.ID + ""_callBack.ParentMenu.CheckClickToOpenCondition()"", 200);" & vbCrLf)
        Response.Write("	} " & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Closes each submenu opened from this group's items immediately and without chaining
        ' upward; HideTimeout in turn closes their children.
        Response.Write("RadMenuGroup.prototype.CloseChildGroups = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	for (i=0; i<this.Items.length; i++)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.Items[i].ChildGroup != null)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			this.Items[i].ChildGroup.HideTimeout(false);" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.UnSelectAllItems = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	for (i=0; i<this.Items.length; i++)	" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.Items[i].Selected)" & vbCrLf)
        Response.Write("			this.Items[i].UnSelectUnconditional();	" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Stores the timer in the parent group's HideTimeoutId, so Select on an item there clears
        ' it, and Hide on that group sees a pending timer and adds none.
        Response.Write("RadMenuGroup.prototype.ScheduleParentForHiding = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	eval(this.ID + ""_callBack = "" + ""this;"");" & vbCrLf)
        Response.Write("	this.ParentItem.ParentGroup.HideTimeoutId = window.setTimeout(this.ID + ""_callBack.ParentItem.ParentGroup.HideTimeout(true);"", this.ParentMenu.GroupHideDelay);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.HideNonParentGroups = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	for (i=0; i<this.ParentMenu.AllGroups.length; i++)" & vbCrLf)
        Response.Write("		if (!this.IsParentGroup(this.ParentMenu.AllGroups[i]))" & vbCrLf)
        Response.Write("			this.ParentMenu.AllGroups[i].HideTimeout(false);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Walks up through ParentItem.ParentGroup until it reaches the root group, whose
        ' ParentItem is null, and returns true if the given group appears on the way. The starting
        ' group itself is not counted.
        Response.Write("RadMenuGroup.prototype.IsParentGroup = function(group)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var parentGroup = this;" & vbCrLf)
        Response.Write("	while (parentGroup.ParentItem != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		parentGroup = parentGroup.ParentItem.ParentGroup;" & vbCrLf)
        Response.Write("		if (group.ID == parentGroup.ID)" & vbCrLf)
        Response.Write("			return true;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	return false;	" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Starts scrolling: cancels pending hides of this group and of the group holding its
        ' parent item, then begins DoTimeoutScroll after 20 ms.
        Response.Write("RadMenuGroup.prototype.DoScroll = function(direction)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	if (this.ParentItem.ParentGroup != null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.ParentItem.ParentGroup.HideTimeoutId)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			window.clearTimeout(this.ParentItem.ParentGroup.HideTimeoutId);" & vbCrLf)
        Response.Write("			this.ParentItem.ParentGroup.HideTimeoutId = 0;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		if (this.HideTimeoutId)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			window.clearTimeout(this.HideTimeoutId)" & vbCrLf)
        Response.Write("			this.HideTimeoutId = 0;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	this.StopScroll();" & vbCrLf)
        Response.Write("		" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	eval(this.ID + ""_callBack = "" + ""this;"");" & vbCrLf)
        Response.Write("	this.ScrollTimeoutId = window.setTimeout(this.ID + ""_callBack.DoTimeoutScroll('"" + direction + ""')"", 20);	" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Moves the inner div one pixel per step and reschedules itself every ScrollSpeed ms, 20
        ' by default, until StopScroll runs; at a limit it stops and greys that arrow.
        Response.Write("RadMenuGroup.prototype.DoTimeoutScroll = function(direction)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	window.clearTimeout(this.HideTimeoutId);" & vbCrLf)
        Response.Write("	var innerDiv = document.getElementById(this.ID + ""_inner"");" & vbCrLf)
        Response.Write("	var i_top = parseInt(innerDiv.style.top.replace(""px"",""""));	" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	if (direction == ""up"")" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (i_top < 0)	" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			i_top++;" & vbCrLf)
        Response.Write("			this.EnableBottomScrollImage();" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		else " & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			this.StopScroll();" & vbCrLf)
        Response.Write("			this.DisableTopScrollImage();" & vbCrLf)
        Response.Write("		}		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	if (direction == ""down"")" & vbCrLf)
        Response.Write("	{		" & vbCrLf)
        ' Scroll is the visible height. Example: with Scroll 100 and an inner height of 300,
        ' scrolling down continues while -top + 100 < 300, so it stops once top reaches -200.
        Response.Write("		if ( (i_top)*(-1) + this.Scroll < innerDiv.offsetHeight)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			i_top--;" & vbCrLf)
        Response.Write("			this.EnableTopScrollImage();" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		else" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			this.StopScroll();" & vbCrLf)
        Response.Write("			this.DisableBottomScrollImage();			" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	innerDiv.style.top = i_top + ""px"";" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	eval(this.ID + ""_callBack = "" + ""this;"");" & vbCrLf)
        Response.Write("	this.ScrollTimeoutId = window.setTimeout(this.ID + ""_callBack.DoTimeoutScroll('"" + direction + ""')"", this.ParentMenu.ScrollSpeed);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.StopScroll = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	if (this.ScrollTimeoutId)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		window.clearTimeout(this.ScrollTimeoutId);" & vbCrLf)
        Response.Write("		this.ScrollTimeoutId = 0;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' src reads back as a full URL, so only its tail, as long as the configured path, is
        ' compared, and the image is reassigned only when that tail differs.
        Response.Write("RadMenuGroup.prototype.DisableBottomScrollImage = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var bcs = document.getElementById(this.ID + ""_bottom"").getElementsByTagName(""img"")[0].src;" & vbCrLf)
        Response.Write("	var ccs = bcs.substr(bcs.length - this.ParentMenu.ScrollDownDisabled.length, this.ParentMenu.ScrollDownDisabled.length);" & vbCrLf)
        Response.Write("	if (ccs != this.ParentMenu.ScrollDownDisabled)" & vbCrLf)
        Response.Write("		document.getElementById(this.ID + ""_bottom"").getElementsByTagName(""img"")[0].src = this.ParentMenu.ScrollDownDisabled;			" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.EnableBottomScrollImage = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var bcs = document.getElementById(this.ID + ""_bottom"").getElementsByTagName(""img"")[0].src;" & vbCrLf)
        Response.Write("	var ccs = bcs.substr(bcs.length - this.ParentMenu.ScrollDown.length, this.ParentMenu.ScrollDown.length);" & vbCrLf)
        Response.Write("	if (ccs != this.ParentMenu.ScrollDown)" & vbCrLf)
        Response.Write("		document.getElementById(this.ID + ""_bottom"").getElementsByTagName(""img"")[0].src = this.ParentMenu.ScrollDown;" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.DisableTopScrollImage = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var bcs = document.getElementById(this.ID + ""_top"").getElementsByTagName(""img"")[0].src;" & vbCrLf)
        Response.Write("	var ccs = bcs.substr(bcs.length - this.ParentMenu.ScrollUpDisabled.length, this.ParentMenu.ScrollUpDisabled.length);" & vbCrLf)
        Response.Write("	if (ccs != this.ParentMenu.ScrollUpDisabled)" & vbCrLf)
        Response.Write("		document.getElementById(this.ID + ""_top"").getElementsByTagName(""img"")[0].src = this.ParentMenu.ScrollUpDisabled;			" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenuGroup.prototype.EnableTopScrollImage = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var bcs = document.getElementById(this.ID + ""_top"").getElementsByTagName(""img"")[0].src;" & vbCrLf)
        Response.Write("	var ccs = bcs.substr(bcs.length - this.ParentMenu.ScrollUp.length, this.ParentMenu.ScrollUp.length);" & vbCrLf)
        Response.Write("	if (ccs != this.ParentMenu.ScrollUp)" & vbCrLf)
        Response.Write("		document.getElementById(this.ID + ""_top"").getElementsByTagName(""img"")[0].src = this.ParentMenu.ScrollUp;" & vbCrLf)
        Response.Write("}" & vbCrLf)
        ' Creates the menu for the span whose id is rootgroup_id and builds the item and group
        ' tree from the document right away through PopulateGroup, so that markup must already
        ' exist.
        Response.Write("function RadMenu(rootgroup_id, isContext, overlay, outputCacheMode)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	this.AllGroups = new Array();" & vbCrLf)
        Response.Write("	this.AllItems = new Array();" & vbCrLf)
        Response.Write("	this.RootGroup = new RadMenuGroup();" & vbCrLf)
        Response.Write("	this.RootGroup.ParentMenu = this;" & vbCrLf)
        Response.Write("	this.RootGroup.ID = rootgroup_id;" & vbCrLf)
        Response.Write("	this.ID = rootgroup_id;" & vbCrLf)
        ' Defaults: a 500 ms hide delay, a 20 ms scroll step, no opacity or shadow (both -1), and
        ' click-to-open off.
        Response.Write("	this.GroupHideDelay = 500;" & vbCrLf)
        Response.Write("	this.ClickToOpen = false;" & vbCrLf)
        Response.Write("	this.ClickToOpenFlag = false;" & vbCrLf)
        Response.Write("	this.ScrollUp = """";" & vbCrLf)
        Response.Write("	this.ScrollDown = """";" & vbCrLf)
        Response.Write("	this.ScrollUpDisabled = """";" & vbCrLf)
        Response.Write("	this.ScrollDownDisabled = """";" & vbCrLf)
        Response.Write("	this.ScrollSpeed = 20;" & vbCrLf)
        Response.Write("	this.IsContext = isContext;" & vbCrLf)
        Response.Write("	this.ContextHtmlElementID = null;" & vbCrLf)
        Response.Write("	this.ContextVisible = false;" & vbCrLf)
        Response.Write("	this.Overlay = overlay;" & vbCrLf)
        Response.Write("	this.Opacity = -1;" & vbCrLf)
        Response.Write("	this.ShadowWidth = -1;" & vbCrLf)
        Response.Write("	this.ShadowColor = ""black"";" & vbCrLf)
        Response.Write("	this.Browser = ""uplevel"";" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	this.OnClientClick = null;" & vbCrLf)
        Response.Write("	this.OnClientItemHighlight = null;	" & vbCrLf)
        Response.Write("	this.CausesValidation = true;" & vbCrLf)
        Response.Write("	this.OutputCacheMode = outputCacheMode;" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	this._groupMatch = null;" & vbCrLf)
        Response.Write("	this._itemMatch = null;" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	this.PopulateGroup(this.RootGroup);" & vbCrLf)
        Response.Write("	" & vbCrLf)
        ' Context mode is off in this page's call, so document.oncontextmenu is left as it is.
        Response.Write("	if (isContext && !outputCacheMode)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		document.oncontextmenu = this.OnContext;		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	// keyboard support	" & vbCrLf)
        ' Unless output-cache mode is on, the most recently constructed menu takes over
        ' document.onkeydown and tlrkKeyboard.
        Response.Write("	if (!outputCacheMode)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		tlrkKeyboard = this;" & vbCrLf)
        Response.Write("		document.onkeydown = this.OnKeyPress;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        ' Browser detection runs last: IE6 for MSIE 5.5 or 6, Gecko for everything else. The
        ' filter and overlay code runs only for the IE6 value.
        Response.Write("	this.Browser = ""Gecko"";" & vbCrLf)
        Response.Write("	if (navigator.appName == ""Microsoft Internet Explorer"")" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (navigator.appVersion.indexOf(""MSIE 5.5"") > 0 || navigator.appVersion.indexOf(""MSIE 6"") > 0)" & vbCrLf)
        Response.Write("			this.Browser = ""IE6"";" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Adds offsetLeft up the offsetParent chain to get the page x; an element with no
        ' offsetParent falls back to its x property. gety does the same vertically.
        Response.Write("RadMenu.prototype.getx = function(obj) { var curleft = 0; if (obj.offsetParent)	{ while (obj.offsetParent) { curleft += obj.offsetLeft;	obj = obj.offsetParent;	} }	else if (obj.x)	curleft += obj.x; return curleft; }" & vbCrLf)
        Response.Write("RadMenu.prototype.gety = function(obj) { var curtop = 0; if (obj.offsetParent) { while (obj.offsetParent) {	curtop += obj.offsetTop; obj = obj.offsetParent; } } else if (obj.y) curtop += obj.y; return curtop; }" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Reads the key from the global event object of the IE event model. An item's rmKey string
        ' is compared with the numeric keyCode using ==, so rmKey="70" matches keyCode 70. The
        ' generated markup has no rmKey, so Key is null and no item matches.
        Response.Write("RadMenu.prototype.OnKeyPress = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	var keyCode = event.keyCode;" & vbCrLf)
        Response.Write("	for (i=0; i< tlrkKeyboard.AllItems.length; i++)" & vbCrLf)
        Response.Write("	{		" & vbCrLf)
        Response.Write("		if (tlrkKeyboard.AllItems[i].Key == keyCode)" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			var CurrentItem = tlrkKeyboard.AllItems[i];				" & vbCrLf)
        Response.Write("			" & vbCrLf)
        Response.Write("			if (CurrentItem.Alt)" & vbCrLf)
        Response.Write("				if (!event.altKey) continue;" & vbCrLf)
        Response.Write("			if (CurrentItem.Ctrl)" & vbCrLf)
        Response.Write("				if (!event.ctrlKey) continue;" & vbCrLf)
        Response.Write("			" & vbCrLf)
        Response.Write("			if (CurrentItem.JavascriptAction != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				eval(CurrentItem.JavascriptAction);" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (CurrentItem.HrefAction != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				eval(CurrentItem.HrefAction);" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			if (CurrentItem.PostbackAction != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				eval(CurrentItem.PostbackAction);" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("			event.keyCode = 65;" & vbCrLf)
        ' Setting returnValue to false cancels the browser's default action for a key that matched
        ' an item.
        Response.Write("			event.returnValue = false;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.PopulateGroup = function(group) " & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        ' Reads the group's container by id and turns every table inside it after the first into
        ' an item, because index 0 is the wrapper table the server writes around the items.
        ' getElementsByTagName also finds nested tables, so item tables must not contain tables of
        ' their own.
        Response.Write("	var innerItems = document.getElementById(group.ID).getElementsByTagName(""table"");" & vbCrLf)
        Response.Write("	for (i=1; i<innerItems.length; i++)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		var newItem = new RadMenuItem(group, innerItems[i].id);" & vbCrLf)
        Response.Write("		newItem.ParentGroup = group;" & vbCrLf)
        ' Empty attributes become null, so the later null checks treat them as unset.
        Response.Write("		newItem.Css = innerItems[i].getAttribute(""rmCss""); if (newItem.Css == """") newItem.Css = null;" & vbCrLf)
        Response.Write("		newItem.CssOver = innerItems[i].getAttribute(""rmCssOver""); if (newItem.CssOver == """") newItem.CssOver = null;" & vbCrLf)
        Response.Write("		newItem.CssClick = innerItems[i].getAttribute(""rmCssClick""); if (newItem.CssClick == """") newItem.CssClick = null;" & vbCrLf)
        Response.Write("		newItem.StatusBarTip = innerItems[i].getAttribute(""rmStatusBarTip""); if (newItem.StatusBarTip == """") newItem.StatusBarTip = null;" & vbCrLf)
        Response.Write("		newItem.Left = innerItems[i].getAttribute(""rmLeft""); if (newItem.Left == """") newItem.Left = null;" & vbCrLf)
        Response.Write("		newItem.LeftOver = innerItems[i].getAttribute(""rmLeftOver""); if (newItem.LeftOver == """") newItem.LeftOver = null;" & vbCrLf)
        Response.Write("		newItem.Right = innerItems[i].getAttribute(""rmRight""); if (newItem.Right == """") newItem.Right = null;" & vbCrLf)
        Response.Write("		newItem.RightOver = innerItems[i].getAttribute(""rmRightOver""); if (newItem.RightOver == """") newItem.RightOver = null;" & vbCrLf)
        Response.Write("		newItem.Image = innerItems[i].getAttribute(""rmImage""); if (newItem.Image == """") newItem.Image = null;" & vbCrLf)
        Response.Write("		newItem.ImageOver = innerItems[i].getAttribute(""rmImageOver""); if (newItem.ImageOver == """") newItem.ImageOver = null;" & vbCrLf)
        Response.Write("		newItem.Key = innerItems[i].getAttribute(""rmKey"");" & vbCrLf)
        Response.Write("		newItem.Disabled = innerItems[i].getAttribute(""rmDisabled"");" & vbCrLf)
        Response.Write("		if (innerItems[i].getAttribute(""rmAlt"") != null) newItem.Alt = true;" & vbCrLf)
        Response.Write("		if (innerItems[i].getAttribute(""rmCtrl"") != null) newItem.Ctrl = true;" & vbCrLf)
        Response.Write("		newItem.Container = innerItems[i];" & vbCrLf)
        ' The server writes no rmHfAction or rmPbAction, so HrefAction and PostbackAction stay
        ' null, and Click runs only the optional hook.
        Response.Write("		newItem.HrefAction = innerItems[i].getAttribute(""rmHfAction"");" & vbCrLf)
        Response.Write("		newItem.PostbackAction = innerItems[i].getAttribute(""rmPbAction"");		" & vbCrLf)
        Response.Write("		newItem.Label = innerItems[i].getAttribute(""rmLab"");" & vbCrLf)
        Response.Write("		newItem.Value = innerItems[i].getAttribute(""rmVal"");" & vbCrLf)
        Response.Write("		newItem.Category = innerItems[i].getAttribute(""rmCat"");" & vbCrLf)
        Response.Write("				" & vbCrLf)
        Response.Write("		this.AllItems[this.AllItems.length] = newItem;" & vbCrLf)
        Response.Write("				" & vbCrLf)
        ' An item with a non-empty rmChild gets a child group whose container is the element with
        ' that id. The group is pushed onto AllGroups before it is filled recursively, so
        ' AllGroups lists parents before their children and does not include the root.
        Response.Write("		if (innerItems[i].getAttribute(""rmChild"") != null && innerItems[i].getAttribute(""rmChild"") != """")		" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        Response.Write("			var newGroup = new RadMenuGroup();" & vbCrLf)
        Response.Write("			newGroup.ID = innerItems[i].getAttribute(""rmChild"");" & vbCrLf)
        Response.Write("			newGroup.Container = document.getElementById(innerItems[i].getAttribute(""rmChild""));" & vbCrLf)
        Response.Write("			newGroup.ParentItem = newItem;" & vbCrLf)
        Response.Write("			newGroup.ParentMenu = this;" & vbCrLf)
        ' Every rmChild id must name an existing element, because the recursive PopulateGroup call
        ' looks that id up again and reads its tables.
        Response.Write("			if (newGroup.Container != null)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				if (newGroup.Container.getAttribute(""rmExpDir"") != null && newGroup.Container.getAttribute(""rmExpDir"")  != """") " & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					newGroup.ExpandDirection = newGroup.Container.getAttribute(""rmExpDir"");" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				if (newGroup.Container.getAttribute(""rmOffsetX"") != null && newGroup.Container.getAttribute(""rmOffsetX"") != """") " & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					newGroup.OffsetX = newGroup.Container.getAttribute(""rmOffsetX""); 				" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				if (newGroup.Container.getAttribute(""rmOffsetY"") != null && newGroup.Container.getAttribute(""rmOffsetY"") != """") " & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					newGroup.OffsetY = newGroup.Container.getAttribute(""rmOffsetY""); 				" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				if (newGroup.Container.getAttribute(""rmScroll"") != null && newGroup.Container.getAttribute(""rmScroll"") != """") " & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					newGroup.Scroll = parseInt(newGroup.Container.getAttribute(""rmScroll""));" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("				if (newGroup.Container.getAttribute(""rmExpandEffect"") != null && newGroup.Container.getAttribute(""rmExpandEffect"") != """") " & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					newGroup.ExpandEffect = newGroup.Container.getAttribute(""rmExpandEffect"");" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("						" & vbCrLf)
        Response.Write("			this.AllGroups[this.AllGroups.length] = newGroup;" & vbCrLf)
        Response.Write("			this.PopulateGroup(newGroup);			" & vbCrLf)
        Response.Write("			newItem.ChildGroup = newGroup;			" & vbCrLf)
        Response.Write("		}		" & vbCrLf)
        Response.Write("		group.AddItem(newItem);		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Entry points for the inline handlers: each finds its object by id with a full tree
        ' search and forwards the call.
        Response.Write("RadMenu.prototype.ShowGroup = function(container, group_id)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.GetGroup(group_id, this.RootGroup);" & vbCrLf)
        Response.Write("	var instance = this._groupMatch;" & vbCrLf)
        Response.Write("	instance.Show(container);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.HideGroup = function(container, group_id)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.GetGroup(group_id, this.RootGroup);" & vbCrLf)
        Response.Write("	var instance = this._groupMatch;" & vbCrLf)
        Response.Write("	instance.Hide();" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.Scroll = function(group_id, direction)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	this.GetGroup(group_id, this.RootGroup);" & vbCrLf)
        Response.Write("	var instance = this._groupMatch;	" & vbCrLf)
        Response.Write("	instance.DoScroll(direction);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.StopScroll = function(group_id)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	this.GetGroup(group_id, this.RootGroup);" & vbCrLf)
        Response.Write("	var instance = this._groupMatch;	" & vbCrLf)
        Response.Write("	instance.StopScroll();" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.Over = function(container)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	this.GetItem(container.id, this.RootGroup);" & vbCrLf)
        Response.Write("	var instance = this._itemMatch;	" & vbCrLf)
        Response.Write("	instance.Select();" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.Out = function(container)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.GetItem(container.id, this.RootGroup)" & vbCrLf)
        Response.Write("	var instance = this._itemMatch;" & vbCrLf)
        Response.Write("	instance.UnSelect();" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadMenu.prototype.Click = function(container, e)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	this.GetItem(container.id, this.RootGroup)" & vbCrLf)
        Response.Write("	var instance = this._itemMatch;" & vbCrLf)
        Response.Write("	instance.Click(e);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' A depth-first search over every group that records a matching item in _itemMatch. It
        ' neither stops at the first match nor resets _itemMatch beforehand, so item ids must be
        ' unique for the right item to be found.
        Response.Write("RadMenu.prototype.GetItem = function(id, group)" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	for (i=0; i<group.Items.length; i++)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (group.Items[i].ID == id) this._itemMatch = group.Items[i];" & vbCrLf)
        Response.Write("		if (group.Items[i].ChildGroup != null)" & vbCrLf)
        Response.Write("			this.GetItem(id, group.Items[i].ChildGroup);" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Same search for groups, root included; group ids must be unique in the same way.
        Response.Write("RadMenu.prototype.GetGroup = function(id, group)" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	if (group.ID == id) this._groupMatch = group;" & vbCrLf)
        Response.Write("	for (i=0; i<group.Items.length; i++)" & vbCrLf)
        Response.Write("		if (group.Items[i].ChildGroup != null)" & vbCrLf)
        Response.Write("			this.GetGroup(id, group.Items[i].ChildGroup);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Immediately hides every registered group. The root bar is not in AllGroups and stays
        ' visible, except in context mode, where the root span is hidden too.
        Response.Write("RadMenu.prototype.CloseAllGroups = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	for (i=0; i<this.AllGroups.length; i++)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		this.AllGroups[i].HideTimeout(false);" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	if (this.IsContext)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		document.getElementById(this.RootGroup.ID).style.visibility = ""hidden"";" & vbCrLf)
        Response.Write("		this.ContextVisible = false;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Clears ClickToOpenFlag once no group is visible, so in click-to-open mode the next
        ' opening again needs a click.
        Response.Write("RadMenu.prototype.CheckClickToOpenCondition = function()" & vbCrLf)
        Response.Write("{" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	for (i=0; i<this.AllGroups.length; i++)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		if (this.AllGroups[i].Visible)" & vbCrLf)
        Response.Write("			return;" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	this.ClickToOpenFlag = false;" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Right-click handler, installed only for context menus, working from the global
        ' tlrkContextMenus list. With exactly one menu that has no target element, right-click
        ' toggles that menu at the pointer. Otherwise each visible menu is hidden, and a menu
        ' whose target element contains the pointer is shown there.
        Response.Write("RadMenu.prototype.OnContext = function()" & vbCrLf)
        Response.Write("{	" & vbCrLf)
        Response.Write("	var i;" & vbCrLf)
        Response.Write("	var menu;" & vbCrLf)
        Response.Write("	" & vbCrLf)
        ' Returns quietly when no global tlrkContextMenus exists, leaving the browser's own menu
        ' in place.
        Response.Write("	try	{ var dummy = tlrkContextMenus.length;	} catch (exception) { return; };	" & vbCrLf)
        Response.Write("	" & vbCrLf)
        Response.Write("	if (tlrkContextMenus.length == 1 && tlrkContextMenus[0].ContextHtmlElementID == null)" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		menu = document.getElementById(tlrkContextMenus[0].ID);		" & vbCrLf)
        Response.Write("		if (!tlrkContextMenus[0].ContextVisible)" & vbCrLf)
        Response.Write("		{			" & vbCrLf)
        ' The pointer position plus the body scroll offsets gives page coordinates for absolute
        ' placement.
        Response.Write("			menu.style.left = event.x + document.body.scrollLeft + ""px"";" & vbCrLf)
        Response.Write("			menu.style.top = event.y + document.body.scrollTop + ""px"";" & vbCrLf)
        Response.Write("			menu.style.visibility = ""visible"";" & vbCrLf)
        Response.Write("			if (tlrkContextMenus[0].Overlay && tlrkContextMenus[0].Browser == ""IE6"")" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				var overID = tlrkContextMenus[0].ID + ""_over"";" & vbCrLf)
        Response.Write("				if (!document.getElementById(overID))" & vbCrLf)
        Response.Write("					document.body.insertAdjacentHTML(""beforeEnd"",""<iframe id='"" + overID + ""' src='about:blank' style='position:absolute;left:0px;top:0x;z-index:499;display:none' scrolling='no' frameborder='0'></iframe>"");" & vbCrLf)
        Response.Write("				if (document.getElementById(overID))" & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					var overs = document.getElementById(overID).style;" & vbCrLf)
        Response.Write("					overs.top = event.y + document.body.scrollTop + ""px"";" & vbCrLf)
        Response.Write("					overs.left = event.x + document.body.scrollLeft + ""px"";" & vbCrLf)
        Response.Write("					overs.width = menu.offsetWidth;" & vbCrLf)
        Response.Write("					overs.height = menu.offsetHeight;" & vbCrLf)
        Response.Write("					overs.filter = 'progid:DXImageTransform.Microsoft.Alpha(style=0,opacity=0)';" & vbCrLf)
        Response.Write("					overs.display = 'block';" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			tlrkContextMenus[0].ContextVisible = true;" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		else" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			if (tlrkContextMenus[0].Overlay && tlrkContextMenus[0].Browser == ""IE6"")" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				var overID = tlrkContextMenus[0].ID + ""_over"";" & vbCrLf)
        Response.Write("				if (document.getElementById(overID))" & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					var overs = document.getElementById(overID).style;" & vbCrLf)
        Response.Write("					overs.display = 'none';" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("			menu.style.visibility = ""hidden"";			" & vbCrLf)
        Response.Write("			tlrkContextMenus[0].ContextVisible = false;" & vbCrLf)
        Response.Write("			tlrkContextMenus[0].CloseAllGroups();" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("		event.returnValue = false;		" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("	else" & vbCrLf)
        Response.Write("	{" & vbCrLf)
        Response.Write("		for (i=0; i < tlrkContextMenus.length; i++)" & vbCrLf)
        Response.Write("		{" & vbCrLf)
        Response.Write("			menu = document.getElementById(tlrkContextMenus[i].ID);" & vbCrLf)
        Response.Write("			if (tlrkContextMenus[i].ContextVisible)" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				menu.style.visibility = 'hidden';" & vbCrLf)
        Response.Write("				tlrkContextMenus[i].ContextVisible = false;" & vbCrLf)
        Response.Write("				event.returnValue = false;" & vbCrLf)
        Response.Write("				continue;" & vbCrLf)
        Response.Write("			}			" & vbCrLf)
        Response.Write("			" & vbCrLf)
        Response.Write("			if (tlrkContextMenus[i].ContextHtmlElementID != null && document.getElementById(tlrkContextMenus[i].ContextHtmlElementID))" & vbCrLf)
        Response.Write("			{" & vbCrLf)
        Response.Write("				var elem = document.getElementById(tlrkContextMenus[i].ContextHtmlElementID);" & vbCrLf)
        Response.Write("				var x = tlrkContextMenus[i].getx(elem);" & vbCrLf)
        Response.Write("				var y = tlrkContextMenus[i].gety(elem);" & vbCrLf)
        Response.Write("				var width = elem.offsetWidth;" & vbCrLf)
        Response.Write("				var height = elem.offsetHeight;" & vbCrLf)
        Response.Write("				var x1 = event.x + window.document.body.scrollLeft;" & vbCrLf)
        Response.Write("				var y1 = event.y + window.document.body.scrollTop;" & vbCrLf)
        ' The bounds are strict, so a click exactly on the target's edge does not count as inside.
        Response.Write("				if ((x1 > x) && (x1 < x + width) && (y1 > y) && (y1 < y + height))" & vbCrLf)
        Response.Write("				{" & vbCrLf)
        Response.Write("					menu.style.left = event.x + document.body.scrollLeft + ""px"";" & vbCrLf)
        Response.Write("					menu.style.top = event.y + document.body.scrollTop + ""px"";" & vbCrLf)
        Response.Write("					menu.style.visibility = ""visible"";				" & vbCrLf)
        Response.Write("					tlrkContextMenus[i].ContextVisible = true;" & vbCrLf)
        Response.Write("					event.returnValue = false;				" & vbCrLf)
        Response.Write("				}" & vbCrLf)
        Response.Write("			}" & vbCrLf)
        Response.Write("		}" & vbCrLf)
        Response.Write("	}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("</script>")
    End Sub

    ''' <summary>
    ''' Emits three helpers for an expandable tree: toggleNodes opens or closes a row and swaps its
    ''' plus or minus image, while overNode and outNode underline a node's first span and remove the
    ''' underline. The writes add no line breaks, so the block arrives as one line, which works
    ''' because every statement ends in a brace or a semicolon.
    ''' </summary>
    Sub DisplayRadNavigationJS()
        Response.Write("<script language=""javascript"">")
        Response.Write("function toggleNodes(node)")
        Response.Write("{")
        Response.Write("	var image = node.getElementsByTagName(""IMG"")[0];")
        Response.Write("	var imageId = image.id;")
        ' The row id is the image id minus its last five characters, plus Examples. For example,
        ' an image id fooImage gives fooExamples, so image and row ids must follow that pattern.
        Response.Write("	var tableId = imageId.substring(0, imageId.length - 5) + ""Examples"";")
        Response.Write("	var nextRow = document.getElementById(tableId);")
        ' The test is case-insensitive on the end of the file name. Any image not ending in
        ' Plus.gif is treated as expanded: the row is hidden, and a trailing Minus.gif becomes
        ' Plus.gif.
        Response.Write("	if (image.src.match(/Plus\.gif$/i))")
        Response.Write("	{")
        Response.Write("		image.src = image.src.replace(/Plus\.gif$/i, ""Minus.gif"");")
        Response.Write("		nextRow.style.display = ""block"";")
        Response.Write("	}")
        Response.Write("	else")
        Response.Write("	{")
        Response.Write("		image.src = image.src.replace(/Minus\.gif$/i, ""Plus.gif"");")
        Response.Write("		nextRow.style.display = ""none"";")
        Response.Write("	}")
        Response.Write("}")
        ' The node needs at least one span inside it; the first one gets the underline, and
        ' outNode removes it.
        Response.Write("function overNode(node)")
        Response.Write("{")
        Response.Write("	node.getElementsByTagName(""SPAN"")[0].style.textDecoration = ""underline"";")
        Response.Write("}")
        Response.Write("function outNode(node)")
        Response.Write("{")
        Response.Write("	node.getElementsByTagName(""SPAN"")[0].style.textDecoration = ""none"";")
        Response.Write("}")
        Response.Write("</script>")
    End Sub
    '---------------------------------------------------------------------------------------------------------- 

End Class
