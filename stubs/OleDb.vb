' Stand-in for System.Data.OleDb off Windows: Mono has no OleDb, and the Jet and ACE providers that the page names
' exist only on Windows. It holds just the members that ImportSupplierMaterialCode.aspx.vb calls, and reads the
' workbook (.xls or .xlsx) named by Data Source through ExcelDataReader. App.vbproj leaves it out of a Windows build.
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Namespace System.Data.OleDb
    Public Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
    End Class

    Public Class OleDbConnection
        Public ConnectionString As String
        'Each sheet of the open workbook as a table of its raw cells, in workbook order
        Friend Sheets As DataSet

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Sheets = New DataSet
            Using stream As IO.Stream = IO.File.OpenRead(builder("Data Source")), reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                Do
                    Dim sheet As DataTable = Sheets.Tables.Add(reader.Name)
                    For i As Integer = 1 To reader.FieldCount
                        sheet.Columns.Add(Nothing, GetType(Object))
                    Next
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        For i As Integer = 0 To reader.FieldCount - 1
                            values(i) = reader.GetValue(i)
                        Next
                        sheet.Rows.Add(values)
                    End While
                Loop While reader.NextResult()
            End Using
        End Sub

        Public Sub Close()
            Sheets = Nothing
        End Sub

        'The sheets, as Jet names them ("Name$"), in a TABLE_NAME column; only OleDbSchemaGuid.Tables is held here
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim table As New DataTable
            table.Columns.Add("TABLE_NAME")
            For Each sheet As DataTable In Sheets.Tables
                table.Rows.Add(sheet.TableName & "$")
            Next
            Return table
        End Function
    End Class

    Public Class OleDbCommand
        Public CommandType As CommandType
        Public Connection As OleDbConnection
        Public CommandText As String
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        'Fills the table with the sheet that "SELECT * FROM [Name$]" names: its first row gives the column names
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim name As String = Regex.Match(SelectCommand.CommandText, "\[(.*)\$\]").Groups(1).Value.Replace("]]", "]")
            Dim sheet As DataTable = SelectCommand.Connection.Sheets.Tables(name)
            For Each header As Object In sheet.Rows(0).ItemArray
                dataTable.Columns.Add(header.ToString(), GetType(Object))
            Next
            For r As Integer = 1 To sheet.Rows.Count - 1
                dataTable.Rows.Add(sheet.Rows(r).ItemArray)
            Next
            Return sheet.Rows.Count - 1
        End Function
    End Class
End Namespace
