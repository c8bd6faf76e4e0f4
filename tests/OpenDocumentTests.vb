''' <summary>
''' Opens sample document 2 and checks three things: that the first group and department are
''' preselected, that a material row shows its name, stock, amount and unit, and that the labels
''' come in English for LangID 2 and in Thai for LangID 1.
''' </summary>
Public Class OpenDocumentTests

    <Fact>
    Public Sub OpensTheDocumentWithItsAmountsAndTheLanguagesTexts()
        Dim page As New PageSession
        page.Open(PageSession.Document(2, 2))
        Assert.Contains("<option selected=""selected"" value=""1"">Meat</option>", page.Html)
        Assert.Contains("<option value=""2"">Vegetables</option>", page.Html)
        Assert.Contains("<option selected=""selected"" value=""1"">Pork</option>", page.Html)
        Assert.Contains("<option value=""2"">Chicken</option>", page.Html)
        Assert.DoesNotContain(">Leaf</option>", page.Html)
        Dim row As String = page.Row("M001")
        Assert.Contains("<td>Pork belly</td>", row)
        Assert.Contains(">10.0000 Kg</span>", row)
        ' The amount is shown with four decimals.
        Assert.Contains("id=""txt_0"" style=""width:100%;"" value=""1.5000""", row)
        Assert.EndsWith("<td>Kg</td></tr>", row)
        ' A material without a detail row shows an empty amount box, not 0.
        Assert.Contains("id=""txt_1"" style=""width:100%;"" value=""""", page.Row("M002"))
        For Each text As String In {"<span id=""lb1"">Material group / department</span>", ">Code</th>", ">Stock</th>", ">Amount</th>", ">Unit</th>", ">Save materials</button>", ">Close window</button>"}
            Assert.Contains(text, page.Html)
        Next

        page.Open(PageSession.Document(2, 2).Replace("LangID=2", "LangID=1"))
        For Each text As String In {"<span id=""lb1"">กลุ่มวัตถุดิบ / แผนก</span>", ">รหัส</th>", ">สต๊อก</th>", ">จำนวน</th>", ">หน่วย</th>", ">บันทึกวัตถุดิบ</button>", ">ปิดหน้าต่าง</button>"}
            Assert.Contains(text, page.Html)
        Next
    End Sub

End Class
