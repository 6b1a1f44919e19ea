' Serves an employee organisation chart and employee profiles from one page, choosing its output
' by the act request value. The default request writes a frameset whose left frame asks for
' act=treemenu. That branch reads the chairman id from tbl_configs, builds the root node into the
' shared TreeClientData and TreeNodesHtml strings, and writes them with an embedded tree script.
' Expanding a node makes the script call act=loadnode, which returns a length-prefixed script and
' markup for that employee's direct reports. Node clicks load act=userinfopage on the right, and
' from there the signed-in employee can upload a photo.
Imports System.Data
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Drawing.Graphics

''' <summary>
''' One page class handles every action: Page_Load picks the branch, and the helper methods write
''' straight to Response, so the output order follows the call order.
''' </summary>
Public Class ZalleRixClass
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The connection, command and reader fields are shared by all data methods, and each new query
    ''' overwrites them. A caller that still needs its own reader must keep it in a local before
    ''' calling another data method.
    ''' </summary>
    Dim cn1 As OleDbConnection
    ''' <summary>
    ''' The second connection lets LoadSubordinates run its per-row subordinate probe while reader1
    ''' is still open on cn1, which a single OleDb connection does not allow.
    ''' </summary>
    Dim cn2 As OleDbConnection
    Dim cmd1 As OleDbCommand
    Dim cmd2 As OleDbCommand
    Dim myQuery1 As String
    Dim myQuery2 As String
    Dim reader1 As OleDbDataReader
    Dim reader2 As OleDbDataReader
    Dim myConn1, myConn2 As String
    ''' <summary>
    ''' Both strings start as Nothing and are appended with &amp;=, which treats Nothing as an empty
    ''' string. Within one request they collect the client-side node array and the node markup that
    ''' the print methods write later.
    ''' </summary>
    Dim TreeClientData, TreeNodesHtml As String
    ''' <summary>
    ''' Reused for the right-to-left single replacements that drop the trailing comma and swap the
    ''' last sibling's connector image.
    ''' </summary>
    Dim crPattern1 As Regex
    ''' <summary>
    ''' Used as the upload form's action and as the redirect target after an upload, so renaming the
    ''' page means changing this value too.
    ''' </summary>
    Dim ScriptSelfName As String = "zallerix.aspx"

    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        ' Both connection strings come from the ConnectionString app setting; cn2 differs only by
        ' being a separate connection object opened alongside cn1.
        myConn1 = System.Configuration.ConfigurationSettings.AppSettings.Item("ConnectionString")
        myConn2 = myConn1

        Dim Act As String
        ' Request(...) looks in the query string and then the posted form, so act also arrives
        ' from the hidden field of the multipart upload form.
        If Not IsNothing(Request("act")) Then
            Act = Request("act")
        Else
            Act = ""
        End If

        Dim EmployeeID As Integer
        If Not IsNothing(Request("id")) Then
            ' Integer.Parse throws on a non-numeric id, and a negative id becomes 0 before it
            ' reaches UserInfoPage.
            EmployeeID = Integer.Parse(Request("id"))
            If EmployeeID < 0 Then EmployeeID = 0
        Else
            EmployeeID = 0
        End If

        ' These values are appended to the load-on-demand URL by the client rtvO88 function. rtnID
        ' is the DOM id of the node being expanded, rtnLevel its depth and rtnRealID its employee
        ' id.
        Dim rtvID = Request("rtvID")
        Dim rtnID = Request("rtnID")
        Dim rtnLevel = Request("rtnLevel")
        Dim rtnRealID = Request("rtnRealID")
        Dim rtnParentPosition = Request("rtnParentPosition")
        Dim rtnText = Request("rtnText")
        Dim rtnValue = Request("rtnValue")

        ' treemenu renders the left frame: the chairman's record is read first, then the header
        ' and the tree page are written from the accumulated strings.
        If Act = "treemenu" Then
            cn1 = New OleDbConnection(myConn1)
            cn1.Open()
            ' Only the first row's chairmanid is used. If the table is empty or the value is null,
            ' no node is built and TreeClientData stays empty.
            myQuery1 = "SELECT chairmanid FROM tbl_configs"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            reader1 = cmd1.ExecuteReader()
            ' LoadFromEmployees opens its own connection in cn1 and reader1, so this pair is kept to be closed here.
            Dim ConfigsReader As OleDbDataReader = reader1
            Dim ConfigsConn As OleDbConnection = cn1
            If reader1.HasRows = True Then
                reader1.Read()
                If reader1.IsDBNull(0) = False Then
                    ' Both the tree id and the node id prefix are RadTree1, so the client array is
                    ' declared as RadTree1ClientData and the root node's div gets the id
                    ' RadTree1_0, the names the client constructor evaluates and expects. The
                    ' chairman id is passed as the employee id to look up.
                    LoadFromEmployees("RadTree1", "RadTree1", rtnLevel, reader1.GetInt32(0), rtnParentPosition, rtnText, rtnValue)
                End If
            End If
            ConfigsReader.Close()
            ConfigsConn.Close()

            ' Printing comes after the data read because PrintLeftFramePage writes out whatever
            ' TreeClientData and TreeNodesHtml hold at that point.
            PrintHeaderPage()
            PrintLeftFramePage()

        ElseIf Act = "loadnode" Then
            ' loadnode writes no page wrapper: the client script parses the whole response body as
            ' one fragment.
            LoadSubordinates(rtvID, rtnID, rtnLevel, rtnRealID, rtnParentPosition, rtnText, rtnValue)

        ElseIf Act = "userinfopage" Then
            UserInfoPage(EmployeeID)

        ElseIf Act = "editphoto" Then
            ' editphoto shows the upload form for the signed-in user, found by Windows login
            ' rather than by the id parameter.
            DisplayEditPhotoForm()

        ElseIf Act = "submitnewphoto" Then
            ' submitnewphoto is reached by the multipart post from that form, whose hidden act
            ' field carries this value.
            SubmitNewPhoto()

        Else
            ' Any other act, including none, writes the frameset that loads the tree into the left
            ' frame.
            PrintHeaderPage()
            PrintMainFramePage()

        End If
    End Sub

    ''' <summary>
    ''' Builds the top level of the tree from the employee whose id equals rtnRealID. It appends
    ''' node markup to TreeNodesHtml and turns TreeClientData into an array declaration named after
    ''' rtnID. Of its parameters, only rtnID and rtnRealID are read.
    ''' </summary>
    Sub LoadFromEmployees(ByVal rtvID As String, ByVal rtnID As String, ByVal rtnLevel As String, ByVal rtnRealID As String, ByVal rtnParentPosition As String, ByVal rtnText As String, ByVal rtnValue As String)

        Dim cnt As Integer = 0
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        myQuery1 = "SELECT id, fname, lname, eposition FROM tbl_employers WHERE id=?"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        ' Val reads the leading number of the string and gives 0 when there is none, so "12abc"
        ' looks up id 12 and an empty value looks up id 0.
        cmd1.Parameters.AddWithValue("?", Val(rtnRealID))
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows = True Then
            While reader1.Read()
                ' The div id rtnID_cnt is the node id that LoadNode takes from position 0 of the
                ' matching array entry. The client finds nodes by climbing from the text span to
                ' this div.
                TreeNodesHtml &= "<div id=""" & rtnID & "_" & cnt & """>" & vbCrLf
                ' r="14" makes the tree constructor set this image's source from ImageList[14],
                ' the MainPlus.gif entry of RadTree1ImageData. The rtsign attribute marks it as
                ' the toggle MouseClickDispatcher acts on, and the c suffix on its id is how
                ' SignOn and SignOff find it.
                TreeNodesHtml &= "<img id=""" & rtnID & "_" & cnt & "c"" r=""14"" rtsign=""T"" style=""cursor:hand;"" />" & vbCrLf
                ' rtn="1" is the marker that rtvGetNodeID and the hover dispatchers look for. The
                ' inline OnClick loads this employee's page into the sibling mainFrame.
                TreeNodesHtml &= "<span class=""TreeNode"" rtn=""1"" OnClick=""parent.mainFrame.location='?act=userinfopage&id=" & reader1("id") & "';"">" & Replace(reader1("eposition"), "'", "&#39;") & ": " & reader1("fname") & " " & reader1("lname") & "</span>" & vbCrLf
                TreeNodesHtml &= "</div>" & vbCrLf & vbCrLf

                ' Each entry follows the layout LoadNode reads. It holds the id, text, value (the
                ' employee id), sign images 14 and 13 (MainPlus and MainMinus), Index = cnt at
                ' position 16, parent position 0, ExpandOnServer 2 at position 20 so the first
                ' expand fetches children, Level 0 and the employee id as RealID at position 24.
                ' Apostrophes in the position text become &#39; so they cannot end the
                ' single-quoted string.
                TreeClientData &= "['" & rtnID & "_" & cnt & "','" & Replace(reader1("eposition"), "'", "&#39;") & ": " & reader1("fname") & " " & reader1("lname") & "','" & reader1("id") & "','',14,13,0,0,0,0,1,0,'','','',false," & cnt & ",0,1,1,2,'','',0,'" & reader1("id") & "',0,1],"

                cnt = cnt + 1
            End While
            ' RightToLeft with a count of 1 removes only the last comma, the one after the final
            ' entry: "[a],[b]," becomes "[a],[b]".
            crPattern1 = New Regex(",", RegexOptions.RightToLeft Or RegexOptions.Multiline)
            TreeClientData = crPattern1.Replace(TreeClientData, "", 1)
            ' The client LoadTree later evaluates this declaration by the tree's ID plus
            ' ClientData, so for the root level rtnID must equal the tree id.
            TreeClientData = "var " & rtnID & "ClientData = [" & TreeClientData & "];"
        End If
        ' When no employee matches, both strings keep their earlier contents and no array is
        ' declared.
        reader1.Close()
        cn1.Close()

    End Sub

    ''' <summary>
    ''' Answers one load-on-demand request. It lists the direct reports of employee rtnRealID as
    ''' child nodes under the DOM id rtnID and writes them as one response string, which the client
    ''' splits back into script and markup.
    ''' </summary>
    Sub LoadSubordinates(ByVal rtvID As String, ByVal rtnID As String, ByVal rtnLevel As String, ByVal rtnRealID As String, ByVal rtnParentPosition As String, ByVal rtnText As String, ByVal rtnValue As String)

        Dim cnt As Integer = 0
        Dim j As Integer
        Dim HasSubordinates As Boolean = False

        ' An id made only of letters, digits and underscores, or an empty one, is accepted;
        ' anything else ends the request with an empty body. The id becomes part of a JavaScript
        ' variable name and of HTML ids below, and the client later evaluates that variable by
        ' name.
        If Not Regex.IsMatch(If(rtnID, ""), "\A[A-Za-z0-9_]*\z") Then
            Exit Sub
        End If

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        cn2 = New OleDbConnection(myConn2)
        cn2.Open()
        ' The extra conditions drop rows with no manager and rows that name themselves as their
        ' own manager, so a node never appears as its own child.
        myQuery1 = "SELECT id, linemanagerid, fname, lname, eposition FROM tbl_employers WHERE linemanagerid=? AND linemanagerid > 0 AND linemanagerid <> id"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        ' Val converts the id the same way as in LoadFromEmployees: a missing or non-numeric value
        ' gives 0.
        cmd1.Parameters.AddWithValue("?", Val(rtnRealID))
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows = True Then

            ' The wrapper id is G plus the parent's node id. The client Expand and Collapse look
            ' up exactly this id to show or hide the group.
            TreeNodesHtml &= "<div style='display:block' id=G" & rtnID & ">"

            While reader1.Read()
                ' Reset for each row because the flag decides this row's connector image and its
                ' ExpandOnServer value.
                HasSubordinates = False

                ' Only positive ids get the subordinate probe; any other row is drawn as having no
                ' reports.
                If Integer.Parse(reader1("id")) > 0 Then
                    ' Runs on cn2 because reader1 is still open on cn1. Only whether a row exists
                    ' is used, to decide whether this employee can be expanded.
                    myQuery2 = "SELECT fname, lname FROM tbl_employers WHERE linemanagerid=" & reader1("id")
                    cmd2 = New OleDbCommand(myQuery2, cn2)
                    reader2 = cmd2.ExecuteReader()
                    If reader2.HasRows() = True Then

                        HasSubordinates = True

                    End If
                    reader2.Close()
                End If

                TreeNodesHtml &= "<div id=""" & rtnID & "_" & cnt & """>"

                ' Indentation is one WhiteSpace image followed by one MiddleLine per level of the
                ' parent. Children of a root expanded at rtnLevel 0 get no MiddleLine, and their
                ' own children, requested with level 1, get one.
                TreeNodesHtml &= "<img src=""img/structure/WhiteSpace.gif"" align=""absmiddle"" />"
                For j = 1 To CInt(rtnLevel)
                    TreeNodesHtml &= "<img src=""img/structure/MiddleLine.gif"" align=""absmiddle"" />"
                Next
                TreeNodesHtml &= "<img src="""
                ' Employees with reports get MiddlePlus and others get MiddleCrossLine. After the
                ' loop, the last sibling's image is swapped for a bottom variant.
                If HasSubordinates = True Then
                    TreeNodesHtml &= "img/structure/MiddlePlus.gif"
                Else
                    TreeNodesHtml &= "img/structure/MiddleCrossLine.gif"
                End If
                ' The c suffix and the rtsign attribute tie this image to SignOn and SignOff and
                ' to the click toggle, as for the root node.
                TreeNodesHtml &= """ id=""" & rtnID & "_" & cnt & "c"" align=""absmiddle"" rtsign=""T"""
                If HasSubordinates = True Then
                    TreeNodesHtml &= " style=""cursor:hand;"""
                End If
                TreeNodesHtml &= " />"

                ' Here the first and last names also have apostrophes replaced with &#39;, as well
                ' as the position.
                TreeNodesHtml &= "<span class=""TreeNode"" rtn=""1"" OnClick=""parent.mainFrame.location='?act=userinfopage&id=" & reader1("id") & "';"">" & Replace(reader1("eposition"), "'", "&#39;") & ": " & Replace(reader1("fname"), "'", "&#39;") & " " & Replace(reader1("lname"), "'", "&#39;") & "</span>"
                TreeNodesHtml &= "</div>"

                ' Same entry layout as the root, with sign images 6 and 5 (MiddlePlus and
                ' MiddleMinus) and Index cnt. ExpandOnServer is 2 only when the employee has
                ' reports. A value of 0 makes Expand return at once, because such a node never has
                ' loaded children.
                TreeClientData &= "['" & rtnID & "_" & cnt & "','" & Replace(reader1("eposition"), "'", "&#39;") & ": " & Replace(reader1("fname"), "'", "&#39;") & " " & Replace(reader1("lname"), "'", "&#39;") & "','','',6,5,0,0,0,0,1,0,'','','',false," & cnt & ",0,1,1,"
                If HasSubordinates = True Then
                    TreeClientData &= "2"
                Else
                    TreeClientData &= "0"
                End If

                ' Level is the parent's level plus one and RealID is the employee id. The trailing
                ' 1,1 set IsClientNode and EditEnabled. IsClientNode keeps Expand from rewriting
                ' the expanded-state field and makes ExecuteAction return early.
                TreeClientData &= ",'',''," & CDbl(rtnLevel) + 1 & ",'" & reader1("id") & "',1,1],"

                cnt = cnt + 1
            End While
            TreeNodesHtml &= "</div>"

            ' After the loop, HasSubordinates describes only the last row, so the last occurrence
            ' of that row's image is the last sibling's connector. With reports, its MiddlePlus
            ' becomes BottomPlus; otherwise its MiddleCrossLine becomes BottomLine.
            If HasSubordinates = True Then
                crPattern1 = New Regex("MiddlePlus.gif", RegexOptions.RightToLeft Or RegexOptions.Multiline)
                TreeNodesHtml = crPattern1.Replace(TreeNodesHtml, "BottomPlus.gif", 1)
            Else
                crPattern1 = New Regex("MiddleCrossLine.gif", RegexOptions.RightToLeft Or RegexOptions.Multiline)
                TreeNodesHtml = crPattern1.Replace(TreeNodesHtml, "BottomLine.gif", 1)
            End If

            ' The trailing comma is removed and the array is declared under the parent's id, for
            ' example var RadTree1_0ClientData = [...]; LoadNodesOnDemand evaluates it by that
            ' same name.
            crPattern1 = New Regex(",", RegexOptions.RightToLeft Or RegexOptions.Multiline)
            TreeClientData = crPattern1.Replace(TreeClientData, "", 1)
            TreeClientData = "var " & rtnID & "ClientData = [" & TreeClientData & "];"

            ' The format is length, comma, script, then HTML. If the script is 150 characters
            ' long, the body starts with "150,var ...": rtvO88 reads the digits before the first
            ' comma, takes the next 150 characters as script and the rest as markup. Nothing is
            ' written when the manager has no reports.
            Response.Write(TreeClientData.Length & "," & TreeClientData & TreeNodesHtml)
        End If
        reader1.Close()
        cn1.Close()
        cn2.Close()

    End Sub

    ''' <summary>
    ''' Writes the opening html and head with the shared stylesheet; callers follow it with either a
    ''' body or a frameset.
    ''' </summary>
    Sub PrintHeaderPage()
        Response.Write("<html><head><title>Employees Structure</title><link rel=stylesheet type=text/css href=style.css></head>")
    End Sub

    ''' <summary>
    ''' Writes the tree frame. Order matters here: the script library, the image list and the client
    ''' data must exist before the constructor script runs. The constructor evaluates
    ''' RadTree1ImageData and RadTree1ClientData and scans the already written RadTree1Div for
    ''' images.
    ''' </summary>
    Sub PrintLeftFramePage()
        ' The onload handler sets the height of an element with id central_frame in the top window
        ' to 700.
        Response.Write("<body background="""" bgcolor=#ffffff text=#000000 link=#000000 alink=#000000 vlink=#000000 onload=""top.document.getElementById('central_frame').style.height=700;"">" & vbCrLf)
        Response.Write("<table border=0 cellpadding=0 cellspacing=0>" & vbCrLf)
        Response.Write("<tr valign=middle><td valign=middle>" & vbCrLf)
        Response.Write("</td></tr></table>" & vbCrLf)

        DisplayRadTreeView_ClientJS()
        Response.Write("<script language='javascript'>" & vbCrLf)
        ' Positions in this list are what the numbers in the client data and the r attributes
        ' refer to; for example, 14 is MainPlus.gif, 6 is MiddlePlus.gif and 5 is MiddleMinus.gif.
        Response.Write("var RadTree1ImageData = ['img/structure/BottomLine.gif','img/structure/BottomMinus.gif','img/structure/BottomPlus.gif','img/structure/MiddleCrossLine.gif','img/structure/MiddleLine.gif','img/structure/MiddleMinus.gif','img/structure/MiddlePlus.gif','img/structure/SingleMinus.gif','img/structure/SinglePlus.gif','img/structure/TopLine.gif','img/structure/TopMinus.gif','img/structure/TopPlus.gif','img/structure/WhiteSpace.gif','img/structure/MainMinus.gif','img/structure/MainPlus.gif','img/structure/menu_folder_open.gif','img/structure/menu_folder_closed.gif'];" & vbCrLf)
        Response.Write("</script>" & vbCrLf & vbCrLf)

        Response.Write("<script language='javascript'>" & vbCrLf & vbCrLf)
        Response.Write(TreeClientData)
        Response.Write("</script>" & vbCrLf & vbCrLf)

        ' Every mouse, key, focus and scroll event on the container goes through rtvDispatcher
        ' with the tree id RadTree1, which must match the server id passed to the constructor.
        ' onselectstart returning false stops text selection while nodes are clicked.
        Response.Write("<DIV id=""RadTree1Div"" onmouseout=""rtvDispatcher('RadTree1','mout',event)"" ondblclick=""rtvDispatcher('RadTree1','mdclick',event)"" onclick=""rtvDispatcher('RadTree1','mclick',event)"" onmouseover=""rtvDispatcher('RadTree1','mover',event)"" onkeydown=""rtvDispatcher('RadTree1','keydown',event)"" oncontextmenu=""rtvDispatcher('RadTree1','context',event)"" onfocus=""rtvDispatcher('RadTree1','focus',event)"" onscroll=""rtvDispatcher('RadTree1','scroll',event)"" onselectstart=""return false;"">" & vbCrLf)
        Response.Write("<NOBR>" & vbCrLf)
        Response.Write(TreeNodesHtml)
        Response.Write("</NOBR>" & vbCrLf)
        Response.Write("</DIV>" & vbCrLf & vbCrLf)

        Response.Write("<script language=javascript>" & vbCrLf)
        ' The arguments are: the UniqueId that prefixes the hidden state fields below, the
        ' container id, the first node id, the CSS class names, no multiple select, IE detection
        ' through document.all, the server id RadTree1 used to find the data arrays, no drag and
        ' drop, and no initial scroll.
        Response.Write("RadTree1 = new RadTreeView('_ctl1:_ctl0:RadTree1','RadTree1Div','RadTree1_0','TreeNode','TreeNodeOver','TreeNodeSelect',false,(document.all) ? true : false,'RadTree1',false,0,'TreeNodeDisabled','TreeNodeEdit');")
        ' ExpandDelay 0 makes Expand show child groups at once instead of animating them.
        Response.Write("RadTree1.ExpandDelay = 0;" & vbCrLf)
        Response.Write("RadTree1.TabIndex = 1;" & vbCrLf)
        ' With position 0, the loading text is put in front of the node text while children load,
        ' and rtvO88 restores the node text afterwards.
        Response.Write("RadTree1.LoadingMessage = '(Loading ..)';" & vbCrLf)
        Response.Write("RadTree1.LoadingMessagePosition = 0;" & vbCrLf)
        Response.Write("RadTree1.LoadingMessageCssClass = 'LoadingMessageBlue';" & vbCrLf)
        ' A relative URL, so loadnode requests go back to this same page; rtvO88 appends the
        ' node's id, level, real id, parent positions, text and value.
        Response.Write("RadTree1.LoadOnDemandUrl = '?act=loadnode&rtvID=RadTree1';" & vbCrLf)
        Response.Write("</script>" & vbCrLf & vbCrLf)

        ' These hidden fields have ids made of UniqueId plus _expanded, _checked, _selected and
        ' _scroll. The Update*State functions and Scroll write into them, so the ids must stay in
        ' step with the constructor's first argument.
        Response.Write("<input type=hidden name=_ctl1:_ctl0:RadTree1 value=trigger>" & vbCrLf)
        Response.Write("<input type=hidden name=_ctl1:_ctl0:RadTree1_expanded id=_ctl1:_ctl0:RadTree1_expanded value=000000000>" & vbCrLf)
        Response.Write("<input type=hidden name=_ctl1:_ctl0:RadTree1_checked id=_ctl1:_ctl0:RadTree1_checked value=000000000>" & vbCrLf)
        Response.Write("<input type=hidden name=_ctl1:_ctl0:RadTree1_selected id=_ctl1:_ctl0:RadTree1_selected value=000000000>" & vbCrLf)
        Response.Write("<input type=hidden name=_ctl1:_ctl0:RadTree1_scroll id=_ctl1:_ctl0:RadTree1_scroll value=0>" & vbCrLf & vbCrLf & vbCrLf)

        Response.Write("<script language=""javascript"" type=""text/javascript"">" & vbCrLf)
        Response.Write("<!--" & vbCrLf)
        ' tlrkTreeViews is declared last. rtvDispatcher and the Mozilla key handler test it inside
        ' a try block and do nothing until it exists.
        Response.Write(vbTab & "var tlrkTreeViews =  new Array(RadTree1);" & vbCrLf)
        Response.Write("// -->" & vbCrLf)
        Response.Write("</script>" & vbCrLf)

    End Sub


    ''' <summary>
    ''' The 350-pixel left frame loads the tree. The right frame starts empty and is filled by node
    ''' clicks.
    ''' </summary>
    Sub PrintMainFramePage()
        Response.Write("<frameset cols=""350,*"" frameborder=no framespacing=1><frame name=menuFrame src=""?act=treemenu"" marginheight=10 marginwidth=5 scrolling=auto><frame name=mainFrame src="""" marginheight=20 marginwidth=20 scrolling=auto></frameset>")
    End Sub

    ''' <summary>
    ''' Writes the detail page for one employee: the photo or a placeholder, an upload link for the
    ''' signed-in owner, and contact, department, location and line manager fields resolved through
    ''' subqueries.
    ''' </summary>
    Sub UserInfoPage(ByVal ID As Integer)

        ' Its value is appended to the photo URL, so each render uses a distinct address and an
        ' older photo is not reused from the browser cache.
        Dim rndm As Random = New Random
        Response.Write("<html>")
        Response.Write("<head>")
        Response.Write("<TITLE>IXDEZO - User Info Page</TITLE>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""expires"" content=""Thu, 01 Jan 1970 00:00:00 GMT"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<meta http-equiv=""Cache-Control"" content=""no-cache"">")
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        ' ID is an Integer, so the appended text is always a plain number. Department, location
        ' and manager name come from correlated subqueries on deptid, locationid and
        ' linemanagerid. Column 12 of the result is winlogin.
        myQuery1 = "SELECT id, photoid, fname, lname, email, ephone, " & _
                                "(SELECT deptname FROM tbl_depts WHERE id=deptid) AS deptname, eposition, " & _
                                "tabnumber, " & _
                                "(SELECT locationname FROM tbl_locations WHERE id=locationid) AS locationname, " & _
                                "(SELECT fname+' '+lname FROM tbl_employers b WHERE b.id=a.linemanagerid) AS linemanagername, linemanagerid, winlogin " & _
                            "FROM tbl_employers a WHERE id=" & ID
        cmd1 = New OleDbCommand(myQuery1, cn1)
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows = True Then
            reader1.Read()
            Response.Write("<table align=center  border=0 cellspacing=2 bordercolor=#99CCFF width=500 >")
            Response.Write("<tr>")
            Response.Write("<td valign=center>")
            ' A photoid above 0 refers to a stored file served by showphoto.aspx; 0 or less prints
            ' the no-photo text.
            If reader1.GetInt32(1) > 0 Then
                Response.Write("<img src=""showphoto.aspx?id=" & reader1.GetInt32(1) & "&r=" & rndm.Next() & """>")
            Else
                Response.Write("No Photo Available.")
            End If
            Response.Write("<br>")
            ' The upload link appears only when winlogin is set and equals the signed-in identity
            ' name, compared after upper-casing both sides.
            If reader1.IsDBNull(12) = False Then
                If UCase(reader1("winlogin")) = UCase(System.Web.HttpContext.Current.User.Identity.Name) Then
                    Response.Write("<a href=""?act=editphoto"">Upload your photo</a>")
                End If
            End If
            Response.Write("<td valign=top>")
            Response.Write("<table>")
            Response.Write("<tr><td colspan=2><h2>" & reader1("fname") & " " & reader1("lname") & "</h2>")
            Response.Write("<tr><td valign=center>E-Mail<td><a href=""mailto:" & reader1("email") & """>" & reader1("email") & "</a></td>")
            Response.Write("<tr><td valign=center>Telephone<td>" & reader1("ephone") & "</td>")
            Response.Write("<tr><td valign=center>Department<td>" & reader1("deptname") & "</td>")
            Response.Write("<tr><td valign=center>Position<td>" & reader1("eposition") & "</td>")
            Response.Write("<tr><td valign=center>Tab Number<td>" & reader1("tabnumber") & "</td>")
            Response.Write("<tr><td valign=center>Location<td>" & reader1("locationname") & "</td>")
            ' The manager link reloads this action with linemanagerid, so the reader can walk up
            ' the reporting chain.
            Response.Write("<tr><td valign=center>Line Manager<td><a href=""?act=userinfopage&id=" & reader1("linemanagerid") & """>" & reader1("linemanagername") & "</a></td>")
            Response.Write("</table>")
            Response.Write("</td>")
            Response.Write("</table>")
        End If
        reader1.Close()
        cn1.Close()
        Response.Write("</body>")
        Response.Write("</html>")
    End Sub

    ''' <summary>
    ''' Shows the upload form only when a tbl_employers row has a winlogin equal to the signed-in
    ''' identity name, ignoring case; otherwise the response is empty.
    ''' </summary>
    Sub DisplayEditPhotoForm()
        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        myQuery1 = "SELECT id, photoid FROM tbl_employers a WHERE UCASE(winlogin)=?"
        cmd1 = New OleDbCommand(myQuery1, cn1)
        cmd1.Parameters.AddWithValue("?", UCase(System.Web.HttpContext.Current.User.Identity.Name))
        reader1 = cmd1.ExecuteReader()
        If reader1.HasRows = True Then
            reader1.Read()
            Response.Write("<HTML>")
            Response.Write("<BODY BGCOLOR=""#FFFFFF"">")
            ' multipart/form-data is needed for Request.Files to receive the file. The hidden act
            ' field routes the post to SubmitNewPhoto through Page_Load.
            Response.Write("<form name=""edituserform"" action=""" & ScriptSelfName & """ enctype=""multipart/form-data"" method=""post"">")
            Response.Write("    <input type=hidden name=""act"" value=""submitnewphoto"">")
            Response.Write("<INPUT TYPE=FILE NAME=""FILE1"">&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<INPUT TYPE=SUBMIT VALUE=""Upload!"">")
            Response.Write("</FORM>")
            Response.Write("Mandatory Format: JPEG <font color=red>ONLY!</font><br>")
            Response.Write("<br>")
            ' Shows the current stored photo, using the photoid from the same row that matched the
            ' login.
            Response.Write("<img src=""showphoto.aspx?id=" & reader1.GetInt32(1) & """>")
            Response.Write("</BODY>")
            Response.Write("</HTML>")
        End If
        reader1.Close()
        cn1.Close()
    End Sub

    ''' <summary>
    ''' Scales the first uploaded file to 200 pixels high and stores it as a JPEG under the
    ''' FilesPath setting, using the tbl_files id as the file name. It then links the file to the
    ''' signed-in employee and redirects to that employee's page.
    ''' </summary>
    Sub SubmitNewPhoto()

        cn1 = New OleDbConnection(myConn1)
        cn1.Open()
        Dim fs As System.IO.FileStream
        Dim filecnt As Integer = 0
        Dim uploadStream As System.IO.Stream
        Dim empID As Integer

        Dim UploadedFiles As System.Web.HttpFileCollection = Request.Files
        ' Only the first posted file is handled. A file input left empty posts a part with an
        ' empty file name, which skips all processing and still redirects.
        Dim userPostedFile As System.Web.HttpPostedFile = UploadedFiles(0)
        If System.IO.Path.GetFileName(userPostedFile.FileName).Length > 0 Then

            Dim resizedImage As System.Drawing.Bitmap
            Dim resizedGraphic As System.Drawing.Graphics

            Dim photoWidth As Integer
            Dim photoHeight As Integer

            photoWidth = 0
            ' A width of 0 with a height of 200 means scale to a fixed height and derive the
            ' width. For an 800x600 upload, 600/200 = 3 and 800/3 = 266.67, which is stored as 267
            ' after rounding to Integer.
            photoHeight = 200
            uploadStream = userPostedFile.InputStream
            Dim origPhoto As System.Drawing.Image
            origPhoto = System.Drawing.Image.FromStream(uploadStream)

            ' When both sides are set, nothing is derived and the photo is stretched to exactly
            ' that box.
            If photoWidth <= 0 OrElse photoHeight <= 0 Then
                If photoWidth <= 0 Then
                    photoWidth = origPhoto.Width / (origPhoto.Height / photoHeight)
                ElseIf photoHeight <= 0 Then
                    photoHeight = origPhoto.Height / (origPhoto.Width / photoWidth)
                End If
            End If

            ' The canvas is made transparent and then cleared to fully transparent white before
            ' drawing; DrawImage then fills the whole box with the scaled photo.
            resizedImage = New System.Drawing.Bitmap(photoWidth, photoHeight)
            resizedImage.MakeTransparent()
            resizedImage.MakeTransparent(System.Drawing.Color.Black)
            resizedGraphic = System.Drawing.Graphics.FromImage(resizedImage)

            resizedGraphic.Clear(System.Drawing.Color.FromArgb(0, 255, 255, 255))

            ' High-quality compositing and bicubic interpolation trade speed for a smoother
            ' downscale.
            resizedGraphic.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
            resizedGraphic.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

            resizedGraphic.DrawImage(origPhoto, 0, 0, photoWidth, photoHeight)

            ' Looks up the signed-in employee's id and current photoid. Both stay 0 if no row
            ' matches or the values are null.
            myQuery1 = "SELECT id, photoid FROM tbl_employers WHERE UCASE(winlogin)=?"
            cmd1 = New OleDbCommand(myQuery1, cn1)
            cmd1.Parameters.AddWithValue("?", UCase(System.Web.HttpContext.Current.User.Identity.Name))
            reader1 = cmd1.ExecuteReader()
            If reader1.HasRows = True Then
                reader1.Read()
                If reader1.IsDBNull(0) = False Then
                    empID = reader1.GetInt32(0)
                End If
                If reader1.IsDBNull(1) = False Then
                    filecnt = reader1.GetInt32(1)
                End If
            End If
            reader1.Close()

            ' A filecnt of 0 means no photo is stored yet. A tbl_files row is inserted, its id is
            ' read back, and that id becomes both the file name and the employee's photoid.
            If filecnt = 0 Then

                myQuery1 = "INSERT INTO tbl_files (NameOfFile,Description,SizeOfFile) values (?, '', ?)"
                cmd1 = New OleDbCommand(myQuery1, cn1)
                cmd1.Parameters.AddWithValue("?", System.IO.Path.GetFileName(userPostedFile.FileName))
                cmd1.Parameters.AddWithValue("?", userPostedFile.ContentLength)
                cmd1.ExecuteNonQuery()
                ' The new file id is taken as the largest id in tbl_files, read right after the
                ' insert on the same connection.
                myQuery1 = "SELECT MAX(id) FROM tbl_files"
                cmd1 = New OleDbCommand(myQuery1, cn1)
                reader1 = cmd1.ExecuteReader()
                If reader1.HasRows = True Then
                    reader1.Read()
                    If reader1.IsDBNull(0) = False Then filecnt = reader1.GetInt32(0)
                End If
                reader1.Close()
                ' The path is FilesPath with the numeric id appended directly, so the setting must
                ' end with its own separator for the files to land inside a folder.
                fs = New System.IO.FileStream(System.Configuration.ConfigurationSettings.AppSettings.Item("FilesPath") & filecnt, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                resizedImage.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)

                ' filecnt is a number read from the database; the user match again ignores case by
                ' upper-casing both sides.
                myQuery1 = "UPDATE tbl_employers SET photoid=" & filecnt & " WHERE UCASE(winlogin)=?"
                cmd1 = New OleDbCommand(myQuery1, cn1)
                cmd1.Parameters.AddWithValue("?", UCase(System.Web.HttpContext.Current.User.Identity.Name))
                cmd1.ExecuteNonQuery()

                cn1.Close()

            ElseIf filecnt > 0 Then
                ' An existing photo id is reused. The old file is deleted, with any error ignored
                ' (for example when the file is already gone), then rewritten under the same name,
                ' and the tbl_files row gets the new name and size.
                Try
                    System.IO.File.Delete(System.Configuration.ConfigurationSettings.AppSettings.Item("FilesPath") & filecnt)
                Catch ex As Exception

                End Try
                fs = New System.IO.FileStream(System.Configuration.ConfigurationSettings.AppSettings.Item("FilesPath") & filecnt, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                resizedImage.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
                ' fs.Length here is the size of the JPEG just written, whereas the insert branch
                ' stores the upload's original ContentLength.
                myQuery1 = "UPDATE tbl_files SET NameOfFile=?, SizeOfFile=" & fs.Length & " WHERE id=" & filecnt
                cmd1 = New OleDbCommand(myQuery1, cn1)
                cmd1.Parameters.AddWithValue("?", System.IO.Path.GetFileName(userPostedFile.FileName))
                cmd1.ExecuteNonQuery()
            End If

            ' The stream is closed after either branch, so the image bytes are flushed to disk
            ' before the redirect.
            fs.Close()

            resizedImage.Dispose()
            origPhoto.Dispose()
            resizedGraphic.Dispose()

        End If

        cn1.Close()

        ' Response.Redirect ends the request. empID is 0 when no employee matched or no file was
        ' posted.
        Response.Redirect(ScriptSelfName & "?act=userinfopage&id=" & empID)

    End Sub

    ''' <summary>
    ''' Writes the client tree library the left frame relies on. It contains a node type with
    ''' navigation, expand, collapse, selection and edit methods; a tree type that builds nodes from
    ''' the ClientData array and keeps the hidden state fields; and global helpers for animation,
    ''' event dispatch and HTML insertion.
    ''' </summary>
    Sub DisplayRadTreeView_ClientJS()
        Response.Write("<script language=""javascript"">")
        ' rtvo05 and rtvT6l make the document key and mouse listeners register only once however
        ' many trees exist. rtvq20 is the tree that last received a dispatched event, and rtvl1O
        ' is the tree with a drag in progress.
        Response.Write("var rtvo05 = false;" & vbCrLf)
        Response.Write("var rtvT6l = false;" & vbCrLf)
        Response.Write("var rtvq20 = null;" & vbCrLf)
        Response.Write("var rtvl1O = null;" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' LoadNode fills these node fields from one ClientData entry. Index is the node's position
        ' among its siblings, and RealID is the employee id sent back on load-on-demand.
        Response.Write("function RadTreeNode() {" & vbCrLf)
        Response.Write(vbTab & "this.Parent = null;" & vbCrLf)
        Response.Write(vbTab & "this.TreeView = null;" & vbCrLf)
        Response.Write(vbTab & "this.Nodes = new Array();" & vbCrLf)
        Response.Write(vbTab & "this.ID = null;" & vbCrLf)
        Response.Write(vbTab & "this.RealID = null;" & vbCrLf)
        Response.Write(vbTab & "this.SignImage = null;" & vbCrLf)
        Response.Write(vbTab & "this.SignImageExpanded = null;" & vbCrLf)
        Response.Write(vbTab & "this.Image = 0;" & vbCrLf)
        Response.Write(vbTab & "this.ImageExpanded = 0;" & vbCrLf)
        Response.Write(vbTab & "this.Action = null;" & vbCrLf)
        Response.Write(vbTab & "this.Index = 0;" & vbCrLf)
        Response.Write(vbTab & "this.Level = 0;" & vbCrLf)
        Response.Write(vbTab & "this.Text = null;" & vbCrLf)
        Response.Write(vbTab & "this.Value = null;" & vbCrLf)
        Response.Write(vbTab & "this.Category = null;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCss = null;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCssOver = null;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCssSelect = null;" & vbCrLf)
        Response.Write(vbTab & "this.ContextMenuName = null;" & vbCrLf)
        Response.Write(vbTab & "this.Enabled = true;" & vbCrLf)
        Response.Write(vbTab & "this.Expanded = false;" & vbCrLf)
        Response.Write(vbTab & "this.Checked = false;" & vbCrLf)
        Response.Write(vbTab & "this.Selected = false;" & vbCrLf)
        Response.Write(vbTab & "this.DragEnabled = 1;" & vbCrLf)
        Response.Write(vbTab & "this.DropEnabled = 1;" & vbCrLf)
        Response.Write(vbTab & "this.EditEnabled = 1;" & vbCrLf)
        Response.Write(vbTab & "this.ExpandOnServer = 0;" & vbCrLf)
        Response.Write(vbTab & "this.IsClientNode = 0;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Siblings come from the parent's Nodes, or from the tree's root list for a root. For the
        ' last sibling, Index+1 is past the end and gives undefined, which the callers' != null
        ' tests treat like null.
        Response.Write("RadTreeNode.prototype.Next = function() {" & vbCrLf)
        Response.Write(vbTab & "var rtv_86 = (this.Parent != null) ? this.Parent.Nodes : this.TreeView.Nodes;" & vbCrLf)
        Response.Write(vbTab & "return (this.Index >= rtv_86.length) ? null : rtv_86[this.Index + 1];" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.Prev = function() {" & vbCrLf)
        Response.Write(vbTab & "var rtv_86 = (this.Parent != null) ? this.Parent.Nodes : this.TreeView.Nodes;" & vbCrLf)
        Response.Write(vbTab & "return (this.Index <= 0) ? null : rtv_86[this.Index - 1];" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Walks in display order: the first child when expanded, else the next sibling, else the
        ' next sibling of the nearest ancestor that has one. With root A expanded over children A1
        ' and A2, followed by root B, A2's next visible node is B.
        Response.Write("RadTreeNode.prototype.NextVisible = function() {" & vbCrLf)
        Response.Write(vbTab & "if (this.Expanded) return this.Nodes[0];" & vbCrLf)
        Response.Write(vbTab & "if (this.Next() != null) return this.Next();" & vbCrLf)
        Response.Write(vbTab & "var rtvl7o = this;" & vbCrLf)
        Response.Write(vbTab & "while (rtvl7o.Parent != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (rtvl7o.Parent.Next() != null) return rtvl7o.Parent.Next();" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvl7o = rtvl7o.Parent;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "return null;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Steps back to the previous sibling itself, not to its deepest visible descendant, or
        ' else to the parent.
        Response.Write("RadTreeNode.prototype.PrevVisible = function() {" & vbCrLf)
        Response.Write(vbTab & "if (this.Prev() != null) return this.Prev();" & vbCrLf)
        Response.Write(vbTab & "if (this.Parent != null) return this.Parent;" & vbCrLf)
        Response.Write(vbTab & "return null;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' BeforeClientToggle can cancel the toggle by returning false; FireEvent returns true when
        ' no handler is set.
        Response.Write("RadTreeNode.prototype.Toggle = function() {" & vbCrLf)
        Response.Write(vbTab & "if (this.Enabled) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.TreeView.FireEvent(this.TreeView.BeforeClientToggle, this) == false) return;" & vbCrLf)
        Response.Write(vbTab & vbTab & "(this.Expanded) ? this.Collapse() : this.Expand();" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.TreeView.FireEvent(this.TreeView.AfterClientToggle, this);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Used when SingleExpandPath is on: every node that is not an ancestor of this one is
        ' collapsed without animation.
        Response.Write("RadTreeNode.prototype.CollapseNonParentNodes = function() {" & vbCrLf)
        Response.Write(vbTab & "for (var i=0;i<this.TreeView.AllNodes.length;i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (!this.IsParent(this.TreeView.AllNodes[i])) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "this.TreeView.AllNodes[i].CollapseNoEffect();" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Fetches this node's children from LoadOnDemandUrl, adding the node id, level, real id,
        ' parent positions, text and value to the query. The request is synchronous (the third
        ' open argument is false), so the page waits for the answer before splitting it.
        Response.Write("RadTreeNode.prototype.rtvO88 = function() {" & vbCrLf)
        Response.Write(vbTab & "var o79 = this.TreeView.LoadOnDemandUrl + ""&rtnID="" + this.ID + ""&rtnLevel="" + this.Level + ""&rtnRealID="" + this.RealID + ""&rtnParentPosition="" + this.GetParentPositions() + ""&rtnText="" + this.Text + ""&rtnValue="" + this.Value;" & vbCrLf)
        Response.Write(vbTab & "var rtvl53;" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("//alert(o79);" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write(vbTab & "if (document.all) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvl53 = new ActiveXObject(""Microsoft.XMLHTTP"");" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "else {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvl53 = new XMLHttpRequest();" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "rtvl53.open(""POST"", o79, false);" & vbCrLf)
        Response.Write(vbTab & "rtvl53.send("""");" & vbCrLf)
        Response.Write(vbTab & "var rtvT9o = rtvl53.responseText;" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("//alert(rtvT9o);" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Splits the length-prefixed body. For "150,var X..." the comma is at index 3, the script
        ' is the 150 characters starting at index 4, and everything after that is markup. The
        ' script defines this.ID plus ClientData, which LoadNodesOnDemand evaluates.
        Response.Write(vbTab & "var rtvG2T = rtvT9o.indexOf("","");" & vbCrLf)
        Response.Write(vbTab & "var rtvG04 = parseInt(rtvT9o.substring(0,rtvG2T));" & vbCrLf)
        Response.Write(vbTab & "var rtvq7l = rtvT9o.substring(rtvG2T+1, rtvG04 + rtvG2T+1);" & vbCrLf)
        Response.Write(vbTab & "var rtvS2_ = rtvT9o.substring(rtvG04 + rtvG2T+1);" & vbCrLf)
        Response.Write(vbTab & "this.LoadNodesOnDemand(rtvq7l);" & vbCrLf)
        ' The child group markup is appended inside the node's own div, the parent of its text
        ' span, so the G group nests under the node.
        Response.Write(vbTab & "rtvInsertHTML(this.TextElement().parentNode,rtvS2_);" & vbCrLf)
        Response.Write(vbTab & "this.ImageOn();" & vbCrLf)
        Response.Write(vbTab & "this.SignOn();" & vbCrLf)
        ' Marking the node expanded and setting ExpandOnServer to 0 makes later toggles use plain
        ' Expand and Collapse on the loaded Nodes instead of fetching again.
        Response.Write(vbTab & "this.Expanded = true;" & vbCrLf)
        Response.Write(vbTab & "this.ExpandOnServer = 0;" & vbCrLf)
        Response.Write(vbTab & "this.TreeView.FireEvent(this.TreeView.AfterClientToggle, this);" & vbCrLf)
        ' Removes the loading message: for positions 0 and 1 the text span is reset to the node
        ' Text, and for position 2 the separate Loading div is removed.
        Response.Write(vbTab & "switch (this.TreeView.LoadingMessagePosition){" & vbCrLf)
        Response.Write(vbTab & "case 0 :" & vbCrLf)
        Response.Write(vbTab & "case 1 :" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.TextElement().innerHTML = this.Text;" & vbCrLf)
        Response.Write(vbTab & vbTab & "break;" & vbCrLf)
        Response.Write(vbTab & "case 2 :" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.TextElement().parentNode.removeChild(document.getElementById(this.ID + ""Loading""));" & vbCrLf)
        Response.Write(vbTab & vbTab & "break;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "return;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Expand has three cases. ExpandOnServer 1 evaluates a postback naming the node; 2 shows
        ' the loading message and defers to rtvO88; anything else shows children that are already
        ' loaded.
        Response.Write("RadTreeNode.prototype.Expand = function() {" & vbCrLf)
        Response.Write(vbTab & "if (this.ExpandOnServer) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (!this.TreeView.FireEvent(this.TreeView.BeforeClientToggle, this)) return;" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.ExpandOnServer == 1) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "var rtvo63 = ""__doPostBack('"" + this.TreeView.UniqueId + ""','"" + ""@NE/"" + this.ID + ""')"";" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "eval(rtvo63);" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "return;" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.ExpandOnServer == 2) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "switch (this.TreeView.LoadingMessagePosition) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & "case 0 :" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & vbTab & "this.TextElement().innerHTML = ""<span class="" + this.TreeView.LoadingMessageCssClass + "">"" + this.TreeView.LoadingMessage +  ""</span> "" + this.TextElement().innerHTML;" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & vbTab & "break;" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & "case 1 :" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & vbTab & "this.TextElement().innerHTML = this.TextElement().innerHTML + "" "" + ""<span class="" + this.TreeView.LoadingMessageCssClass + "">"" +this.TreeView.LoadingMessage +  ""</span> "";" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & vbTab & "break;" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & "case 2 :" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & vbTab & "rtvInsertHTML(this.TextElement().parentNode,""<div id="" + this.ID + ""Loading "" +  "" class="" + this.TreeView.LoadingMessageCssClass + "">""+ this.TreeView.LoadingMessage+ ""</div>"");" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & vbTab & "break;" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "}" & vbCrLf)
        ' The 20 ms timeout lets the loading message render before rtvO88's synchronous request
        ' blocks the page; the closure keeps a reference to this node for the call.
        Response.Write(vbTab & vbTab & vbTab & "var rtvT83 = this;window.setTimeout( function() { rtvT83.rtvO88() }, 20);" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "return;" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        ' With no loaded children there is nothing to show, which is the case for employees
        ' without reports (ExpandOnServer 0).
        Response.Write(vbTab & "if (!this.Nodes.length) return;" & vbCrLf)
        Response.Write(vbTab & "if (this.TreeView.SingleExpandPath) this.CollapseNonParentNodes();" & vbCrLf)
        Response.Write(vbTab & "var rtv_9q = document.getElementById(""G"" + this.ID);" & vbCrLf)
        ' With ExpandDelay above 0, the group starts 1 px high and rtvNodeExpand grows it. This
        ' page sets ExpandDelay to 0, so the group is shown at once.
        Response.Write(vbTab & "if (this.TreeView.ExpandDelay > 0) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtv_9q.style.overflow = ""hidden"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtv_9q.style.height = ""1px"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtv_9q.style.display = ""block"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtv_9q.firstChild.style.position = ""relative"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "window.setTimeout( ""rtvNodeExpand(1,'"" + rtv_9q.id + ""',"" + this.TreeView.ExpandDelay + "");"", 20);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "else {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtv_9q.style.display = ""block"";" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "this.ImageOn();" & vbCrLf)
        Response.Write(vbTab & "this.SignOn();" & vbCrLf)
        Response.Write(vbTab & "this.Expanded = true;" & vbCrLf)
        ' Client nodes, such as those loaded on demand here, skip the hidden expanded-state
        ' update.
        Response.Write(vbTab & "if (!this.IsClientNode) this.TreeView.UpdateExpandedState();" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Builds one digit per level, from this node up to its root: 1 when that node has a
        ' following sibling and 0 when it is last. A first child that has a sibling after it,
        ' under the last root, gives "10".
        Response.Write("RadTreeNode.prototype.GetParentPositions = function() {" & vbCrLf)
        Response.Write(vbTab & "var parentNode = this;" & vbCrLf)
        Response.Write(vbTab & "var rtvZ2B = """";" & vbCrLf)
        Response.Write(vbTab & "while (parentNode != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (parentNode.Next() != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "rtvZ2B = rtvZ2B + ""1"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "else{" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "rtvZ2B = rtvZ2B + ""0"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "parentNode = parentNode.Parent;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "return rtvZ2B;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Only nodes with loaded children collapse. The animated path schedules rtvNodeCollapse
        ' from the group's current scrollHeight, and the plain path hides the group at once; both
        ' paths rewrite the expanded-state field.
        Response.Write("RadTreeNode.prototype.Collapse = function() {" & vbCrLf)
        Response.Write(vbTab & "if (this.Nodes.length > 0) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.TreeView.ExpandDelay > 0) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "var rtv_9q = document.getElementById(""G"" + this.ID);" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "rtv_9q.style.overflow = ""hidden"";" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "rtv_9q.style.display = ""block"";" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "rtv_9q.firstChild.style.position = ""relative"";" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "window.setTimeout(""rtvNodeCollapse("" + rtv_9q.scrollHeight + "",'"" + rtv_9q.id + ""',"" + this.TreeView.ExpandDelay + "" );"", 20);" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "else {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "this.CollapseNoEffect();" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.ImageOff();" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.SignOff();" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.Expanded = false;" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.TreeView.UpdateExpandedState();" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Hides the G group immediately and resets the images. Collapse uses it when there is no
        ' delay, and CollapseNonParentNodes uses it for each node it closes.
        Response.Write("RadTreeNode.prototype.CollapseNoEffect = function() {" & vbCrLf)
        Response.Write(vbTab & "if (this.Nodes.length > 0) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "var rtv_9q = document.getElementById(""G"" + this.ID);" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtv_9q.style.display = ""none"";" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.ImageOff();" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.SignOff();" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.Expanded = false;" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.TreeView.UpdateExpandedState();" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Unless multiple select is on and Ctrl is held, every other node is unselected first;
        ' this node then gets the select class and becomes SelectedNode, which rewrites the hidden
        ' selected field. With MultipleSelect and Ctrl on an already selected node, that node is
        ' deselected instead.
        Response.Write("RadTreeNode.prototype.Highlight = function(e){if (!this.Enabled) return;if (e){if (this.TreeView.MultipleSelect && e.ctrlKey){if (this.Selected){this.TextElement().className = this.NodeCss;this.Selected = false;if (this.TreeView.SelectedNode == this)this.TreeView.SelectedNode = null;this.TreeView.UpdateSelectedState();return;}}else{this.TreeView.UnSelectAllNodes();}}this.TextElement().className = this.NodeCssSelect;this.TreeView.SelectNode(this);this.TreeView.FireEvent(this.TreeView.AfterClientHighlight, this);};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Client nodes return early. A postback action runs only when client validation passes or
        ' is absent. With no action, the text element is clicked if it is a link; nodes here have
        ' spans with their own OnClick, so navigation comes from the span's handler.
        Response.Write("RadTreeNode.prototype.ExecuteAction = function(e){if (this.TreeView.FireEvent(this.TreeView.BeforeClientClick, this) == false)return;if (this.IsClientNode)return;if (this.Action != null && this.Action != """"){if (this.Action.substr(0,12) == ""__doPostBack"" && this.TreeView.CausesValidation){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()){eval(this.Action);if (e){(document.all) ? e.returnValue = false : e.preventDefault();}}}}else{var rtvG2G = this.TextElement();if (rtvG2G.tagName == ""A"")rtvG2G.click();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' A click on an enabled node highlights it, records it as LastHighlighted and runs its
        ' action; on a disabled node the event's default action is cancelled.
        Response.Write("RadTreeNode.prototype.Select = function(e){if (this.Enabled) {this.Highlight(e);this.TreeView.LastHighlighted = this;this.ExecuteAction();}else{(document.all) ? e.returnValue = false : e.preventDefault();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.UnSelect = function(){this.TextElement().className = this.NodeCss;this.Selected = false;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Disabling also clears Selected and disables the node's checkbox when one exists.
        Response.Write("RadTreeNode.prototype.Disable = function(){this.TextElement().className = this.TreeView.NodeCssDisable;this.Enabled = false;this.Selected = false;if (this.CheckElement() != null)this.CheckElement().disabled = true;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.Enable = function(){this.TextElement().className = this.NodeCss;this.Enabled = true;if (this.CheckElement() != null)this.CheckElement().disabled = false;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Hover styling is skipped for a selected node, so the select class stays visible.
        Response.Write("RadTreeNode.prototype.Hover = function(){if (this.Enabled){if (this.TreeView.FireEvent(this.TreeView.BeforeClientHighlight, this) == false)return;this.TreeView.LastHighlighted = this;if (!this.Selected)this.TextElement().className = this.NodeCssOver;this.TreeView.FireEvent(this.TreeView.AfterClientHighlight, this);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.UnHover = function(){if (this.Enabled){this.TreeView.LastHighlighted = null;if (!this.Selected)this.TextElement().className = this.NodeCss;}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' When the check is cancelled, the checkbox is set back to the stored Checked state,
        ' undoing the browser's own toggle.
        Response.Write("RadTreeNode.prototype.CheckBoxClick = function(e){if (this.Enabled){if (this.TreeView.FireEvent(this.TreeView.BeforeClientCheck, this) == false){(this.Checked) ? this.Check() : this.UnCheck();return;}(this.Checked) ? this.UnCheck() : this.Check();this.TreeView.FireEvent(this.TreeView.AfterClientCheck, this);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.Check = function(){if (this.CheckElement() != null){this.CheckElement().checked = true;this.Checked = true;this.TreeView.UpdateCheckedState();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.UnCheck = function(){if (this.CheckElement() != null){this.CheckElement().checked = false;this.Checked = false;this.TreeView.UpdateCheckedState();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.IsSet = function(a) {   return (a != null && a != """");};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Image and ImageExpanded stay 0 unless the data gave an index above 0, and 0 means the
        ' icon is left alone. The icon element's id is the node ID plus i.
        Response.Write("RadTreeNode.prototype.ImageOn = function() {var rtvZ92 = document.getElementById(this.ID + ""i"");if (this.ImageExpanded != 0)rtvZ92.src = this.ImageExpanded;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.ImageOff = function(){var rtvZ92 = document.getElementById(this.ID + ""i"");if (this.Image != 0)rtvZ92.src = this.Image;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' The sign functions swap the c-suffixed connector image between its collapsed and
        ' expanded sources when those are set.
        Response.Write("RadTreeNode.prototype.SignOn = function() { var rtvT52 = document.getElementById(this.ID + ""c"");if (this.IsSet(this.SignImageExpanded)) rtvT52.src = this.SignImageExpanded; };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.SignOff = function(){ var rtvT52 = document.getElementById(this.ID + ""c"");if (this.IsSet(this.SignImage)) rtvT52.src = this.SignImage; };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' The text element is the first span in the node div, falling back to the first link.
        ' Everything that restyles or edits a node goes through this lookup.
        Response.Write("RadTreeNode.prototype.TextElement = function(){var rtvo5o = document.getElementById(this.ID);var rtvS1q = rtvo5o.getElementsByTagName(""span"")[0];if (rtvS1q == null)rtvS1q = rtvo5o.getElementsByTagName(""a"")[0];return rtvS1q;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.CheckElement = function(){return document.getElementById(this.ID).getElementsByTagName(""input"")[0];};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeNode.prototype.IsParent = function(rtvl01){   var rtvZ7_ = this.Parent;   while (rtvZ7_ != null)   {if (rtvl01 == rtvZ7_)return true;rtvZ7_ = rtvZ7_.Parent;   }      return false;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Replaces the text span with a text input three characters wider than the text, keeping a
        ' clone of the span so EndEdit can put it back. Blur, change and Enter all end the edit.
        Response.Write("RadTreeNode.prototype.StartEdit = function(){if (this.EditEnabled){var rtv_43 = this.TextElement().innerHTML;this.TreeView.EditMode = true;var parentElement = this.TextElement().parentNode;this.TreeView.EditTextElement = this.TextElement().cloneNode(true);this.TextElement().parentNode.removeChild(this.TextElement());var rtvl90 = this;var rtv_6q = document.createElement(""input"");rtv_6q.setAttribute(""type"",""text"");rtv_6q.setAttribute(""size"", this.Text.length + 3);rtv_6q.setAttribute(""value"", rtv_43);rtv_6q.className = this.TreeView.NodeCssEdit;var rtvl05 = this;rtv_6q.onblur = function() { rtvl05.EndEdit(); };rtv_6q.onchange = function(){ rtvl05.EndEdit(); };rtv_6q.onkeypress = function(e) { rtvl05.AnalyzeEditKeypress(e); };rtv_6q.onsubmit = function(){ return false; };parentElement.appendChild(rtv_6q);this.TreeView.EditInputElement = rtv_6q;rtv_6q.focus();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Changed text is sent by postback with apostrophes encoded as &squote and # as &ssharp,
        ' because the value travels inside a single-quoted script string where # separates the
        ' node id from the text. Unchanged text just restores the span and clears edit mode.
        Response.Write("RadTreeNode.prototype.EndEdit = function(){var parentElement = this.TreeView.EditInputElement.parentNode;if (this.TreeView.EditTextElement.innerHTML != this.TreeView.EditInputElement.value){var rtvG48 = this.TreeView.EditInputElement.value.replace(/'/g,""&squote"");rtvG48 = rtvG48.replace(/#/g,""&ssharp"");var rtvo63 = ""__doPostBack('"" + this.TreeView.UniqueId + ""','"" + ""@NTE:"" + this.ID + ""#"" + rtvG48 +  ""')"";eval(rtvo63);return;}this.TreeView.EditTextElement.innerHTML = this.TreeView.EditInputElement.value;this.Text = this.TreeView.EditInputElement.value;this.TreeView.EditInputElement.parentNode.removeChild(this.TreeView.EditInputElement);parentElement.appendChild(this.TreeView.EditTextElement);this.TreeView.EditMode = false;this.TreeView.EditInputElement = null;this.TreeView.EditTextElement = null;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Escape copies the original text back into the input before ending the edit, so EndEdit
        ' sees no change and posts nothing.
        Response.Write("RadTreeNode.prototype.AnalyzeEditKeypress = function(e){if (document.all) e = event;if (e.keyCode == 13){this.EndEdit();return false;}if (e.keyCode == 27){this.TreeView.EditInputElement.value = this.TreeView.EditTextElement.innerHTML;this.EndEdit();}return true;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Evaluates the fetched script, which declares this.ID plus ClientData, then reads that
        ' array by name. Position 17 is forced to 0 so LoadNode does not look up a parent by
        ' position; the parent is passed in directly instead.
        Response.Write("RadTreeNode.prototype.LoadNodesOnDemand = function(Z2_) {" & vbCrLf)
        Response.Write(vbTab & "eval(Z2_);" & vbCrLf)
        Response.Write(vbTab & "var rtvG1l = eval(this.ID + ""ClientData"");" & vbCrLf)
        Response.Write(vbTab & "for (var i=0; i<rtvG1l.length; i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvG1l[i][17] = 0;" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.TreeView.LoadNode(rtvG1l[i], null, this);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Builds the tree object: it preloads the images, loads the nodes from the ClientData
        ' array, then points every image with an r attribute at the preloaded image with that
        ' index. The document-wide key and mouse listeners are added only by the first tree
        ' created.
        Response.Write("function RadTreeView(uniqueId, id, firstNodeId, _nodeCss, _nodeCssOver, _nodeCssSelect, _multipleSelect, _ie, _serverId, _dragAndDrop, _scrollTop, _nodeCssDisable, _nodeCssEdit) {" & vbCrLf)
        Response.Write(vbTab & "this.ID = _serverId;" & vbCrLf)
        Response.Write(vbTab & "this.UniqueId = uniqueId;" & vbCrLf)
        Response.Write(vbTab & "this.Container = id;" & vbCrLf)
        Response.Write(vbTab & "this.Nodes = new Array();" & vbCrLf)
        Response.Write(vbTab & "this.AllNodes = new Array();" & vbCrLf)
        Response.Write(vbTab & "this.NodeCss = _nodeCss;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCssOver = _nodeCssOver;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCssSelect = _nodeCssSelect;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCssDisable = _nodeCssDisable;" & vbCrLf)
        Response.Write(vbTab & "this.NodeCssEdit = _nodeCssEdit;" & vbCrLf)
        Response.Write(vbTab & "this.MultipleSelect = _multipleSelect;" & vbCrLf)
        Response.Write(vbTab & "this.IE = _ie;" & vbCrLf)
        Response.Write(vbTab & "this.SelectedNode = null;" & vbCrLf)
        Response.Write(vbTab & "this.DragAndDrop = _dragAndDrop;" & vbCrLf)
        Response.Write(vbTab & "this.DragMode = false;" & vbCrLf)
        Response.Write(vbTab & "this.DragSource = null;" & vbCrLf)
        Response.Write(vbTab & "this.DragClone = null;" & vbCrLf)
        Response.Write(vbTab & "this.LastHighlighted = null;" & vbCrLf)
        Response.Write(vbTab & "this.MouseInside = false;" & vbCrLf)
        Response.Write(vbTab & "this.HtmlElementID = """";" & vbCrLf)
        Response.Write(vbTab & "this.EditMode = false;" & vbCrLf)
        Response.Write(vbTab & "this.EditTextElement = null;" & vbCrLf)
        Response.Write(vbTab & "this.EditInputElement = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientClick = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientHighlight = null;" & vbCrLf)
        Response.Write(vbTab & "this.AfterClientHighlight = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientDrop = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientToggle = null;" & vbCrLf)
        Response.Write(vbTab & "this.AfterClientToggle = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientContextClick = null;" & vbCrLf)
        Response.Write(vbTab & "this.AfterClientContextClick = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientCheck = null;" & vbCrLf)
        Response.Write(vbTab & "this.AfterClientCheck = null;" & vbCrLf)
        Response.Write(vbTab & "this.AfterClientMove = null;" & vbCrLf)
        Response.Write(vbTab & "this.AfterClientFocus = null;" & vbCrLf)
        Response.Write(vbTab & "this.BeforeClientDrag = null;" & vbCrLf)
        Response.Write(vbTab & "this.CausesValidation = true;" & vbCrLf)
        Response.Write(vbTab & "this.ContextMenuVisible = false;" & vbCrLf)
        Response.Write(vbTab & "this.ContextMenuName = null;" & vbCrLf)
        Response.Write(vbTab & "this.SingleExpandPath = false;" & vbCrLf)
        Response.Write(vbTab & "this.ExpandDelay = 3;" & vbCrLf)
        Response.Write(vbTab & "this.TabIndex = 0;" & vbCrLf)
        Response.Write(vbTab & "this.AllowNodeEditing = false;" & vbCrLf)
        Response.Write(vbTab & "this.LoadOnDemandUrl = null;" & vbCrLf)
        Response.Write(vbTab & "this.LoadingMessage = ""(loading ...)"";" & vbCrLf)
        Response.Write(vbTab & "this.LoadingMessagePosition = 0;" & vbCrLf)
        Response.Write(vbTab & "this.LoadingMessageCssClass = ""LoadingMessage"";" & vbCrLf)
        ' A saved scroll position is restored once the page has loaded; with 0, which this page
        ' passes, nothing is registered.
        Response.Write(vbTab & "if (_scrollTop > 0) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.rtvB6S = _scrollTop;" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (document.all) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "self.attachEvent('onload', function() { for (var i=0; i<tlrkTreeViews.length; i++) { document.getElementById(tlrkTreeViews[i].Container).scrollTop = tlrkTreeViews[i].rtvB6S; } } );" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "else{" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "self.addEventListener('load', function() { for (var i=0; i<tlrkTreeViews.length; i++) { document.getElementById(tlrkTreeViews[i].Container).scrollTop = tlrkTreeViews[i].rtvB6S; } } , false);" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        ' The preloaded list is also kept in the global GlobalTreeViewImageList, so LoadNode can
        ' resolve sign images when it is called without a list, as happens for nodes loaded on
        ' demand.
        Response.Write(vbTab & "var ImageList = new Array();" & vbCrLf)
        Response.Write(vbTab & "this.PreloadImages(ImageList);" & vbCrLf)
        Response.Write(vbTab & "GlobalTreeViewImageList = ImageList;" & vbCrLf)
        Response.Write(vbTab & "this.LoadTree(ImageList);" & vbCrLf)
        ' For example, the root sign image has r=14, so its src becomes ImageList[14].src, which
        ' is MainPlus.gif.
        Response.Write(vbTab & "var rtvS85 = document.getElementById(this.Container).getElementsByTagName(""IMG"");" & vbCrLf)
        Response.Write(vbTab & "for (var i=0; i<rtvS85.length; i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "var rtvG2T = rtvS85[i].getAttribute(""r"");" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (rtvG2T != null && rtvG2T != """") rtvS85[i].src = ImageList[rtvG2T].src;" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvS85[i].align = ""absmiddle"";" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "var rtvO0G = document.getElementById(this.Container).getElementsByTagName(""INPUT"");" & vbCrLf)
        Response.Write(vbTab & "for (var i=0; i<rtvO0G.length; i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvO0G[i].style.verticalAlign = ""middle"";" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        ' The Mozilla key listener is attached to document, where this is not the tree, so it
        ' reads the current tree from rtvq20 instead.
        Response.Write(vbTab & "if ( (!this.IE) && (!rtvo05)) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvo05 = true;document.addEventListener('keydown', this.KeyDownMozilla, false);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "if (!rtvT6l) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvT6l = true;" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.IE) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "if (this.DragAndDrop)  document.attachEvent('onmousemove', rtvMouseMove);" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "document.attachEvent('onmouseup', rtvMouseUp);" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "else{" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "if (this.DragAndDrop) document.addEventListener('mousemove', rtvMouseMove, false);" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "document.addEventListener('mouseup', rtvMouseUp, false);" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Loads each path from this.ID plus ImageData into an Image object in the given array, in
        ' the same order, so data indices map straight to images.
        Response.Write("RadTreeView.prototype.PreloadImages = function(rtvS85) {" & vbCrLf)
        Response.Write(vbTab & "var imageData = eval(this.ID + ""ImageData"");" & vbCrLf)
        Response.Write(vbTab & "for (var i=0; i<imageData.length; i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "var rtvZ7l = new Image();" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvZ7l.src = imageData[i];" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvS85[i] = rtvZ7l;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' These lookups are linear searches over AllNodes, and the first match wins, so a
        ' duplicate id, text or value resolves to the earliest loaded node.
        Response.Write("RadTreeView.prototype.FindNode = function(rtvl01) {" & vbCrLf)
        Response.Write(vbTab & "for (var i=0;i<this.AllNodes.length;i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.AllNodes[i].ID == rtvl01) return this.AllNodes[i];" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "return null;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.FindNodeByText = function(text) {" & vbCrLf)
        Response.Write(vbTab & "for (var i=0;i<this.AllNodes.length;i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.AllNodes[i].Text == text) return this.AllNodes[i];" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "return null;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.FindNodeByValue = function(value) {" & vbCrLf)
        Response.Write(vbTab & "for (var i=0;i<this.AllNodes.length;i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (this.AllNodes[i].Value == value) return this.AllNodes[i];" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "return null;" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Root data is loaded in array order, so an entry must come before any entry that names it
        ' as parent by position.
        Response.Write("RadTreeView.prototype.LoadTree = function(imageList) {" & vbCrLf)
        Response.Write(vbTab & "var Z52 = eval(this.ID + ""ClientData"");" & vbCrLf)
        Response.Write(vbTab & "for (var i=0; i<Z52.length; i++) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.LoadNode(Z52[i], imageList);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Reads one entry by position: 0 id, 1 text, 2 value, 3 category, 4 and 5 sign image
        ' indices, 6 and 7 icon indices, 8 to 11 selected, checked, enabled and expanded, 12
        ' action, 13 CSS class, 14 context menu, 16 sibling index, 17 parent position, 18 to 20
        ' drag, drop and expand-on-server, 21 and 22 hover and select classes, 23 level, 24 real
        ' id, 25 client flag, 26 edit flag.
        Response.Write("RadTreeView.prototype.LoadNode = function(Z52, imageList, parentNode) {" & vbCrLf)
        Response.Write(vbTab & "var rtvO5_ = new RadTreeNode();" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.ID = Z52[0];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.TreeView = this;" & vbCrLf)
        Response.Write(vbTab & "var rtvl4T = Z52[17];" & vbCrLf)
        ' Position 17 is a one-based index into AllNodes, and 0 means no parent; a parentNode
        ' argument overrides it.
        Response.Write(vbTab & "if (rtvl4T > 0) rtvO5_.Parent = this.AllNodes[rtvl4T-1];" & vbCrLf)
        Response.Write(vbTab & "if (parentNode != null) rtvO5_.Parent = parentNode;" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.NodeCss = this.NodeCss;" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.NodeCssOver = this.NodeCssOver;" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.NodeCssSelect = this.NodeCssSelect;" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Text = Z52[1];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Value = Z52[2];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Category = Z52[3];" & vbCrLf)
        Response.Write(vbTab & "if (imageList != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvO5_.SignImage = imageList[Z52[4]].src;" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvO5_.SignImageExpanded = imageList[Z52[5]].src;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "else{" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvO5_.SignImage = GlobalTreeViewImageList[Z52[4]].src;" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvO5_.SignImageExpanded = GlobalTreeViewImageList[Z52[5]].src;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "if (Z52[6] > 0) rtvO5_.Image = imageList[Z52[6]].src;" & vbCrLf)
        Response.Write(vbTab & "if (Z52[7] > 0) rtvO5_.ImageExpanded = imageList[Z52[7]].src;" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Selected = Z52[8];" & vbCrLf)
        Response.Write(vbTab & "if (rtvO5_.Selected) this.SelectedNode = rtvO5_;" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Checked = Z52[9];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Enabled = Z52[10];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Expanded = Z52[11];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Action = Z52[12];" & vbCrLf)
        Response.Write(vbTab & "if (this.IsSet(Z52[13])) rtvO5_.NodeCss = Z52[13];" & vbCrLf)
        Response.Write(vbTab & "if (this.IsSet(Z52[14])) rtvO5_.ContextMenuName = Z52[14];" & vbCrLf)
        ' Each node is added to AllNodes in load order, and that order fixes each node's digit
        ' position in the hidden state strings.
        Response.Write(vbTab & "this.AllNodes[this.AllNodes.length] = rtvO5_;" & vbCrLf)
        Response.Write(vbTab & "if (rtvO5_.Parent != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "rtvO5_.Parent.Nodes[rtvO5_.Parent.Nodes.length] = rtvO5_;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "else{" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.Nodes[this.Nodes.length] = rtvO5_;" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Index = Z52[16];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.DragEnabled = Z52[18];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.DropEnabled = Z52[19];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.ExpandOnServer = Z52[20];" & vbCrLf)
        Response.Write(vbTab & "if (this.IsSet(Z52[21])) rtvO5_.NodeCssOver = Z52[21];" & vbCrLf)
        Response.Write(vbTab & "if (this.IsSet(Z52[22])) rtvO5_.NodeCssSelect = Z52[22];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.Level = Z52[23];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.RealID = Z52[24];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.IsClientNode = Z52[25];" & vbCrLf)
        Response.Write(vbTab & "rtvO5_.EditEnabled = Z52[26];" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' These wrappers find the node by its DOM id and forward the call. FindNode returns null
        ' for an unknown id, so callers pass ids taken from node divs.
        Response.Write("RadTreeView.prototype.Toggle = function(rtvl01) {  this.FindNode(rtvl01).Toggle(); };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.Select = function(rtvl01, e) { this.FindNode(rtvl01).Select(e); };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.Hover = function(rtvl01) { this.FindNode(rtvl01).Hover(); };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.UnHover = function(rtvl01) { this.FindNode(rtvl01).UnHover(); };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.CheckBoxClick = function(rtvl01, e) { this.FindNode(rtvl01).CheckBoxClick(e); };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.Highlight = function(rtvl01, e) { this.FindNode(rtvl01).Highlight(e); };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Marks the node selected, makes it SelectedNode and rewrites the hidden selected field.
        Response.Write("RadTreeView.prototype.SelectNode = function(rtvl01){this.SelectedNode = rtvl01;rtvl01.Selected = true;this.UpdateSelectedState();};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.GetSelectedNodes = function(){var rtvG5B = new Array();for (var i=0; i<this.AllNodes.length; i++){if (this.AllNodes[i].Selected)rtvG5B[rtvG5B.length] = this.AllNodes[i];}return rtvG5B;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.UnSelectAllNodes = function(rtvl01){for (var i=0; i<this.AllNodes.length;i++){if (this.AllNodes[i].Selected && this.AllNodes[i].Enabled)this.AllNodes[i].UnSelect();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Same key handling as KeyDown, for the document listener. Codes 107, 109, 37 and 39
        ' toggle the selected node; 40 and 38 move to the next or previous visible node; 13 runs
        ' its action; 32 clicks its checkbox; 113 starts editing when allowed. It returns at once
        ' until tlrkTreeViews exists, and while editing.
        Response.Write("RadTreeView.prototype.KeyDownMozilla = function(e) {try{ var rtvB95 = tlrkTreeViews.length;} catch (exception) { return; };var rtvS04 = rtvq20;if (rtvS04 != null && rtvS04.SelectedNode != null){if (rtvS04.EditMode) return;if(e.keyCode == 107 || e.keyCode == 109 || e.keyCode == 37 || e.keyCode == 39)rtvS04.SelectedNode.Toggle();if(e.keyCode == 40 && rtvS04.SelectedNode.NextVisible() != null)rtvS04.SelectedNode.NextVisible().Highlight(e);if(e.keyCode == 38 && rtvS04.SelectedNode.PrevVisible() != null)rtvS04.SelectedNode.PrevVisible().Highlight(e);if(e.keyCode == 13)rtvS04.SelectedNode.ExecuteAction();if(e.keyCode == 32)rtvS04.SelectedNode.CheckBoxClick();if (e.keyCode == 113 && rtvS04.AllowNodeEditing)rtvS04.SelectedNode.StartEdit();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' When no node is selected, codes 38, 40, 13 and 32 highlight the first root node, so
        ' keyboard use has a starting point.
        Response.Write("RadTreeView.prototype.KeyDown = function(e) {if (this.EditMode) return;var rtvl01 = this.SelectedNode;if (rtvl01 != null){if(e.keyCode == 107 || e.keyCode == 109 || e.keyCode == 37 || e.keyCode == 39)rtvl01.Toggle();if(e.keyCode == 40 && rtvl01.NextVisible() != null) rtvl01.NextVisible().Highlight(e);if(e.keyCode == 38 && rtvl01.PrevVisible() != null)rtvl01.PrevVisible().Highlight(e);if(e.keyCode == 13)rtvl01.ExecuteAction(e);if(e.keyCode == 32) rtvl01.CheckBoxClick();if (e.keyCode == 113 && this.AllowNodeEditing)rtvl01.StartEdit();}else{if (e.keyCode == 38 || e.keyCode == 40 || e.keyCode == 13 || e.keyCode == 32)this.Nodes[0].Highlight();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Writes one digit per node, in AllNodes order, into the UniqueId_expanded field; with
        ' three nodes where only the second is expanded, the field becomes 010. The checked and
        ' selected variants below work the same way.
        Response.Write("RadTreeView.prototype.UpdateExpandedState = function() {var rtvG09 = """";for (var i=0; i<this.AllNodes.length; i++){var rtvq83 = (this.AllNodes[i].Expanded) ? ""1"" : ""0"";rtvG09 += rtvq83;}document.getElementById(this.UniqueId + ""_expanded"").value = rtvG09;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.UpdateCheckedState = function() {var rtvS0Z = """";for (var i=0; i<this.AllNodes.length; i++){var rtvo5q = (this.AllNodes[i].Checked) ? ""1"" : ""0"";rtvS0Z += rtvo5q;}document.getElementById(this.UniqueId + ""_checked"").value = rtvS0Z;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.UpdateSelectedState = function() {var rtvS9Z = """";for (var i=0; i<this.AllNodes.length; i++){var rtvo8T = (this.AllNodes[i].Selected) ? ""1"" : ""0"";rtvS9Z += rtvo8T;}document.getElementById(this.UniqueId + ""_selected"").value = rtvS9Z;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Stores the container's scrollTop in the hidden _scroll field.
        Response.Write("RadTreeView.prototype.Scroll = function(e){document.getElementById(this.UniqueId + ""_scroll"").value = document.getElementById(this.Container).scrollTop;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Hides the menu after 10 ms and, unless cancelled, posts back the selected node id and
        ' the item arguments when p2 is set.
        Response.Write("RadTreeView.prototype.ContextMenuClick = function(e,p1,p2,p3) {rtvl90 = this;window.setTimeout(""rtvl90.HideContextMenu()"", 10);if (this.FireEvent(this.BeforeClientContextClick, this.LastHighlighted, p1) == false)return;if (p2){var rtvo63 = ""__doPostBack('"" + this.UniqueId + ""','"" + ""@CC:"" + this.SelectedNode.ID + ""#"" + p1 + ""#"" + p3 + ""')"";eval(rtvo63);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Opens a node's context menu only when the last hovered node has a menu name and is
        ' enabled. Nodes from this page's data have an empty menu name, which leaves
        ' ContextMenuName null, so the browser's own menu is left alone.
        Response.Write("RadTreeView.prototype.ContextMenu = function(e) {var src = (this.IE) ? e.srcElement : e.target;if (this.LastHighlighted != null && this.LastHighlighted.ContextMenuName != null && this.LastHighlighted.Enabled){if (!this.ContextMenuVisible){var rtvl01 = this.FindNode(src.parentNode.id);if (rtvl01 != null){this.Highlight(src.parentNode.id, e);document.all ? this.ShowContextMenu(this.LastHighlighted.ContextMenuName, e.x, e.y) :this.ShowContextMenu(this.LastHighlighted.ContextMenuName, e.clientX, e.clientY);document.all ? e.returnValue = false : e.preventDefault();}return;}}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' A menu is the element with id rtvcm plus the tree ID plus the menu name, placed at the
        ' pointer and adjusted for page scroll.
        Response.Write("RadTreeView.prototype.ShowContextMenu = function(name, x, y){var rtvq85 = document.getElementById(""rtvcm"" + this.ID + name);rtvq85.style.left = x + document.body.scrollLeft + ""px"";rtvq85.style.top = y + document.body.scrollTop + ""px"";rtvq85.style.display = ""block"";this.ContextMenuVisible = true;this.ContextMenuName = name;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.HideContextMenu = function(){var rtvq85 = document.getElementById(""rtvcm"" + this.ID + this.ContextMenuName);if (rtvq85)rtvq85.style.display = ""none"";this.ContextMenuVisible = false;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' A click inside a node's text selects the node; if it is already selected, editing starts
        ' instead when allowed. Separately, a click on an IMG carrying rtsign toggles the node
        ' whose div contains it, which is how the connector images expand and collapse.
        Response.Write("RadTreeView.prototype.MouseClickDispatcher = function(e) {" & vbCrLf)
        Response.Write(vbTab & "var src = (this.IE) ? e.srcElement : e.target;" & vbCrLf)
        Response.Write(vbTab & "var rtvq54 = rtvGetNodeID(e);" & vbCrLf)
        Response.Write(vbTab & "if (rtvq54 != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "var rtvT0_ = this.FindNode(rtvq54);" & vbCrLf)
        Response.Write(vbTab & vbTab & "if (rtvT0_.Selected) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "if (this.AllowNodeEditing) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & "rtvT0_.StartEdit();" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & "return;" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "if (this.MultipleSelect) {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & vbTab & "this.Select(rtvq54, e);" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & vbTab & "else {" & vbCrLf)
        Response.Write(vbTab & vbTab & vbTab & "this.Select(rtvq54, e);" & vbCrLf)
        Response.Write(vbTab & vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "if (src.tagName == ""IMG"" && src.getAttribute(""rtsign"") != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.Toggle(src.parentNode.id);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write(vbTab & "if (src.tagName == ""INPUT"" && src.getAttribute(""rtcheck"") != null) {" & vbCrLf)
        Response.Write(vbTab & vbTab & "this.CheckBoxClick(src.parentNode.id, e);" & vbCrLf)
        Response.Write(vbTab & "}" & vbCrLf)
        Response.Write("};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' A double-click anywhere in a node's text toggles that node.
        Response.Write("RadTreeView.prototype.DoubleClickDispatcher = function(e) {var rtvq54 = rtvGetNodeID(e);if (rtvq54 != null){this.Toggle(rtvq54);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Hover reacts only when the event target itself carries rtn=1, which is the text span.
        Response.Write("RadTreeView.prototype.MouseOverDispatcher = function(e) {var src = (this.IE) ? e.srcElement : e.target;if (src.getAttribute(""rtn"") == ""1""){this.Hover(src.parentNode.id);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.MouseOutDispatcher = function(e) {var src = (this.IE) ? e.srcElement : e.target;if (src.getAttribute(""rtn"") == ""1""){this.UnHover(src.parentNode.id);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Starts a drag only when DragAndDrop is on and a node is hovered; it builds a gray,
        ' absolutely positioned clone of the dragged text. This page passes false for drag and
        ' drop, so the method returns at once.
        Response.Write("RadTreeView.prototype.MouseDown = function(e) {if (this.LastHighlighted != null && this.DragAndDrop){if (this.FireEvent(this.BeforeClientDrag, this.LastHighlighted) == false) return;if (!this.LastHighlighted.DragEnabled) return;if (e.button == 2) return;this.DragSource = this.LastHighlighted;this.DragClone = document.createElement(""span"");rtvl1O = this;var q77 = """";if (this.MultipleSelect && (this.SelectedNodesCount() > 1)){for (var i=0; i<this.AllNodes.length; i++){if (this.AllNodes[i].Selected){if (this.IE){var q32 = this.AllNodes[i].TextElement().previousSibling;if (q32.getAttribute(""rtimg""))q77 += this.AllNodes[i].TextElement().previousSibling.outerHTML;}q77 += this.AllNodes[i].TextElement().innerHTML + ""<BR>"";}}}if (q77 == """"){var q32 = this.LastHighlighted.TextElement().previousSibling;if (q32.getAttribute(""rtimg"") == ""T""){q77 += ""<q32 valign='absmiddle' src="" + q32.src + "">"";}q77 += this.LastHighlighted.TextElement().innerHTML;}this.DragClone.innerHTML = q77;this.DragClone.style.color = ""gray"";this.DragClone.style.position = ""absolute"";this.DragClone.style.display = ""none"";document.body.insertBefore(this.DragClone, document.body.childNodes[0]);if (this.DragSource.TextElement().tagName == ""A""){(document.all) ? e.returnValue = false : e.preventDefault();}}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.SelectedNodesCount = function(){var rtvB4Z = 0;for (var i=0; i<this.AllNodes.length; i++){if (this.AllNodes[i].Selected) rtvB4Z++;}return rtvB4Z;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Handlers are stored as function names. The arguments go into globals, and a call string
        ' such as Name(RadTreeViewGlobalFirstParam, ...) is evaluated. With no handler it returns
        ' true, which callers read as permission to go on.
        Response.Write("RadTreeView.prototype.FireEvent = function(handler, a, b, c) {if (!handler)return true;RadTreeViewGlobalFirstParam = a;RadTreeViewGlobalSecondParam = b;RadTreeViewGlobalThirdParam = c;var Z2_ = handler;Z2_ = Z2_ + ""(RadTreeViewGlobalFirstParam"";Z2_ = Z2_ + "",RadTreeViewGlobalSecondParam"";Z2_ = Z2_ + "",RadTreeViewGlobalThirdParam"";Z2_ = Z2_ + "");"";return eval(Z2_);};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.Focus = function(e) {this.FireEvent(this.AfterClientFocus, this);};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.IsSet = function(a) {   return (a != null && a != """");};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("RadTreeView.prototype.OnLoad = function(val){document.getElementById(rtvl90.Container).scrollTop = rtvl90.rtvB6S;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' While a drag is active, moves the drag clone 8 px right of and 4 px below the pointer,
        ' unless some tree is showing a context menu.
        Response.Write("function rtvMouseMove(e){var i;try{for (i=0; i<tlrkTreeViews.length; i++)if (tlrkTreeViews[i].ContextMenuVisible)return;}catch (e) {}if (rtvl1O != null && rtvl1O.DragClone != null){var newx, newy;if (rtvl1O.IE){newx = e.x + document.body.scrollLeft + 8;newy = e.y + document.body.scrollTop + 4;}else{newx = e.clientX + document.body.scrollLeft + 8;newy = e.clientY + document.body.scrollTop + 4;}rtvl1O.DragClone.style.zIndex = 999;rtvl1O.DragClone.style.top = newy;rtvl1O.DragClone.style.left = newx;rtvl1O.DragClone.style.display = ""block"";rtvl1O.FireEvent(rtvl1O.AfterClientMove, e);(document.all) ? e.returnValue = false : e.preventDefault();}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Ends a drag. It first closes any open context menu, then removes the clone and posts
        ' back the source and target ids. No postback happens when the drop is refused, the node
        ' is dropped on itself, a client node is involved, or there is neither a target node nor
        ' an HtmlElementID.
        Response.Write("function rtvMouseUp(e) {if (rtvq20 == null)return;for (var i=0; i<tlrkTreeViews.length; i++){if (tlrkTreeViews[i].ContextMenuVisible){contextMenuToBeHidden = tlrkTreeViews[i];window.setTimeout(""contextMenuToBeHidden.HideContextMenu()"", 10);return;}}if (rtvl1O == null || rtvl1O.DragClone == null)return;(document.all) ? e.returnValue = false : e.preventDefault();var rtvG7B = rtvl1O.DragSource;var rtvS58 = rtvq20.LastHighlighted;var rtvB06 = rtvq20;document.body.removeChild(rtvl1O.DragClone);rtvl1O.DragClone = null;if (rtvS58 != null && rtvS58.DropEnabled == false)return;if (rtvG7B == rtvS58)return;if (rtvG7B.IsClientNode || ( (rtvS58 != null) && rtvS58.IsClientNode)) return;if (rtvl1O.FireEvent(rtvl1O.BeforeClientDrop, rtvG7B, rtvS58, e) == false) return;var rtvo4O = rtvl1O.ID + "":"" + rtvG7B.ID + "":"";var rtvo21 = """";if (rtvS58 == null){rtvo21 = ""null"" + "":"" + rtvl1O.HtmlElementID;}else{rtvo21 = rtvB06.ID + "":"" + rtvS58.ID;}var rtvo63 = ""__doPostBack('"" + rtvl1O.UniqueId + ""','"" + ""@ND:"" + rtvo4O + rtvo21 + ""')"";if (rtvS58 == null && rtvl1O.HtmlElementID == """")return;eval(rtvo63);rtvl1O = null;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Each step adds (scrollHeight - a) / delay and reschedules after 5 ms, until the height
        ' is within 1 px of the full height. With scrollHeight 100, a start of 1 and delay 3, the
        ' heights go 34, 56, about 70.7 and onward toward 100; then the height and position styles
        ' are cleared.
        Response.Write("function rtvNodeExpand(a, id, delay){var rtvo53 = document.getElementById(id);var rtvS81 = rtvo53.scrollHeight;var rtvG54 = (rtvS81 - a) / delay;var height = a + rtvG54;if (height > rtvS81 - 1){rtvo53.style.height = """";    rtvo53.firstChild.style.position = """"; }else{rtvo53.style.height = height + ""px"";window.setTimeout(""rtvNodeExpand("" + height + "","" + ""'"" + id + ""',"" + delay +  "");"", 5);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' While a stays within scrollHeight, each step removes a / delay, so with a = 90 and delay
        ' 3 the height goes 60, 40, about 26.7 and on down. At 1 px or less the group is hidden
        ' and its styles cleared.
        Response.Write("function rtvNodeCollapse(a, id, delay){var rtvo53 = document.getElementById(id);var rtvS81 = rtvo53.scrollHeight;var rtvG54 = (rtvS81 - Math.abs(rtvS81 - a)) / delay;var height = a - rtvG54;if (height <= 1){rtvo53.style.height = """";    rtvo53.style.display = ""none"";    rtvo53.firstChild.style.position = """";    }else{rtvo53.style.height = height + ""px"";window.setTimeout(""rtvNodeCollapse("" + height + "","" + ""'"" + id + ""',"" + delay + "" );"", 5);}};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Climbs from the event target to the first element with rtn=1 and returns its parent's
        ' id, which is the node div id; it returns null when the event is outside any node text.
        Response.Write("function rtvGetNodeID(e){   var target = (document.all) ? e.srcElement : e.target;   parentNode = target;   while (parentNode != null)   {      if (parentNode.getAttribute)         if (parentNode.getAttribute(""rtn"") == ""1"")            return parentNode.parentNode.id;      parentNode = parentNode.parentNode;   }      return null;};" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' The entry point for all container events. It finds the tree whose ID equals t, and
        ' ignores events while a context menu is open (except clicks) or while editing. It then
        ' records the tree in rtvq20 for the document-level handlers and routes by event name.
        Response.Write("function rtvDispatcher(t,w,e,p1,p2,p3) {" & vbCrLf)
        Response.Write("try{" & vbCrLf)
        Response.Write(" var rtvB95 = tlrkTreeViews.length;" & vbCrLf)
        Response.Write("} catch (exception) {" & vbCrLf)
        Response.Write(" return;" & vbCrLf)
        Response.Write(" };" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("if (tlrkTreeViews){" & vbCrLf)
        Response.Write("var rtvl38 = null;" & vbCrLf)
        Response.Write("for (var i=0; i<tlrkTreeViews.length; i++){" & vbCrLf)
        Response.Write("if (tlrkTreeViews[i].ID == t){" & vbCrLf)
        Response.Write("rtvl38 = tlrkTreeViews[i];" & vbCrLf)
        Response.Write("break;" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("if (rtvl38.ContextMenuVisible && w != ""mclick"" && w != ""cclick"") return;" & vbCrLf)
        Response.Write("if (rtvl38.EditMode) return;" & vbCrLf)
        Response.Write("rtvq20 = rtvl38;" & vbCrLf)
        Response.Write("var rtvq54 = rtvGetNodeID(e);" & vbCrLf)
        Response.Write("switch (w){" & vbCrLf)
        Response.Write("case ""mover"" : rtvl38.MouseOverDispatcher(e, rtvq54);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""mout"" : rtvl38.MouseOutDispatcher(e, rtvq54);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""mclick"" : rtvl38.MouseClickDispatcher(e);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""mdclick"" : rtvl38.DoubleClickDispatcher(e);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""mdown"" : rtvl38.MouseDown(e);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""mup"" : rtvl38.MouseUp(e);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""context""   : rtvl38.ContextMenu(e);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""cclick"" : rtvl38.ContextMenuClick(e,p1,p2,p3);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""scroll"" : rtvl38.Scroll(e);" & vbCrLf)
        Response.Write(" break;" & vbCrLf)
        Response.Write("case ""focus"" : rtvl38.Focus(e);" & vbCrLf)
        Response.Write("case ""keydown"" : rtvl38.KeyDown(e);" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("}" & vbCrLf)
        Response.Write("" & vbCrLf)
        Response.Write("" & vbCrLf)
        ' Appends HTML at the end of an element: with insertAdjacentHTML where document.all
        ' exists, otherwise with a Range fragment parsed in the element's context.
        Response.Write("function rtvInsertHTML(where, rtvT9o){if (document.all){where.insertAdjacentHTML(""beforeEnd"", rtvT9o);}else{var r = where.ownerDocument.createRange();r.setStartBefore(where);var rtvl99 = r.createContextualFragment(rtvT9o);where.appendChild(rtvl99);}};" & vbCrLf)
        Response.Write("</script>" & vbCrLf & vbCrLf)
    End Sub

End Class
