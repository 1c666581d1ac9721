Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSInventoryPOROModule
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' The connection that every lookup and write uses; nothing here opens it, so it must
        ''' already be open when the methods run.
        ''' </summary>
        Dim objCnn As MySqlConnection

        Public Sub New(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objCnn = objCnn
        End Sub

        'Rows hold: 0 material code, 1 supplier material code, 2 material name, 3-7 supplier 1-5 codes, 8 unit name
        Public Function ImportSupplierMaterial_LoadSupplierMaterialListFromArray(ByVal rows As List(Of String()), ByRef list As List(Of ImportMappingSupplierMaterial_Data), ByRef msg As String) As Boolean
            Try
                ' Each row needs at least nine cells, and a shorter row throws into the Catch;
                ' items are added as they are checked, so on failure the list keeps the rows
                ' before the failing one.
                For Each row As String() In rows
                    Dim item As New ImportMappingSupplierMaterial_Data With {.MaterialCode = row(0), .SupplierMaterialCode = row(1), .MaterialName = row(2),
                        .Supplier1Code = row(3), .Supplier2Code = row(4), .Supplier3Code = row(5), .Supplier4Code = row(6), .Supplier5Code = row(7), .UnitName = row(8)}
                    Dim errors As New List(Of String)

                    ' FindID returns 0 for no match, and that marks the material as unknown.
                    item.MaterialID = FindID("SELECT MaterialID FROM materials WHERE MaterialCode = @Value", item.MaterialCode)
                    If item.MaterialID = 0 Then errors.Add("Material code '" & item.MaterialCode & "' not found")
                    ' This is the only check that trims, so a cell holding just a space counts as
                    ' empty.
                    If item.SupplierMaterialCode.Trim() = "" Then errors.Add("Supplier material code is empty")
                    For i As Integer = 0 To 4
                        ' A blank supplier cell is skipped and leaves its ID at 0, which the
                        ' import writes as NULL; only a filled cell that matches nothing is an
                        ' error.
                        If row(3 + i).Trim() <> "" Then
                            item.SupplierIDs(i) = FindID("SELECT SupplierID FROM suppliers WHERE SupplierCode = @Value", row(3 + i))
                            If item.SupplierIDs(i) = 0 Then errors.Add("Supplier" & (i + 1) & " code '" & row(3 + i) & "' not found")
                        End If
                    Next
                    item.UnitID = FindID("SELECT UnitID FROM units WHERE UnitName = @Value", item.UnitName)
                    If item.UnitID = 0 Then errors.Add("Unit '" & item.UnitName & "' not found")

                    ' Messages join with ", " in the order checked, e.g. an unknown material and
                    ' unit give "Material code 'M404' not found, Unit 'litre' not found".
                    item.ErrorText = String.Join(", ", errors)
                    ' A row is importable only when no check failed; the import refuses the whole
                    ' list if any row is not.
                    item.CanInsertData = errors.Count = 0
                    list.Add(item)
                Next
                Return True
            Catch ex As Exception
                msg = ex.Message
                Return False
            End Try
        End Function

        'Stores each material's supplier material code, suppliers and unit, replacing what it had, in one transaction
        Public Function ImportSupplierMaterial_ImportSupplierMaterialListToDatabase(ByVal list As List(Of ImportMappingSupplierMaterial_Data), ByRef msg As String) As Boolean
            ' The whole list is checked before the transaction opens, so one refused row stops the
            ' import with nothing written; the message names the first such row, counted from 1.
            For i As Integer = 0 To list.Count - 1
                If Not list(i).CanInsertData Then
                    msg = "Row " & (i + 1) & ": " & list(i).ErrorText
                    Return False
                End If
            Next

            ' All REPLACE statements share this transaction, so a failure on any row also undoes
            ' the rows already written before it.
            Dim trans As MySqlTransaction = objCnn.BeginTransaction()
            Try
                For Each item As ImportMappingSupplierMaterial_Data In list
                    ' REPLACE INTO deletes a stored row with the same primary or unique key before
                    ' it inserts, which is how a new import overwrites a material's earlier
                    ' mapping.
                    Dim cmd As New MySqlCommand("REPLACE INTO suppliermaterialcode (MaterialID, SupplierMaterialCode, Supplier1ID, Supplier2ID, Supplier3ID, Supplier4ID, Supplier5ID, UnitID) " &
                        "VALUES (@MaterialID, @SupplierMaterialCode, @Supplier1ID, @Supplier2ID, @Supplier3ID, @Supplier4ID, @Supplier5ID, @UnitID)", objCnn, trans)
                    cmd.Parameters.AddWithValue("@MaterialID", item.MaterialID)
                    cmd.Parameters.AddWithValue("@SupplierMaterialCode", item.SupplierMaterialCode)
                    For s As Integer = 0 To 4
                        ' Supplier ID 0 means no supplier and is sent as NULL; CObj lets If return
                        ' one type, Object, for both DBNull and Integer.
                        cmd.Parameters.AddWithValue("@Supplier" & (s + 1) & "ID", If(item.SupplierIDs(s) = 0, DBNull.Value, CObj(item.SupplierIDs(s))))
                    Next
                    cmd.Parameters.AddWithValue("@UnitID", item.UnitID)
                    cmd.ExecuteNonQuery()
                Next
                ' An empty list skips the loop, commits an empty transaction and returns True.
                trans.Commit()
                Return True
            Catch ex As Exception
                trans.Rollback()
                msg = ex.Message
                Return False
            End Try
        End Function

        'The ID in the first column of the row that the query finds for the value, 0 when there is none
        Private Function FindID(ByVal sql As String, ByVal value As String) As Integer
            Dim cmd As New MySqlCommand(sql, objCnn)
            cmd.Parameters.AddWithValue("@Value", value)
            Dim id As Object = cmd.ExecuteScalar()
            ' ExecuteScalar gives Nothing when no row matches; when several rows match, the first
            ' row's ID is used.
            Return If(id Is Nothing, 0, CInt(id))
        End Function
    End Class
End Namespace
