' Runs an administration page for news items and news groups kept in two OLE DB tables, tbl_news
' and tbl_news_groups, and picks its task from the act request value. Page_Load parses act, id and
' groupid, then hands off to a list view, an edit form, a save routine or a soft delete. Each edit
' form posts back to this page with a hidden act naming the matching save action, and each save or
' delete ends with a redirect to the matching list. All methods share the class-level connection,
' command, query and reader fields, opening and closing the connection within one call, and write
' the whole HTML response by hand with Response.Write. The lookup arrays, built once per page
' instance, fill the date pickers and turn posted month numbers back into date literals.
Imports System.Web.UI
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Configuration
Imports Microsoft.VisualBasic
''' <summary>
''' ASP.NET creates a new instance of the page class for each request, so the fields below,
''' including the Years array and the shared connection and reader fields, last for that one request
''' only and are never shared between users.
''' </summary>
Public Class GarsaLorAdmClass
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' cn1 is created, opened and closed inside each method that reads or writes. cmd1 and reader1
    ''' are reused on it in turn, so a reader on cn1 must be closed before the next command runs on
    ''' the same connection, because an OleDbConnection allows only one open data reader at a time.
    ''' </summary>
    Private cn1 as OleDbConnection
    Private cn2 as OleDbConnection
    Private cmd1 as OleDbCommand
    Private cmd2 as OleDbCommand
    ''' <summary>
    ''' Holds the SQL text of the current statement; every method overwrites it before building cmd1
    ''' from it, so it carries no meaning between methods.
    ''' </summary>
    Private myQuery1 as String
    Private myQuery2 as String
    Private reader1 as OleDbDataReader
    Private reader2 as OleDbDataReader
    Private myConn1 as String
    Private myConn2 as String
    ''' <summary>
    ''' Serves as both the form action and the redirect target, so every post and every redirect
    ''' comes back to this page; it must match the page's file name or the forms and redirects land
    ''' elsewhere.
    ''' </summary>
    Private ScriptSelfName as String="adm_garsalor.aspx"
    ''' <summary>
    ''' Shared loop counter for every option loop in the form methods. Because it is a field rather
    ''' than a local, the loops that use it must run one after another and never nest.
    ''' </summary>
    Private i as Integer
    ''' <summary>
    ''' Index 0 is an empty placeholder, so DayOfMonth(i) is the two-digit text of day i; for
    ''' example DayOfMonth(7) is "07". The form posts these padded strings as option values, and
    ''' Int32.Parse on the save side reads "07" back as 7.
    ''' </summary>
    Private DayOfMonth() as String = New String(31) {"","01","02","03","04","05","06","07","08","09","10","11","12","13","14","15","16","17","18","19","20","21","22","23","24","25","26","27","28","29","30","31"}
    ''' <summary>
    ''' Month names indexed from 1, used only as visible option text; the option value written is
    ''' the bare index i, so a post carries a number from 1 to 12, never a name.
    ''' </summary>
    Private MonthNames() as String = New String(12) {"","January","February","March","April","May","June","July","August","September","October","November","December"}
    ''' <summary>
    ''' Built from Today when the page instance is created: an empty entry at index 0, then eleven
    ''' years from five before to five after the current year. With a current year Y, Years(1) is
    ''' Y-5, Years(6) is Y and Years(11) is Y+5; a stored year outside that window matches no
    ''' option.
    ''' </summary>
    Private Years() as String = New String() {""}.Concat(Enumerable.Range(Today.Year - 5, 11).Select(Function(y) CStr(y))).ToArray()
    ''' <summary>
    ''' Here the index runs one ahead of the value: Hours(1) is "00" and Hours(24) is "23". That is
    ''' why the hour loops compare the parsed option text, not i, with the stored hour.
    ''' </summary>
    Private Hours() as String = New String(24) {"","00","01","02","03","04","05","06","07","08","09","10","11","12","13","14","15","16","17","18","19","20","21","22","23"}
    ''' <summary>
    ''' Five-minute steps: Minutes(i) is (i - 1) * 5 as two-digit text, so Minutes(4) is "15" and
    ''' Minutes(12) is "55". A stored minute that is not a multiple of five, such as 7, selects no
    ''' option.
    ''' </summary>
    Private Minutes() as String = New String(12) {"","00","05","10","15","20","25","30","35","40","45","50","55"}
    ''' <summary>
    ''' Three-letter month names indexed by month number, used by both save methods to build the
    ''' date literal. A posted month of 0 yields an empty name, and any month above 12 raises an
    ''' index exception when this array is read.
    ''' </summary>
    Private MonthNamesShot() as String = New String(12) {"","Jan","Feb","Mar","Apr","May","Jun","Jul","Aug","Sep","Oct","Nov","Dec"}
    Private ids() as Integer

    ''' <summary>
    ''' Reads the connection string and the three routing values, then calls at most one handler
    ''' according to act. An act that matches none of the branches, including an empty or missing
    ''' one, leaves the response body empty.
    ''' </summary>
    Sub Page_Load(ByVal Sender as Object, ByVal E as EventArgs)
        ' On Page Load
        myConn1 = ConfigurationSettings.AppSettings("ConnectionString")
        ' The second connection string is a copy of the first, so both connections reach the same
        ' database.
        myConn2 = myConn1
        
        Dim act As String
        ' The Request indexer searches the query string and the posted form, among other
        ' collections, so act arrives equally from links such as ?act=listnews and from the hidden
        ' field the edit forms post.
        If (Not IsNothing(Request("act"))) Then
            act = Request("act")
        Else
            act = ""
        End If
        
        Dim id as Integer
        If (Not IsNothing(Request("id"))) Then
            ' Int32.Parse raises an exception for text that is not an integer, so a malformed id
            ' ends the request with an error. A negative id is clamped to 0, which is also the
            ' value used when id is absent and which the form headings show as adding a record.
            id = Int32.Parse(Request("id"))
            If (id < 0) Then
                id = 0
            End If
        Else
            id = 0
        End If

        Dim groupid as Integer
        If (Not IsNothing(Request("groupid"))) Then
            ' groupid only matters for the news form, where it preselects a group when no stored
            ' row overrides it. It follows the same parse and clamp rules as id: missing or
            ' negative gives 0, non-numeric text raises an exception.
            groupid = Int32.Parse(Request("groupid"))
            If (groupid < 0) Then
                groupid = 0
            End If
        Else
            groupid = 0
        End If
        
        ' The act names come in pairs: the new and edit acts render forms whose hidden act becomes
        ' the matching save act, and the save and delete acts finish by redirecting to a list act,
        ' so one round trip always returns to a list.
        if (act = "newnews") Or (act = "editnews") Then
            DisplayFormEditNews(act,id,groupid)
        elseif (act = "newnewsgroup") Or (act = "editnewsgroup") Then
            DisplayFormEditNewsGroup(act,id)
        elseif (act = "listnews") Then
            DisplayListNews()
        elseif (act = "listnewsgroups") Then
            DisplayListNewsGroups()
        elseif (act = "savenewnews") Or (act = "saveeditednews") Then
            ' Both news save acts go to one method, which picks INSERT or UPDATE from the act text
            ' itself; the id only matters for the update.
            SubmitEditNewsBtn(act,id)
        elseif (act = "savenewnewsgroup") Or (act = "saveeditednewsgroup") Then
            SubmitEditNewsGroupBtn(act,id)
        elseif (act = "deletenews") Then
            ' The table name passed here is a fixed literal that DeleteBtn concatenates into its
            ' SQL; the third argument names the list act to redirect to afterwards.
            DeleteBtn("tbl_news", id, "listnews")
        elseif (act = "deletenewsgroup") Then
            DeleteBtn("tbl_news_groups", id, "listnewsgroups")
        end if
    End Sub
    ''' <summary>
    ''' Renders the add or edit form for one news item. Defaults are today's date at 00:00, an empty
    ''' title and body, and an unchecked visibility box; a non-deleted tbl_news row with this ID
    ''' replaces them. The GroupID argument only survives when no row is found, so it preselects a
    ''' group for a new item. The page then writes a rich-text editor whose script copies its markup
    ''' into the hidden newsbody field when the form is submitted.
    ''' </summary>
    Sub DisplayFormEditNews(ByVal TypeForm as String, ByVal ID as Integer,ByVal GroupID as Integer)
        dim myNewsTitle as String = ""
        dim myNewsBody as String = ""
        dim myNewsVisible as String = ""
        dim myVisibleDate_Day as Integer = 0
        dim myVisibleDate_Month as Integer = 0
        dim myVisibleDate_Year as Integer = 0
        dim myVisibleDate_Hours as Integer = 0
        dim myVisibleDate_Minutes as Integer = 0
        
        ' Today's day, month and year seed the pickers, while hours and minutes stay 0, so a new
        ' item's pickers show 00:00 on the current day.
        myVisibleDate_Day = Int32.Parse(System.DateTime.Today.ToString("dd"))
        myVisibleDate_Month = Int32.Parse(System.DateTime.Today.ToString("MM"))
        myVisibleDate_Year = Int32.Parse(System.DateTime.Today.ToString("yyyy"))

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        cn2 = New OleDbConnection(myConn2)
        cn2.Open()

        ' The ID is concatenated into the query as an integer. Deleted rows are excluded, so
        ' asking for a deleted or unknown id returns no row and the form keeps the defaults set
        ' above.
        myQuery1 = "SELECT groupid, newstitle, newsbody, datevisible, isvisible FROM tbl_news WHERE isdeleted=FALSE AND id="& ID
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()

        ' Only the first row is read, and each column is copied only when it is not NULL, so a
        ' NULL title, group or date keeps the default already in the variable.
        if reader1.hasRows then
            reader1.Read()
            if Not reader1.IsDBNull(0) then GroupID = reader1.GetInt32(0)
            if Not reader1.IsDBNull(1) then myNewsTitle = reader1.GetString(1)
            if Not reader1.IsDBNull(2) then myNewsBody = reader1.GetString(2)
            ' The stored datetime is split into five integers through format strings; for example
            ' 14:35 on day 9 of month 3 gives Day 9, Month 3, Hours 14 and Minutes 35. These are
            ' later compared with the picker arrays to mark the selected options.
            if Not reader1.IsDBNull(3) then 
                myVisibleDate_Day = Int32.Parse(reader1.GetDateTime(3).ToString("dd"))
                myVisibleDate_Month = Int32.Parse(reader1.GetDateTime(3).ToString("MM"))
                myVisibleDate_Year = Int32.Parse(reader1.GetDateTime(3).ToString("yyyy"))
                myVisibleDate_Hours = Int32.Parse(reader1.GetDateTime(3).ToString("HH"))
                myVisibleDate_Minutes = Int32.Parse(reader1.GetDateTime(3).ToString("mm"))
            end if
            if Not reader1.IsDBNull(4) then 
                ' Visibility is kept as the attribute text " checked", or an empty string, and is
                ' later appended straight into the checkbox tag rather than tested again.
                if reader1.GetBoolean(4) then myNewsVisible = " checked"
            end if
        end if
        
        ' The reader must be closed here because cn1 is used again for the group query further
        ' down, and only one reader may be open on it.
        reader1.Close()
        
        ' Maps the form act to the save act written into the hidden field, so the post comes back
        ' through Page_Load to SubmitEditNewsBtn; any other value passes through unchanged.
        if TypeForm = "newnews" then
            TypeForm = "savenewnews"
        elseif TypeForm = "editnews" then
            TypeForm = "saveeditednews"
        end if

        ' From here the whole response is written by hand, starting with meta tags that tell
        ' browsers and proxies not to cache the form.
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
        
        ' The OnLoad handler PageTextInit is written further down in the page and loads the stored
        ' body into the editor once the document has loaded.
        Response.Write("<body vlink=""black"" alink=""black"" link=""black"" bgcolor=""#DCEBF6"" leftmargin=""0"" topmargin=""0"" rightmargin=""0"" bottommargin=""0"" marginwidth=""0"" marginheight=""0"" OnLoad=""PageTextInit();"">")

        ' The form posts as multipart/form-data back to this page; ASP.NET still exposes multipart
        ' fields through Request, which is how SubmitEditNewsBtn reads them.
        Response.Write("<form name=""editnewsform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")

        ' The hidden act and id route the post: act decides between INSERT and UPDATE, and id
        ' names the row the UPDATE changes.
        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")
        
        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        ' ID is never negative after Page_Load, so exactly one of the two headings is written.
        if ID = 0 then
            Response.Write("Add news")
        elseif ID > 0 then
            Response.Write("View/Update news")
        end if
        Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        Response.Write("</td>")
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
            Response.Write("			<tr><td width=100%> News Title</td></tr>")
            ' HtmlEncode turns quotes and angle brackets in the title into entities, so the stored
            ' text cannot end the value attribute early and is shown as typed.
            Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(myNewsTitle) & """ type=""text"" id=""newstitle"" name=""newstitle"" style=""width: 100%"" maxlength=250></td></tr>")
            Response.Write("			<tr><td width=100%> News Body</td></tr>")

            dim myNewsBodyStr as String
            myNewsBodyStr = myNewsBody
            ' An empty body becomes a single space before escaping, so the editor is always given
            ' a non-empty string.
            if myNewsBodyStr = "" then
                myNewsBodyStr=" "
            end if
            ' The body lands inside a single-quoted JavaScript string that itself sits in the
            ' single-quoted setTimeout argument, so apostrophes become &#039;, backslashes become
            ' &#92;, and CR LF pairs and lone CRs are removed. The entities turn back into
            ' characters when the text is assigned to innerHTML. Example: It's, CR LF, ok becomes
            ' It&#039;sok.
            myNewsBodyStr = Replace(Replace(Replace(Replace(myNewsBodyStr, "'", "&#039;"), VbCr & VbLf, ""),"\","&#92;"),vbCr,"")
    
            Response.Write("<tr><td width=100%>" & vbCrLf)
            ' The hidden newsbody field starts empty and is filled by SubmitFormNews just before
            ' the form is sent, so the editor's content reaches the server only when submission
            ' goes through that function.
            Response.Write("<input type=hidden name=""newsbody"" id=""newsbody"" value="""">")
            Response.Write("<script language=""JavaScript"">")
            ' Mode1 records whether the editor shows rendered content ('text') or raw markup
            ' ('html'). num_window is set to 1 here and again by the link button before
            ' OpenLinkWindow is called.
            Response.Write("var num_window = 1;")
            Response.Write("var Mode1 = 'text';")
            Response.Write("function ChangeModeNewsToText() {")
            Response.Write("	if (Mode1 == 'html') {")
            Response.Write("		document.PageTextComp1.DOM.body.innerHTML = document.PageTextComp1.DOM.body.innerText;")
            Response.Write("		Mode1 = 'text';")
            Response.Write("	}")
            Response.Write("};")
            ' SubmitFormNews first switches back to text mode, because in html mode innerHTML
            ' would hold the markup as escaped text; only then is innerHTML copied into newsbody
            ' and the form submitted.
            Response.Write("function SubmitFormNews() {")
            Response.Write("	ChangeModeNewsToText();")
            Response.Write("	editnewsform.newsbody.value=document.PageTextComp1.DOM.body.innerHTML;")
            Response.Write("	editnewsform.submit();")
            Response.Write("};")
            Response.Write("function ChangeLabelNews(nw) {")
            Response.Write("	if(nw==1 && Mode1 == 'html') {")
            Response.Write("		TxtToHtml1.innerHTML = ""<b>Html</b>&nbsp;"";")
            Response.Write("	}")
            Response.Write("	else if(nw==1 && Mode1 == 'text') {")
            Response.Write("		TxtToHtml1.innerHTML = ""<b>Text</b>&nbsp;"";")
            Response.Write("	}")
            Response.Write("};")
            ' ChangeModeNews toggles the view by swapping innerText and innerHTML: going to html
            ' writes the markup in as plain text so the tags show literally, and going back
            ' reparses that text as markup. Nothing happens unless nw is 1, and ChangeLabelNews is
            ' called afterwards to update the label.
            Response.Write("function ChangeModeNews(Comp,nw) {")
            Response.Write("	if (nw == 1 && Mode1 == 'text') {")
            Response.Write("		Comp.DOM.body.innerText = Comp.DOM.body.innerHTML;")
            Response.Write("		Mode1 = 'html';")
            Response.Write("	}")
            Response.Write("	else if (nw == 1 && Mode1 == 'html') {")
            Response.Write("		Comp.DOM.body.innerHTML = Comp.DOM.body.innerText;")
            Response.Write("		Mode1 = 'text';")
            Response.Write("	}")
            Response.Write("};")
            Response.Write("</script>")
            Response.Write("<script language=""JavaScript"" src=""dhtmled.js""></script>")
            ' These FOR/EVENT script blocks attach the editor object's context-menu events to
            ' ShowContextMenu and ContextMenuAction, passing the editor itself as the target.
            Response.Write("<script LANGUAGE=""javascript"" FOR=""document.PageTextComp1"" EVENT=""ShowContextMenu(document.PageTextComp1)"">")
            Response.Write("	return ShowContextMenu(document.PageTextComp1);")
            Response.Write("</script>")
            Response.Write("<script LANGUAGE=""javascript"" FOR=""document.PageTextComp1"" EVENT=""ContextMenuAction(document.PageTextComp1, itemIndex)"">")
            Response.Write("	return ContextMenuAction(document.PageTextComp1, itemIndex);")
            Response.Write("</script>")

            Response.Write("<script language=""JavaScript"">")
            ' PageTextInit focuses the editor and assigns the escaped body to its document only
            ' after a 300 ms timeout, not immediately; the body text is embedded in this script,
            ' which is why it was escaped above.
            Response.Write("function PageTextInit(){")
            Response.Write("	document.PageTextComp1.focus();")
            Response.Write("	setTimeout('document.PageTextComp1.DOM.body.innerHTML = \'" & myNewsBodyStr & "\'', 300);")
            Response.Write("};")
            Response.Write("</script>")
            Response.Write("<object ID=""ObjTableInfo1"" "& _
                    "CLASSID=""clsid:47B0DFC7-B7A3-11D1-ADC5-006008A5848C"" " & _
                    "CLASS=""PageTextEdit1"" VIEWASTEXT WIDTH=""0"" HEIGHT=""0""></object>")

            Response.Write("		<table width=98% border=0 cellpadding=0 cellspacing=0>")
            Response.Write("		<tr bgcolor=#e1e1e1>")
            ' Each toolbar link calls execCommand on PageTextComp1 with a named command constant
            ' and then puts focus back on the editor, so typing continues where the caret was.
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.DOM.body.innerHTML=''; document.PageTextComp1.focus()""><img src=""img/editor/new.gif"" border=0 width=22 height=22 alt=""Clear""></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_UNDO); document.PageTextComp1.focus()""><img src=""img/editor/undo.gif"" border=0 width=22 height=22 alt=""Undo""></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_REDO); document.PageTextComp1.focus()""><img src=""img/editor/redo.gif"" border=0 width=22 height=22 alt=""Redo""></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_CUT); document.PageTextComp1.focus()""><img src=""img/editor/cut.gif"" border=0 width=22 height=22 alt=""Cut""></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_COPY); document.PageTextComp1.focus()""><img src=""img/editor/copy.gif"" border=0 width=22 height=22 alt=""Copy""></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_PASTE); document.PageTextComp1.focus()""><img src=""img/editor/paste.gif"" border=0 width=22 height=22alt=""Paste""></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_BOLD); document.PageTextComp1.focus()""><img src=""img/editor/bold.gif"" border=0 alt=""Bold"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_ITALIC); document.PageTextComp1.focus()""><img src=""img/editor/italic.gif"" border=0 alt=""Cursive"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_UNDERLINE); document.PageTextComp1.focus()""><img src=""img/editor/under.gif"" border=0 alt=""Underline"" width=22 height=22></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYLEFT); document.PageTextComp1.focus()""><img src=""img/editor/aleft.gif"" border=0 alt=""Left align"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYCENTER); document.PageTextComp1.focus()""><img src=""img/editor/center.gif"" border=0 alt=""Center align"" width=22 height=22></a></td>")
            Response.Write("			<td wudth=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYRIGHT); document.PageTextComp1.focus()""><img src=""img/editor/aright.gif"" border=0 alt=""Right align"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:align_justify(document.PageTextComp1); document.PageTextComp1.focus()""><img src=""img/editor/justify.gif"" border=0 alt=""Justify"" width=22 height=22></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_UNORDERLIST,0); document.PageTextComp1.focus()""><img src=""img/editor/blist.gif"" border=0 alt=""Bullets"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_ORDERLIST,0); document.PageTextComp1.focus()""><img src=""img/editor/nlist.gif"" border=0 alt=""Numbering"" width=22 height=22></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_OUTDENT,0); document.PageTextComp1.focus()""><img src=""img/editor/ileft.gif"" border=0 alt=""Decrease Indent"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_INDENT,0); document.PageTextComp1.focus()""><img src=""img/editor/iright.gif"" border=0 alt=""Increase Indent"" width=22 height=22></a></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_FONT, OLECMDEXECOPT_PROMPTUSER,''); document.PageTextComp1.focus()""><img src=""img/editor/font.gif"" border=0 alt=""Шрифт"" width=22 height=22></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a onClick=""num_window = 1; OpenLinkWindow(); return false"" style=""cursor: hand""><img src=""img/editor/wlink.gif"" border=0 alt=""Ссылка"" width=22 height=22></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            Response.Write("			<td width=22><a href=""JavaScript:document.PageTextComp1.execCommand(CMD_IMAGE,0); document.PageTextComp1.focus()""><img src=""img/editor/image.gif"" border=0 alt=""Insert Image""></a></td>")
            Response.Write("			<td width=8><img src=""img/editor/toolbar_separate.gif"" width=8 height=22></td>")
            ' The mode toggle calls ChangeModeNews before ChangeLabelNews, so the label always
            ' shows the mode that was just entered; it starts as Text to match Mode1.
            Response.Write("			<td width=32 align=right><a onClick=""ChangeModeNews(document.PageTextComp1,1); ChangeLabelNews(1); document.PageTextComp1.focus();"" title=""Text <-> HTML"" style=""cursor: hand""><label id=""TxtToHtml1""><b>Text</b>&nbsp;</label></a></td>")
            Response.Write("		</tr>")
            Response.Write("		</table>")
            Response.Write("		<table border=0 cellpadding=0 cellspacing=0 width=98%>")
            Response.Write("		<tr>")
            Response.Write("			<td>")
            ' PageTextComp1 is the edit area that every script above refers to by this ID;
            ' renaming it means changing all of those references together.
            Response.Write("				<object ID=""PageTextComp1"" " & _
                    "CLASS=""PageTextComp1"" " & _
                    "CLASSID=""clsid:2D360201-FFF5-11D1-8D03-00A0C959BC0A"" " & _
                    "VIEWASTEXT " & _
                    "width=100% " & _
                    "height=""150"" " & _
                    "STYLE=""position: 'relative'; left: 0; top: 0;"">")
            Response.Write("					<param name=Scrollbars value=true>")
            Response.Write("				</object>")
            Response.Write("			</td>")
            Response.Write("		</tr>")
            Response.Write("		</table>")
            Response.Write("		<br>")
            Response.Write("			<tr><td width=100%> News Group <select id=""news_group_id"" name=""news_group_id"">")
            ' The -1 option stands for no group; SubmitEditNewsBtn clamps it to 0 before storing,
            ' so 0 is what a groupless item holds.
            Response.Write("			<option value=""-1"">Not selected</option>")
            ' Only visible, non-deleted groups are offered, sorted by name. If an item's stored
            ' group is hidden or deleted it is absent from the list, the browser shows Not
            ' selected, and saving the form unchanged posts -1, which is stored as 0.
            myQuery1 = "SELECT id, groupname FROM tbl_news_groups WHERE isdeleted=FALSE AND isvisible=TRUE ORDER BY groupname ASC"
            cmd1 = New OleDbCommand(myQuery1, cn1)

            reader1 = cmd1.ExecuteReader()

            if reader1.hasRows then
                while (reader1.Read())
                    ' Rows with a NULL id or name are skipped; the one option whose id equals
                    ' GroupID gets the selected attribute.
                    if ((Not reader1.IsDBNull(0)) And (Not reader1.IsDBNull(1))) then
                        Response.Write("<option value=""" & reader1.GetInt32(0) & """")
                        if (reader1.GetInt32(0) = GroupID) then Response.Write(" selected")
                        Response.Write(">" & Server.HtmlEncode(reader1.GetString(1)) & "</option>")
                    end if
                end while
            end if
        
            ' Closing this reader frees cn1, which stays open until the end of the method.
            reader1.Close()
        
            Response.Write("			</select></td></tr>")
            Response.Write("			<tr><td width=100%> Date, when news will be displayed on main page (DD.MM.YYYY hh:mm):<br>")
            
            Response.Write(" <select id=""news_visible_day"" name=""news_visible_day"">")
            ' i runs from 1 to 31 and is compared directly with the stored day, which works
            ' because DayOfMonth(i) is day i.
            For i = 1 to 31 Step 1
                Response.Write("<option value=""" & DayOfMonth(i) & """")
                if (i = myVisibleDate_Day) Then Response.Write(" selected")
                Response.Write(">" & DayOfMonth(i) & "</option>")
            Next
            Response.Write("			</select>")

            Response.Write(" <select id=""news_visible_month"" name=""news_visible_month"">")
            ' Month options carry i as their value, so the posted month is 1 to 12 and indexes
            ' MonthNamesShot when saved.
            For i = 1 to 12 Step 1
                Response.Write("<option value=""" & i & """")
                if (i = myVisibleDate_Month) Then Response.Write(" selected")
                Response.Write(">" & MonthNames(i) & "</option>")
            Next
            Response.Write("			</select>")

            Response.Write(" <select id=""news_visible_year"" name=""news_visible_year"">")
            ' The year index does not equal the year, so the parsed option text is compared
            ' instead; a year outside the eleven-year window leaves the first listed year showing.
            For i = 1 to 11 Step 1
                Response.Write("<option value=""" & Years(i) & """")
                if (Double.Parse(Years(i)) = myVisibleDate_Year) Then Response.Write(" selected")
                Response.Write(">" & Years(i) & "</option>")
            Next
            Response.Write("			</select>&nbsp;")

            Response.Write(" <select id=""news_hours"" name=""news_hours"">")
            ' Hour options run from 00 to 23 with index i holding hour i - 1, so the comparison
            ' uses the parsed text.
            For i = 1 to 24 Step 1
                Response.Write("<option value=""" & Hours(i) & """")
                if (Double.Parse(Hours(i)) = myVisibleDate_Hours) Then Response.Write(" selected")
                Response.Write(">" & Hours(i) & "</option>")
            Next
            Response.Write("			</select> : ")

            Response.Write(" <select id=""news_minutes"" name=""news_minutes"">")
            ' Stored minutes are compared exactly, so 35 is selected while 37 matches nothing and
            ' the first option, 00, shows.
            For i = 1 to 12 Step 1
                Response.Write("<option value=""" & Minutes(i) & """")
                if (Double.Parse(Minutes(i)) = myVisibleDate_Minutes) Then Response.Write(" selected")
                Response.Write(">" & Minutes(i) & "</option>")
            Next
            Response.Write("			</select>")

            Response.Write("			</td></tr>")
            Response.Write("			<tr><td width=100%> News visible</td></tr>")
            ' myNewsVisible is either empty or " checked", completing the checkbox tag. An
            ' unchecked box is not posted at all, which the save method reads as not visible.
            Response.Write("			<tr><td width=100%><input type=checkbox id=""newsisvisible"" name=""newsisvisible""" & myNewsVisible & "> (Need check to users can view this news, othewise nes dont be displayed)</td></tr>")
            Response.Write("		</table>")
            Response.Write("	</td></tr>")
            Response.Write("	</table>")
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
        
        ' This image button is the only caller of SubmitFormNews, the function that fills newsbody
        ' from the editor.
        Response.Write("	<input type=""image"" id=""submiteditnewsbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0 onclick=""SubmitFormNews()"">")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        ' The return link is relative, so it reloads this page with act=listnews.
        Response.Write("<br><a href=""?act=listnews"">Return to news list</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
        
        Response.Write("</form>")
        
        ' Both connections stay open for the whole render and are closed last.
        cn2.Close()
        cn1.Close()
    End Sub
    
    ''' <summary>
    ''' Writes the table of news items, newest id first. Each row shows the id with an edit link,
    ''' the title, the group name and the display date, followed by an empty Action cell; an Add
    ''' link follows the table.
    ''' </summary>
    Sub DisplayListNews()
        ' Note: The following are really hard-coded styles and colors. This should be
        ' better handled using true site styles/classes as applicable in a real implementation.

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
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;News list&nbsp;</td>")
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
        Response.Write("		<td >&nbsp;News Title:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Group:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Date post:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")


        ' The group name comes from a correlated subquery, so an item whose groupid matches no
        ' group row, such as 0 for no group, shows an empty Group cell. The query has no condition
        ' on isdeleted or isvisible.
        myQuery1 = "SELECT id, (SELECT groupname FROM tbl_news_groups b WHERE b.id=a.groupid) AS groupname, newstitle, datevisible FROM tbl_news a ORDER BY id DESC"
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()

        while (reader1.Read())
            ' Each row links to ?act=editnews with its id, which Page_Load routes to
            ' DisplayFormEditNews.
            Response.Write("<tr bgcolor=#FFFFFF valign=top><td ><nobr><a href=""?act=editnews&id=" & reader1.GetInt32(0) & """" & "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle><a>" & reader1.GetInt32(0) & "</td><td width=2> </td><td>")

            ' Title and group name are HTML-encoded and skipped when NULL, leaving the cell empty.
            if (Not reader1.IsDBNull(2)) Then Response.Write(Server.HtmlEncode(reader1.GetString(2)))
            Response.Write("</td><td width=2> </td><td>")
            if (Not reader1.IsDBNull(1)) Then Response.Write(Server.HtmlEncode(reader1.GetString(1)))
            Response.Write("</td>")
            ' datevisible is read without a NULL check, so each listed row needs a date, and it is
            ' written with the server's default DateTime formatting.
            Response.Write("<td width=2> </td><td nowrap width=5%>" & reader1.GetDateTime(3) & "</td><td width=2> </td></tr>")
        
        end while
        
        ' Reader and connection are closed before the rest of the page is written.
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
        ' The Add link carries no id or groupid, so both become 0 and the form opens with its
        ' defaults under the Add heading.
        Response.Write("<br><a href=""?act=newnews"">Add news</a><br><br>")

        Response.Write("</td></tr>")
        Response.Write("</table>")
    End Sub
    ''' <summary>
    ''' Reads the posted news fields, normalises them and either updates the row named by ID or
    ''' inserts a new one, then redirects to the news list. Title and body are passed as OLE DB
    ''' parameters; the group, date literal, visibility and ID are concatenated into the SQL text.
    ''' </summary>
    Sub SubmitEditNewsBtn(ByVal TypeSave as String,ByVal ID as Integer)
        ' Applied to the body only: every apostrophe becomes &#039;, the same entity
        ' DisplayFormEditNews uses when it reloads a body into the editor script.
        dim TitleCheckSql as Regex  = new Regex("'")
        Dim myNewsTitle as String = ""
        Dim myNewsBody as String = ""
        ' Declared as String yet given the integer from Int32.Parse; the comparison below relies
        ' on VB's implicit conversion, and the value goes into the SQL as its digits.
        Dim myNewsGroup as String = ""
        ' Receives True or False, stored as the text "True" or "False", which the SQL takes as a
        ' Boolean keyword.
        Dim myNewsIsVisible as String
        Dim myVisibleDate_Day as Integer = 0
        Dim myVisibleDate_Month as Integer = 0
        Dim myVisibleDate_Year as Integer = 0
        Dim myDateTimeStr as String

        ' The user elected to submit the information
        if Not IsNothing(Request("newstitle")) Then
            myNewsTitle = Request("newstitle")
        else
            myNewsTitle = ""
        end if

        if Not IsNothing(Request("newsbody")) Then
            myNewsBody = Request("newsbody")
        else
            myNewsBody = ""
        end if

        myNewsBody = TitleCheckSql.Replace(myNewsBody, "&#039;")

        if Not IsNothing(Request("news_group_id")) Then
            ' The Not selected option posts -1, which is clamped to 0. Non-numeric input raises an
            ' exception from Int32.Parse.
            myNewsGroup = Int32.Parse(Request("news_group_id"))
            if (myNewsGroup < 0) Then
                myNewsGroup = 0
            End If
        else
            ' No selection
            myNewsGroup = 0
        end if

        if Not IsNothing(Request("news_visible_day")) Then
            ' Day, month and year follow one rule: a missing field gives 0, a negative one is
            ' clamped to 0 and non-numeric text raises an exception.
            myVisibleDate_Day = Int32.Parse(Request("news_visible_day"))
            if (myVisibleDate_Day<0) then myVisibleDate_Day=0
        Else
            myVisibleDate_Day = 0
        End If
        if Not IsNothing(Request("news_visible_month")) Then
            myVisibleDate_Month = Int32.Parse(Request("news_visible_month"))
            if (myVisibleDate_Month<0) then myVisibleDate_Month=0
        Else
            myVisibleDate_Month = 0
        End If
        if Not IsNothing(Request("news_visible_year")) Then
            myVisibleDate_Year = Int32.Parse(Request("news_visible_year"))
            if (myVisibleDate_Year<0) then myVisibleDate_Year=0
        Else
            myVisibleDate_Year = 0
        End If
        ' Builds a date literal in day-monthname-year form from the three date fields alone; day
        ' 7, month 3 and year Y give #7-Mar-Y#. A month of 0 leaves the name empty, and a month
        ' above 12 throws when MonthNamesShot is indexed.
        myDateTimeStr = "#" & myVisibleDate_Day & "-" & MonthNamesShot(myVisibleDate_Month) & "-" & myVisibleDate_Year & "#"

        ' A checked box without a value attribute posts "on", and an unchecked one is absent,
        ' giving False. A posted value other than "on" leaves the variable Nothing, which
        ' concatenates as an empty string.
        if Not IsNothing(Request("newsisvisible")) Then
            if (Request("newsisvisible")="on") then myNewsIsVisible = True
        Else
            myNewsIsVisible = False
        End If

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        
        ' The hidden act decides the statement. The UPDATE changes only the row with this ID and
        ' leaves isdeleted as it is; the INSERT lists no id column.
        if TypeSave = "saveeditednews" then
            myQuery1 = "UPDATE tbl_news SET " & _
                "groupid="&myNewsGroup & _
                ", newstitle=?" & _
                ", newsbody=?" & _
                ", datevisible=" & myDateTimeStr & _
                ", isvisible=" & myNewsIsVisible & _
                " WHERE id=" & ID
        elseif TypeSave = "savenewnews" then
            myQuery1 = "INSERT INTO tbl_news (groupid, newstitle, newsbody, datevisible, isvisible) VALUES (" & _
                myNewsGroup & _
                ", ?" & _
                ", ?" & _
                ", " & myDateTimeStr & _
                ", " & myNewsIsVisible & ")"
        end if
            
        ' OLE DB binds ? placeholders by position, not by name, so the title must be added before
        ' the body to match newstitle=? and newsbody=?; the @ names play no part in the binding.
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@newstitle", myNewsTitle)
        cmd1.Parameters.AddWithValue("@newsbody", myNewsBody)

        ' After the write the browser is redirected to the list, so reloading the result does not
        ' resend the post.
        cmd1.ExecuteNonQuery()
        cn1.Close()
        Response.Redirect(ScriptSelfName & "?act=listnews")        
    End Sub
    
    ''' <summary>
    ''' Renders the add or edit form for a news group in the same frame as the news form, using
    ''' plain text inputs instead of the rich editor. Defaults are empty text, order 0, today's date
    ''' at 00:00 and unchecked visibility; a non-deleted group with this ID replaces them.
    ''' </summary>
    Sub DisplayFormEditNewsGroup(ByVal TypeForm as String, ByVal ID as Integer)
        dim myNewsTitle as String = ""
        dim myNewsDescription as String = ""
        dim myNewsVisible as String = ""
        dim myVisibleDate_Day as Integer = 0
        dim myVisibleDate_Month as Integer = 0
        dim myVisibleDate_Year as Integer = 0
        dim myVisibleDate_Hours as Integer = 0
        dim myVisibleDate_Minutes as Integer = 0
        
        myVisibleDate_Day = Int32.Parse(System.DateTime.Today.ToString("dd"))
        myVisibleDate_Month = Int32.Parse(System.DateTime.Today.ToString("MM"))
        myVisibleDate_Year = Int32.Parse(System.DateTime.Today.ToString("yyyy"))

        Dim myNewsGroupOrder as Integer = 0

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        ' A deleted or unknown ID returns no row, and the form keeps its defaults.
        myQuery1 = "SELECT ordr, groupname, groupdescription, datevisible, isvisible FROM tbl_news_groups WHERE isdeleted=FALSE AND id="& ID
        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()

        if reader1.hasRows then
            reader1.Read()
            ' Column indexes follow the SELECT list, so changing that list means changing these
            ' indexes too.
            if Not reader1.IsDBNull(0) then myNewsGroupOrder = reader1.GetInt32(0)
            if Not reader1.IsDBNull(1) then myNewsTitle = reader1.GetString(1)
            if Not reader1.IsDBNull(2) then myNewsDescription = reader1.GetString(2)
            if Not reader1.IsDBNull(3) then 
                myVisibleDate_Day = Int32.Parse(reader1.GetDateTime(3).ToString("dd"))
                myVisibleDate_Month = Int32.Parse(reader1.GetDateTime(3).ToString("MM"))
                myVisibleDate_Year = Int32.Parse(reader1.GetDateTime(3).ToString("yyyy"))
                myVisibleDate_Hours = Int32.Parse(reader1.GetDateTime(3).ToString("HH"))
                myVisibleDate_Minutes = Int32.Parse(reader1.GetDateTime(3).ToString("mm"))
            end if
            if Not reader1.IsDBNull(4) then 
                if reader1.GetBoolean(4) then myNewsVisible = " checked"
            end if
        end if
        
        reader1.Close()
        
        ' Maps the form act to the save act written into the hidden field, the same way the news
        ' form does, so the post reaches SubmitEditNewsGroupBtn.
        if TypeForm = "newnewsgroup" then
            TypeForm = "savenewnewsgroup"
        elseif TypeForm = "editnewsgroup" then
            TypeForm = "saveeditednewsgroup"
        end if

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

        ' The form keeps the name editnewsform and is sent by the plain image button; no script
        ' runs before submission because every field is a normal input.
        Response.Write("<form name=""editnewsform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")

        Response.Write("    <input type=hidden name=""act"" value=""" & TypeForm & """>")
        Response.Write("    <input type=hidden name=""id"" value=""" & ID & """>")
        
        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10>")
        Response.Write("<tr>")
        Response.Write("<td>")

        Response.Write("<table border=0 cellspacing=0 cellpadding=0>")
        Response.Write("<tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        if ID = 0 then
            Response.Write("Add news group")
        elseif ID > 0 then
            Response.Write("View/Update news group")
        end if
        Response.Write("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
        Response.Write("</td>")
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
            Response.Write("			<tr><td width=100%> News group Title</td></tr>")
            Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(myNewsTitle) & """ type=""text"" id=""newsgroupname"" name=""newsgroupname"" style=""width: 100%"" maxlength=250></td></tr>")

            Response.Write("			<tr><td width=100%> Description</td></tr>")
            Response.Write("			<tr><td width=100%><input value=""" & Server.HtmlEncode(myNewsDescription) & """ type=""text"" id=""newsgroupdescription"" name=""newsgroupdescription"" style=""width: 100%"" maxlength=250></td></tr>")
            
            ' Order options run from 0 to 100. A stored order of 0 is not marked selected but is
            ' the first option, so it shows anyway; a stored value above 100 matches nothing,
            ' shows 0 and is saved back as 0 unless changed.
            Response.Write("			<tr><td width=100%> Order place on main page <select id=""news_group_order"" name=""news_group_order"">")
            Response.Write("			<option value=""0"">0</option>")
            For i = 1 to 100 Step 1
                Response.Write("<option value=""" & i & """")
                if (i = myNewsGroupOrder) Then Response.Write(" selected")
                Response.Write(">" & i & "</option>")
            Next
            Response.Write("			</select></td></tr>")

            ' The date pickers use the same arrays and comparisons as the news form, under names
            ' prefixed news_group_ that the group save method reads.
            Response.Write("			<tr><td width=100%> Date, when news group will be displayed (DD.MM.YYYY hh:mm):<br>")
            
            Response.Write(" <select id=""news_group_visible_day"" name=""news_group_visible_day"">")
            For i = 1 to 31 Step 1
                Response.Write("<option value=""" & DayOfMonth(i) & """")
                if (i = myVisibleDate_Day) Then Response.Write(" selected")
                Response.Write(">" & DayOfMonth(i) & "</option>")
            Next
            Response.Write("			</select>")

            Response.Write(" <select id=""news_group_visible_month"" name=""news_group_visible_month"">")
            For i = 1 to 12 Step 1
                Response.Write("<option value=""" & i & """")
                if (i = myVisibleDate_Month) Then Response.Write(" selected")
                Response.Write(">" & MonthNames(i) & "</option>")
            Next
            Response.Write("			</select>")

            Response.Write(" <select id=""news_group_visible_year"" name=""news_group_visible_year"">")
            For i = 1 to 11 Step 1
                Response.Write("<option value=""" & Years(i) & """")
                if (Double.Parse(Years(i)) = myVisibleDate_Year) Then Response.Write(" selected")
                Response.Write(">" & Years(i) & "</option>")
            Next
            Response.Write("			</select>&nbsp;")

            Response.Write(" <select id=""news_group_hours"" name=""news_group_hours"">")
            For i = 1 to 24 Step 1
                Response.Write("<option value=""" & Hours(i) & """")
                if (Double.Parse(Hours(i)) = myVisibleDate_Hours) Then Response.Write(" selected")
                Response.Write(">" & Hours(i) & "</option>")
            Next
            Response.Write("			</select> : ")

            Response.Write(" <select id=""news_group_minutes"" name=""news_group_minutes"">")
            For i = 1 to 12 Step 1
                Response.Write("<option value=""" & Minutes(i) & """")
                if (Double.Parse(Minutes(i)) = myVisibleDate_Minutes) Then Response.Write(" selected")
                Response.Write(">" & Minutes(i) & "</option>")
            Next
            Response.Write("			</select>")

            Response.Write("			</td></tr>")
            Response.Write("			<tr><td width=100%> News Group Visible</td></tr>")
            ' The checkbox name must match the newsgroupisvisible field that
            ' SubmitEditNewsGroupBtn reads.
            Response.Write("			<tr><td width=100%><input type=checkbox id=""newsgroupisvisible"" name=""newsgroupisvisible""" & myNewsVisible & "> (Need check if you want users can view this group, othewise group dont be displayed)</td></tr>")
            Response.Write("		</table>")
            Response.Write("	</td></tr>")
            Response.Write("	</table>")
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
        
        Response.Write("	<input type=""image"" id=""submiteditnewsbutton"" src=""img/submit_save.gif"" width=90 height=23 border=0>")
        Response.Write("	<img src=""img/pix.gif"" width=15 height=1 border=0></td>")
        Response.Write("</tr>")
        Response.Write("<tr>")
        Response.Write("	<td width=""100%"" background=""img/sbar_btm.gif""><img src=""img/pix.gif"" width=1 height=11 border=0></td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("<br><a href=""?act=listnewsgroups"">Return to news group list</a><br><br>")
        Response.Write("</td></tr>")
        Response.Write("</table>")
        
        Response.Write("</form>")
        
        ' Only cn1 is opened by this form, and it stays open until the whole page is written.
        cn1.Close()
    End Sub
    
    ''' <summary>
    ''' Writes the list of news groups, newest id first. Each row links to act=editnewsgroup and
    ''' shows the name and the order value, with an empty Action cell; an Add link follows the
    ''' table.
    ''' </summary>
    Sub DisplayListNewsGroups()
        ' Note: The following are really hard-coded styles and colors. This should be
        ' better handled using true site styles/classes as applicable in a real implementation.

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
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;News group list&nbsp;</td>")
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
        Response.Write("		<td >&nbsp;News group name:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td >&nbsp;Order:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("		<td width=5%>&nbsp;Action:</td>")
        Response.Write("		<td width=2><img src=""img/hr_list.gif"" width=2 height=17 border=0></td>")
        Response.Write("	</tr>")
        Response.Write("	<tr>")
        Response.Write("		<td colspan=100 bgcolor=#D4D6CC><img src=""img/pix.gif"" width=1 height=1 border=0></td>")
        Response.Write("	</tr>	")

        ' No isdeleted or isvisible condition applies here, unlike the group picker in the news
        ' form.
        myQuery1 = "SELECT id, groupname, ordr FROM tbl_news_groups a ORDER BY id DESC"
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()

        cmd1 = New OleDbCommand(myQuery1, cn1)

        reader1 = cmd1.ExecuteReader()

        while (reader1.Read())
            Response.Write("<tr bgcolor=#FFFFFF valign=top><td ><nobr><a href=""?act=editnewsgroup&id=" & reader1.GetInt32(0) & """" & "><img src=img/ico_articleedit.gif width=16 height=16 border=0 alt=edit align=left valign=middle><a>" & reader1.GetInt32(0) & "</td><td width=2> </td><td>")

            if (Not reader1.IsDBNull(1)) Then Response.Write(Server.HtmlEncode(reader1.GetString(1)))
            Response.Write("</td><td width=2> </td><td>")
            ' The order is written only when it is not NULL; the name is HTML-encoded.
            if (Not reader1.IsDBNull(2)) Then Response.Write(reader1.GetInt32(2))
            Response.Write("</td>")
            Response.Write("<td width=2> </td><td nowrap width=5%> </td><td width=2> </td></tr>")
        
        end while
        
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
        ' The Add link carries no id, so the form opens with the Add heading and posts
        ' savenewnewsgroup.
        Response.Write("<br><a href=""?act=newnewsgroup"">Add news group</a><br><br>")

        Response.Write("</td></tr>")
        Response.Write("</table>")
    End Sub
    ''' <summary>
    ''' Counterpart of SubmitEditNewsBtn for groups: it reads name, description, order, date and
    ''' visibility, writes them with UPDATE or INSERT according to TypeSave and redirects to the
    ''' group list. No apostrophe replacement is applied here; name and description go in only as
    ''' parameters.
    ''' </summary>
    Sub SubmitEditNewsGroupBtn(ByVal TypeSave as String,ByVal ID as Integer)
        dim myNewsTitle as String = ""
        dim myNewsDescription as String = ""
        dim myNewsIsVisible as String
        dim myVisibleDate_Day as Integer = 0
        dim myVisibleDate_Month as Integer = 0
        dim myVisibleDate_Year as Integer = 0
        dim myDateTimeStr as String
        dim myNewsGroupOrder as Integer
        
        ' The user elected to submit the information
        if Not IsNothing(Request("newsgroupname")) Then
            myNewsTitle = Request("newsgroupname")
        else
            myNewsTitle = ""
        end if

        if Not IsNothing(Request("newsgroupdescription")) Then
            myNewsDescription = Request("newsgroupdescription")
        else
            myNewsDescription = ""
        end if

        if Not IsNothing(Request("news_group_order")) Then
            ' Same rule as the other numeric fields: missing gives 0, negative is clamped to 0,
            ' non-numeric text raises an exception.
            myNewsGroupOrder = Int32.Parse(Request("news_group_order"))
            if (myNewsGroupOrder < 0) Then
                myNewsGroupOrder = 0
            End If
        else
            ' No selection
            myNewsGroupOrder = 0
        end if

        if Not IsNothing(Request("news_group_visible_day")) Then
            myVisibleDate_Day = Int32.Parse(Request("news_group_visible_day"))
            if (myVisibleDate_Day<0) then myVisibleDate_Day=0
        Else
            myVisibleDate_Day = 0
        End If
        if Not IsNothing(Request("news_group_visible_month")) Then
            myVisibleDate_Month = Int32.Parse(Request("news_group_visible_month"))
            if (myVisibleDate_Month<0) then myVisibleDate_Month=0
        Else
            myVisibleDate_Month = 0
        End If
        if Not IsNothing(Request("news_group_visible_year")) Then
            myVisibleDate_Year = Int32.Parse(Request("news_group_visible_year"))
            if (myVisibleDate_Year<0) then myVisibleDate_Year=0
        Else
            myVisibleDate_Year = 0
        End If
        ' Same date literal as for news, built from day, month name and year; a month of 0 gives
        ' an empty name and a month above 12 throws.
        myDateTimeStr = "#" & myVisibleDate_Day & "-" & MonthNamesShot(myVisibleDate_Month) & "-" & myVisibleDate_Year & "#"

        if Not IsNothing(Request("newsgroupisvisible")) Then
            if (Request("newsgroupisvisible")="on") then myNewsIsVisible = True
        Else
            myNewsIsVisible = False
        End If

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        
        ' As with news, the UPDATE changes only the row with this ID and leaves isdeleted as it
        ' is.
        if TypeSave = "saveeditednewsgroup" then
            myQuery1 = "UPDATE tbl_news_groups SET " & _
                "ordr="&myNewsGroupOrder & _
                ", groupname=?" & _
                ", groupdescription=?" & _
                ", datevisible=" & myDateTimeStr & _
                ", isvisible=" & myNewsIsVisible & _
                " WHERE id=" & ID
        elseif TypeSave = "savenewnewsgroup" then
            myQuery1 = "INSERT INTO tbl_news_groups (ordr, groupname, groupdescription, datevisible, isvisible) VALUES (" & _
                myNewsGroupOrder & _
                ", ?" & _
                ", ?" & _
                ", " & myDateTimeStr & _
                ", " & myNewsIsVisible & ")"
        end if
            
        ' Parameter order must follow the placeholders: groupname first, then groupdescription.
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("@groupname", myNewsTitle)
        cmd1.Parameters.AddWithValue("@groupdescription", myNewsDescription)

        cmd1.ExecuteNonQuery()
        cn1.Close()
        ' The redirect sends the browser to the group list, so reloading does not resend the post.
        Response.Redirect(ScriptSelfName & "?act=listnewsgroups")        
        
     End Sub
    ''' <summary>
    ''' Marks a row as deleted instead of removing it. The edit forms filter on isdeleted=FALSE, so
    ''' the row no longer loads there. TableName is concatenated into the statement and must be one
    ''' of the fixed names Page_Load passes; the id goes in as a parameter, and an id that matches
    ''' nothing changes no row but still redirects.
    ''' </summary>
    Sub DeleteBtn(ByVal TableName as String, ByVal ID as Integer, ByVal ListAct as String)
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        cmd1 = New OleDbCommand("UPDATE " & TableName & " SET isdeleted=TRUE WHERE id=?", cn1)
        cmd1.Parameters.AddWithValue("@id", ID)
        cmd1.ExecuteNonQuery()
        cn1.Close()
        ' ListAct is the act of the list shown next, listnews or listnewsgroups as passed by
        ' Page_Load.
        Response.Redirect(ScriptSelfName & "?act=" & ListAct)
    End Sub
End Class
