' Tests of mail groups and mailings on adm_ixdezo_mailgroups.aspx. MakeGroup builds a group of two
' employees plus a sub-group that holds a third, all sharing one last name, through multipart
' posts that carry an empty file field. Sent mail is read from the message files the site writes
' under Site.Run's mail/new folder, each with an X-RcptTo header, so a test picks out its own
' messages by subject. The last test checks that the database still takes writes after a mailing
' fails.
Imports System.IO

<Collection("site")>
Public Class MailTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ' Two employees and a sub-group of a third in one group; returns the group's id.
    Private Function MakeGroup(ByVal name As String) As String
        ' Only the first employee has a login, DOM\one followed by the name, and so can send. The
        ' name must differ in each test, because every lookup goes by it.
        Site.Sql("INSERT INTO tbl_employers (lname, fname, mname, email, winlogin) VALUES ('" & name & "', 'One', 'O', 'one@" & name & ".local', 'DOM\one" & name & "'), ('" & name & "', 'Two', 'T', 'two@" & name & ".local', ''), ('" & name & "', 'Sub', 'S', 'sub@" & name & ".local', '')")
        ' Rows come back one per line, here first, second and then the sub-group's member.
        Dim ids() As String = Site.Sql("SELECT id FROM tbl_employers WHERE lname='" & name & "' ORDER BY id").Split(New String() {vbLf}, StringSplitOptions.None)
        Site.PostFile("adm_ixdezo_mailgroups.aspx", {"act", "savenewmailgroup", "id", "0", "mailgroupname", name & " sub", "mailgroupdescription", "", "mg_emails", ids(2)}, "none", "", New Byte() {})
        Dim subGroup As String = Site.Sql("SELECT id FROM tbl_mailgroups WHERE mailgroupname='" & name & " sub'")
        ' A sub-group is posted as its id followed by " (mailgroup)", next to the plain employee
        ' ids.
        Assert.Equal("REDIRECT /adm_ixdezo_mailgroups.aspx?act=listmailgroups", Site.PostFile("adm_ixdezo_mailgroups.aspx", {"act", "savenewmailgroup", "id", "0",
            "mailgroupname", name, "mailgroupdescription", "All", "mg_emails", ids(0), "mg_emails", ids(1), "mg_emails", subGroup & " (mailgroup)"}, "none", "", New Byte() {}))
        Return Site.Sql("SELECT id FROM tbl_mailgroups WHERE mailgroupname='" & name & "'")
    End Function

    <Fact>
    Public Sub AGroupKeepsItsEmployeesAndSubGroups()
        Dim group As String = MakeGroup("Crew")
        Dim form As String = Site.Get("adm_ixdezo_mailgroups.aspx?act=editmailgroup&id=" & group)
        ' The edit form lists the members as options, ahead of the list of all addresses that
        ' begins at "all_emails".
        Assert.Contains(">one@Crew.local</option><option value=", form)
        Assert.Contains(" (mailgroup)"">Crew sub</option>", form)
        ' The third employee belongs only to the sub-group, so it is not among the direct members.
        Assert.DoesNotContain(">sub@Crew.local</option><option", form.Substring(0, form.IndexOf("all_emails")))
        ' Saving the edit with no mg_emails removes every membership of the group.
        Site.PostFile("adm_ixdezo_mailgroups.aspx", {"act", "saveeditedmailgroup", "id", group, "mailgroupname", "Crew", "mailgroupdescription", "All"}, "none", "", New Byte() {})
        Assert.Equal("0", Site.Sql("SELECT COUNT(*) FROM tbl_mg_empl WHERE mailgroup_id=" & group))
        Assert.Contains(">Crew<", Site.Get("adm_ixdezo_mailgroups.aspx?act=listmailgroups"))
    End Sub

    <Fact>
    Public Sub AMessageGoesToTheGroupAndItsSubGroupsFromTheSender()
        Dim group As String = MakeGroup("Band")
        Assert.Contains("value=""" & group & " (mailgroup)"">Band", Site.Get("adm_ixdezo_mailgroups.aspx?act=formcreatespam"))
        ' The mailing is sent as the group's first employee.
        Assert.Equal("REDIRECT /adm_ixdezo_mailgroups.aspx?act=listspam", Site.PostFile("adm_ixdezo_mailgroups.aspx", {"act", "sendnewspam", "id", "0",
            "spamsubject", "Gig tonight", "spambody", "<p>At nine</p>", "mg_emails", group & " (mailgroup)"}, "spamfile1", "", New Byte() {}, "DOM\oneBand"))
        Dim sent As New List(Of String)
        For Each message As String In Directory.GetFiles(Path.Combine(Site.Run, "mail", "new"))
            Dim text As String = File.ReadAllText(message)
            ' Other tests' mailings land in the same folder, so only messages with this subject
            ' are read.
            If text.Contains("Subject: Gig tonight") Then
                Assert.Contains("From: <one@Band.local>", text)
                ' Takes the text after "X-RcptTo: ", which is ten characters long, up to the end
                ' of that line.
                sent.Add(text.Substring(text.IndexOf("X-RcptTo: ") + 10).Split(ControlChars.Cr, ControlChars.Lf)(0))
            End If
        Next
        sent.Sort()
        ' The sub-group's member gets the message too, and the sender, being a member, is one of
        ' the three recipients.
        Assert.Equal({"one@Band.local", "sub@Band.local", "two@Band.local"}, sent.ToArray())
        Assert.Contains("Gig tonight", Site.Get("adm_ixdezo_mailgroups.aspx?act=listspam"))
        Dim spam As String = Site.Sql("SELECT id FROM tbl_sendedspam WHERE spamsubject='Gig tonight'")
        ' Opening the compose form with the stored mailing's id shows its body again.
        Assert.Contains("At nine", Site.Get("adm_ixdezo_mailgroups.aspx?act=formcreatespam&id=" & spam))
    End Sub

    <Fact>
    Public Sub AMailingThatFailsWithAReaderOpenLeavesTheDatabaseWritable()
        Dim group As String = MakeGroup("Gang")
        ' DOM\nomail matches no employee, so the mailing has no sender and the request fails. The
        ' exception message starts with the 500 status.
        Dim failed As Exception = Assert.ThrowsAny(Of Exception)(Function() Site.PostFile("adm_ixdezo_mailgroups.aspx", {"act", "sendnewspam", "id", "0",
            "spamsubject", "No sender", "spambody", "b", "mg_emails", group & " (mailgroup)"}, "spamfile1", "", New Byte() {}, "DOM\nomail"))
        Assert.StartsWith("500", failed.Message)
        ' A new group can still be saved afterwards, so the failure did not leave the database
        ' locked.
        Assert.Equal("REDIRECT /adm_ixdezo_mailgroups.aspx?act=listmailgroups", Site.PostFile("adm_ixdezo_mailgroups.aspx", {"act", "savenewmailgroup", "id", "0",
            "mailgroupname", "After", "mailgroupdescription", ""}, "none", "", New Byte() {}))
    End Sub
End Class
