''' <summary>
''' Checks the page opened for a head-office document, document 50, which the tests write into the
''' inventory_hq database. Each test steers the head-office lookup through program property 17 and
''' shop 1's IPAddress in the inventory database. The tests then check four things: the amount read
''' from the head office, that repeated opens do not pile up head-office connections, the message
''' and redirect when the head office is unreachable, and the close button's URL.
''' </summary>
Public Class BranchTests

    Private Const BranchDocument As String = "DocumentID=50&DocumentShopID=1&documentTypeID=1&InvenID=2&requestFormID=AddReduceStock_New&LangID=2"

    ' Mode 1 finds the head office through shop 1's row; mode 0 through Web.config, so that row then points nowhere.
    <Theory>
    <InlineData(1)>
    <InlineData(0)>
    Public Sub BranchModeReadsTheHeadOfficesDocument(requestOnlineMode As Integer)
        Dim page As New PageSession
        PageSession.Execute("inventory", "UPDATE programproperty SET PropertyValue = @p0 WHERE PropertyID = 17", requestOnlineMode)
        ' Names ending in .invalid never resolve, so passing in mode 0 shows the page did not use
        ' shop 1's row.
        If requestOnlineMode = 0 Then PageSession.Execute("inventory", "UPDATE shop_data SET IPAddress = 'no-such-host.invalid' WHERE ShopID = 1")
        ' The detail row is document 50, shop 1, material 2: amount 7 in unit 1, stored as 7000
        ' smallest units; the page must show it as 7.0000.
        PageSession.Execute("inventory_hq", "INSERT INTO document VALUES (50, 1, 1, 2, CURDATE(), 1, 0, 0); INSERT INTO docdetail VALUES (50, 1, 2, 7, 1, 7000)")
        page.Open(BranchDocument)
        Assert.Contains("value=""7.0000""", page.Row("M002"))
    End Sub

    <Fact>
    Public Sub BranchModeClosesTheHeadOfficeConnection()
        Dim page As New PageSession
        PageSession.Execute("inventory_hq", "INSERT INTO document VALUES (50, 1, 1, 2, CURDATE(), 1, 0, 0)")
        ' PageSession.Execute connects to the inventory database, so its own session is not
        ' counted among the inventory_hq ones.
        Const HeadOfficeConnections As String = "SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE DB = 'inventory_hq'"
        page.Open(BranchDocument)
        Dim before As Long = CLng(PageSession.Execute("inventory", HeadOfficeConnections))
        For i As Integer = 1 To 10
            page.Open(BranchDocument)
        Next
        ' The count after ten more opens may not exceed the count after the first, so each open
        ' must release its head-office connection.
        Assert.InRange(CLng(PageSession.Execute("inventory", HeadOfficeConnections)), 0, before)
    End Sub

    <Fact>
    Public Sub UnreachableHeadOfficeShowsTheMessageAndSendsTheOpenerBack()
        Dim page As New PageSession
        PageSession.Execute("inventory", "UPDATE programproperty SET PropertyValue = 1 WHERE PropertyID = 17; UPDATE shop_data SET IPAddress = 'no-such-host.invalid' WHERE ShopID = 1")
        page.Open(BranchDocument)
        Assert.Contains("<span id=""msgResponse"">The head office cannot be reached.</span>", page.Html)
        ' No condition element means the material form was not rendered.
        Assert.DoesNotContain("id=""condition""", page.Html)
        ' [^<]* lets any other query parameters sit between Action=2 and the document's IDs.
        Assert.Matches("<script[^>]*>//<!\[CDATA\[\s*window\.parent\.opener\.document\.location\.href='AddReduceStock_New\.aspx\?Action=2[^<]*&DocumentID=50&DocumentShopID=1';window\.close\(\);", page.Html)
    End Sub

    <Fact>
    Public Sub CloseButtonSendsTheOpenerBackWithBothDocumentTypes()
        Dim page As New PageSession
        page.Open(PageSession.Document(2, 2) & "&RequestDocumentTypeID=4&TranferDocumentTypeID=5")
        Dim button As String = Regex.Match(page.Html, "<button id=""btnClosewindow""[^>]*>").Value
        ' StaffID, StaffRoleID and headHQOrBranch do not appear in the query the test opens. Both
        ' document type IDs must still be carried back to the opener. Attribute has decoded the
        ' &#39; entities into quotes.
        Assert.Equal("javascript:window.parent.opener.document.location.href='AddReduceStock_New.aspx?Action=2&requestFormID=AddReduceStock_New&LangID=2&StaffID=2&StaffRoleID=2" &
                     "&headHQOrBranch=0&documentTypeID=2&RequestDocumentTypeID=4&TranferDocumentTypeID=5&InvenID=1&DocumentID=2&DocumentShopID=1';window.close();",
                     PageSession.Attribute(button, "onclick"))
    End Sub

End Class
