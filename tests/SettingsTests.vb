''' <summary>
''' Tests that the admin pages for booking and for company settings store what the later pages read.
''' Records are made through adm_elrevia.aspx and adm_ixdezo_configs.aspx and checked as rows with
''' Site.Sql. They are then looked for on the booking page, the directory tree and IOS.aspx.
''' Unticked boxes are left out of the posts, as a browser leaves them out.
''' </summary>
<Collection("site")>
Public Class SettingsTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub BookingAdministrationMakesTheGroupsResourcesEventsAndIntervalsThatBookingShows()
        ' The Cars group is open from 8:00 to 12:00.
        Assert.Equal("REDIRECT /adm_elrevia.aspx?act=listresourcesgroups", Site.Post("adm_elrevia.aspx", {"act", "savenewresourcegroup", "id", "0",
            "resourcegroupname", "Cars", "resourcegroupdescription", "Pool", "resourcegrouptimehourfrom", "8", "resourcegrouptimeminutefrom", "0",
            "resourcegrouptimehourto", "12", "resourcegrouptimeminuteto", "0", "isvisible", "on"}))
        Dim group As String = Site.Sql("SELECT id FROM tbl_resourcesgroups WHERE resourcegroupname='Cars'")
        Assert.Contains("<option value=""" & group & """>Cars</option>", Site.Get("adm_elrevia.aspx?act=newresource"))
        ' Van starts in 2020 and has an empty end date.
        Site.Post("adm_elrevia.aspx", {"act", "savenewresource", "id", "0", "groupid", group, "resourcename", "Van",
            "resourcedescription", "White", "resourcedatefrom", "2020-01-01", "resourcedateto", "", "isvisible", "on"})
        ' This resource is posted with group -1, no name, no isvisible and an empty start date.
        Site.Post("adm_elrevia.aspx", {"act", "savenewresource", "id", "0", "groupid", "-1", "resourcename", "", "resourcedatefrom", ""})
        ' It is stored with group 0, isvisible 0 and a NULL start date.
        Assert.Equal("0|0|1", Site.Sql("SELECT groupid, isvisible, resourcedatefrom IS NULL FROM tbl_resources WHERE resourcename=''"))
        Dim booking As String = Site.Get("elrevia.aspx?act=viewresourcegroup&id=" & group)
        Assert.Contains("8:00", booking)
        Assert.Contains("Van", booking)
        ' The view starts at the group's 8:00 and has no 13:00 slot, because the group closes at
        ' 12:00.
        Assert.DoesNotContain("13:00", booking)

        Site.Post("adm_elrevia.aspx", {"act", "saveneweventgroup", "id", "0", "eventgroupname", "Talks", "eventgroupdescription", "", "isvisible", "on"})
        Dim eventGroup As String = Site.Sql("SELECT id FROM tbl_eventsgroups WHERE eventgroupname='Talks'")
        ' A new interval is posted under the prefix interval0_, here 9:15 to 10:00.
        Site.Post("adm_elrevia.aspx", {"act", "savenewevent", "id", "0", "groupid", eventGroup, "eventname", "Safety", "eventdescription", "",
            "numberofpersons", "3", "isMonday", "on", "isvisible", "on", "interval0_intervalhourstart", "9", "interval0_intervalminutestart", "15",
            "interval0_intervalhourend", "10", "interval0_intervalminuteend", "0"})
        Dim eventID As String = Site.Sql("SELECT id FROM tbl_events WHERE eventname='Safety'")
        Dim interval As String = Site.Sql("SELECT id FROM tbl_eventsintervals WHERE eventid=" & eventID)
        ' An existing interval is posted with its own id as its prefix, and an empty interval0
        ' start hour adds no new interval.
        Assert.Equal("REDIRECT /adm_elrevia.aspx?act=listevents", Site.Post("adm_elrevia.aspx", {"act", "saveeditedevent", "id", eventID,
            "groupid", eventGroup, "eventname", "Safety first", "numberofpersons", "3", "isMonday", "on", "isvisible", "on",
            "interval" & interval & "_intervalhourstart", "9", "interval" & interval & "_intervalminutestart", "30",
            "interval" & interval & "_intervalhourend", "10", "interval" & interval & "_intervalminuteend", "0", "interval0_intervalhourstart", ""}))
        ' The edit renamed the event and moved its one interval to start at 9:30.
        Assert.Equal("Safety first|1|9|30", Site.Sql("SELECT eventname, COUNT(*), intervalhourstart, intervalminutestart FROM tbl_events e JOIN tbl_eventsintervals i ON i.eventid=e.id WHERE e.id=" & eventID))
        Assert.Contains("Safety first", Site.Get("adm_elrevia.aspx?act=listevents"))
        Assert.Contains("Safety first", Site.Get("elrevia.aspx"))
    End Sub

    <Fact>
    Public Sub ANewResourceGroupSavedAsItsFormShowsItOpensInBooking()
        Dim fields As New List(Of String) From {"isvisible", "on"}
        ' Takes every input whose name comes before its value, keeping its default value, except
        ' that the name becomes Parking. act and id must come from these scraped inputs, because
        ' the list itself adds only isvisible.
        For Each field As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Site.Get("adm_elrevia.aspx?act=newresourcegroup"), "name=""(\w+)"" value=""([^""]*)""")
            fields.AddRange({field.Groups(1).Value, If(field.Groups(1).Value = "resourcegroupname", "Parking", field.Groups(2).Value)})
        Next
        Site.Post("adm_elrevia.aspx", fields.ToArray())
        Dim group As String = Site.Sql("SELECT id FROM tbl_resourcesgroups WHERE resourcegroupname='Parking'")
        ' With the form's default hours, the group view reaches 18:00.
        Assert.Contains("18:00", Site.Get("elrevia.aspx?act=viewresourcegroup&id=" & group))
    End Sub

    <Fact>
    Public Sub SettingsSetTheChairmanTheWorkingWeekAndTheHeaderPicture()
        Site.Sql("INSERT INTO tbl_employers (lname, fname, mname, eposition) VALUES ('Top', 'Tom', 'T', 'Head')")
        Dim chief As String = Site.Sql("SELECT id FROM tbl_employers WHERE lname='Top'")
        ' The chairman list shows each employee by last, first and middle name.
        Assert.Contains("<option value=""" & chief & """>Top Tom T</option>", Site.Get("adm_ixdezo_configs.aspx?act=listconfigsemployees"))
        Assert.Equal("REDIRECT /adm_ixdezo_configs.aspx?act=listconfigsemployees", Site.Post("adm_ixdezo_configs.aspx", {"act", "saveconfigsemployees", "chairmanid", chief}))
        ' The tree's root is then the chairman, shown by position, first name and last name.
        Assert.Contains("'Head: Tom Top','" & chief & "'", Site.Get("zallerix.aspx?act=treemenu"))

        Dim week As New List(Of String) From {"act", "saveconfigscompany"}
        ' Each of the seven days, numbered 0 to 6, runs from 8:30 to 17:00, and only days 1 to 5
        ' are posted as work days.
        For day As Integer = 0 To 6
            week.AddRange({"hourstart" & day, "8", "minutestart" & day, "30", "hourend" & day, "17", "minuteend" & day, "0"})
            If day > 0 And day < 6 Then week.AddRange({"isworkday" & day, "on"})
        Next
        Site.Post("adm_ixdezo_configs.aspx", week.ToArray())
        ' Seven rows are stored, five of them work days, all starting at 8:30.
        Assert.Equal("7|5|8|30", Site.Sql("SELECT COUNT(*), SUM(isworkday), MIN(hourstart), MAX(minutestart) FROM tbl_work_time"))
        Assert.Contains("name=""hourstart1"" value=""8""", Site.Get("adm_ixdezo_configs.aspx?act=listconfigscompany"))
        ' Sets every day to 9:00–18:00 in the database that the later tests of the collection
        ' share.
        Site.Sql("UPDATE tbl_work_time SET hourstart=9, minutestart=0, hourend=18")

        ' The header picture is uploaded as a file, tbl_configs points at it and the main page
        ' shows it.
        Assert.Equal("REDIRECT /adm_ixdezo_configs.aspx?act=listconfigsdesign", Site.PostFile("adm_ixdezo_configs.aspx", {"act", "saveconfigsdesign"}, "headerfile", "top.jpg", Site.Jpeg(60, 20)))
        Dim header As String = Site.Sql("SELECT id FROM tbl_files WHERE NameOfFile='top.jpg'")
        Assert.Equal(header, Site.Sql("SELECT filemainheaderID FROM tbl_configs"))
        Assert.Contains("src=""showphoto.aspx?id=" & header & """", Site.Get("IOS.aspx"))
        ' Unlike employee photos, the header comes back at its own size of 60×20.
        Using picture As Drawing.Image = Site.GetImage("showphoto.aspx?id=" & header)
            Assert.Equal(New Drawing.Size(60, 20), picture.Size)
        End Using
    End Sub
End Class
