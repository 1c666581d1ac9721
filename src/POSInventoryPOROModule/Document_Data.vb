Namespace POSInventoryPOROModule
    'The page only declares fields of these types
    Public Class Document_Data
    End Class

    Public Class DocumentTemplate_Data
    End Class
End Namespace
