' The web application's inventory helpers that its pages share: shops, program properties, stock and texts.
Namespace ClsWebInventory

    ''' <summary>
    ''' One shop as InventoryDefault reads it from shop_data: its ID and name.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    ''' <summary>
    ''' IPConnection holds the shop's IPAddress column, and DatabaseName names the database on that
    ''' host; GetIPConnection fills both.
    ''' </summary>
    Public Class IPConnection_Data
        Public IPConnection As String
        Public DatabaseName As String
    End Class

    Public Class Shops

        ' The inventories that the staff role may work on.
        Public Shared Function InventoryDefault(ByVal db As CDBUtil, ByVal connection As MySqlConnection, ByVal staffRoleID As Integer, ByRef shopList As List(Of Shop_Data), ByRef resultText As String) As Boolean
            ' The join on staffroleinventory keeps only shops linked to the role, ordered by
            ' ShopID. Rows are appended to the caller's list, so entries already in it stay, and
            ' the list must already exist.
            For Each row As DataRow In InventoryUtil.Query(connection, "SELECT s.ShopID, s.ShopName FROM shop_data s JOIN staffroleinventory r ON r.ShopID = s.ShopID " &
                    "WHERE r.StaffRoleID = @p0 ORDER BY s.ShopID", staffRoleID).Rows
                shopList.Add(New Shop_Data With {.ShopID = row("ShopID"), .ShopName = row("ShopName")})
            Next
            ' No path returns False; a failing query throws out of the method instead.
            Return True
        End Function

        ' Where the shop's database is.
        Public Shared Function GetIPConnection(ByVal db As CDBUtil, ByVal connection As MySqlConnection, ByVal shopID As Integer, ByRef resultText As String) As List(Of IPConnection_Data)
            Dim result As New List(Of IPConnection_Data)
            ' A shop ID with no row gives an empty list, not Nothing.
            For Each row As DataRow In InventoryUtil.Query(connection, "SELECT IPAddress, DatabaseName FROM shop_data WHERE ShopID = @p0", shopID).Rows
                result.Add(New IPConnection_Data With {.IPConnection = row("IPAddress"), .DatabaseName = row("DatabaseName")})
            Next
            Return result
        End Function

        Public Shared Function PingHost(ByVal host As String) As Boolean
            Using ping As New Net.NetworkInformation.Ping
                ' Any status other than Success after the 2000 ms timeout gives False, but a host
                ' name that does not resolve makes Ping.Send throw a PingException instead of
                ' returning False.
                Return ping.Send(host, 2000).Status = Net.NetworkInformation.IPStatus.Success
            End Using
        End Function

    End Class

    Public Class Documents

        ' The value of a program property, 0 where it is not set.
        Public Shared Function CheckRequestOnlineMode(ByVal db As CDBUtil, ByVal connection As MySqlConnection, ByVal propertyID As Integer) As Integer
            ' The loop returns on the first row, so when no property row exists the fall-through
            ' gives 0.
            For Each row As DataRow In InventoryUtil.Query(connection, "SELECT PropertyValue FROM programproperty WHERE PropertyID = @p0", propertyID).Rows
                Return row("PropertyValue")
            Next
            Return 0
        End Function

        ' Current stock (productid, qty in the smallest unit) of the comma list of materials in the inventory:
        ' every approved document up to toDate, each detail counted by its document type's MovementInStock.
        Public Shared Function CreateDummyCurrentStockByMaterial(ByVal db As CDBUtil, ByVal connection As MySqlConnection, ByVal fromDate As Date, ByVal toDate As Date, ByVal inventoryID As Integer, ByVal materialIDs As String) As DataTable
            ' The parenthesised inner joins sit inside the LEFT JOIN, so the document filters drop
            ' movements, not materials. A listed material with no qualifying detail still gets a
            ' row, with qty 0 through IFNULL. Worked example: an approved detail of 7000 smallest
            ' units, under a type with MovementInStock -1, gives qty -7000. FIND_IN_SET needs the
            ' list without spaces: "1,2" matches materials 1 and 2, but "1, 2" matches only 1.
            Return InventoryUtil.Query(connection, "SELECT m.MaterialID AS productid, IFNULL(SUM(dd.UnitSmallAmount * t.MovementInStock), 0) AS qty FROM materials m " &
                "LEFT JOIN (docdetail dd JOIN document d ON d.DocumentID = dd.DocumentID AND d.ShopID = dd.ShopID AND d.InventoryID = @p0 AND d.DocumentStatus = 2 AND d.DocumentDate <= @p1 " &
                "JOIN documenttype t ON t.DocumentTypeID = d.DocumentTypeID) ON dd.ProductID = m.MaterialID " &
                "WHERE FIND_IN_SET(m.MaterialID, @p2) GROUP BY m.MaterialID", inventoryID, toDate, materialIDs)
        End Function

    End Class

    Public Class InventoryUtil

        ' The text of that TextID in the list, else the default.
        Public Shared Function GetLangText(ByVal list As List(Of Language_Data), ByVal id As Integer, ByVal defaultText As String) As String
            ' Find returns the first entry with that TextID, so a duplicate ID yields its earlier
            ' text.
            Dim found As Language_Data = list.Find(Function(text) text.TextID = id)
            If found Is Nothing Then Return defaultText
            Return found.Lang
        End Function

        Friend Shared Function Query(ByVal connection As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using adapter As New MySqlDataAdapter(sql, connection)
                For i As Integer = 0 To values.Length - 1
                    adapter.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
                Next
                adapter.Fill(table)
            End Using
            Return table
        End Function

    End Class

End Namespace
