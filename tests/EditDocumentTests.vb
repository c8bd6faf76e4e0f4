''' <summary>
''' Edits sample document 2 through the page, each test on freshly reset data. The tests cover
''' postbacks from the group and department lists, which change the materials shown, and a second
''' display page past the first thousand rows. They also cover saving typed amounts, refusing a save
''' above stock, and the single-item update carried in the query string.
''' </summary>
Public Class EditDocumentTests

    <Fact>
    Public Sub ChoosingAnotherGroupListsItsDepartmentsAndMaterials()
        Dim page As New PageSession
        page.Open(PageSession.Document(2, 2))
        ' In the raw page, the quote marks of the postback script appear as \&#39;.
        Assert.Contains("__doPostBack(\&#39;ddlMaterialGroup\&#39;", page.Html)
        page.PostBack("__EVENTTARGET=ddlMaterialGroup", "ddlMaterialGroup=2")
        ' Picking group 2 selects its first department, Leaf, and lists that department's
        ' materials, so group 1's Pork option and material M001 disappear.
        Assert.Contains("<option selected=""selected"" value=""3"">Leaf</option>", page.Html)
        Assert.Contains("<option value=""4"">Root</option>", page.Html)
        Assert.DoesNotContain(">Pork</option>", page.Html)
        Assert.Contains(">6.0000 Kg</span>", page.Row("V001"))
        Assert.NotEmpty(page.Row("V002"))
        Assert.Empty(page.Row("M001"))
    End Sub

    <Fact>
    Public Sub ChoosingAnotherDepartmentListsItsMaterials()
        Dim page As New PageSession
        page.Open(PageSession.Document(2, 2))
        Assert.Contains("__doPostBack(\&#39;ddlMaterialDept\&#39;", page.Html)
        page.PostBack("__EVENTTARGET=ddlMaterialDept", "ddlMaterialDept=2")
        Assert.Contains(">24.0000 Piece</span>", page.Row("M101"))
        Assert.Empty(page.Row("M001"))
    End Sub

    <Fact>
    Public Sub PageTwoShowsTheRowsAfterTheFirstThousand()
        Dim page As New PageSession
        ' MariaDB's seq_1_to_1001 table yields 1 to 1001, giving materials 101 to 1101 coded P0001
        ' to P1001.
        PageSession.Execute("inventory", "INSERT INTO materials SELECT 100 + seq, CONCAT('P', LPAD(seq, 4, '0')), 'Bulk', 1, 0 FROM seq_1_to_1001;" &
                            "INSERT INTO materialunit SELECT 100 + seq, 1, 1, 1000, 0, 1 FROM seq_1_to_1001")
        page.Open(PageSession.Document(2, 2))
        Assert.Contains("<option value=""2"">2</option>", page.Html)
        page.PostBack("ddlDisplay=2")
        ' Rows keep their running number across pages. Page 2 starts at 1001 with P0998 and ends
        ' at 1004 with P1001, so three other listed materials come before P0001.
        Assert.Contains(">1001.</td><td>P0998</a></td>", page.Html)
        Assert.Contains(">1004.</td><td>P1001</a></td>", page.Html)
        Assert.Empty(page.Row("M001"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheChangedAmounts()
        Dim page As New PageSession
        page.Open(PageSession.Document(5, 1))
        ' txt_2 holds text that is not a number, and material 3 must still hold 2 afterwards.
        page.PostBack("__EVENTTARGET=cmdSaveMaterial", "txt_0=3", "txt_1=2.5", "txt_2=abc")
        Assert.Equal(3D, PageSession.Amount(5, 1))
        Assert.Equal(2.5D, PageSession.Amount(5, 2))
        ' The typed 2.5 is stored as 2500 smallest units, a factor of 1000 for material 2's unit.
        Assert.Equal(2500D, CDec(PageSession.Execute("inventory", "SELECT UnitSmallAmount FROM docdetail WHERE DocumentID = 5 AND ProductID = 2")))
        Assert.Equal(2D, PageSession.Amount(5, 3))
        Assert.Contains("value=""3.0000""", page.Row("M001"))
        Assert.Contains("value=""2.5000""", page.Row("M002"))
    End Sub

    <Fact>
    Public Sub SaveAboveTheStockOfAStockReducingDocumentAlertsAndSavesNothing()
        Dim page As New PageSession
        page.Open(PageSession.Document(2, 2))
        ' M001's stock is 10 Kg, so 11 is too much. The whole save is refused, and even material
        ' 2's valid 1 is not written.
        page.PostBack("__EVENTTARGET=cmdSaveMaterial", "txt_0=11", "txt_1=1")
        Assert.Contains("alert('! ", page.Html)
        Assert.Equal(1.5D, PageSession.Amount(2, 1))
        Assert.Equal(0D, PageSession.Amount(2, 2))

        page.Open(PageSession.Document(2, 2))
        ' 8 is within the stock of 10 and is saved.
        page.PostBack("__EVENTTARGET=cmdSaveMaterial", "txt_0=8")
        Assert.DoesNotContain("alert('! ", page.Html)
        Assert.Equal(8D, PageSession.Amount(2, 1))
    End Sub

    <Fact>
    Public Sub SingleItemUpdateSetsThatRowsAmount()
        Dim page As New PageSession
        ' Action=1 with id txt_1 and Qty=4 writes 4 to the second row, material 2, of group 1,
        ' department 1, without a postback.
        page.Open(PageSession.Document(2, 2) & "&Action=1&id=txt_1&Qty=4&mGroup=1&mDept=1")
        Assert.Equal(4D, PageSession.Amount(2, 2))
        Assert.Equal(1.5D, PageSession.Amount(2, 1))
    End Sub

End Class
