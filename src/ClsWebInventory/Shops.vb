Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory
    ''' <summary>
    ''' One inventory as InventoryDefault returns it: ShopID takes the InventoryID column and
    ''' ShopName takes the InventoryName column.
    ''' </summary>
    Public Class Shop_Data
        Public ShopID As Integer
        Public ShopName As String
    End Class

    Public Class Shops
        'Fills ShopList with the inventories that the staff role may open
        Public Shared Function InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef ShopList As List(Of Shop_Data), ByRef MsgBox As String) As Boolean
            Try
                ' Only inventories linked to the role in staffroleinventory come back, in
                ' InventoryID order; a role with no links gives no rows and still returns True.
                Dim cmd As New MySqlCommand("SELECT i.InventoryID, i.InventoryName FROM inventory i INNER JOIN staffroleinventory s ON s.InventoryID = i.InventoryID WHERE s.StaffRoleID = @StaffRoleID ORDER BY i.InventoryID", objCnn)
                cmd.Parameters.AddWithValue("@StaffRoleID", staffRoleID)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Rows are appended, so anything already in the caller's list stays there.
                        ShopList.Add(New Shop_Data With {.ShopID = reader.GetInt32(0), .ShopName = reader.GetString(1)})
                    End While
                End Using
                Return True
            Catch ex As Exception
                ' Any failure, such as a closed connection, returns False with the exception text
                ' in MsgBox; rows read before the failure stay in ShopList.
                MsgBox = ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
