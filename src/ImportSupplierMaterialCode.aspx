<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_ImportSupplierMaterialCode" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Import Supplier Material Code</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2><asp:Label ID="lblModImportExportMac" runat="server" Text="Import Supplier Material Code" /></h2>
        <p><asp:Label ID="lblModImportExportMacDescript" runat="server" Text="Upload an Excel file (.xls, .xlsx) whose first sheet has the header row: materialcode, SupplierMaterailCode, MaterialName, Supplier1_Code, Supplier2_Code, Supplier3_Code, Supplier4_Code, Supplier5_Code, UnitName" /></p>
        <div id="condition" runat="server">
            <asp:Label ID="lb1" runat="server" Text="File" />
            <asp:FileUpload ID="FileUpload1" runat="server" />
            <asp:Button ID="btnUpload" runat="server" Text="Upload" />
            <asp:Label ID="lb2" runat="server" Text="" />
            <asp:Button ID="btnImport" runat="server" Text="Import" />
            <asp:Label ID="msgResponse" runat="server" />
        </div>
        <div id="responseText" runat="server"></div>
    </form>
</body>
</html>
