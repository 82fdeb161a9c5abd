Namespace ClsWebInventory
    ''' <summary>
    ''' Holds one inventory as InventoryDefault reads it: ShopID takes InventoryID and ShopName
    ''' takes InventoryName.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class Staff_Data
    End Class

    Public Class Shops
        ' Fills listShop with the inventories that the staff role may use.
        Public Shared Function InventoryDefault(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal listShop As List(Of Shop_Data), ByRef strMsg As String) As Boolean
            Try
                Dim dt As DataTable = objDB.List("SELECT i.InventoryID, i.InventoryName FROM inventory i INNER JOIN staffroleinventory r ON r.InventoryID = i.InventoryID" &
                                                 " WHERE r.StaffRoleID = @p0 ORDER BY i.InventoryID", objCnn, staffRoleID)
                ' Rows come in ascending InventoryID order and are appended after whatever
                ' listShop already holds; a role with no linked inventories adds nothing and still
                ' returns True.
                For Each row As DataRow In dt.Rows
                    listShop.Add(New Shop_Data With {.ShopID = row("InventoryID"), .ShopName = row("InventoryName")})
                Next
                Return True
            Catch ex As Exception
                ' A failure partway through the loop leaves the rows already added in listShop.
                strMsg = ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
