''' <summary>
''' Tests of the employee admin page, the photo server showphoto.aspx and the directory tree on
''' zallerix.aspx. Employees are saved through SaveUser, found again with Site.Sql, and checked on
''' the list, edit, card and tree pages. The photo tests read the served image back and compare its
''' size, and that comparison is how the resizing of uploads is checked.
''' </summary>
<Collection("site")>
Public Class EmployeesTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' An id of "0" makes a new employee and any other id edits that one. An empty file name with
    ''' no bytes posts the photo field empty.
    ''' </summary>
    Private Function SaveUser(ByVal id As String, ByVal lname As String, ByVal fname As String, ByVal manager As String,
                              ByVal position As String, ByVal winlogin As String, ByVal photoName As String, ByVal photo() As Byte) As String
        Return Site.PostFile("adm_ixdezo_employees.aspx", {"act", If(id = "0", "savenewuser", "saveediteduser"), "id", id,
            "empl_lname", lname, "empl_fname", fname, "empl_mname", "M", "empl_status", "-1", "empl_dept", "-1",
            "empl_location", "-1", "empl_line_manager", manager, "empl_tabno", "7", "empl_email", fname & "@firm.local",
            "empl_position", position, "empl_phone", "101", "empl_winlogin", winlogin}, "photofile1", photoName, photo)
    End Function

    <Fact>
    Public Sub DepartmentsStatusesAndLocationsAreSavedAndListed()
        Assert.Equal("REDIRECT /adm_ixdezo_employees.aspx?act=listdepts", Site.Post("adm_ixdezo_employees.aspx", {"act", "savenewdept", "id", "0", "deptname", "Accounts"}))
        Site.Post("adm_ixdezo_employees.aspx", {"act", "savenewstatus", "id", "0", "statusname", "On leave"})
        Site.Post("adm_ixdezo_employees.aspx", {"act", "savenewlocation", "id", "0", "locationname", "Harbour office"})
        Dim id As String = Site.Sql("SELECT id FROM tbl_depts WHERE deptname='Accounts'")
        Assert.Contains("Accounts", Site.Get("adm_ixdezo_employees.aspx?act=editdept&id=" & id))
        Site.Post("adm_ixdezo_employees.aspx", {"act", "saveediteddept", "id", id, "deptname", "Accounting"})
        Assert.Contains("Accounting", Site.Get("adm_ixdezo_employees.aspx?act=listdepts"))
        Assert.Contains("On leave", Site.Get("adm_ixdezo_employees.aspx?act=liststatus"))
        Assert.Contains("Harbour office", Site.Get("adm_ixdezo_employees.aspx?act=listlocations"))
    End Sub

    <Fact>
    Public Sub AnEmployeeIsSavedWithAPhotoThatShowPhotoServes()
        Assert.Equal("REDIRECT /adm_ixdezo_employees.aspx?act=listusers", SaveUser("0", "Tally", "Eve", "-1", "Clerk", "DOM\eve", "eve.jpg", Site.Jpeg(300, 400)))
        ' The list shows the last name followed by the first and middle initials.
        Assert.Contains("Tally E.M", Site.Get("adm_ixdezo_employees.aspx?act=listusers"))
        ' row holds the employee id, the photo's file id and the stored file name.
        Dim row() As String = Site.Sql("SELECT e.id, e.photoid, f.NameOfFile FROM tbl_employers e JOIN tbl_files f ON f.id=e.photoid WHERE lname='Tally'").Split("|"c)
        Assert.Equal("eve.jpg", row(2))
        ' The 300×400 upload comes back 150×200. Every employee photo in these tests is returned
        ' 200 pixels high with its aspect kept, so 300×400 halves, 200×200 stays and 100×50
        ' doubles to 400×200.
        Using photo As Drawing.Image = Site.GetImage("showphoto.aspx?id=" & row(1))
            Assert.Equal(New Drawing.Size(150, 200), photo.Size)
        End Using
        Assert.Contains("value=""Tally""", Site.Get("adm_ixdezo_employees.aspx?act=edituser&id=" & row(0)))
        ' Saving again with no file changes the position but keeps the earlier photoid.
        SaveUser(row(0), "Tally", "Eve", "-1", "Cashier", "DOM\eve", "", New Byte() {})
        Assert.Equal("Cashier|" & row(1), Site.Sql("SELECT eposition, photoid FROM tbl_employers WHERE id=" & row(0)))
        ' An unknown file id gives a plain error text instead of an image.
        Assert.Equal("Error, file not found!", Site.Get("showphoto.aspx?id=99999"))
        ' An employee saved without a photo gets one through a later edit.
        SaveUser("0", "Plain", "Pat", "-1", "Clerk", "DOM\pat", "", New Byte() {})
        Dim pat As String = Site.Sql("SELECT id FROM tbl_employers WHERE lname='Plain'")
        SaveUser(pat, "Plain", "Pat", "-1", "Clerk", "DOM\pat", "pat.jpg", Site.Jpeg(200, 200))
        Using photo As Drawing.Image = Site.GetImage("showphoto.aspx?id=" & Site.Sql("SELECT photoid FROM tbl_employers WHERE id=" & pat))
            Assert.Equal(New Drawing.Size(200, 200), photo.Size)
        End Using
    End Sub

    <Fact>
    Public Sub TheDirectoryShowsTheTreeFromTheChairmanAndLetsEmployeesChangeTheirPhoto()
        ' Bob's line manager is Ann, and tbl_configs then makes Ann the chairman, so she is the
        ' tree's root.
        SaveUser("0", "Head", "Ann", "-1", "Chief", "DOM\ann", "", New Byte() {})
        Dim chief As String = Site.Sql("SELECT id FROM tbl_employers WHERE lname='Head'")
        SaveUser("0", "Low", "Bob", chief, "Porter", "DOM\bob", "", New Byte() {})
        Dim bob As String = Site.Sql("SELECT id FROM tbl_employers WHERE lname='Low'")
        Site.Sql("UPDATE tbl_configs SET chairmanid=" & chief)
        ' The tree script names the root node RadTree1_0 and labels it with the position, first
        ' name and last name.
        Assert.Contains("['RadTree1_0','Chief: Ann Head','" & chief & "'", Site.Get("zallerix.aspx?act=treemenu"))
        ' Loading the root node lists the employees who report to it, each linking to their card.
        Dim node As String = Site.Get("zallerix.aspx?act=loadnode&rtvID=RadTree1&rtnID=RadTree1_0&rtnLevel=0&rtnRealID=" & chief)
        Assert.Contains("?act=userinfopage&id=" & bob & "';"">Porter: Bob Low</span>", node)
        ' On his own card Bob sees that no photo is stored and is offered an upload. Ann, viewing
        ' the same card, is not offered one.
        Dim card As String = Site.Get("zallerix.aspx?act=userinfopage&id=" & bob, "DOM\bob")
        Assert.Contains("No Photo Available.", card)
        Assert.Contains("Upload your photo", card)
        Assert.Contains(">Ann Head</a>", card)
        Assert.DoesNotContain("Upload your photo", Site.Get("zallerix.aspx?act=userinfopage&id=" & bob, "DOM\ann"))
        ' The login is written in a different letter case and still finds Bob.
        Assert.Contains("submitnewphoto", Site.Get("zallerix.aspx?act=editphoto", "dom\BOB"))
        ' Uploading as Bob stores his photo and returns him to his card.
        Assert.Equal("REDIRECT /zallerix.aspx?act=userinfopage&id=" & bob,
            Site.PostFile("zallerix.aspx", {"act", "submitnewphoto"}, "FILE1", "me.jpg", Site.Jpeg(100, 50), "DOM\bob"))
        Dim photoId As String = Site.Sql("SELECT photoid FROM tbl_employers WHERE id=" & bob)
        Using photo As Drawing.Image = Site.GetImage("showphoto.aspx?id=" & photoId)
            Assert.Equal(New Drawing.Size(400, 200), photo.Size)
        End Using
        ' The card now points at the new photo, with more query parameters after the id.
        Assert.Contains("showphoto.aspx?id=" & photoId & "&", Site.Get("zallerix.aspx?act=userinfopage&id=" & bob))
    End Sub
End Class
