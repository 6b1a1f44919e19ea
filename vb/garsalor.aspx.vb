' Renders the news section as raw HTML written straight to the response, choosing a view from the
' act and id request values read in Page_Load. The default view streams the visible groups in
' display order on one connection while a second connection runs each group's headline query. The
' headlines are built into two column strings, and these are assembled into one outer table. The
' item view looks up one news id and writes its title and body. Each view writes its own head,
' style block and body, and closes its readers and connections after its queries.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration

Public Class GarsaLorClass
	Inherits System.Web.UI.Page

	''' <summary>
	''' There are two connections because the group reader stays open on cn1 while each group's
	''' headline reader runs, and ADO.NET allows only one open reader per connection, so cn2 carries
	''' the inner queries.
	''' </summary>
	Dim cn1 As OleDbConnection
	Dim cn2 As OleDbConnection

	Dim cmd1 As OleDbCommand
	Dim cmd2 As OleDbCommand

	Private myQuery1 As String
	Private myQuery2 As String

	Private reader1 As OleDbDataReader
	Private reader2 As OleDbDataReader

	Private myConn1 As String
	Private myConn2 As String

	Private ScriptSelfName As String = "garsalor.aspx"

	Sub Page_Load(Sender As Object, E As EventArgs) 
		' Both connection strings come from the same app setting; they differ only in which
		' connection object opens them.
		myConn1 = ConfigurationSettings.AppSettings("ConnectionString")
		myConn2 = myConn1

		Dim action As String
		' Request searches the query string, form, cookies and server variables; when act is
		' absent, action becomes an empty string and falls through to the main page below.
		If Not IsNothing(Request("act")) Then
			action = Request("act")
		Else
			action = ""
		End If

		Dim id As Integer
		If Not IsNothing(Request("id")) Then
			' Int32.Parse throws on a non-numeric or out-of-range id, so such a request ends
			' before anything is written. A negative value is clamped, so id=-5 becomes 0.
			id = int32.Parse(Request("id"))
			If id < 0 Then
				id = 0
			End If
		Else
			id = 0
		End If
		
		' Only viewnews selects the item view; any other act, including the viewgroup value used
		' in the group header links, renders the main page.
		Select Case action
			Case "viewnews"
				DisplayNews(id)
			Case Else
				DisplayMainPage()
		End Select

	End Sub

	''' <summary>
	''' Builds the whole two-column layout into Layout before writing anything, so the head and styles
	''' go out only after all queries finish and both connections are closed.
	''' </summary>
	Public Sub DisplayMainPage()
	
		Dim Layout As String
		Dim LeftColumn As String
		Dim RightColumn As String 
		
		' When colnum is 0 the group goes to the left string LeftColumn, and when it is 1 it goes to the
		' right string RightColumn. The value flips after each group, so with three groups the first and
		' third go left and the second goes right.
		Dim colnum As Integer = 0
		
		cn1 = New OleDbConnection(myConn1)
		cn1.Open()
		cn2 = New OleDbConnection(myConn2)
		cn2.Open()
		
		myQuery1 = "SELECT id, groupname FROM tbl_news_groups WHERE isvisible=TRUE AND isdeleted=FALSE AND datevisible<NOW ORDER BY ordr ASC"
		cmd1 = New OleDbCommand(myQuery1, cn1)
		reader1 = cmd1.ExecuteReader
		
		' With no visible groups, Layout is never assigned, and nothing is written between the body
		' tags.
		If reader1.HasRows Then
			Layout = Layout & "<table BORDER=0 cellspacing=0 cellpadding=0 width=80% align=center><tr><td valign=top>"
			Layout = Layout & "<table BORDER=0 cellspacing=0 cellpadding=0 width=50%><tr><td valign=top>"
			Do While reader1.Read
				
				' Opens the group's box with a header linking to its id, then an inner table that
				' stays open for the headline rows appended below; it is closed after reader2 is
				' drained. A left box carries the left shadow image on its opening, while a right
				' box gets the right shadow in its closing part.
				If colnum = 0 Then
					LeftColumn = LeftColumn & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" width=""1"">"
					LeftColumn = LeftColumn & "  <tr valign=""top"">"
					LeftColumn = LeftColumn & "    <td width=""20""><img src=""img/shadow_left.jpg""></td>"
					LeftColumn = LeftColumn & "    <td>"
					LeftColumn = LeftColumn & "      <table border=""0"" cellspacing=""0"" cellpadding=""0"" width=350>"
					LeftColumn = LeftColumn & "        <tr>"
					LeftColumn = LeftColumn & "          <td class=""NewsMainPageHeader"" width=""100%"">&nbsp;&nbsp;<a href=""?act=viewgroup&id=" & reader1.GetInt32(0) & """><span class=""news_header_text"">" & (reader1.GetString(1) & "</span></a></td>")
					LeftColumn = LeftColumn & "        </tr>"
					LeftColumn = LeftColumn & "        <tr>"
					LeftColumn = LeftColumn & "          <td class=""news_text_border"">"
					LeftColumn = LeftColumn & "            <table border=0 cellspacing=0 cellpadding=0 width=""100%"" class=""background"">"
				ElseIf colnum = 1 Then
					RightColumn = RightColumn & "<table border=""0"" cellspacing=""0"" cellpadding=""0"" width=""1"">"
					RightColumn = RightColumn & "  <tr valign=""top"">"
					RightColumn = RightColumn & "    <td width=""2"">&nbsp;</td>"
					RightColumn = RightColumn & "    <td>"
					RightColumn = RightColumn & "      <table border=""0"" cellspacing=""0"" cellpadding=""0"" width=350>"
					RightColumn = RightColumn & "        <tr>"
					RightColumn = RightColumn & "          <td class=""NewsMainPageHeader"" width=""100%"">&nbsp;&nbsp;<a href=""?act=viewgroup&id=" & reader1.GetInt32(0) & """><span class=""news_header_text"">" & (reader1.GetString(1) & "</span></a></td>")
					RightColumn = RightColumn & "        </tr>"
					RightColumn = RightColumn & "        <tr>"
					RightColumn = RightColumn & "          <td class=""news_text_border"">"
					RightColumn = RightColumn & "            <table border=0 cellspacing=0 cellpadding=0 width=""100%"" class=""background"">"
				End If
				
				' The group id is concatenated into the SQL. Only items in this group that are
				' visible, not deleted and already past datevisible are listed, newest first.
				myQuery2 = "SELECT id, newstitle, datevisible FROM tbl_news WHERE groupid=" & reader1.GetInt32(0) & " AND isvisible=TRUE AND isdeleted=FALSE AND datevisible<NOW ORDER BY datevisible DESC"
				cmd2 = New OleDbCommand(myQuery2, cn2)
				reader2 = cmd2.ExecuteReader
				
				If reader2.HasRows Then
			
					Do While reader2.Read
						If colnum = 0 Then      
							' The date shows as day.month, so day 7 of month 3 prints 07.03. The
							' title is HTML-encoded in the title attribute but written as stored
							' in the link text.
							LeftColumn = LeftColumn & "<tr><td valign=top width=""30"" class=""news_text_date"">" & reader2.GetDateTime(2).ToString("dd") & "." & _
							              reader2.GetDateTime(2).ToString("MM") & "</td><td width=""320"">&nbsp;<a href=""?act=viewnews&id=" & reader2.GetInt32(0) & _
							              """ title=""" & Server.HtmlEncode(reader2.GetString(1)) & """><span class=""news_title"">" & (reader2.GetString(1) & "</span></a><br></td></tr>")
						ElseIf colnum = 1 Then
							RightColumn = RightColumn & "<tr><td valign=top width=""30"" class=""news_text_date"">" & reader2.GetDateTime(2).ToString("dd") & "." & _
							              reader2.GetDateTime(2).ToString("MM") & "</td><td width=""320"">&nbsp;<a href=""?act=viewnews&id=" & reader2.GetInt32(0) & _
							              """ title=""" & Server.HtmlEncode(reader2.GetString(1)) & """><span class=""news_title"">" & (reader2.GetString(1) & "</span></a><br></td></tr>")
						End If
					Loop
				End If	
				
				' Closing the inner reader here frees cn2 for the next group's query; otherwise
				' the next ExecuteReader on cn2 would fail because a reader is still open.
				reader2.Close        
				
				If colnum = 0 Then        
					LeftColumn = LeftColumn & "</table>"
					LeftColumn = LeftColumn & "    </td>"
					LeftColumn = LeftColumn & "  </tr>"
					LeftColumn = LeftColumn & "</table>"
					LeftColumn = LeftColumn & "    </td>"
					LeftColumn = LeftColumn & vbTab & "<td width=""2"">&nbsp;</td>"
					LeftColumn = LeftColumn & "  </tr>"
					LeftColumn = LeftColumn & "</table>"
					LeftColumn = LeftColumn & "<br>"
				ElseIf colnum = 1 Then
					RightColumn = RightColumn & "    </table>"
					RightColumn = RightColumn & "    </td>"
					RightColumn = RightColumn & "  </tr>"
					RightColumn = RightColumn & "</table>"
					RightColumn = RightColumn & "    </td>"
					RightColumn = RightColumn & vbTab & "    <td width=""20""><img src=""img/shadow_right.jpg""></td>"
					RightColumn = RightColumn & "  </tr>"
					RightColumn = RightColumn & "</table>"
					RightColumn = RightColumn & "<br>"
				End If
				' Alternating after every group keeps the two columns balanced: they hold equal
				' counts, or the left holds one more.
				If  colnum = 1 Then
					colnum = 0
				ElseIf colnum = 0  Then
					colnum = 1
				End If
			Loop
			
			' The left column string goes in the first cell and the right in the second, each
			' inside a 50% wide table, and the outer table spans 80% of the page.
			Layout = Layout & (LeftColumn & "</td></tr></table></td><td valign=top>")
			Layout = Layout & "<table BORDER=0 cellspacing=0 cellpadding=0 width=50%><tr><td valign=top>"
			Layout = Layout & (RightColumn & "</td></tr></table></td></tr>")
			Layout = Layout & "</table>" & vbCrLf
		End If	    
		
		' reader1 must close before cn1; cn2 has no open reader left, because reader2 was closed
		' inside the loop.
		reader1.Close
		cn2.Close
		cn1.Close
		
		Response.Write("<html><head>")
		Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
		Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
		Response.Write("<title>IOS - Main Page</title>")
		
		Response.Write("<style type=""text/css"">")
		Response.Write(".mainmenu {")
		Response.Write(vbTab & "font-family: Verdana, Arial, Helvetica, sans-serif;")
		Response.Write(vbTab & "font-size: 14px;")
		Response.Write(vbTab & "text-decoration: none;")
		Response.Write(vbTab & "font-weight: bold;")
		Response.Write(vbTab & "color: #0d3587;")
		Response.Write("}")
		Response.Write(".NewsMainPageHeader")
		Response.Write("{   ")
		Response.Write("  border-width:1px; ")
		Response.Write("  background-color:#5A91D9;")
		Response.Write("  cursor:default;")
		Response.Write("  filter:progid:DXImageTransform.Microsoft.Shadow(color='black', Direction=135, Strength=2);")
		Response.Write("  border-color:#7E7E81; ")
		Response.Write("  border-style:solid;")
		Response.Write("}")
		Response.Write(".news_header_bg {BACKGROUND-COLOR: #296695}")
		Response.Write(".news_header_text {font-family: Arial; font-weight: bold; font-size: 12px; color:white;}")
		Response.Write(".news_text_border {BORDER-LEFT: #EDEDED 3px solid; BORDER-RIGHT: #EDEDED 3px solid; BORDER-TOP: #EDEDED 3px solid}")
		Response.Write(".news_text_date { font-family: Arial; font-size: 12px; color: #5089c9;}")
		Response.Write(".news_title { font-family: Arial; font-size: 12px; color:black;}")
		Response.Write("A:active {text-decoration: none; color: red; font-family: Arial; font-size:12;}")
		Response.Write("A:link {text-decoration: none; color: darkblue; font-family: Arial; font-size:12;} ")
		Response.Write("A:visited {text-decoration: none; color: darkblue; font-family: Arial; font-size:12;}")
		Response.Write("A:hover {text-decoration: none; color: red; font-family: Arial; font-size:12;}")
		Response.Write("</style>")
		Response.Write("</head>")
		' The onload handler sets the height of the central_frame element in the top-level
		' document to this page's scroll height plus 40 pixels, so the containing frame fits the
		' content.
		Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=""top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;"">")
		
		Response.Write(Layout) 

		Response.Write("</body>")
		Response.Write("</html>")
	
	End Sub
	
	''' <summary>
	''' Unlike the main page, this view writes the head first and then streams the item as the
	''' reader advances. One block is written per matching row. If the id is missing, hidden,
	''' deleted or not yet due, no block is written and the body stays empty.
	''' </summary>
	Public Sub DisplayNews(ByVal ID As Integer)
	
		cn1 = New OleDbConnection(myConn1)
		cn1.Open()

		Response.Write("<html><head>")
		Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
		Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
		Response.Write("<title>IOS - Main Page</title>")
		
		Response.Write("<style type=""text/css"">")
		Response.Write(".mainmenu {")
		Response.Write(vbTab & "font-family: Verdana, Arial, Helvetica, sans-serif;")
		Response.Write(vbTab & "font-size: 14px;")
		Response.Write(vbTab & "text-decoration: none;")
		Response.Write(vbTab & "font-weight: bold;")
		Response.Write(vbTab & "color: #0d3587;")
		Response.Write("}")
		Response.Write(".NewsMainPageHeader")
		Response.Write("{   ")
		Response.Write("  border-width:1px; ")
		Response.Write("  background-color:#5A91D9;")
		Response.Write("  cursor:default;")
		Response.Write("  filter:progid:DXImageTransform.Microsoft.Shadow(color='black', Direction=135, Strength=2);")
		Response.Write("  border-color:#7E7E81; ")
		Response.Write("  border-style:solid;")
		Response.Write("}")
		Response.Write(".news_header_bg {BACKGROUND-COLOR: #296695}")
		Response.Write(".news_header_text {font-family: Arial; font-weight: bold; font-size: 12px; color:white;}")
		Response.Write(".news_text_border {BORDER-LEFT: #EDEDED 3px solid; BORDER-RIGHT: #EDEDED 3px solid; BORDER-TOP: #EDEDED 3px solid}")
		Response.Write(".news_text_date { font-family: Arial; font-size: 12px; color: #5089c9;}")
		Response.Write(".news_title { font-family: Arial; font-size: 12px; color:black;}")
		Response.Write("A:active {text-decoration: none; color: red; font-family: Arial; font-size:12;}")
		Response.Write("A:link {text-decoration: none; color: darkblue; font-family: Arial; font-size:12;} ")
		Response.Write("A:visited {text-decoration: none; color: darkblue; font-family: Arial; font-size:12;}")
		Response.Write("A:hover {text-decoration: none; color: red; font-family: Arial; font-size:12;}")
		Response.Write("</style>")

		Response.Write("</head>")
		Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=""top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;"">")

		' This applies the same visibility filter as the headline list, so an item linked earlier
		' shows nothing once it is hidden, deleted or moved to a future datevisible.
		myQuery1 = "SELECT newstitle, newsbody FROM tbl_news WHERE id=" & ID & " AND isvisible=TRUE AND isdeleted=FALSE AND datevisible<NOW"
		cmd1 = New OleDbCommand(myQuery1, cn1)
		reader1 = cmd1.ExecuteReader()
		
		If reader1.HasRows Then
			Do While reader1.Read()
				Response.Write("<table border=""0"" cellspacing=""0"" cellpadding=""0"" width=""1"" align=center valign=top>")
				Response.Write("  <tr valign=""top"">")
				Response.Write("    <td width=""20""><img src=""img/shadow_left.jpg""></td>")
				Response.Write("    <td>")
				Response.Write("      <table border=""0"" cellspacing=""0"" cellpadding=""0"" width=700>")
				Response.Write("        <tr>")
				' The title is written as stored, inside a header cell like a group header but
				' without a link of its own.
				Response.Write("          <td class=""NewsMainPageHeader"" width=""100%"">&nbsp;&nbsp;" & _
				               "<span class=""news_header_text"">" & (reader1.GetString(0) & "</span></a></td>"))
				Response.Write("        </tr>")
				Response.Write("        <tr>")
				Response.Write("          <td class=""news_text_border"">")
				Response.Write("            <table border=0 cellspacing=0 cellpadding=7 width=""100%"" class=""background"">")
				' The body is written as stored, so any markup in newsbody is rendered by the
				' browser. cellpadding=7 gives the text room that the headline tables do not have.
				Response.Write(vbTab & "<tr><td width=""700"">" & reader1.GetString(1) & "<br></td></tr>")
				Response.Write("    </table>")
				Response.Write("    </td>")
				Response.Write("  </tr>")
				Response.Write("</table>")
				Response.Write("    </td>")
				Response.Write(vbTab & "    <td width=""20""><img src=""img/shadow_right.jpg""></td>")
				Response.Write("  </tr>")
				Response.Write("</table>")
			Loop
		End If
		
		reader1.Close
		
		Response.Write("</body>")
		Response.Write("</html>")
		
		' The connection is closed last, after the reader has been drained and closed and the
		' closing tags have been written.
		cn1.Close

	End Sub

End Class
