Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        'Opens a connection to the inventory database named in web.config
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("InventoryConnection").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function
    End Class
End Namespace
