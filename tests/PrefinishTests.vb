''' <summary>
''' Opens a prefinish document page and checks that the Meat option is absent, that the Order amount
''' column appears, and that V001 has a filled row while V102 has none, then posts new values and
''' checks they are saved and shown again.
''' </summary>
Public Class PrefinishTests

    <Fact>
    Public Sub PrefinishDocumentShowsAndSavesItsOrderAmounts()
        Dim page As New PageSession
        page.Open(PageSession.Document(3, 12, "AddPrefinish"))
        Assert.DoesNotContain(">Meat</option>", page.Html)
        Assert.Contains(">Order amount</th>", page.Html)
        Assert.Matches("id=""txt_OrderAmount0""[^>]* value=""2.50"".*id=""txt_0""[^>]* value=""2.00""", page.Row("V001"))
        Assert.Empty(page.Row("V102"))

        ' Posting txt_0=3 and txt_OrderAmount0=4 leads to the later check, which expects them
        ' shown back with two decimals as 3.00 and 4.00.
        page.PostBack("__EVENTTARGET=cmdSaveMaterial", "txt_0=3", "txt_OrderAmount0=4")
        Assert.Equal(3D, PageSession.Amount(3, 5))
        Assert.Equal(4D, PageSession.Amount(4, 5))
        Assert.Matches("id=""txt_OrderAmount0""[^>]* value=""4.00"".*id=""txt_0""[^>]* value=""3.00""", page.Row("V001"))
    End Sub

End Class
