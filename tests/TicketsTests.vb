''' <summary>
''' Drives the ticket pages end to end: category and priority administration, opening and closing a
''' ticket, HTML encoding of names with quotes and ampersands, and the working-hours deadline shown
''' on the edit form. Tests seed rows with Site.Sql, use the pages through Site.Get and Site.Post,
''' and then read the database back to see what each save stored. Every test shares one database, so
''' rows are found by unique names, or by MAX(id) right after they are inserted.
''' </summary>
<Collection("site")>
Public Class TicketsTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' An id of "0" selects the savenewcategory act and any other id selects saveeditedcategory.
    ''' Days and minutes are fixed at 0, so only the hours vary, and "on" is what a checked box
    ''' posts.
    ''' </summary>
    Private Function SaveCategory(ByVal id As String, ByVal name As String, ByVal parent As String, ByVal hours As String) As String
        Return Site.Post("adm_prilevio.aspx", {"act", If(id = "0", "savenewcategory", "saveeditedcategory"), "id", id, "categoryname", name,
            "categorydescription", "", "category_parent_id", parent, "category_days", "0", "category_hours", hours, "category_minutes", "0",
            "categoryisvisible", "on"})
    End Function

    <Fact>
    Public Sub CategoriesNestAndPrioritiesAreKept()
        ' Auto-redirect is off, so a save's redirect comes back from Send as "REDIRECT " plus the
        ' Location header. Passing "-1" as the parent asks for a top-level category.
        Assert.Equal("REDIRECT /adm_prilevio.aspx?act=listcategories", SaveCategory("0", "Network", "-1", "1"))
        Dim parent As String = Site.Sql("SELECT id FROM tbl_tickets_categories WHERE cname='Network'")
        SaveCategory("0", "Wifi", parent, "2")
        Dim child As String = Site.Sql("SELECT id FROM tbl_tickets_categories WHERE cname='Wifi'")
        ' The parent's own edit form is expected not to offer its child as an indented option.
        Assert.DoesNotContain("&nbsp;Wifi</option>", Site.Get("adm_prilevio.aspx?act=editcategory&id=" & parent))
        ' The "-1" posted for a top-level category is stored as parentid 0.
        Assert.Equal("0", Site.Sql("SELECT parentid FROM tbl_tickets_categories WHERE id=" & parent))
        Assert.Contains("<option value=""" & parent & """ selected>Network", Site.Get("adm_prilevio.aspx?act=editcategory&id=" & child))
        SaveCategory(child, "Wireless", parent, "3")
        ' After the rename, the child is no longer on the top-level list, but it does appear on
        ' the list for its parent's id.
        Assert.DoesNotContain("Wireless", Site.Get("adm_prilevio.aspx?act=listcategories"))
        Assert.Contains(">Wireless</a>", Site.Get("adm_prilevio.aspx?act=listcategories&id=" & parent))
        Assert.Equal("REDIRECT /adm_prilevio.aspx?act=listcategories", Site.Get("adm_prilevio.aspx?act=deletecategory&id=" & child))
        ' Deleting only sets isdeleted and keeps the row. The "1|3" is sqlite3's |-joined output:
        ' the deleted flag, then the 3 hours saved by the rename.
        Assert.Equal("1|3", Site.Sql("SELECT isdeleted, nhours FROM tbl_tickets_categories WHERE id=" & child))
        ' The list for a deleted category's id still renders.
        Assert.Contains("Category tree", Site.Get("adm_prilevio.aspx?act=listcategories&id=" & child))

        Assert.Equal("REDIRECT /adm_prilevio.aspx?act=listprior", Site.Post("adm_prilevio.aspx", {"act", "savenewprior", "id", "0",
            "priorname", "Blocker", "priordescription", "Stops work", "priorcolor", "red"}))
        Dim prior As String = Site.Sql("SELECT id FROM tbl_tickets_priorities WHERE name='Blocker'")
        ' A saveeditedprior post on the same id must change the description in both the list and
        ' the edit form.
        Site.Post("adm_prilevio.aspx", {"act", "saveeditedprior", "id", prior, "priorname", "Blocker", "priordescription", "Stops all", "priorcolor", "red"})
        Assert.Contains("Stops all", Site.Get("adm_prilevio.aspx?act=listprior"))
        Assert.Contains("Stops all", Site.Get("adm_prilevio.aspx?act=editprior&id=" & prior))
    End Sub

    <Fact>
    Public Sub ATicketIsOpenedEditedAndClosed()
        ' The employee's winlogin matches the user the requests sign in as. Headsets takes MAX(id)
        ' as its parent, which is Phones, inserted just before it.
        Site.Sql("INSERT INTO tbl_employers (lname, fname, mname, ephone, winlogin) VALUES ('Desk', 'Dee', 'D', '7', 'DOM\dee');" &
                 "INSERT INTO tbl_tickets_categories (parentid, cname, nhours) VALUES (0, 'Phones', 1);" &
                 "INSERT INTO tbl_tickets_categories (parentid, cname, nhours) SELECT MAX(id), 'Headsets', 2 FROM tbl_tickets_categories")
        Dim category As String = Site.Sql("SELECT MAX(id) FROM tbl_tickets_categories")
        Assert.Contains("act=newticketframe&id=0&categoryid=", Site.Get("prilevio.aspx?act=treecategories&idforticket=0&actfortickets=newticketframe", "DOM\dee"))
        ' The form names the category by its path, parent and child joined by a dot.
        Assert.Contains("value='Phones.Headsets'", Site.Get("prilevio.aspx?act=newticketframe&id=0&categoryid=" & category, "DOM\dee"))
        ' Name and value pairs alternate. The edit below overwrites index 1 (act), 3 (id), 13
        ' (ticket_status) and 17 (ticket_current_action).
        Dim fields As New List(Of String) From {"act", "savenewticket", "id", "0", "user_login", "DOM\dee", "assigned_to_login", "DOM\dee",
            "priority_level", "0", "ticket_category", "Phones.Headsets", "ticket_status", "open", "ticket_problem", "No sound", "ticket_current_action", "Opened",
            "ticket_day_remind", "2", "ticket_month_remind", "3", "ticket_year_remind", "2015", "ticket_day_redline", "3", "ticket_month_redline", "3",
            "ticket_year_redline", "2015", "ticket_hour_redline", "10", "ticket_minute_redline", "30"}
        Assert.Equal("REDIRECT /prilevio.aspx?act=listtickets", Site.Post("prilevio.aspx", fields.ToArray(), "DOM\dee"))
        Dim ticket As String = Site.Sql("SELECT id FROM tbl_tickets WHERE tproblem='No sound'")
        ' The redline selects day 3, month 3, year 2015, hour 10 and minute 30 are stored as
        ' 2015-03-03 10:30:00. tdateclosed stays empty while the ticket is open.
        Assert.Equal("DOM\dee|2015-03-03 10:30:00|", Site.Sql("SELECT tperson, tdateredline, tdateclosed FROM tbl_tickets WHERE id=" & ticket))
        Assert.Contains("Desk Dee", Site.Get("prilevio.aspx?act=listtickets", "DOM\dee"))
        Assert.Contains("No." & ticket & "&nbsp;", Site.Get("prilevio.aspx?act=editticketframe&id=" & ticket, "DOM\dee"))

        ' The same fields, reposted with saveeditedticket and the stored id, edit that ticket and
        ' close it.
        fields(1) = "saveeditedticket"
        fields(3) = ticket
        fields(13) = "closed"
        fields(17) = "Replaced"
        Site.Post("prilevio.aspx", fields.ToArray(), "DOM\dee")
        ' "closed|1" shows that closing also filled tdateclosed.
        Assert.Equal("closed|1", Site.Sql("SELECT tstatus, tdateclosed IS NOT NULL FROM tbl_tickets WHERE id=" & ticket))
        Dim edit As String = Site.Get("prilevio.aspx?act=editticketframe&id=" & ticket, "DOM\dee")
        Assert.Contains("<b>CLOSED</b>", edit)
        Assert.Contains("<option selected>closed</option>", edit)
        Assert.Contains("Replaced", edit)
    End Sub

    <Fact>
    Public Sub QuotesAndAmpersandsInNamesAreShownAsTyped()
        ' The doubled quote is SQL's escape, so the stored category reads Bob's R&D, which lets
        ' the ticket list show it.
        Site.Sql("INSERT INTO tbl_employers (lname, fname, mname, winlogin) VALUES ('Bell', 'Bo', 'B', 'DOM\bo');" &
                 "INSERT INTO tbl_tickets (tcategory, tstatus, tproblem, tdateredline, assignto, tperson, tuser) VALUES ('Bob''s R&D', 'open', 'Slow', '2026-01-01', 'DOM\bo', 'DOM\bo', 'DOM\bo')")
        SaveCategory("0", "Bob's R&D", "-1", "1")
        Dim id As String = Site.Sql("SELECT id FROM tbl_tickets_categories WHERE cname='Bob''s R&D'")
        ' &#39; and &amp; show that the name is HTML-encoded inside an attribute, and the lines
        ' below check the same in text and list cells.
        Assert.Contains("value=""Bob&#39;s R&amp;D""", Site.Get("adm_prilevio.aspx?act=editcategory&id=" & id))
        Assert.Contains(">Bob&#39;s R&amp;D</a>", Site.Get("adm_prilevio.aspx?act=listcategories"))
        Assert.Contains("value='Bob&#39;s R&amp;D'", Site.Get("prilevio.aspx?act=newticketframe&id=0&categoryid=" & id, "DOM\bo"))
        Assert.Contains("<td>Bob&#39;s R&amp;D</td>", Site.Get("prilevio.aspx?act=listtickets", "DOM\bo"))
        Site.Post("adm_prilevio.aspx", {"act", "savenewprior", "id", "0", "priorname", "Bob's", "priordescription", "19"" screen", "priorcolor", "gray"})
        ' The double quote typed in the description must come back as &quot;.
        Assert.Contains("<td>Bob&#39;s</td><td width=2> </td><td>19&quot; screen</td>", Site.Get("adm_prilevio.aspx?act=listprior"))
    End Sub

    <Fact>
    Public Sub ADeadlineCountsOnlyTheWorkingHours()
        ' Friday 14:50 plus 5 h 45 min over Monday to Friday 9:00-18:00 is Monday 11:35.
        Site.Sql("INSERT INTO tbl_tickets_categories (parentid, cname, nhours, nminutes) VALUES (0, 'Servers', 5, 45);" &
                 "INSERT INTO tbl_tickets (tcategory, tstatus, tproblem, tdatestart) VALUES ('Servers', 'open', 'Down', '2026-12-18 14:50:00')")
        ' Passing categoryid takes the deadline from that category's 5 h 45 min. From 14:50
        ' Friday, 3 h 10 min remain until 18:00, and the other 2 h 35 min run from 9:00 Monday,
        ' which gives Monday 21 December at 11:35.
        Dim form As String = Site.Get("prilevio.aspx?act=editticketframe&id=" & Site.Sql("SELECT MAX(id) FROM tbl_tickets") &
            "&categoryid=" & Site.Sql("SELECT MAX(id) FROM tbl_tickets_categories"), "DOM\dee")
        Dim redline As New List(Of String)
        ' Each match takes the part name from a ticket_X_redline select, and the lazy .*? stops at
        ' the first option marked selected after that name.
        For Each field As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(form, "name=""ticket_(\w+)_redline"">.*?value=""(\d+)"" selected")
            redline.Add(field.Groups(1).Value & "=" & field.Groups(2).Value)
        Next
        Assert.Equal("day=21 month=12 year=2026 hour=11 minute=35", String.Join(" ", redline))
    End Sub
End Class
