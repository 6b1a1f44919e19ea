''' <summary>
''' xUnit tests of the booking page elrevia.aspx. They run in the "site" collection, so they share
''' the one Site fixture that the constructor receives. Each test seeds rows with Site.Sql, picking
''' the group or event it just inserted through MAX(id), then books through Site.Get and Site.Post
''' under a given login. It checks page text, the "REDIRECT /…" answer of an accepted save and the
''' rows left behind, reading Site.Sql columns by splitting on "|".
''' </summary>
<Collection("site")>
Public Class BookingTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ' The end date is posted as the form shows it, hidden unless "Till" is ticked.
    Private Function Book(ByVal resource As String, ByVal group As String, ByVal hourFrom As String, ByVal hourTo As String, ByVal name As String,
                          Optional ByVal dayFrom As String = "9") As String
        ' Every booking is made as DOM\kim on whole hours in July 2014, and the end day stays 9.
        ' With the default start day the booking lies within one day; with dayFrom 10 the posted
        ' end falls before the start, and the test still expects the booking stored on the 10th.
        Return Site.Post("elrevia.aspx", {"act", "submitnewresourcereservation", "id", group, "resource_id", resource, "redirect", "viewresource",
            "resourcebusy_day_from", dayFrom, "resourcebusy_month_from", "7", "resourcebusy_year_from", "2014",
            "resourcebusy_day_to", "9", "resourcebusy_month_to", "7", "resourcebusy_year_to", "2014",
            "resourcebusy_hour_from", hourFrom, "resourcebusy_minute_from", "0", "resourcebusy_hour_to", hourTo, "resourcebusy_minute_to", "0",
            "resourcebusyname", name, "resourcebusydescription", ""}, "DOM\kim")
    End Function

    <Fact>
    Public Sub AResourceIsBookedOnceForATimeWithinItsGroupsHours()
        ' Kim's winlogin matches the login Book posts with, and the group is open from 8 to 20.
        ' Hall A leaves isvisible unset while Hall Z sets it to 0.
        Site.Sql("INSERT INTO tbl_employers (lname, fname, mname, winlogin) VALUES ('Kay', 'Kim', 'K', 'DOM\kim');" &
                 "INSERT INTO tbl_resourcesgroups (resourcegroupname, resourcegroupdescription, resourcegrouptimehourfrom, resourcegrouptimehourto) VALUES ('Halls', 'Big', 8, 20);" &
                 "INSERT INTO tbl_resources (groupid, resourcename, resourcedescription, resourcedatefrom, resourcedateto) SELECT MAX(id), 'Hall A', 'Ground', '2014-01-01', '2014-12-31' FROM tbl_resourcesgroups;" &
                 "INSERT INTO tbl_resources (groupid, resourcename, resourcedescription, resourcedatefrom, resourcedateto, isvisible) SELECT MAX(id), 'Hall Z', 'Closed', '2014-01-01', '2014-12-31', 0 FROM tbl_resourcesgroups")
        Dim ids() As String = Site.Sql("SELECT id, groupid FROM tbl_resources WHERE resourcename='Hall A'").Split("|"c)
        Dim menu As String = Site.Get("elrevia.aspx")
        ' The menu shows the group's description in brackets and links the visible hall but not
        ' the hidden one.
        Assert.Contains(">(Big)<", menu)
        Assert.Contains(">Hall A</a>", menu)
        Assert.DoesNotContain("Hall Z", menu)
        ' The group view runs up to the closing hour, 20:00.
        Assert.Contains("20:00", Site.Get("elrevia.aspx?act=viewresourcegroup&id=" & ids(1)))

        ' The first booking, 10:00 to 12:00, is accepted and leads back to the resource view.
        Assert.Equal("REDIRECT /elrevia.aspx?act=viewresource&id=" & ids(0), Book(ids(0), ids(1), "10", "12", "Audit"))
        ' 11:00 to 13:00 overlaps it by an hour and is refused.
        Assert.Equal("Resource Busy", Book(ids(0), ids(1), "11", "13", "Clash"))
        ' 19:00 to 21:00 is free but ends after the 20:00 close, and gets the same refusal.
        Assert.Equal("Resource Busy", Book(ids(0), ids(1), "19", "21", "Late"))
        ' 12:00 to 13:00 starts exactly when the first booking ends, so touching bookings do not
        ' clash.
        Assert.Equal("REDIRECT /elrevia.aspx?act=viewresource&id=" & ids(0), Book(ids(0), ids(1), "12", "13", "Next"))
        ' The first booking's hours on 10 July are accepted, since a clash needs the same day.
        Assert.Equal("REDIRECT /elrevia.aspx?act=viewresource&id=" & ids(0), Book(ids(0), ids(1), "10", "12", "Review", "10"))
        Assert.Equal("Audit,Next,Review", Site.Sql("SELECT GROUP_CONCAT(resourcebusyname) FROM tbl_resourcesbusy WHERE resourceid=" & ids(0)))
        ' The day is stored as text at midnight, the form the OleDb stub gives to dates whether
        ' they are bound as a DateTime or written as a #date# literal.
        Assert.Equal("2014-07-10 00:00:00", Site.Sql("SELECT resourcebusydate FROM tbl_resourcesbusy WHERE resourcebusyname='Review'"))
        ' The view of 9 July shows the hours with dots and the booker's last and first names.
        Assert.Contains("10.00-12.00 Kay Kim", Site.Get("elrevia.aspx?act=viewresource&id=" & ids(0) & "&resourcebusy_day_from=9&resourcebusy_month_from=7&resourcebusy_year_from=2014"))
    End Sub

    <Fact>
    Public Sub AnEventIntervalIsBookedUntilItsPlacesAreTaken()
        ' Squash has one place, runs only on Wednesdays and has a single 17:00–18:00 interval. 9
        ' July 2014 is a Wednesday and the 10th a Thursday, which the two group views below rely
        ' on.
        Site.Sql("INSERT INTO tbl_employers (lname, fname, mname, tabnumber, winlogin) VALUES ('Lee', 'Lou', 'L', '42', 'DOM\lou');" &
                 "INSERT INTO tbl_eventsgroups (eventgroupname, eventgroupdescription) VALUES ('Sports', 'Gym');" &
                 "INSERT INTO tbl_events (groupid, eventname, eventdescription, numberofpersons, eventdatefrom, eventdateto, isWednesday) SELECT MAX(id), 'Squash', 'Court', 1, '2014-01-01', '2014-12-31', 1 FROM tbl_eventsgroups;" &
                 "INSERT INTO tbl_eventsintervals (eventid, intervalhourstart, intervalminutestart, intervalhourend, intervalminuteend) SELECT MAX(id), 17, 0, 18, 0 FROM tbl_events")
        ' ids holds the event id, its group id and the interval id, in that order.
        Dim ids() As String = Site.Sql("SELECT e.id, e.groupid, i.id FROM tbl_events e JOIN tbl_eventsintervals i ON i.eventid=e.id WHERE eventname='Squash'").Split("|"c)
        Assert.Contains(">Squash</a>", Site.Get("elrevia.aspx"))
        Dim link As String = "elrevia.aspx?act=bookevent&id=" & ids(0) & "&interval=" & ids(2) & "&day=9&month=7&year=2014&redirect=vieweventgroup"
        Assert.Contains(link, Site.Get("elrevia.aspx?act=vieweventgroup&id=" & ids(1) & "&eventbusy_day_from=9&eventbusy_month_from=7&eventbusy_year_from=2014"))
        ' On a Thursday the Wednesday-only event is not listed at all.
        Assert.DoesNotContain("Squash", Site.Get("elrevia.aspx?act=vieweventgroup&id=" & ids(1) & "&eventbusy_day_from=10&eventbusy_month_from=7&eventbusy_year_from=2014"))

        ' Following the link as DOM\lou takes the one place.
        Assert.Equal("REDIRECT /elrevia.aspx?act=vieweventgroup&id=" & ids(1), Site.Get(link, "DOM\lou"))
        ' A second try finds no place left.
        Assert.Equal("Event busy", Site.Get(link, "DOM\lou"))
        ' The booking stores the login itself, not the employee id, with the day at midnight.
        Assert.Equal("DOM\lou|2014-07-09 00:00:00", Site.Sql("SELECT eventperson, eventbusydate FROM tbl_eventsbusy WHERE eventid=" & ids(0)))
        Dim view As String = Site.Get("elrevia.aspx?act=viewevent&id=" & ids(0) & "&eventbusy_day_from=9&eventbusy_month_from=7&eventbusy_year_from=2014")
        ' The event view names the booker first name first and, the event being full, offers no
        ' booking link.
        Assert.Contains("Lou Lee", view)
        Assert.DoesNotContain("act=bookevent", view)
    End Sub
End Class
