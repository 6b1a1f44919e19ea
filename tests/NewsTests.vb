''' <summary>
''' Tests of the news admin page adm_garsalor.aspx and of the news page garsalor.aspx that it feeds.
''' Groups and items are made by posting the admin forms, found again by name with Site.Sql, and
''' then looked for on the news page. There groups are sorted by their order field, and items stay
''' hidden until their visible date.
''' </summary>
<Collection("site")>
Public Class NewsTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Groups are visible from 1 January 2015 and take the given sort order.
    ''' </summary>
    Private Function AddGroup(ByVal name As String, ByVal order As String) As String
        Return Site.Post("adm_garsalor.aspx", {"act", "savenewnewsgroup", "id", "0", "newsgroupname", name, "newsgroupdescription", "d",
            "news_group_order", order, "news_group_visible_day", "1", "news_group_visible_month", "1", "news_group_visible_year", "2015",
            "newsgroupisvisible", "on"})
    End Function

    ''' <summary>
    ''' Items are visible from 2 March of the given year, so a far-off year keeps an item hidden.
    ''' </summary>
    Private Function AddNews(ByVal groupId As String, ByVal title As String, ByVal year As String) As String
        Return Site.Post("adm_garsalor.aspx", {"act", "savenewnews", "id", "0", "news_group_id", groupId, "newstitle", title, "newsbody", title & " body",
            "news_visible_day", "2", "news_visible_month", "3", "news_visible_year", year, "newsisvisible", "on"})
    End Function

    <Fact>
    Public Sub GroupsAndItemsMadeByTheAdminPagesShowOnTheNewsPage()
        Assert.Equal("REDIRECT /adm_garsalor.aspx?act=listnewsgroups", AddGroup("Later group", "100"))
        AddGroup("Earlier group", "0")
        Dim later As String = Site.Sql("SELECT id FROM tbl_news_groups WHERE groupname='Later group'")
        Dim earlier As String = Site.Sql("SELECT id FROM tbl_news_groups WHERE groupname='Earlier group'")
        Assert.Equal("REDIRECT /adm_garsalor.aspx?act=listnews", AddNews(later, "Picnic on Friday", "2015"))
        AddNews(earlier, "New canteen", "2015")
        Assert.Contains("Picnic on Friday", Site.Get("adm_garsalor.aspx?act=listnews"))
        Dim page As String = Site.Get("garsalor.aspx")
        ' Order 0 puts the group added second ahead of the group with order 100.
        Assert.True(page.IndexOf("Earlier group") < page.IndexOf("Later group"))
        ' Items follow their groups, so the earlier group's item comes first.
        Assert.True(page.IndexOf("New canteen") < page.IndexOf("Picnic on Friday"))
        Dim id As String = Site.Sql("SELECT id FROM tbl_news WHERE newstitle='New canteen'")
        Assert.Contains("New canteen body", Site.Get("garsalor.aspx?act=viewnews&id=" & id))
    End Sub

    <Fact>
    Public Sub EditedAndDeletedItemsAndGroups()
        AddGroup("Sports", "0")
        Dim group As String = Site.Sql("SELECT id FROM tbl_news_groups WHERE groupname='Sports'")
        AddNews(group, "Match", "2015")
        Dim id As String = Site.Sql("SELECT id FROM tbl_news WHERE newstitle='Match'")
        Assert.Contains("Match", Site.Get("adm_garsalor.aspx?act=editnews&id=" & id))
        Site.Post("adm_garsalor.aspx", {"act", "saveeditednews", "id", id, "news_group_id", group, "newstitle", "Match moved", "newsbody", "b",
            "news_visible_day", "2", "news_visible_month", "3", "news_visible_year", "2015", "newsisvisible", "on"})
        Assert.Equal("Match moved", Site.Sql("SELECT newstitle FROM tbl_news WHERE id=" & id))
        ' This edit posts no newsgroupisvisible, as a browser does for an unticked box.
        Site.Post("adm_garsalor.aspx", {"act", "saveeditednewsgroup", "id", group, "newsgroupname", "Sport", "newsgroupdescription", "d",
            "news_group_order", "0", "news_group_visible_day", "1", "news_group_visible_month", "1", "news_group_visible_year", "2015"})
        ' The unticked box is stored as isvisible 0.
        Assert.Equal("Sport|0", Site.Sql("SELECT groupname, isvisible FROM tbl_news_groups WHERE id=" & group))
        ' Deleting keeps the row and sets isdeleted to 1, for items and groups alike.
        Assert.Equal("REDIRECT /adm_garsalor.aspx?act=listnews", Site.Get("adm_garsalor.aspx?act=deletenews&id=" & id))
        Assert.Equal("1", Site.Sql("SELECT isdeleted FROM tbl_news WHERE id=" & id))
        Assert.Equal("REDIRECT /adm_garsalor.aspx?act=listnewsgroups", Site.Get("adm_garsalor.aspx?act=deletenewsgroup&id=" & group))
        Assert.Equal("1", Site.Sql("SELECT isdeleted FROM tbl_news_groups WHERE id=" & group))
    End Sub

    <Fact>
    Public Sub AnItemWhoseDateHasNotComeIsNotShown()
        AddGroup("Future", "0")
        AddNews(Site.Sql("SELECT id FROM tbl_news_groups WHERE groupname='Future'"), "Not yet", "2099")
        Dim id As String = Site.Sql("SELECT id FROM tbl_news WHERE newstitle='Not yet'")
        ' An item dated 2099 is absent both from the page and from its own view by id.
        Assert.DoesNotContain("Not yet", Site.Get("garsalor.aspx"))
        Assert.DoesNotContain("Not yet body", Site.Get("garsalor.aspx?act=viewnews&id=" & id))
    End Sub

    <Fact>
    Public Sub CyrillicTextPostedInTheFormsEncodingIsStoredAndShownBack()
        AddGroup("Cyrillic", "0")
        AddNews(Site.Sql("SELECT id FROM tbl_news_groups WHERE groupname='Cyrillic'"), "Привет", "2015")
        ' The title is stored as UTF-8: the column's hex must equal the hex of the word's UTF-8
        ' bytes.
        Assert.Equal(BitConverter.ToString(Text.Encoding.UTF8.GetBytes("Привет")).Replace("-", ""), Site.Sql("SELECT hex(newstitle) FROM tbl_news WHERE groupid=(SELECT id FROM tbl_news_groups WHERE groupname='Cyrillic')"))
        Assert.Contains("Привет", Site.Get("garsalor.aspx"))
    End Sub
End Class
