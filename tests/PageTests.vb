Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Drives the page that start.sh serves, as a browser does
Public Class PageTests
    ''' <summary>
    ''' The query string carries the language, staff, role and inventory; role 2 and inventory 1 are
    ''' the pair that ModuleTests expects to be linked.
    ''' </summary>
    Const PageUrl As String = "http://127.0.0.1:8080/ImportSupplierMaterialCode.aspx?LangID=2&StaffID=2&StaffRoleID=2&InvenID=1"
    ''' <summary>
    ''' One client serves the class; html keeps the last response so each post-back can send back
    ''' that page's hidden fields.
    ''' </summary>
    ReadOnly client As New HttpClient
    Dim html As String

    Private Function Open() As String
        ' Open must run before PostBack, which reads its hidden fields from html; .Result waits
        ' for the response synchronously.
        html = client.GetStringAsync(PageUrl).Result
        Return html
    End Function

    'Posts the form back with the last page's hidden fields, one more field and, if named, a workbook from data/
    Private Function PostBack(ByVal name As String, ByVal value As String, Optional ByVal file As String = Nothing) As String
        Dim content As New MultipartFormDataContent
        For Each hidden As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' WebForms needs __VIEWSTATE and __EVENTVALIDATION from the previous response to
            ' accept a post-back; a field that is not found is sent as empty text.
            content.Add(New StringContent(Regex.Match(html, "id=""" & hidden & """ value=""([^""]*)""").Groups(1).Value), hidden)
        Next
        ' The named field is the control that raises the event, e.g. btnUpload with its caption
        ' Upload or ddlDisplay with a page number.
        content.Add(New StringContent(value), name)
        ' The file part uses FileUpload1, the name of the page's file input, and is read from the
        ' data folder beside the test binary.
        If file IsNot Nothing Then content.Add(New ByteArrayContent(IO.File.ReadAllBytes(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", file))), "FileUpload1", file)
        html = client.PostAsync(PageUrl, content).Result.Content.ReadAsStringAsync().Result
        Return html
    End Function

    Private Function Rows() As MatchCollection
        ' Only data rows carry class row0 or row1, so header and pager rows are not counted; the
        ' lazy match stops at each row's own </tr>.
        Return Regex.Matches(html, "<tr class=""row[01]"" >(.*?)</tr>")
    End Function

    <Fact>
    Public Sub OpenShowsUploadFormAndEmptyTable()
        Open()
        Assert.Matches("<form [^>]*enctype=""multipart/form-data"" id=""form1""", html)
        Assert.Contains("<input type=""file"" name=""FileUpload1""", html)
        Assert.Contains("name=""btnUpload"" value=""Upload""", html)
        Assert.Contains("name=""btnImport"" value=""Import""", html)
        Assert.Contains("<th nowrap=""nowrap"">Msg</th>", html)
        ' With no data the pager still reads 1-1 of 0.
        Assert.Contains("View  1-1 of 0", html)
        Assert.Empty(Rows())
    End Sub

    <Fact>
    Public Sub UploadPreviewsEachRowAgainstTheDatabase()
        Open()
        PostBack("btnUpload", "Upload", "preview.xlsx")
        Assert.Equal(2, Rows().Count)
        ' The valid row has no red cell and the refused row shows its error in red; one refused
        ' row is enough to disable Import and raise the alert.
        Assert.DoesNotContain("Red", Rows()(0).Value)
        Assert.Contains(">SMC-P1<", Rows()(0).Value)
        Assert.Contains("color: Red;"">Material code &#39;M999&#39; not found</td>", Rows()(1).Value)
        Assert.Matches("name=""btnImport""[^>]*disabled=""disabled""", html)
        Assert.Contains("alert('!เกิดข้อผิลพลาดในการ Import File", html)

        'no file chosen: the preview stays as it was
        PostBack("btnUpload", "Upload")
        ' An upload with no file keeps the earlier preview, so its two rows must survive the
        ' post-back without an alert.
        Assert.Equal(2, Rows().Count)
        Assert.DoesNotContain("alert(", html)

        'a file that is no workbook
        PostBack("btnUpload", "Upload", "unreadable.xlsx")
        ' A file that cannot be read as a workbook shows an Upload File message in the page rather
        ' than failing the request.
        Assert.Contains("Upload File :", html)
    End Sub

    <Fact>
    Public Sub PageSelectShowsTheChosenPage()
        Open()
        PostBack("btnUpload", "Upload", "paging.xlsx")
        ' 2,005 rows at 2000 per page make two pages: page 1 holds rows 1-2000 and page 2 the
        ' remaining 5, and the total is printed with a thousands separator.
        Assert.Contains("View  1-2000 of 2,005", html)
        Assert.Equal(2000, Rows().Count)
        ' Choosing page 2 in ddlDisplay shows rows 2001-2005, ending with the sheet's last row,
        ' and keeps that option selected.
        PostBack("ddlDisplay", "2")
        Assert.Contains("View  2001-2005 of 2,005", html)
        Assert.Equal(5, Rows().Count)
        Assert.Contains("<td style=""text-align:left;"">SMC-2005</td>", Rows()(4).Value)
        Assert.Contains("<option value=""2"" selected=""selected"">", html)
    End Sub

    <Fact>
    Public Sub ImportStoresThePreviewedRows()
        'Import before any upload ends in the page's own alert
        Open()
        PostBack("btnImport", "Import")
        Assert.Contains("alert('!เกิดข้อผิลพลาดในการ Import File ", html)

        ' An .xls workbook goes through the same upload and import as .xlsx.
        PostBack("btnUpload", "Upload", "import.xls")
        Assert.Equal(2, Rows().Count)
        PostBack("btnImport", "Import")
        Assert.Contains("alert('Import File เสร็จเรียบร้อยแล้ว.');", html)
        ' A '-' marks a NULL supplier, so M001 has supplier 1 only, while M002 has suppliers 1 and
        ' 2.
        Assert.Equal("M001 SMC-A1 S01 - kg|M002 SMC-A2 S02 S03 box", Stored())

        ' A second import over the same materials replaces their rows: codes, suppliers and units
        ' all change, and M002 loses both suppliers.
        PostBack("btnUpload", "Upload", "replace.xlsx")
        PostBack("btnImport", "Import")
        Assert.Contains("alert('Import File เสร็จเรียบร้อยแล้ว.');", html)
        Assert.Equal("M001 SMC-B1 S03 - bottle|M002 SMC-B2 - - kg", Stored())
    End Sub

    'What is stored for M001 and M002: code, supplier material code, suppliers 1 and 2, unit
    Friend Shared Function Stored() As String
        Using objCnn As MySqlConnection = New CDBUtil().EstablishConnection()
            ' The LEFT JOINs keep rows whose suppliers are NULL and print those as '-', while the
            ' INNER JOINs need the material and unit to exist; GROUP_CONCAT orders by material
            ' code and joins with '|'.
            Dim cmd As New MySqlCommand("SELECT GROUP_CONCAT(CONCAT_WS(' ', m.MaterialCode, c.SupplierMaterialCode, IFNULL(s1.SupplierCode, '-'), IFNULL(s2.SupplierCode, '-'), u.UnitName) ORDER BY m.MaterialCode SEPARATOR '|') " &
                "FROM suppliermaterialcode c INNER JOIN materials m ON m.MaterialID = c.MaterialID INNER JOIN units u ON u.UnitID = c.UnitID " &
                "LEFT JOIN suppliers s1 ON s1.SupplierID = c.Supplier1ID LEFT JOIN suppliers s2 ON s2.SupplierID = c.Supplier2ID WHERE m.MaterialCode IN ('M001', 'M002')", objCnn)
            ' With no rows GROUP_CONCAT yields NULL, and ToString turns the resulting DBNull into
            ' an empty string.
            Return cmd.ExecuteScalar().ToString()
        End Using
    End Function
End Class
