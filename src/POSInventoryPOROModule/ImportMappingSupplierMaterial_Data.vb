Namespace POSInventoryPOROModule
    'One row of a supplier material code sheet, as checked against the database
    Public Class ImportMappingSupplierMaterial_Data
        Public MaterialCode As String
        Public SupplierMaterialCode As String
        Public MaterialName As String
        Public Supplier1Code As String
        Public Supplier2Code As String
        Public Supplier3Code As String
        Public Supplier4Code As String
        Public Supplier5Code As String
        Public UnitName As String
        Public ErrorText As String = ""
        Public CanInsertData As Boolean = True
        'Found by the check, written by the import; 0 when not found or not given
        Public MaterialID As Integer
        Public SupplierIDs(4) As Integer
        Public UnitID As Integer
    End Class
End Namespace
