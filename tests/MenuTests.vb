''' <summary>
''' Tests of the menu admin page and of the menu it builds on IOS.aspx. AddItem saves a visible item
''' under a parent; the tests then read the new id with Site.Sql and match the generated markup,
''' whose element ids end in the item's id.
''' </summary>
<Collection("site")>
Public Class MenuTests
    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    Private Function AddItem(ByVal parent As String, ByVal name As String, ByVal url As String) As String
        Return Site.Post("adm_ixdezo_menu.aspx", {"act", "savenewmenu", "id", "0", "menu_parent_id", parent, "menuname", name,
            "menu_url", url, "menuisvisible", "on"})
    End Function

    <Fact>
    Public Sub ItemsMadeByTheAdminPageFormTheMainPageMenu()
        Assert.Equal("REDIRECT /adm_ixdezo_menu.aspx?act=listmenu", AddItem("-1", "Our firm", "garsalor.aspx"))
        Dim top As String = Site.Sql("SELECT id FROM tbl_main_menu WHERE itemname='Our firm'")
        AddItem(top, "Phone book", "zallerix.aspx")
        ' The parent list on the top item's edit form leaves out that item's own child, which
        ' would appear there indented with &nbsp;.
        Assert.DoesNotContain("&nbsp;Phone book</option>", Site.Get("adm_ixdezo_menu.aspx?act=editmenu&id=" & top))
        Assert.Contains("Our firm", Site.Get("adm_ixdezo_menu.aspx?act=listmenu"))
        Dim page As String = Site.Get("IOS.aspx")
        ' The top item renders as a SPAN named after its id, and its child as a cell that loads
        ' the child's URL into central_frame. The child list refers back to the top item through
        ' rmChild.
        Assert.Contains("<SPAN id=""Radmenu172_" & top & """", page)
        Assert.Contains("OnClick=""central_frame.location='zallerix.aspx';"">Phone book</td>", page)
        Assert.Contains("rmChild=""Radmenu172_" & top & """", page)
    End Sub

    <Fact>
    Public Sub EditedDisabledAndDeletedItems()
        AddItem("-1", "Canteen", "garsalor.aspx")
        Dim id As String = Site.Sql("SELECT id FROM tbl_main_menu WHERE itemname='Canteen'")
        AddItem(id, "Menu of the day", "garsalor.aspx")
        Assert.Contains("Canteen", Site.Get("adm_ixdezo_menu.aspx?act=editmenu&id=" & id))
        Site.Post("adm_ixdezo_menu.aspx", {"act", "saveeditedmenu", "id", id, "menu_parent_id", "-1", "menuname", "Lunch",
            "menu_url", "garsalor.aspx", "menuisvisible", "on", "menuisdisabled", "on"})
        ' A disabled item is drawn with the MenuItemDisabled style in both states and is marked
        ' rmDisabled.
        Assert.Contains("class=""MenuItemDisabled"" onmouseover=""Radmenu172.Over(this);"" cellspacing=""0"" rmCssOver=""MenuItemDisabled"" rmDisabled=""true""", Site.Get("IOS.aspx"))
        Assert.Equal("REDIRECT /adm_ixdezo_menu.aspx?act=listmenu", Site.Get("adm_ixdezo_menu.aspx?act=deletemenu&id=" & id))
        ' The child is still listed on the admin page, but the deleted item disappears from the
        ' main page.
        Assert.Contains("Menu of the day", Site.Get("adm_ixdezo_menu.aspx?act=listmenu&id=" & id))
        Assert.DoesNotContain("Lunch", Site.Get("IOS.aspx"))
    End Sub
End Class
