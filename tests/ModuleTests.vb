Imports ClsWebInventory
Imports MySql.Data.MySqlClient
Imports POSInventoryPOROModule
Imports POSMySQL.POSControl
Imports Xunit

'The rules under the page, against the database that start.sh sets up
Public Class ModuleTests
    ''' <summary>
    ''' One CDBUtil serves every test; each test opens its own connection from it.
    ''' </summary>
    ReadOnly objDB As New CDBUtil

    ''' <summary>
    ''' Checks the rows with a new module and fails the test, showing msg, if the check itself
    ''' errors; the numbers 2, 1, 2 match StaffID, InvenID and LangID in PageTests' URL.
    ''' </summary>
    Private Function Load(ByVal objCnn As MySqlConnection, ByVal ParamArray rows As String()()) As List(Of ImportMappingSupplierMaterial_Data)
        Dim list As New List(Of ImportMappingSupplierMaterial_Data)
        Dim msg As String = ""
        Assert.True(New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, 2, 1, 2).ImportSupplierMaterial_LoadSupplierMaterialListFromArray(rows.ToList(), list, msg), msg)
        Return list
    End Function

    <Fact>
    Public Sub InventoryDefaultListsTheStaffRolesInventories()
        Using objCnn As MySqlConnection = objDB.EstablishConnection()
            Dim ShopList As New List(Of Shop_Data)
            Dim MsgBox As String = ""
            ' Role 2 is expected to reach inventory 1 and role 999 to reach none; the list is
            ' cleared between calls because InventoryDefault appends.
            Assert.True(Shops.InventoryDefault(objDB, objCnn, 2, ShopList, MsgBox))
            Assert.Contains(ShopList, Function(shop) shop.ShopID = 1)
            ShopList.Clear()
            Assert.True(Shops.InventoryDefault(objDB, objCnn, 999, ShopList, MsgBox))
            Assert.Empty(ShopList)
            ' Closing the connection makes the query fail, and that failure must come back as
            ' False with a message, not as an exception.
            objCnn.Close()
            Assert.False(Shops.InventoryDefault(objDB, objCnn, 2, ShopList, MsgBox))
            Assert.NotEqual("", MsgBox)
        End Using
    End Sub

    <Fact>
    Public Sub LoadMarksRowsThatCannotBeImported()
        Using objCnn As MySqlConnection = objDB.EstablishConnection()
            ' One row per outcome: all valid, unknown material, blank supplier material code, one
            ' unknown supplier among known ones, and unknown unit.
            Dim list = Load(objCnn,
                {"M001", "C1", "Sugar", "", "S02", "", "", "S03", "kg"},
                {"M404", "C2", "", "", "", "", "", "", "kg"},
                {"M002", " ", "", "", "", "", "", "", "box"},
                {"M002", "C4", "", "S01", "", "S404", "", "", "box"},
                {"M003", "C5", "", "", "", "", "", "", "litre"})
            Assert.True(list(0).CanInsertData)
            Assert.Equal("", list(0).ErrorText)
            ' Supplier cells 2 and 5 hold S02 and S03, which the test expects to have IDs 2 and 3;
            ' the blank cells stay 0.
            Assert.Equal({0, 2, 0, 0, 3}, list(0).SupplierIDs)
            Assert.Equal("Material code 'M404' not found", list(1).ErrorText)
            Assert.Equal("Supplier material code is empty", list(2).ErrorText)
            Assert.Equal("Supplier3 code 'S404' not found", list(3).ErrorText)
            Assert.Equal("Unit 'litre' not found", list(4).ErrorText)
            ' Each error row breaks only the check it targets, so its ErrorText holds a single
            ' message.
            Assert.All(list.Skip(1), Sub(item) Assert.False(item.CanInsertData))

            objCnn.Close()
            Dim msg As String = ""
            ' Nine empty cells on a closed connection make the first lookup throw, so the method
            ' must return False with the message.
            Assert.False(New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, 2, 1, 2).ImportSupplierMaterial_LoadSupplierMaterialListFromArray(New List(Of String()) From {New String(8) {}}, New List(Of ImportMappingSupplierMaterial_Data), msg))
            Assert.NotEqual("", msg)
        End Using
    End Sub

    <Fact>
    Public Sub ImportWritesNothingWhenARowIsRefusedOrTheDatabaseFails()
        Using objCnn As MySqlConnection = objDB.EstablishConnection()
            Dim objInv As New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, 2, 1, 2)
            ' A snapshot of the stored mappings for M001 and M002, compared at the end to show
            ' that neither failure wrote anything.
            Dim before As String = PageTests.Stored()
            Dim msg As String = ""

            Dim list = Load(objCnn, {"M001", "R1", "", "", "", "", "", "", "kg"}, {"M404", "R2", "", "", "", "", "", "", "kg"})
            ' Row 1 is valid but row 2 is refused, so nothing may be written, and the message
            ' numbers the refused row.
            Assert.False(objInv.ImportSupplierMaterial_ImportSupplierMaterialListToDatabase(list, msg))
            Assert.Equal("Row 2: Material code 'M404' not found", msg)

            list = Load(objCnn, {"M001", "R1", "", "", "", "", "", "", "kg"}, {"M002", "R2", "", "", "", "", "", "", "kg"})
            ' Both rows pass the check; forcing an ID with no material makes the database reject
            ' row 2 after row 1 was written, so the unchanged snapshot shows the rollback.
            list(1).MaterialID = -1
            Assert.False(objInv.ImportSupplierMaterial_ImportSupplierMaterialListToDatabase(list, msg))
            Assert.Contains("foreign key", msg)
            Assert.Equal(before, PageTests.Stored())
        End Using
    End Sub
End Class
