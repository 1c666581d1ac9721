Imports System.Data.SqlClient
Imports System.Text
Imports POSMySQL.POSControl
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage
Imports System.Math
Imports ClsWebInventory

Public Class Inventory_ImportSupplierMaterialCode
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents on these page controls is what lets the Handles clauses below bind the btnUpload
    ''' and btnImport click events.
    ''' </summary>
    Protected WithEvents lblModImportExportMac As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblModImportExportMacDescript As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FileUpload1 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents btnUpload As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnImport As Global.System.Web.UI.WebControls.Button
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents condition As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' objDB supplies the connection in Page_Load, and objInv is built over that same connection,
    ''' so every database call on this page shares objCnn until Page_Unload closes it.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Dim docData As Document_Data
    Dim docDataTemplate As DocumentTemplate_Data
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' These defaults stay in force whenever the matching query-string value is absent, so a bare
    ''' request runs as inventory 1, language 2, staff 2 and role 2.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim documentID As Integer = 0
    Dim documentShopID As Integer = 0
    ''' <summary>
    ''' Being a String, this starts as "0" from the implicit conversion; Page_Load replaces it with
    ''' the requestFormID query value, which ShowReport uses as the page name in front of pms_url.
    ''' </summary>
    Dim requestFormID As String = 0
    Dim documentTypeID As Integer = 0
    Dim RequestDocumentTypeID As Integer = 0
    Dim TranferDocumentTypeID As Integer = 3
    Dim headHQOrBranch As Integer = 0
    ''' <summary>
    ''' Query-string fragment assembled in Page_Load from the resolved IDs, so that links can carry
    ''' the same context onward.
    ''' </summary>
    Dim pms_url As String = ""
    Dim lh1 As String = ""
    Dim lh2 As String = ""
    ' connect to HQ

    Dim objDBHQ As New CDBUtil
    ''' <summary>
    ''' In the code shown, the HQ connection is never opened, only closed in Page_Unload.
    ''' </summary>
    Dim objCnnHQ As New MySql.Data.MySqlClient.MySqlConnection
    Dim IPServer As String = ""
    Dim DBName As String = ""
    Dim checkConHQ As Boolean = True

    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""

    Dim msgCheckHQ As String = ""


    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection

        ' Query-string values are assigned straight to Integer fields, so VB converts them
        ' implicitly and a non-numeric value throws here, unlike the IsNumeric-guarded reads
        ' further down.
        If Request.QueryString("LangID") IsNot Nothing Then
            langID = Request.QueryString("LangID")
        End If

        If Request.QueryString("StaffID") IsNot Nothing Then
            staffID = Request.QueryString("StaffID")
        End If

        If Request.QueryString("StaffRoleID") IsNot Nothing Then
            staffRoleID = Request.QueryString("StaffRoleID")
        End If

        If Request.QueryString("headHQOrBranch") IsNot Nothing Then
            headHQOrBranch = Request.QueryString("headHQOrBranch")
        End If

        If IsNumeric(Request.QueryString("InventoryID")) Then
            InvId = Request.QueryString("InventoryID")
        End If

        Dim ShopList As New List(Of ClsWebInventory.Shop_Data)
        Dim MsgBox As String = ""

        ' Called with the role as it stands after the query-string overrides above, so the role
        ' read from the request is the one passed in.
        ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, ShopList, MsgBox)

        ' Read after InventoryID, so when both are present and numeric, InvenID wins, e.g.
        ' InventoryID=4 and InvenID=7 leave InvId at 7.
        If IsNumeric(Request.QueryString("InvenID")) Then
            InvId = Request.QueryString("InvenID")     'check User Select InvID
        End If


        ' This overrides any headHQOrBranch taken from the query string: InvenID equal to 1 gives
        ' 0, and any other value, including an absent one, gives 1.
        If Request.QueryString("InvenID") = 1 Then
            headHQOrBranch = 0
        Else
            headHQOrBranch = 1
        End If
        requestFormID = Request.QueryString("requestFormID")


        If IsNumeric(Request.QueryString("documentTypeID")) Then
            documentTypeID = Request.QueryString("documentTypeID")
        End If


        If IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
            RequestDocumentTypeID = Request.QueryString("RequestDocumentTypeID")
        End If

        If IsNumeric(Request.QueryString("TranferDocumentTypeID")) Then
            TranferDocumentTypeID = Request.QueryString("TranferDocumentTypeID")
        End If

        If IsNumeric(Request.QueryString("DocumentShopID")) Then
            documentShopID = Request.QueryString("DocumentShopID")
        End If


        If IsNumeric(Request.QueryString("DocumentID")) Then
            documentID = Request.QueryString("DocumentID")
        End If
        ' InvenID is appended as received rather than the validated InvId, and the optional
        ' parameters below are added only when present, so the fragment mirrors the incoming
        ' request.
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&headHQOrBranch=" & headHQOrBranch & "&DocumentTypeID=" & documentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&TranferDocumentTypeID=" & TranferDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")
        If Request.QueryString("from") IsNot Nothing Then
            pms_url = pms_url & "&from=" & Request.QueryString("from")
        End If
        If Request.QueryString("DocumentBatchShopID") IsNot Nothing Then
            pms_url = pms_url & "&DocumentBatchShopID=" & Request.QueryString("DocumentBatchShopID")
        End If
        If Request.QueryString("DocumentBatchID") IsNot Nothing Then
            pms_url = pms_url & "&DocumentBatchID=" & Request.QueryString("DocumentBatchID")
        End If
        If Request.QueryString("InventoryID") IsNot Nothing Then
            pms_url = pms_url & "&InventoryID=" & Request.QueryString("InventoryID")
        End If
        If Request.QueryString("Action") IsNot Nothing Then
            pms_url = pms_url & "&Action=" & Request.QueryString("Action")
        End If

        ' Must run after every ID above is resolved, because staffID, InvId and langID are passed
        ' into the inventory module here and not re-read later.
        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        ' The client-side confirm returns false on Cancel, which stops the browser from posting
        ' back, so btnImport_Click only fires after the user agrees.
        btnImport.Attributes("onclick") = "if (! confirm('คุณต้องการ Import File Supplier Material นี้ใช่หรือไม่.')) return false;"
        ' On a first load an empty table renders just the header and an empty pager.
        If Not Page.IsPostBack Then
            Dim dtEmpty As New DataTable
            ShowReport(dtEmpty)
        ElseIf Request.Form(btnUpload.UniqueID) Is Nothing AndAlso Request.Form(btnImport.UniqueID) Is Nothing AndAlso Session("dtExcelData") IsNot Nothing Then
            ShowReport(Session("dtExcelData"))   'the page select posted back
        End If
    End Sub
    ''' <summary>
    ''' Flattens each Excel row into a nine-slot string array, in the fixed order the inventory
    ''' module's loader expects: material code, supplier material code, name, suppliers 1 to 5,
    ''' unit. DBNull cells become "". The column names must match the sheet's header row exactly,
    ''' since the DataRow indexer throws when a named column does not exist.
    ''' </summary>
    Public Function SetListOFString(ByVal dtData As DataTable) As List(Of String())
        Dim DataRowString As String() = New String(8) {}
        Dim ListDataRowString As New List(Of String())
        If dtData.Rows.Count > 0 Then
            For I = 0 To dtData.Rows.Count - 1
                ' ReDim Preserve allocates a new array and copies the old values on every pass, so
                ' each row added to the list is a separate array instead of the same one
                ' overwritten.
                ReDim Preserve DataRowString(8)
                If Not IsDBNull(dtData.Rows(I)("materialcode")) Then       'If Column Is Allow Null
                    DataRowString(0) = dtData.Rows(I)("materialcode")
                Else
                    DataRowString(0) = ""
                End If
                ' The lookup uses this exact spelling, so the uploaded sheet's header must spell
                ' it the same way.
                If Not IsDBNull(dtData.Rows(I)("SupplierMaterailCode")) Then       'If Column Is Allow Null
                    DataRowString(1) = dtData.Rows(I)("SupplierMaterailCode")
                Else
                    DataRowString(1) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("MaterialName")) Then       'If Column Is Allow Null
                    DataRowString(2) = dtData.Rows(I)("MaterialName")
                Else
                    DataRowString(2) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("Supplier1_Code")) Then       'If Column Is Allow Null
                    DataRowString(3) = dtData.Rows(I)("Supplier1_Code")
                Else
                    DataRowString(3) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("Supplier2_Code")) Then       'If Column Is Allow Null
                    DataRowString(4) = dtData.Rows(I)("Supplier2_Code")
                Else
                    DataRowString(4) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("Supplier3_Code")) Then       'If Column Is Allow Null
                    DataRowString(5) = dtData.Rows(I)("Supplier3_Code")
                Else
                    DataRowString(5) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("Supplier4_Code")) Then       'If Column Is Allow Null
                    DataRowString(6) = dtData.Rows(I)("Supplier4_Code")
                Else
                    DataRowString(6) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("Supplier5_Code")) Then       'If Column Is Allow Null
                    DataRowString(7) = dtData.Rows(I)("Supplier5_Code")
                Else
                    DataRowString(7) = ""
                End If
                If Not IsDBNull(dtData.Rows(I)("UnitName")) Then       'If Column Is Allow Null
                    DataRowString(8) = dtData.Rows(I)("UnitName")
                Else
                    DataRowString(8) = ""
                End If
                ListDataRowString.Add(DataRowString)
            Next
        End If

        Return ListDataRowString
    End Function
    ''' <summary>
    ''' Renders the mapped import rows as an HTML table into responseText, paging them 2000 at a
    ''' time, and turns the Import button on or off depending on whether the rows shown can be
    ''' inserted. It is called from first load, from upload and from page-change postbacks, always
    ''' with the raw sheet table.
    ''' </summary>
    Public Sub ShowReport(ByVal dtData As DataTable)
        Dim msg As String = ""
        Dim strShowdtcOption As String = ""

        Dim ddlDisplay As Integer
        ' An absent ddlDisplay, as on the first render, means page 1. The query-string value is
        ' consulted only when the form field exists but is not numeric.
        If Request.Form("ddlDisplay") Is Nothing Then
            ddlDisplay = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            ddlDisplay = Request.Form("ddlDisplay")

        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            ddlDisplay = Request.QueryString("ddlDisplay")

        End If

        Dim RowPerPage As Integer = 2000
        Dim cnt As Integer = 0
        Dim cnts As Integer = 0
        Dim numRow As Integer = 0
        Dim TotalItemSearch As Integer = 0
        Dim TotalPageSearch As Integer = 0
        Dim SelectPageSearchStart As Integer = 0
        Dim SelectPageSearchEnd As Integer = 0

        ' pms_url is prefixed with the requestFormID page name here, turning the fragment into a
        ' relative page URL.
        pms_url = requestFormID & ".aspx?" & pms_url

        Dim bgC, styCen, stytxt, strShowdt, stytxtTotal, cLink, stytxtDate As String
        Dim i, cc, Row As Integer
        cc = 0


        Row = 0
        Dim intNum As Integer = 0
        Dim ChkFinishMapper As Boolean = True
        Dim DataRowString As String() = New String(8) {}
        Dim ListDataRowString As New List(Of String())
        Dim ListMapperSupplierMaterial As New List(Of ImportMappingSupplierMaterial_Data)


        Dim objWri As New StringBuilder

        'Start Set Color header
        objWri.Append("<table class=""adminlist"" cellspacing=""1"">")

        objWri.Append("<thead>")
        objWri.Append("<tr style=""height:30px;"">")
        objWri.Append("<th style=""width:5%;"">#</th>")
        objWri.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & "MaterialCode" & "</th>")
        objWri.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & "SupplierMaterialCode" & "</th>")
        objWri.Append(" <th nowrap=""nowrap"">MaterialName</th>")
        objWri.Append(" <th nowrap=""nowrap"">Supplier1</th>")
        objWri.Append(" <th nowrap=""nowrap"">Supplier2</th>")
        objWri.Append(" <th nowrap=""nowrap"">Supplier3</th>")
        objWri.Append(" <th nowrap=""nowrap"">Supplier4</th>")
        objWri.Append(" <th nowrap=""nowrap"">Supplier5</th>")
        objWri.Append(" <th nowrap=""nowrap"">UnitName</th>")
        objWri.Append(" <th nowrap=""nowrap"">Msg</th>")
        objWri.Append("</tr>")


        objWri.Append("</thead>")

        'End Set Color header

        objWri.Append("<tbody>")
        Dim AllRowsCanInsert As Boolean = True
        Dim CanExecuteImportMapping1 As Boolean = True

        ' The raw table is flattened and then run through the module's loader, which yields one
        ' mapping object per row carrying CanInsertData and ErrorText. When the loader returns
        ' False nothing is drawn, and the counts stay at zero.
        ListDataRowString = SetListOFString(dtData)
        If ListDataRowString.Count > 0 Then
            If objInv.ImportSupplierMaterial_LoadSupplierMaterialListFromArray(ListDataRowString, ListMapperSupplierMaterial, msg) Then
                TotalItemSearch = ListMapperSupplierMaterial.Count

                ' Integer division with / yields a Double, so Ceiling rounds any partial page up.
                ' For example, 4500 rows give 4500 / 2000 = 2.25, which becomes 3 pages.
                TotalPageSearch = Math.Ceiling(TotalItemSearch / RowPerPage)


                ' A requested page past the end is clamped to the last one. With 3 pages, asking
                ' for page 5 shows page 3, starting at index (3 - 1) * 2000 = 4000.
                If ddlDisplay > TotalPageSearch Then
                    ddlDisplay = TotalPageSearch
                    SelectPageSearchStart = (TotalPageSearch - 1) * RowPerPage
                Else
                    SelectPageSearchStart = (ddlDisplay - 1) * RowPerPage
                End If

                ' The last page ends at the final item instead of a full block. Continuing the
                ' example, page 3 covers indexes 4000 to 4499, while page 2 covers 2000 to 3999.
                If ddlDisplay = TotalPageSearch Then
                    SelectPageSearchEnd = TotalItemSearch - 1
                Else
                    SelectPageSearchEnd = SelectPageSearchStart + (RowPerPage - 1)
                End If

                Dim RowStyle As String = ""
                For Row = SelectPageSearchStart To SelectPageSearchEnd
                    ' cnt flips between 0 and 1 on each row, so the row1 and row0 CSS classes
                    ' alternate.
                    If cnt = 0 Then
                        objWri.Append("<tr class=""row1"" >")
                        cnt = 1
                    Else
                        objWri.Append("<tr class=""row0"" >")
                        cnt = 0
                    End If

                    ' A row the loader marked as not insertable is drawn in red and clears
                    ' AllRowsCanInsert. Only rows on the displayed page reach this check.
                    If Not ListMapperSupplierMaterial(Row).CanInsertData Then
                        RowStyle = "color: Red;"
                        AllRowsCanInsert = False
                    Else
                        RowStyle = ""
                    End If

                    ' The # column shows the zero-based list index plus one, so numbering carries
                    ' on across pages, e.g. the first row of page 2 shows 2001.
                    objWri.Append("<td style=""text-align:center;" & RowStyle & """>" & Row + 1 & "</td>")
                    ' Every cell value comes from the uploaded file, so each one passes through
                    ' HtmlEncode before it enters the markup.
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).MaterialCode) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).SupplierMaterialCode) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).MaterialName) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).Supplier1Code) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).Supplier2Code) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).Supplier3Code) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).Supplier4Code) & "</td>")
                    objWri.Append("<td style=""text-align:left;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).Supplier5Code) & "</td>")
                    objWri.Append("<td style=""text-align:center;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).UnitName) & "</td>")
                    objWri.Append("<td style=""text-align:center;" & RowStyle & """>" & Server.HtmlEncode(ListMapperSupplierMaterial(Row).ErrorText) & "</td>")
                    objWri.Append("</tr>")
                Next
            End If
        End If

        objWri.Append("</tbody>")
        objWri.Append("<tfoot>")
        objWri.Append("<tr>")
        ' The span of 11 matches the 11 header columns so the pager stretches across the whole
        ' table.
        objWri.Append("<td colspan=""11"">")
        objWri.Append("<div class=""pagination"">")
        ' Both bounds are shown one-based. For page 3 of 4500 items this reads View 4001-4500 of
        ' 4,500.
        objWri.Append("<span>View  " & SelectPageSearchStart + 1 & "-" & SelectPageSearchEnd + 1 & " of " & Format(TotalItemSearch, "#,##0") & "</span>  ")
        objWri.Append("<span>  Page</span>")
        ' submit() posts the whole form, including this select's value, and Page_Load's postback
        ' branch then calls ShowReport again with the stored table.
        objWri.Append("<select name=""ddlDisplay"" id=""ddlDisplay"" style=""width:50px;"" onchange=""submit()"">")

        ' One option per page is generated, and the clamped current page is marked selected so the
        ' drop-down matches the rows shown.
        For cc = 1 To TotalPageSearch
            If cc = ddlDisplay Then
                objWri.Append("<option value=""" & cc & """ selected=""selected"">" & cc & "</option>")
            Else
                objWri.Append("<option value=""" & cc & """>" & cc & "</option>")
            End If
        Next

        objWri.Append("</select>")
        objWri.Append("</div>")
        objWri.Append("</td>")
        objWri.Append("</tr>")
        objWri.Append("</tfoot>")


        objWri.Append("</table>")
        responseText.InnerHtml = objWri.ToString()

        ' The button state is set on every render, so a later clean page turns Import back on and
        ' a page with a red row turns it off again.
        If AllRowsCanInsert = False Then
            btnImport.Enabled = False
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('!เกิดข้อผิลพลาดในการ Import File ตรวจสอบไฟล์ที่ใช้ในการ Import อีกครั้ง');", True)

        Else
            btnImport.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Both connections are closed at the end of every request, whichever handlers ran.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
        objCnnHQ.Close()
    End Sub
    Protected Sub btnUpload_Click(sender As Object, e As System.EventArgs) Handles btnUpload.Click
        Dim connectionString As String = ""
        Dim connection As System.Data.OleDb.OleDbConnection = Nothing

        Try
            If FileUpload1.HasFile Then


                ' GetFileName keeps only the name part of the client's path. The file is saved
                ' under App_Data with that name, so a later upload with the same name overwrites
                ' it.
                Dim strFileName As String = System.IO.Path.GetFileName(FileUpload1.PostedFile.FileName)
                Dim strExtension As String = System.IO.Path.GetExtension(FileUpload1.PostedFile.FileName)
                Dim path As String = Server.MapPath("~/App_Data/" & strFileName)
                FileUpload1.SaveAs(path)

                ' The OLE DB provider is chosen by extension: Jet for .xls, ACE for .xlsx. Any
                ' other extension leaves the connection string empty, the Open call below then
                ' throws, and the catch shows the upload alert. HDR=Yes makes the first sheet row
                ' the column names that SetListOFString looks up.
                If (strExtension = ".xls") Then
                    connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=2"""
                ElseIf (strExtension = ".xlsx") Then
                    connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & path & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2"""
                End If

                connection = New System.Data.OleDb.OleDbConnection(connectionString)
                'Data Adapter
                Dim command As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand
                command.CommandType = System.Data.CommandType.Text
                command.Connection = connection
                Dim DataAdapter As System.Data.OleDb.OleDbDataAdapter = New System.Data.OleDb.OleDbDataAdapter(command)
                'Filling data table  
                Dim objData As DataTable = New DataTable
                connection.Open()
                Dim dtExcelSchema As DataTable
                'get Sheet Name
                dtExcelSchema = connection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)

                ' Only the first table listed by the provider's schema is read, so the data must
                ' sit in that sheet.
                Dim SheetName As String = dtExcelSchema.Rows(0)("Table_Name").ToString()

                ' Doubling any ] in the sheet name keeps it valid inside the bracketed identifier.
                command.CommandText = "SELECT * FROM [" & SheetName.Replace("]", "]]") & "]"
                DataAdapter.SelectCommand = command

                DataAdapter.Fill(objData)

                connection.Close()
                ' The raw table is kept in Session so that page changes and the Import click can
                ' work from it without another upload.
                Session("dtExcelData") = objData

                ShowReport(objData)

            End If

        Catch ex As Exception
            ' Apostrophes are stripped from the exception text so it cannot end the JavaScript
            ' string literal early.
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('!เกิดข้อผิลพลาดในการ  Upload File :" & ex.Message.Replace("'", "") & "');", True)

        Finally
            ' Closing here as well covers the case where Fill or the schema query throws after
            ' Open.
            If connection IsNot Nothing Then connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the mapping from the table held in Session, instead of trusting what was displayed,
    ''' and writes it through the inventory module. Each outcome is reported with an alert. When
    ''' Session no longer holds the table, the Rows access throws and the catch reports it.
    ''' </summary>
    Protected Sub btnImport_Click(sender As Object, e As System.EventArgs) Handles btnImport.Click
        Dim ListDataRowString As New List(Of String())
        Dim msg As String = ""
        Dim dtExcelData As New DataTable
        dtExcelData = Session("dtExcelData")
        Dim ListMapperSupplierMaterial As New List(Of ImportMappingSupplierMaterial_Data)

        Try
            If dtExcelData.Rows.Count > 0 Then
                ListDataRowString = SetListOFString(Session("dtExcelData"))
                If ListDataRowString.Count > 0 Then
                    ' The loader runs again over every row, not just the displayed page, before
                    ' the database write is attempted.
                    If objInv.ImportSupplierMaterial_LoadSupplierMaterialListFromArray(ListDataRowString, ListMapperSupplierMaterial, msg) Then
                        If Not objInv.ImportSupplierMaterial_ImportSupplierMaterialListToDatabase(ListMapperSupplierMaterial, msg) Then

                            ' The module's message is passed through JavaScriptStringEncode, since
                            ' it may contain quotes or line breaks that would break the alert
                            ' script.
                            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(msg) & "');", True)

                        Else
                            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('Import File เสร็จเรียบร้อยแล้ว.');", True)
                        End If

                    Else
                        ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('!เกิดข้อผิลพลาดในการ Import File ตรวจสอบไฟล์ที่ใช้ในการ Import อีกครั้ง');", True)
                    End If
                Else
                    ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('!เกิดข้อผิลพลาดในการ Import File ตรวจสอบไฟล์ที่ใช้ในการ Import อีกครั้ง');", True)
                End If

            End If
        Catch ex As Exception
            ' As in the upload handler, apostrophes are removed so the exception text stays inside
            ' the quoted alert argument.
            ClientScript.RegisterStartupScript(Me.GetType(), "myalert", "alert('!เกิดข้อผิลพลาดในการ Import File " & ex.Message.Replace("'", "") & "');", True)
        End Try
    End Sub

End Class
