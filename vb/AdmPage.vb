' Base class for administration pages that writes the opening markup of a page and picks ids for
' inserts that supply their own id. Subclasses call PrintHeader before their content and NewID
' before an INSERT.
Imports System.Data.OleDb

''' <summary>
''' What the administration pages adm_elrevia.aspx and adm_ixdezo_configs.aspx share: the page
''' header with its title tab, and a new row's id, MAX(id)+1, as the sibling pages give ids.
''' </summary>
Public Class AdmPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes only the opening part of the page and leaves the outer table's row and cell open, so
    ''' each caller must end its output with
    ''' &lt;/td&gt;&lt;/tr&gt;&lt;/table&gt;&lt;/body&gt;&lt;/html&gt;. Title is written as given,
    ''' without HTML encoding.
    ''' </summary>
    Sub PrintHeader(ByVal Title As String)
        Response.Write("<html><head>")
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1251"">")
        Response.Write("<meta http-equiv=""Pragma"" content=""no-cache"">")
        Response.Write("<TITLE>IXDEZO Intranet Site CMS</TITLE>")
        Response.Write("<style>body, td {font: 8pt Tahoma}</style>")
        Response.Write("</head>")
        Response.Write("<body bgcolor=""#DCEBF6"" leftmargin=0 topmargin=0 marginwidth=0 marginheight=0>")
        Response.Write("<table width=""90%"" border=0 cellspacing=0 cellpadding=10><tr><td>")
        Response.Write("<table border=0 cellspacing=0 cellpadding=0><tr>")
        Response.Write("<td><img src=""img/f_active_left.gif"" width=15 height=30 border=0></td>")
        Response.Write("<td nowrap background=""img/f_active_bg.gif"">&nbsp;" & Title & "&nbsp;</td>")
        Response.Write("<td><img src=""img/f_active_right.gif"" width=15 height=30 border=0></td>")
        Response.Write("</tr></table>")
    End Sub

    ''' <summary>
    ''' Starts at 1 so that an empty table, where MAX(id) gives a single NULL row, gets id 1; a
    ''' table whose highest id is 41 gets 42.
    ''' </summary>
    Function NewID(ByVal cn As OleDbConnection, ByVal TableName As String) As Integer
        NewID = 1
        Dim reader As OleDbDataReader = New OleDbCommand("SELECT MAX(id) FROM " & TableName, cn).ExecuteReader()
        If reader.Read() Then
            If reader.IsDBNull(0) = False Then NewID = reader.GetInt32(0) + 1
        End If
        reader.Close()
    End Function
End Class
