''' <summary>
''' Checks, with real HTTP requests to the running site, that the admin frameset and its tab frame
''' link each management page and that the date forms preselect the current year. It also checks
''' that a request without an Authorization header gets 401 with a Basic challenge. Each test
''' receives the one Site fixture shared by the "site" collection, so all of them use the same
''' server and database.
''' </summary>
<Collection("site")>
Public Class ShellTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        ' xUnit passes the single Site made for the "site" collection, whose constructor has
        ' already started the server.
        Me.Site = site
    End Sub

    <Fact>
    Public Sub FramesetTabsAndSideMenusPointAtTheManagementPages()
        Dim frameset As String = Site.Get("Default.aspx")
        Assert.Contains("SRC=""?act=mainmenu""", frameset)
        Assert.Contains("SRC=""?act=menuusers""", frameset)
        Assert.Contains("SRC=""adm_ixdezo_employees.aspx?act=listusers""", frameset)
        ' The tab frame passes its tab pair on, so the left-frame link loads the side menu for the
        ' same pair, here menubooking with tabset 0 and subtabset 2.
        Dim tabs As String = Site.Get("Default.aspx?act=mainmenu&tabset=0&subtabset=2")
        Assert.Contains("parent.left.location='?act=menubooking&tabset=0&subtabset=2'", tabs)
        Assert.Contains("?act=menunews&tabset=0&subtabset=4", tabs)
        Assert.Contains("parent.right.location='adm_elrevia.aspx?act=listresourcesgroups", tabs)
        Assert.Contains("parent.right.location='adm_ixdezo_configs.aspx?act=listconfigsemployees'", tabs)
        Dim menus As New Dictionary(Of String, String) From {
            {"menuusers&tabset=0&subtabset=0", "adm_ixdezo_employees.aspx?act=listusers"},
            {"menumailgroups&tabset=0&subtabset=1", "adm_ixdezo_mailgroups.aspx?act=formcreatespam"},
            {"menubooking&tabset=0&subtabset=2", "adm_elrevia.aspx?act=newevent"},
            {"menutickets&tabset=0&subtabset=3", "adm_prilevio.aspx?act=listcategories"},
            {"menunews&tabset=0&subtabset=4", "adm_garsalor.aspx?act=listnews"},
            {"menuconfigs&tabset=1&subtabset=0", "adm_ixdezo_configs.aspx?act=listconfigsdesign"},
            {"menuconfigmenu&tabset=1&subtabset=1", "adm_ixdezo_menu.aspx?act=newmenu"}}
        ' Each side menu is fetched with its own tab pair and must send the right frame to the
        ' first page of its section.
        For Each pair In menus
            Assert.Contains("parent.right.location='" & pair.Value & "'", Site.Get("Default.aspx?act=" & pair.Key))
        Next
        ' A side menu asked for under another tab pair writes nothing.
        Assert.DoesNotContain("adm_elrevia.aspx", Site.Get("Default.aspx?act=menubooking&tabset=0&subtabset=3"))
    End Sub

    <Fact>
    Public Sub DateFormsPreselectTheCurrentYear()
        Site.Sql("INSERT INTO tbl_resourcesgroups (resourcegroupname) VALUES ('Rooms')")
        ' Matching the whole option with " selected" proves that the year is preselected, not just
        ' listed.
        Dim year As String = "<option value=""" & Today.Year & """ selected>"
        Assert.Contains(year, Site.Get("prilevio.aspx?act=newticketframe&id=0", "DOM\dee"))
        ' MAX(id) finds the group just inserted, which gives the view an existing id.
        Assert.Contains(year, Site.Get("elrevia.aspx?act=viewresourcegroup&id=" & Site.Sql("SELECT MAX(id) FROM tbl_resourcesgroups")))
        Assert.Contains(year, Site.Get("adm_garsalor.aspx?act=newnews"))
    End Sub

    <Fact>
    Public Sub ARequestWithoutCredentialsIsAskedToSignIn()
        ' A bare WebRequest is used instead of Site.Get so that no Authorization header is sent.
        ' GetResponse then throws WebException on the 401.
        Dim failed As Net.WebException = Assert.Throws(Of Net.WebException)(Sub() Net.WebRequest.Create("http://127.0.0.1:" & Site.Port & "/IOS.aspx").GetResponse())
        Assert.Equal(Net.HttpStatusCode.Unauthorized, DirectCast(failed.Response, Net.HttpWebResponse).StatusCode)
        Assert.Equal("Basic realm=""Intranet""", failed.Response.Headers("WWW-Authenticate"))
    End Sub
End Class
