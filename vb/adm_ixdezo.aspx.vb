' Serves every frame of the administration shell from one page, choosing what to write from the
' act, tabset and subtabset request values. With no act it writes a frameset whose three frames
' call this page back: the top frame gets the tab bar, the left frame a column of buttons, and the
' right frame a list. The tab bar is built up in two string fields by the subtab helpers and
' written in one piece at the end. Each subtab button reloads the top frame and points the left
' and right frames at matching acts. A side menu is written only when the tabset and subtabset it
' carries match the pair its button sends, and its buttons load separate management pages into the
' right frame.
Imports System.Web.UI

''' <summary>
''' Web Forms creates a new page object for each request, so the string fields that collect tab
''' markup start out empty on every call.
''' </summary>
Public Class IXDEZOMainAdmClass
    Inherits System.Web.UI.Page

    Dim ScriptSelfName As String = "Default.aspx"
    ''' <summary>
    ''' These are the target pages for the side-menu buttons. Each is a relative URL, resolved
    ''' against this page's folder, and gets its own act value appended as a query string.
    ''' </summary>
    Dim ScriptEmployeesName As String = "adm_ixdezo_employees.aspx"
    Dim ScriptMailGroupsName As String = "adm_ixdezo_mailgroups.aspx"
    Dim ScriptBookingName As String = "adm_elrevia.aspx"
    Dim ScriptTicketsName As String = "adm_prilevio.aspx"
    Dim ScriptConfigsName As String = "adm_ixdezo_configs.aspx"
    Dim ScriptConfigMenuName As String = "adm_ixdezo_menu.aspx"
    Dim ScriptNewsName As String = "adm_garsalor.aspx"

    ''' <summary>
    ''' Reads the three request values, raises negatives to zero, then dispatches on act.
    ''' Request.Item searches the query string, form, cookies and server variables in turn, so a
    ''' form field or cookie with the same name also counts. A value that is not an integer makes
    ''' Int32.Parse throw before any output is written. An act not matched below, or a menu act
    ''' whose tab pair does not match, writes an empty response.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        Dim whatdo As String
        Dim menuchoice As Integer
        Dim tabsetnum As Integer
        Dim subtabsetnum As Integer

        ' Defines what do
        If Not (IsNothing(Request.Item("act"))) Then
            whatdo = Request.Item("act")
        Else
            ' A missing act and an empty act= both end up as the empty string, which selects the
            ' frameset at the end of the dispatch.
            whatdo = ""
        End If

        ' Defines menu choice
        If Not (IsNothing(Request.Item("id"))) Then
            menuchoice = Int32.Parse(Request.Item("id"))
            ' Only the lower bound is clamped. Large values pass through, and DisplayMainMenu then
            ' draws nothing pressed for them; for example, subtabset=9 under tab 0 appends no
            ' subtab buttons at all.
            If (menuchoice < 0) Then
                menuchoice = 0
            End If
        Else
            menuchoice = 0
        End If

        ' Defines menu choice (tab)
        If Not (IsNothing(Request.Item("tabset"))) Then
            ' Tab 0 is General and tab 1 is Settings in DisplayMainMenu; tabset=2 draws both tabs
            ' as inactive.
            tabsetnum = Int32.Parse(Request.Item("tabset"))
            If (tabsetnum < 0) Then
                tabsetnum = 0
            End If
        Else
            tabsetnum = 0
        End If

        ' Defines menu choice (subtab)
        If Not (IsNothing(Request.Item("subtabset"))) Then
            ' This is the subtab index within the current tab: 0 to 4 under General, 0 to 1 under
            ' Settings.
            subtabsetnum = Int32.Parse(Request.Item("subtabset"))
            If (subtabsetnum < 0) Then
                subtabsetnum = 0
            End If
        Else
            subtabsetnum = 0
        End If

        ' The top frame requests mainmenu; tab and subtab pick which tab is lit and which subtab
        ' button is drawn pressed.
        If (whatdo = "mainmenu") Then   ' outputs main menu
            DisplayMainMenu(tabsetnum, subtabsetnum)
        ElseIf (whatdo = "menuusers") Then
            ' Each side menu demands the exact pair its subtab button sends. The Mail groups
            ' button sends tabset=0 and subtabset=1, so act=menumailgroups with any other pair
            ' writes nothing. A request carrying only act=menuusers, as the initial frameset
            ' sends, passes because both values default to 0.
            If ((tabsetnum = 0) AndAlso (subtabsetnum = 0)) Then
                DisplayMenuUsers()
            End If
        ElseIf (whatdo = "menumailgroups") Then
            If ((tabsetnum = 0) AndAlso (subtabsetnum = 1)) Then
                DisplayMenuMailGroups()
            End If
        ElseIf (whatdo = "menubooking") Then
            If ((tabsetnum = 0) AndAlso (subtabsetnum = 2)) Then
                DisplayMenuBooking()
            End If
        ElseIf (whatdo = "menutickets") Then
            If ((tabsetnum = 0) AndAlso (subtabsetnum = 3)) Then
                DisplayMenuTickets()
            End If
        ElseIf (whatdo = "menunews") Then
            If ((tabsetnum = 0) AndAlso (subtabsetnum = 4)) Then
                DisplayMenuNews()
            End If
        ElseIf (whatdo = "menuconfigs") Then
            ' Settings-tab menus require tabset=1. The inactive Settings tab passes
            ' tabset=1&subtabset=0 explicitly so that the left frame lands here.
            If ((tabsetnum = 1) AndAlso (subtabsetnum = 0)) Then
                DisplayMenuConfig()
            End If
        ElseIf (whatdo = "menuconfigmenu") Then
            If ((tabsetnum = 1) AndAlso (subtabsetnum = 1)) Then
                DisplayMenuConfigMenu()
            End If
        ElseIf (whatdo = "") Then
            ' Only an empty act builds the frameset, which is the entry point when the page is
            ' opened without parameters.
            DisplayFrameSetForMainWindow()
        End If
    End Sub

    ''' <summary>
    ''' Holds the markup for the tab row. DisplayMainMenu appends to it and writes it once, after
    ''' both tabs are decided.
    ''' </summary>
    Private TabSetMainMenu As String
    ''' <summary>
    ''' Holds the markup for the subtab row. The DisplaySubTab helpers only append to it, so they
    ''' must run before DisplayMainMenu writes it out.
    ''' </summary>
    Private SubTabSetMainMenu As String

    ' output a button to the main menu.
    Public Sub DisplaySubTabButtonUp(ByVal ButtonLabel As String, ByVal TabSetNumber As Integer, ByVal SubTabSetNumber As Integer, ByVal TypeLeftWindow As String, ByVal TypeRightWindow As String)
        ' Appends a raised subtab button. White top and left pixel cells and black bottom and
        ' right ones frame a cell with the button background, giving a bevelled look. The href
        ' reloads the top frame at the same tab and subtab, so the clicked button redraws pressed.
        ' Meanwhile onclick points the left frame at TypeLeftWindow and the right frame at
        ' TypeRightWindow. Both carry the same tabset and subtabset, so the side menu's check in
        ' Page_Load passes. The label goes into the markup as given.
        SubTabSetMainMenu &= "<td>" & _
         "<table border=0 cellspacing=0 cellpadding=0>" & _
          "<tr>" & _
           "<td bgcolor=white><img src=img/pix.gif width=1 height=1 border=0></td>" & _
           "<td bgcolor=white><img src=img/pix.gif width=1 height=1 border=0></td>" & _
           "<td bgcolor=black><img src=img/pix.gif width=1 height=1 border=0></td>" & _
          "</tr>" & _
          "<tr>" & _
           "<td bgcolor=white><img src=img/pix.gif width=1 height=21 border=0></td>" & _
           "<td background=img/button_bg.gif>" & _
            "<table border=0 cellspacing=0 cellpadding=0>" & _
             "<tr>" & _
              "<td><img src=img/pix.gif width=5 height=14 border=0></td>" & _
              "<td><img src=img/ico_forum.gif width=19 height=19 border=0></td>" & _
              "<td><a href=""?act=mainmenu&tabset=" & TabSetNumber & "&subtabset=" & SubTabSetNumber & """" & _
                    " onclick=" & """parent.left.location='?act=" & TypeLeftWindow & "&tabset=" & TabSetNumber & "&subtabset=" & SubTabSetNumber & "';parent.right.location='" & TypeRightWindow & "&tabset=" & TabSetNumber & "&subtabset=" & SubTabSetNumber & "';" & """" & _
                    "><font color=white style='text-decoration: none'>" & ButtonLabel & "</a></td>" & _
              "<td><img src=img/pix.gif width=10 height=14 border=0></td>" & _
             "</tr>" & _
            "</table>" & _
           "</td>" & _
           "<td bgcolor=black><img src=img/pix.gif width=1 height=1 border=0></td>" & _
          "</tr>" & _
          "<tr>" & _
           "<td><img src=img/pix.gif width=1 height=1 border=0></td>" & _
           "<td bgcolor=black><img src=img/pix.gif width=1 height=1 border=0></td>" & _
           "<td bgcolor=black><img src=img/pix.gif width=1 height=1 border=0></td>" & _
          "</tr>" & _
         "</table>" & _
        "</td>"
    End Sub

    ' output a button WITHOUT the raised border to the main menu.
    Public Sub DisplaySubTabButtonDown(ByVal ButtonLabel As String, ByVal TabSetNumber As Integer, ByVal SubTabSetNumber As Integer, ByVal TypeLeftWindow As String, ByVal TypeRightWindow As String)
        ' Appends the pressed subtab as just an icon and a link, with no bevel table. Its link
        ' works like the raised one, except that the right-frame URL carries no tabset and subtabset.
        SubTabSetMainMenu = SubTabSetMainMenu & _
         "<td>" & _
           "<img src=img/ico_forum.gif width=19 height=19 border=0/>" & _
          "</td><td>" & _
          "<a href=""?act=mainmenu&tabset=" & TabSetNumber & "&subtabset=" & SubTabSetNumber & """" & _
             " onclick=" & """parent.left.location='?act=" & TypeLeftWindow & "&tabset=" & TabSetNumber & "&subtabset=" & SubTabSetNumber & "';parent.right.location='" & TypeRightWindow & "';" & _
                  """><font color=white style='text-decoration: none'>" & ButtonLabel & "</a>" & _
         "</td>"

    End Sub
    Public Sub DisplaySubTabSpacer()
        ' Appends a 10 px gap, a 2 px divider image and another 10 px gap. DisplayMainMenu puts
        ' one between neighbouring buttons and none before the first or after the last.
        SubTabSetMainMenu &= "<td>" & _
             "<img src=img/pix.gif width=10 height=14 border=0>" & _
           "</td>" & _
           "<td>" & _
            "<img src=img/dash_small.gif width=2 height=19 border=0>" & _
           "</td>" & _
           "<td>" & _
            "<img src=img/pix.gif width=10 height=14 border=0>" & _
           "</td>"
    End Sub

    ' output the StyleSheet we'll be using
    Public Sub DisplayStylesForMainWindow()
        ' Writes inline CSS for the tab bar, with no line breaks between rules. The .menu class
        ' labels an inactive tab and .menuact the active one. Both share the first rule; then
        ' .menuact overrides the size and bottom margin and adds a drop-shadow filter.
        Response.Write("<style>")
        Response.Write("       body, td {font: 8pt Tahoma}")

        Response.Write("        a.white {color: white}")

        Response.Write(vbTab & ".menu, .menuact {")
        Response.Write(vbTab & vbTab & "font: bold 8pt Tahoma;")
        Response.Write(vbTab & vbTab & "color: white;")
        Response.Write(vbTab & vbTab & "font-align: center;")
        Response.Write(vbTab & vbTab & "margin-bottom: 10px;")
        Response.Write(vbTab & vbTab & "text-decoration: none;")
        Response.Write("    " & vbTab & "}")
        Response.Write(vbTab & ".menuact {")
        Response.Write(vbTab & vbTab & "font: bold 9pt Tahoma;")
        Response.Write(vbTab & vbTab & "margin-bottom: 4px;")
        Response.Write(vbTab & vbTab & "filter: DropShadow(Color=""black"",OffX=""1"",OffY=""1"",Positive=""1""); height:10;")
        Response.Write("    " & vbTab & "}")
        Response.Write("      </style>")
    End Sub

    ' outputs our context-specific stylesheet, title, and header html.
    Public Sub DisplayHeaderForMainWindow()
        ' Writes the shared head for the frameset and the tab bar. The expiry and no-cache headers
        ' make the browser fetch the frame again, so a reload shows the requested tab rather than
        ' a cached one. It opens html and closes head but leaves the body to the caller.
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>" & "IXDEZO Intranet Site CMS" & "</TITLE>")
        DisplayStylesForMainWindow()
        Response.Write("</head>")
    End Sub

    ''' <summary>
    ''' Writes the whole top frame: a dark band with the logo, the tab row, a strip with a notch
    ''' under the active tab, and the subtab row. Tab and subtab markup are gathered into the two
    ''' fields first, then written in order between the fixed table pieces.
    ''' </summary>
    Public Sub DisplayMainMenu(ByVal TabSet As Integer, ByVal SubTabSet As Integer)
        ' Displays the menu. Built as handsomely as I know how to... :-)
        DisplayHeaderForMainWindow()
        ' Sets the page background colour; the header band then sits in tables with a dark
        ' background image.
        Response.Write("<body BGCOLOR=""#4485D8"">")
        Response.Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td background=""img/bg_darkblue.gif""><img src=""img/pix.gif"" width=""1"" height=""4"" border=""0""></td></tr></table>")
        Response.Write("<table width=""100%"" height=""59"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td background=""img/bg_darkblue.gif"">")
        Response.Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/logo.gif"" width=""220"" height=""73"" border=""0""></td>")
        Response.Write("<td width=""100%"">")
        Response.Write("<table border=""0"" cellspacing=""0"" cellpadding=""0"">")
        Response.Write("<tr valign=""bottom"">")

        Dim SubTabOffset As Integer
        ' Sets the width of the spacer before the notch image so that the notch sits under the
        ' active tab. The 111 equals the 107 px inactive tab plus the 4 px dash. Tab 0 gives 215,
        ' and tab 1 gives 215 + 111 = 326. An out-of-range tab still moves the notch; tab 2 gives
        ' 437.
        SubTabOffset = 215 + (111 * TabSet)

        ' A dash is added only when TabSet is above a tab's index. Tab 0 therefore has no dash,
        ' while tab 1 puts one before General and none before Settings.
        If (TabSet > 0) Then
            TabSetMainMenu &= "<td><img src=img/dash.gif width=4 height=73 border=0></td>"
        End If

        If (TabSet = 0) Then
            ' Draws the active General tab with the wider 114 px image and a link back to tab 0.
            ' The link has no subtabset, so it arrives as 0 and Employees is drawn pressed.
            TabSetMainMenu &= "<td align=center background=img/tab_structure_on.gif width=114 height=73 border=0><a href=""?act=mainmenu&tabset=0""><div class=menuact>General</div></a></td>"
            ' Each branch writes the same five buttons in the same order and changes only which
            ' one is pressed. The numbers and acts passed must match the checks in Page_Load, or
            ' the left frame comes back empty.
            If (SubTabSet = 0) Then
                DisplaySubTabButtonDown("Employees", 0, 0, "menuusers", ScriptEmployeesName & "?act=listusers")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Mail groups", 0, 1, "menumailgroups", ScriptMailGroupsName & "?act=listmailgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Booking", 0, 2, "menubooking", ScriptBookingName & "?act=listresourcesgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Tickets", 0, 3, "menutickets", ScriptTicketsName & "?act=listcategories")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("News", 0, 4, "menunews", ScriptNewsName & "?act=listnews")
            ElseIf (SubTabSet = 1) Then
                DisplaySubTabButtonUp("Employees", 0, 0, "menuusers", ScriptEmployeesName & "?act=listusers")
                DisplaySubTabSpacer()
                DisplaySubTabButtonDown("Mail groups", 0, 1, "menumailgroups", ScriptMailGroupsName & "?act=listmailgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Booking", 0, 2, "menubooking", ScriptBookingName & "?act=listresourcesgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Tickets", 0, 3, "menutickets", ScriptTicketsName & "?act=listcategories")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("News", 0, 4, "menunews", ScriptNewsName & "?act=listnews")
            ElseIf (SubTabSet = 2) Then
                DisplaySubTabButtonUp("Employees", 0, 0, "menuusers", ScriptEmployeesName & "?act=listusers")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Mail groups", 0, 1, "menumailgroups", ScriptMailGroupsName & "?act=listmailgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonDown("Booking", 0, 2, "menubooking", ScriptBookingName & "?act=listresourcesgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Tickets", 0, 3, "menutickets", ScriptTicketsName & "?act=listcategories")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("News", 0, 4, "menunews", ScriptNewsName & "?act=listnews")
            ElseIf (SubTabSet = 3) Then
                DisplaySubTabButtonUp("Employees", 0, 0, "menuusers", ScriptEmployeesName & "?act=listusers")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Mail groups", 0, 1, "menumailgroups", ScriptMailGroupsName & "?act=listmailgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Booking", 0, 2, "menubooking", ScriptBookingName & "?act=listresourcesgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonDown("Tickets", 0, 3, "menutickets", ScriptTicketsName & "?act=listcategories")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("News", 0, 4, "menunews", ScriptNewsName & "?act=listnews")
            ElseIf (SubTabSet = 4) Then
                DisplaySubTabButtonUp("Employees", 0, 0, "menuusers", ScriptEmployeesName & "?act=listusers")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Mail groups", 0, 1, "menumailgroups", ScriptMailGroupsName & "?act=listmailgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Booking", 0, 2, "menubooking", ScriptBookingName & "?act=listresourcesgroups")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Tickets", 0, 3, "menutickets", ScriptTicketsName & "?act=listcategories")
                DisplaySubTabSpacer()
                DisplaySubTabButtonDown("News", 0, 4, "menunews", ScriptNewsName & "?act=listnews")
            End If
        Else
            ' Draws the inactive General tab. Clicking it reloads this frame at tab 0, subtab 0
            ' and resets both side frames to the employees views. The left URL has no tabset or
            ' subtabset; they default to 0 and satisfy the menuusers check.
            TabSetMainMenu &= "<td style='cursor: hand' onclick=""location='?act=mainmenu&tabset=0&subtabset=0';parent.left.location='?act=menuusers';parent.right.location='" & ScriptEmployeesName & "?act=listusers';"" align=center background=img/tab_structure.gif width=107 height=73 border=0><div class=menu>General</div></td>"
        End If

        If (TabSet > 1) Then
            TabSetMainMenu &= "<td><img src=img/dash.gif width=4 height=73 border=0></td>"
        End If
        If (TabSet = 1) Then
            ' Draws the active Settings tab. Its link omits subtabset, so the Settings subtab is
            ' drawn pressed.
            TabSetMainMenu &= "<td align=center background=img/tab_interactive_on.gif width=114 height=73 border=0><a href=""?act=mainmenu&tabset=1""><div class=menuact>Settings</div></a></td>"
            ' Only subtabs 0 and 1 exist under this tab; any other value leaves the subtab row
            ' empty.
            If (SubTabSet = 0) Then
                DisplaySubTabButtonDown("Settings", 1, 0, "menuconfigs", ScriptConfigsName & "?act=listconfigsemployees")
                DisplaySubTabSpacer()
                DisplaySubTabButtonUp("Main menu", 1, 1, "menuconfigmenu", ScriptConfigMenuName & "?act=listmenu")
            ElseIf (SubTabSet = 1) Then
                DisplaySubTabButtonUp("Settings", 1, 0, "menuconfigs", ScriptConfigsName & "?act=listconfigsemployees")
                DisplaySubTabSpacer()
                DisplaySubTabButtonDown("Main menu", 1, 1, "menuconfigmenu", ScriptConfigMenuName & "?act=listmenu")
            End If
        Else
            ' Draws the inactive Settings tab, which jumps to tab 1, subtab 0 and passes that pair
            ' to both side frames, matching the menuconfigs check.
            TabSetMainMenu &= "<td style='cursor: hand' onclick=""location='?act=mainmenu&tabset=1&subtabset=0';parent.left.location='?act=menuconfigs&tabset=1&subtabset=0';parent.right.location='" & ScriptConfigsName & "?act=listconfigsemployees';"" align=center background=img/tab_interactive.gif width=107 height=73 border=0><div class=menu>Settings</div></td>"
        End If

        ' The tabs were only collected until now. Writing them here places them inside the open
        ' bottom-aligned row of the header table.
        Response.Write(TabSetMainMenu)
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("</td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("</td></tr></table>")
        Response.Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/bar_topleft.gif"" width=""5"" height=""14"" border=""0""></td>")
        ' Stretches this spacer to SubTabOffset pixels, which shifts the 121 px notch image to the
        ' right.
        Response.Write("<td background=""img/bar_topbg.gif""><img src=""img/pix.gif"" width=""" & SubTabOffset & """ height=""14"" border=""0""></td>")
        Response.Write("<td><img src=""img/tab_btm.gif"" width=""121"" height=""14"" border=""0""></td>")
        Response.Write("<td width=""100%"" background=""img/bar_topbg.gif""><img src=""img/pix.gif"" width=""1"" height=""14"" border=""0""></td>")
        Response.Write("<td><img src=""img/bar_topright.gif"" width=""5"" height=""14"" border=""0""></td>")
        Response.Write("</tr>")
        Response.Write("</table>")

        ' Now we add the two nav bars
        Response.Write("<table width=100% border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td background=""img/bar_leftbg.gif""><img src=""img/pix.gif"" width=5 height=13 border=0></td>")
        Response.Write("<td colspan=2 width=100%>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0><tr>")
        Response.Write("<td><img src=""img/pix.gif"" width=5 height=14 border=0></td>")

        ' The subtab buttons and spacers collected by the helpers go into this single row, after a
        ' 5 px lead-in cell.
        Response.Write(SubTabSetMainMenu)

        Response.Write("</tr></table></td>")
        Response.Write("<td background=""img/bar_rightbg.gif""><img src=""img/pix.gif"" width=""5"" height=""14"" border=""0""></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">")
        Response.Write("<tr>")
        ' The bottom strip closes the bar's visual box, and the closing body and html tags end the
        ' top frame's document.
        Response.Write("<td><img src=""img/bar_btmleft.gif"" width=""5"" height=""7"" border=""0""></td>")
        Response.Write("<td width=""100%"" background=""img/bar_btmbg.gif""><img src=""img/pix.gif"" width=""1"" height=""7"" border=""0""></td>")
        Response.Write("<td><img src=""img/bar_btmright.gif"" width=""5"" height=""7"" border=""0""></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("</body></html>")
    End Sub

    ''' <summary>
    ''' Builds a 123 px top row for the tab bar, and below it a 240 px left column with the rest
    ''' given to the right frame. The top and left sources are relative query strings, so those
    ''' frames request this page again; the right frame opens the employees page's list. The left
    ''' frame starts with act=menuusers, whose missing tab values default to 0 and pass the check. The frame names left and right are what the buttons'
    ''' parent.left and parent.right scripts address.
    ''' </summary>
    Public Sub DisplayFrameSetForMainWindow()
        DisplayHeaderForMainWindow()
        ' Now construct the frameset
        Response.Write("<FRAMESET rows=""123,*"" BORDERCOLOR=""#333333"" border=""0"" scroll=""no"">")
        Response.Write("  <FRAME NAME=""navigator"" SRC=""?act=mainmenu"" MARGINWIDTH=""0"" MARGINHEIGHT=""0"" FRAMEBORDER=""no"" FRAMESPACING=""0"" SCROLLING=""no"" RESIZABLE=""no"">")
        Response.Write("    <FRAMESET cols=""240,*"" BORDERCOLOR=""#333333"" border=""0"" scroll=no>")
        Response.Write("        <FRAME NAME=""left"" SRC=""?act=menuusers"" MARGINWIDTH=""0"" MARGINHEIGHT=""0"" FRAMEBORDER=""no""  FRAMESPACING=""0"" SCROLLING=""yes"" RESIZABLE=no>")
        Response.Write("        <FRAME NAME=""right"" SRC=""" & ScriptEmployeesName & "?act=listusers"" MARGINHEIGHT=0 MARGINWIDTH=0 FRAMESPACING=0 FRAMEBORDER=""yes"">")
        Response.Write("    </FRAMESET>")
        Response.Write("</FRAMESET>")
    End Sub

    ''' <summary>
    ''' Writes a bevelled button straight to the response, using the same white and black edge cells
    ''' as the raised subtab. All five arguments are inserted as given. JSOnClickEventButton sits
    ''' inside a double-quoted attribute, so callers write their script with single quotes, as every
    ''' menu below does. WidthButton and AlignButton go on the outer table, and ImgButton is the
    ''' 20x19 icon.
    ''' </summary>
    Sub DisplayButton(ByVal WidthButton As String, ByVal AlignButton As String, ByVal TextOnButton As String, ByVal JSOnClickEventButton As String, ByVal ImgButton As String)
        Response.Write("<table border=0 cellspacing=0 cellpadding=0 width=""" & WidthButton & """ align=" & AlignButton & ">")
        Response.Write("<tr>")
        Response.Write("<td bgcolor=""white""><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("<td bgcolor=""white""><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("<td bgcolor=""black""><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("<td bgcolor=""white""><img src=""img/pix.gif"" width=1 height=21 border=0></td>")
        Response.Write("<td>")
        ' The anchor has no href, so only the onclick script acts, and the style sets the hand
        ' cursor.
        Response.Write("<a onclick=""" & JSOnClickEventButton & """ style=""cursor: hand""><table border=0 cellspacing=0 cellpadding=0 style=""width: 100%""><tr>")
        Response.Write("<td><img src=""img/pix.gif"" width=5 height=14 border=0></td>")
        Response.Write("<td><img src=""" & ImgButton & """ width=20 height=19 border=0></td>")
        Response.Write("<td><img src=""img/pix.gif"" width=5 height=14 border=0></td>")
        Response.Write("<td><font color=""white"">" & TextOnButton & "</font></td>")
        Response.Write("<td><img src=""img/pix.gif"" width=5 height=14 border=0></td>")
        Response.Write("</tr></table></a>")
        Response.Write("</td>")
        Response.Write("<td bgcolor=""black""><img src=""img/pix.gif"" width=1 height=21 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("<td bgcolor=""white""><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("<td bgcolor=""black""><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("<td bgcolor=""black""><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
    End Sub

    ''' <summary>
    ''' Writes the left-frame menu for the General tab's Employees subtab. It writes its own head
    ''' with external style sheets instead of the shared header and inline styles. Each button loads
    ''' one act of the employees page into the right frame.
    ''' </summary>
    Sub DisplayMenuUsers()
        ' Display the Users List Menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        ' Buttons are 150 px wide, centred and separated by br tags. Inside an onclick attribute,
        ' the javascript: prefix is read as a script label and does not change what runs.
        Call DisplayButton("150", "center", "New employeer", "javascript:parent.right.location='" + ScriptEmployeesName + "?act=newuser';", "img/ico_adduser.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Employees list", "javascript:parent.right.location='" + ScriptEmployeesName + "?act=listusers';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Departments list", "javascript:parent.right.location='" + ScriptEmployeesName + "?act=listdepts';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Employees search", "javascript:parent.right.location='" + ScriptEmployeesName + "?act=finduseranddepts';", "img/ico_eye.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Employees status list", "javascript:parent.right.location='" + ScriptEmployeesName + "?act=liststatus';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Locations list", "javascript:parent.right.location='" + ScriptEmployeesName + "?act=listlocations';", "img/ico_forum.gif")
    End Sub

    ''' <summary>
    ''' Writes the mail-groups menu for tabset 0, subtabset 1. It has the same layout, and its
    ''' buttons target the mail-groups page.
    ''' </summary>
    Sub DisplayMenuMailGroups()
        ' Display the Mail Groups Menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "New mail group", "javascript:parent.right.location='" + ScriptMailGroupsName + "?act=newmailgroup';", "img/ico_adduser.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "mail groups list", "javascript:parent.right.location='" + ScriptMailGroupsName + "?act=listmailgroups';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Make spam", "javascript:parent.right.location='" + ScriptMailGroupsName + "?act=formcreatespam';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Sended spams list", "javascript:parent.right.location='" + ScriptMailGroupsName + "?act=listspam';", "img/ico_forum.gif")
    End Sub

    ''' <summary>
    ''' Writes the booking menu for subtab 2: four list buttons first, then four creation buttons
    ''' with the add icon, in the same order of kinds.
    ''' </summary>
    Sub DisplayMenuBooking()
        ' Display the Booking Menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "Resource groups list", "javascript:parent.right.location='" + ScriptBookingName + "?act=listresourcesgroups';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Resources list", "javascript:parent.right.location='" + ScriptBookingName + "?act=listresources';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Event groups list", "javascript:parent.right.location='" + ScriptBookingName + "?act=listeventsgroups';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Events list", "javascript:parent.right.location='" + ScriptBookingName + "?act=listevents';", "img/ico_forum.gif")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "New resource group", "javascript:parent.right.location='" + ScriptBookingName + "?act=newresourcegroup';", "img/ico_adduser.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "New resource", "javascript:parent.right.location='" + ScriptBookingName + "?act=newresource';", "img/ico_adduser.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "New event group", "javascript:parent.right.location='" + ScriptBookingName + "?act=neweventgroup';", "img/ico_adduser.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "New event", "javascript:parent.right.location='" + ScriptBookingName + "?act=newevent';", "img/ico_adduser.gif")

    End Sub

    ''' <summary>
    ''' Writes the tickets menu for subtab 3. It pairs a list button and a create button for
    ''' categories, then does the same for the prior entries.
    ''' </summary>
    Sub DisplayMenuTickets()
        ' Display the Tickets Menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "Category list", "javascript:parent.right.location='" + ScriptTicketsName + "?act=listcategories';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "New category", "javascript:parent.right.location='" + ScriptTicketsName + "?act=newcategory';", "img/ico_adduser.gif")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "Prior list", "javascript:parent.right.location='" + ScriptTicketsName + "?act=listprior';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "New prior", "javascript:parent.right.location='" + ScriptTicketsName + "?act=newprior';", "img/ico_adduser.gif")

    End Sub

    ''' <summary>
    ''' Writes the news menu for subtab 4. Its Add category button opens the newnewsgroup act of the
    ''' news page.
    ''' </summary>
    Sub DisplayMenuNews()
        ' Display the News Menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "Add News", "javascript:parent.right.location='" + ScriptNewsName + "?act=newnews';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "News list", "javascript:parent.right.location='" + ScriptNewsName + "?act=listnews';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "News groups list", "javascript:parent.right.location='" + ScriptNewsName + "?act=listnewsgroups';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Add category", "javascript:parent.right.location='" + ScriptNewsName + "?act=newnewsgroup';", "img/ico_adduser.gif")
    End Sub

    ''' <summary>
    ''' Writes the Settings-tab menu for subtab 0. Its three buttons open different list acts of the
    ''' configs page.
    ''' </summary>
    Sub DisplayMenuConfig()
        ' Display the Config Menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "Employees", "javascript:parent.right.location='" + ScriptConfigsName + "?act=listconfigsemployees';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Company work hours", "javascript:parent.right.location='" + ScriptConfigsName + "?act=listconfigscompany';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "View of site", "javascript:parent.right.location='" + ScriptConfigsName + "?act=listconfigsdesign';", "img/ico_forum.gif")

    End Sub

    ''' <summary>
    ''' Writes the Settings-tab menu for subtab 1, with one button to list entries and one to add an
    ''' entry through the menu page.
    ''' </summary>
    Sub DisplayMenuConfigMenu()
        ' Displays the main menu settings menu
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        Response.Write("<TITLE>IOS Intranet Organizer System CMS</TITLE>")
        Response.Write("<link rel=""StyleSheet"" href=""tree.css"" type=""text/css"">")
        Response.Write("<link rel=""StyleSheet"" href=""explorer.css"" type=""text/css"">")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#4587D8"" leftmargin=0 topmargin=0 rightmargin=0 bottommargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<br>")

        Call DisplayButton("150", "center", "Menu items", "javascript:parent.right.location='" + ScriptConfigMenuName + "?act=listmenu';", "img/ico_forum.gif")
        Response.Write("<br>")
        Call DisplayButton("150", "center", "Add menu item", "javascript:parent.right.location='" + ScriptConfigMenuName + "?act=newmenu';", "img/ico_adduser.gif")

    End Sub

End Class
