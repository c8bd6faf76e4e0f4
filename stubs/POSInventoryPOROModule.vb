' Stand-in for the inventory document module (POSInventoryPOROModule) of the larger inventory program:
' loads documents, lists materials by group and department, and writes the amounts of a document's
' detail rows, against the tables of src/schema.sql.
Namespace POSInventoryPOROModule

    Public Class DocumentTypeProperty_Data
        Public HasOrderAmountDocumentForPrefinish As Boolean
    End Class

    Public Class Document_Data
        Public DocumentID As Integer
        Public DocumentShopID As Integer
        Public DocumentType As Integer
        Public DocumentInventoryID As Integer
        Public DocumentTypeProperty As New DocumentTypeProperty_Data
    End Class

    Public Class PrefinishDocument_Data
        Public PrefinishDocument As New Document_Data
        Public HasOrderAmountPrefinishDocument As Boolean
        Public OrderAmountForPrefinishDocument As New Document_Data
    End Class

    Public Class ListMaterialGroup_Data
        Public MaterialGroupID As Integer
        Public MaterialGroupName As String
    End Class

    Public Class ListMaterialDept_Data
        Public MaterialDeptID As Integer
        Public MaterialDeptName As String
    End Class

    Public Class ListMaterialDetail_Data
        Public MaterialID As Integer
    End Class

    Public Class Material_Data
        Public MaterialID As Integer
        Public MaterialCode As String
        Public MaterialName As String
        Public AddUnitLargeID As Integer
    End Class

    Public Class MaterialUnitForDocDetail_Data
        Public UnitLargeID As Integer
        Public UnitLargeName As String
        Public UnitLargeRatio As Decimal
        Public UnitSmallRatio As Decimal
        Public DefaultPrice As Decimal
        Public IsDefault As Boolean
    End Class

    Public Class MaterialWithDocDetail_Data
        Public MaterialData As New Material_Data
        Public Amount As Decimal
        Public UnitData As New MaterialUnitForDocDetail_Data
    End Class

    ' The flags the page passes (always False, and unit kind 1) are taken and not acted on.
    Public Class POSInventoryPOROModule

        Private Const UnitColumns As String = "u.UnitLargeID, u.UnitLargeName, mu.UnitLargeRatio, mu.UnitSmallRatio, mu.DefaultPrice, mu.IsDefault " &
            "FROM materialunit mu JOIN unitlarge u ON u.UnitLargeID = mu.UnitLargeID"
        Private ReadOnly connection As MySqlConnection

        Public Sub New(ByVal db As CDBUtil, ByVal connection As MySqlConnection, ByVal staffID As Integer, ByVal inventoryID As Integer, ByVal langID As Integer)
            Me.connection = connection
        End Sub

        Private Function Command(ByVal sql As String, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

        Private Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataRowCollection
            Dim table As New DataTable
            Using adapter As New MySqlDataAdapter(Command(sql, values))
                adapter.Fill(table)
            End Using
            Return table.Rows
        End Function

        Private Function FindDocument(ByVal condition As String, ByVal ParamArray values() As Object) As Document_Data
            For Each row As DataRow In Query("SELECT d.DocumentID, d.ShopID, d.DocumentTypeID, d.InventoryID, t.HasOrderAmountDocumentForPrefinish " &
                    "FROM document d JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID WHERE " & condition, values)
                Dim doc As New Document_Data With {.DocumentID = row(0), .DocumentShopID = row(1), .DocumentType = row(2), .DocumentInventoryID = row(3)}
                doc.DocumentTypeProperty.HasOrderAmountDocumentForPrefinish = row(4)
                Return doc
            Next
            Return Nothing
        End Function

        Public Function LoadDocumentDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal forEdit As Boolean, ByRef loadedDocID As Integer, ByRef loadedShopID As Integer, ByRef doc As Document_Data, ByRef resultText As String) As Boolean
            Dim found As Document_Data = FindDocument("d.DocumentID = @p0 AND d.ShopID = @p1", docID, shopID)
            If found Is Nothing Then
                resultText = "Document " & docID & " of shop " & shopID & " does not exist."
                Return False
            End If
            doc = found
            loadedDocID = found.DocumentID
            loadedShopID = found.DocumentShopID
            Return True
        End Function

        Public Function PrefinishDocument_LoadPrefinishDocument(ByVal docID As Integer, ByVal shopID As Integer, ByRef loadedDocID As Integer, ByRef loadedShopID As Integer, ByRef prefinish As PrefinishDocument_Data, ByRef resultText As String) As Boolean
            Dim doc As Document_Data = Nothing
            If Not LoadDocumentDetail(docID, shopID, False, loadedDocID, loadedShopID, doc, resultText) Then Return False
            prefinish = New PrefinishDocument_Data With {.PrefinishDocument = doc}
            If doc.DocumentTypeProperty.HasOrderAmountDocumentForPrefinish Then
                Dim orderDoc As Document_Data = FindDocument("d.DocumentIDRef = @p0 AND d.DocumentIDRefShopID = @p1", doc.DocumentID, doc.DocumentShopID)
                If orderDoc IsNot Nothing Then
                    prefinish.HasOrderAmountPrefinishDocument = True
                    prefinish.OrderAmountForPrefinishDocument = orderDoc
                End If
            End If
            Return True
        End Function

        ' Groups, departments and materials; the Prefinish forms keep to prefinish materials.
        Private Const MaterialsOfKind As String = " FROM materials m JOIN materialdept md ON md.MaterialDeptID = m.MaterialDeptID" &
            " JOIN materialgroup g ON g.MaterialGroupID = md.MaterialGroupID WHERE (m.IsPrefinish = 1 OR @p0 = 0)"

        Private Function ListGroups(ByVal prefinishOnly As Boolean, ByVal groups As List(Of ListMaterialGroup_Data)) As Boolean
            For Each row As DataRow In Query("SELECT DISTINCT g.MaterialGroupID, g.MaterialGroupName" & MaterialsOfKind & " ORDER BY g.MaterialGroupID", prefinishOnly)
                groups.Add(New ListMaterialGroup_Data With {.MaterialGroupID = row(0), .MaterialGroupName = row(1)})
            Next
            Return True
        End Function

        Private Function ListDepts(ByVal prefinishOnly As Boolean, ByVal groupID As Integer, ByVal depts As List(Of ListMaterialDept_Data)) As Boolean
            For Each row As DataRow In Query("SELECT DISTINCT md.MaterialDeptID, md.MaterialDeptName" & MaterialsOfKind & " AND g.MaterialGroupID = @p1 ORDER BY md.MaterialDeptID", prefinishOnly, groupID)
                depts.Add(New ListMaterialDept_Data With {.MaterialDeptID = row(0), .MaterialDeptName = row(1)})
            Next
            Return True
        End Function

        Private Function ListMaterials(ByVal prefinishOnly As Boolean, ByVal groupID As Integer, ByVal deptID As Integer, ByVal materials As List(Of ListMaterialDetail_Data)) As Boolean
            For Each row As DataRow In Query("SELECT m.MaterialID" & MaterialsOfKind & " AND g.MaterialGroupID = @p1 AND m.MaterialDeptID = @p2 ORDER BY m.MaterialCode, m.MaterialID", prefinishOnly, groupID, deptID)
                materials.Add(New ListMaterialDetail_Data With {.MaterialID = row(0)})
            Next
            Return True
        End Function

        Public Function Material_ListMaterialGroup(ByVal doc As Document_Data, ByRef groups As List(Of ListMaterialGroup_Data), ByRef resultText As String) As Boolean
            Return ListGroups(False, groups)
        End Function

        Public Function Material_ListPrefinishMaterialGroup(ByVal doc As Document_Data, ByRef groups As List(Of ListMaterialGroup_Data), ByRef resultText As String) As Boolean
            Return ListGroups(True, groups)
        End Function

        Public Function Material_ListMaterialDept(ByVal groupID As Integer, ByVal doc As Document_Data, ByRef depts As List(Of ListMaterialDept_Data), ByRef resultText As String) As Boolean
            Return ListDepts(False, groupID, depts)
        End Function

        Public Function Material_ListPrefinishMaterialDept(ByVal groupID As Integer, ByVal doc As Document_Data, ByRef depts As List(Of ListMaterialDept_Data), ByRef resultText As String) As Boolean
            Return ListDepts(True, groupID, depts)
        End Function

        Public Function Material_ListMaterial(ByVal groupID As Integer, ByVal deptID As Integer, ByVal doc As Document_Data, ByRef materials As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            Return ListMaterials(False, groupID, deptID, materials)
        End Function

        Public Function Material_ListPrefinishMaterial(ByVal groupID As Integer, ByVal deptID As Integer, ByVal doc As Document_Data, ByRef materials As List(Of ListMaterialDetail_Data), ByRef resultText As String) As Boolean
            Return ListMaterials(True, groupID, deptID, materials)
        End Function

        Private Shared Function UnitOf(ByVal row As DataRow, ByVal first As Integer) As MaterialUnitForDocDetail_Data
            Return New MaterialUnitForDocDetail_Data With {.UnitLargeID = row(first), .UnitLargeName = row(first + 1), .UnitLargeRatio = row(first + 2),
                .UnitSmallRatio = row(first + 3), .DefaultPrice = row(first + 4), .IsDefault = row(first + 5)}
        End Function

        ' One entry for each material of the comma list, in its order: the amount and unit the document holds, else 0 and the default unit.
        Public Function MaterialWithDocDetail_ListSelectMaterialDetail(ByVal materialIDs As String, ByVal doc As Document_Data, ByRef materials As List(Of MaterialWithDocDetail_Data), ByRef resultText As String) As Boolean
            For Each row As DataRow In Query("SELECT m.MaterialID, m.MaterialCode, m.MaterialName, IFNULL(dd.ProductAmount, 0), " & UnitColumns &
                    " JOIN materials m ON m.MaterialID = mu.MaterialID LEFT JOIN docdetail dd ON dd.ProductID = m.MaterialID AND dd.DocumentID = @p1 AND dd.ShopID = @p2" &
                    " WHERE FIND_IN_SET(m.MaterialID, @p0) AND (mu.UnitLargeID = dd.ProductUnit OR dd.ProductUnit IS NULL AND mu.IsDefault = 1)" &
                    " ORDER BY FIND_IN_SET(m.MaterialID, @p0)", materialIDs, doc.DocumentID, doc.DocumentShopID)
                Dim item As New MaterialWithDocDetail_Data With {.Amount = row(3), .UnitData = UnitOf(row, 4)}
                item.MaterialData = New Material_Data With {.MaterialID = row(0), .MaterialCode = row(1), .MaterialName = row(2), .AddUnitLargeID = item.UnitData.UnitLargeID}
                materials.Add(item)
            Next
            Return True
        End Function

        Public Sub MaterialWithDocDetail_UpdateMaterialWithDocDetailForTransferRequest(ByVal item As MaterialWithDocDetail_Data, ByVal amount As Decimal)
            item.Amount = amount
        End Sub

        ' Writes the amounts of the listed items into the document's detail rows: a new row for a material the document lacks.
        Public Function MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(ByVal materials As List(Of MaterialWithDocDetail_Data), ByVal indexes() As Integer, ByVal doc As Document_Data, ByVal approve As Boolean, ByRef resultText As String) As Boolean
            For Each i As Integer In indexes
                Dim item As MaterialWithDocDetail_Data = materials(i)
                Command("INSERT INTO docdetail (DocumentID, ShopID, ProductID, ProductAmount, ProductUnit, UnitSmallAmount) VALUES (@p0, @p1, @p2, @p3, @p4, @p5) " &
                        "ON DUPLICATE KEY UPDATE ProductAmount = VALUES(ProductAmount), ProductUnit = VALUES(ProductUnit), UnitSmallAmount = VALUES(UnitSmallAmount)",
                        {doc.DocumentID, doc.DocumentShopID, item.MaterialData.MaterialID, item.Amount, item.UnitData.UnitLargeID,
                         item.Amount * item.UnitData.UnitSmallRatio / item.UnitData.UnitLargeRatio}).ExecuteNonQuery()
            Next
            Return True
        End Function

        Public Function MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(ByVal materials As List(Of MaterialWithDocDetail_Data), ByVal doc As Document_Data, ByVal approve As Boolean, ByRef resultText As String) As Boolean
            Return MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materials, Enumerable.Range(0, materials.Count).ToArray(), doc, approve, resultText)
        End Function

        Public Function MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(ByVal item As MaterialWithDocDetail_Data, ByVal doc As Document_Data, ByVal approve As Boolean, ByRef resultText As String) As Boolean
            Return MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(New List(Of MaterialWithDocDetail_Data) From {item}, doc, approve, resultText)
        End Function

        Public Function MaterialWithDocDetail_PrefinishWithOrderAmountDocument_UpdateMaterialWithDocDetailToDatabase(ByVal materials As List(Of MaterialWithDocDetail_Data), ByVal indexes() As Integer,
                ByVal orderMaterials As List(Of MaterialWithDocDetail_Data), ByVal orderIndexes() As Integer, ByVal prefinish As PrefinishDocument_Data, ByVal approve As Boolean, ByRef resultText As String) As Boolean
            Using transaction As MySqlTransaction = connection.BeginTransaction()
                MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(materials, indexes, prefinish.PrefinishDocument, approve, resultText)
                MaterialWithDocDetail_UpdateMaterialWithDocDetailToDatabase(orderMaterials, orderIndexes, prefinish.OrderAmountForPrefinishDocument, approve, resultText)
                transaction.Commit()
            End Using
            Return True
        End Function

        Public Function GetMaterialUnitNameForAddUpdateDocDetail(ByVal doc As Document_Data, ByVal unitKind As Integer, ByVal materialID As Integer, ByVal forEdit As Boolean, ByVal shopID As Integer) As List(Of MaterialUnitForDocDetail_Data)
            Dim units As New List(Of MaterialUnitForDocDetail_Data)
            For Each row As DataRow In Query("SELECT " & UnitColumns & " WHERE mu.MaterialID = @p0 ORDER BY u.UnitLargeID", materialID)
                units.Add(UnitOf(row, 0))
            Next
            Return units
        End Function

    End Class

End Namespace
