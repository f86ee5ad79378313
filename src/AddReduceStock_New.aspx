<%@ Page Language="vb" AutoEventWireup="false" EnableEventValidation="false" Inherits="Inventory_AddReduceStock_New" %>
<%@ Register Src="UserControl_Menu.ascx" TagPrefix="uc" TagName="Menu" %>
<%@ Register Src="UserControl_Footer.ascx" TagPrefix="uc" TagName="Footer" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>AddReduceStock</title>
</head>
<body>
<form id="form1" runat="server">
    <uc:Menu ID="menu" runat="server" />
    <div id="xHeader" runat="server"></div>
    <h3><asp:Label ID="lt" runat="server" /></h3>

    <div>
        <button id="btnHomePage" runat="server" type="button" causesvalidation="false"></button>
        <button id="btnCreateDocument" runat="server" type="button" causesvalidation="false"></button>
        <button id="btnCreateDocumentfromTemplate" runat="server" type="button" causesvalidation="false"></button>
        <button id="btnSearchRequestDocument" runat="server" type="button" causesvalidation="false">Search Request Document</button>
        <button id="btnSeachDocument" runat="server" type="button" causesvalidation="false"></button>
        <button id="btnSave" runat="server" type="button" validationgroup="Save"></button>
        <button id="btnTemplate" runat="server" type="button" causesvalidation="false" visible="false"></button>
        <button id="btnAppove" runat="server" type="button" causesvalidation="false"></button>
        <button id="btnCancelDocment" runat="server" type="button" causesvalidation="false"></button>
        <button id="btnPreview" runat="server" type="button" causesvalidation="false" visible="false"></button>
        <button id="btnPrint" runat="server" type="button" causesvalidation="false"></button>
        <asp:HiddenField ID="hdfDocumentID" runat="server" />
        <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
        <asp:HiddenField ID="hdfIndexList" runat="server" />
    </div>

    <h4><asp:Label ID="lbDocumentName" runat="server" /></h4>
    <table cellpadding="3">
        <tr>
            <td><asp:Label ID="lb1" runat="server" /></td>
            <td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
            <td><asp:Label ID="lb2" runat="server" /></td>
            <td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
        </tr>
        <tr>
            <td><asp:Label ID="lb3" runat="server" /></td>
            <td>
                <asp:DropDownList ID="ddlInv" runat="server" AutoPostBack="true" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlInv" ValidationGroup="Save" Text="*" ForeColor="Red" />
            </td>
            <td><asp:Label ID="lb5" runat="server" /></td>
            <td>
                <asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" />
            </td>
        </tr>
        <tr>
            <td><asp:Label ID="lb4" runat="server" /></td>
            <td>
                <asp:DropDownList ID="ddlToInv" runat="server" style="display:none;" />
                <asp:DropDownList ID="ddlAddReduce" runat="server" AutoPostBack="true" />
            </td>
            <td><asp:Label ID="lb7" runat="server" /></td>
            <td>
                <asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
            </td>
        </tr>
        <tr>
            <td><asp:Label ID="lb8" runat="server" /></td>
            <td>
                <asp:TextBox ID="txtNote" runat="server" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtNote" ValidationGroup="Save" Text="*" ForeColor="Red" />
            </td>
            <td><asp:Label ID="lb55" runat="server" /></td>
            <td><asp:DropDownList ID="ddlDocumentType" runat="server" /></td>
        </tr>
    </table>

    <table border="1" cellpadding="3" style="border-collapse:collapse; margin-top:10px;">
        <thead>
            <tr>
                <th>No.</th>
                <th><span id="chk" runat="server"></span></th>
                <th><asp:Label ID="lh1" runat="server" /></th>
                <th><asp:Label ID="lh2" runat="server" /></th>
                <th><asp:Label ID="lh99" runat="server" /></th>
                <th><asp:Label ID="lh3" runat="server" /></th>
                <th><asp:Label ID="lh4" runat="server" /></th>
                <th></th>
            </tr>
        </thead>
        <tbody>
            <asp:Label ID="tr1" runat="server" />
            <tr id="trEdit" runat="server">
                <td></td>
                <td></td>
                <td>
                    <asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" />
                    <button id="btnSearchMaterial" runat="server" type="button" causesvalidation="false">...</button>
                </td>
                <td><asp:Label ID="lbMaterialName" runat="server" /></td>
                <td><asp:Label ID="lbMaterialStock" runat="server" /></td>
                <td><asp:TextBox ID="txtAmount" runat="server" /></td>
                <td><asp:DropDownList ID="ddlUnit" runat="server" /></td>
                <td>
                    <button id="btnSaveMaterial" runat="server" type="button" causesvalidation="false"></button>
                    <button id="btnCancelMaterial" runat="server" type="button" causesvalidation="false"></button>
                    <button id="btnDelete" runat="server" type="button" causesvalidation="false"></button>
                    <asp:HiddenField ID="hdfMaterialID" runat="server" />
                    <asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
                    <asp:HiddenField ID="hdfDocDetailID" runat="server" />
                    <asp:HiddenField ID="hdfStockOnHand" runat="server" />
                </td>
            </tr>
            <asp:Label ID="tr2" runat="server" />
        </tbody>
        <asp:Label ID="ft" runat="server" />
    </table>

    <div id="responseText" runat="server">
        <asp:Label ID="msgResponse" runat="server" ForeColor="Red" />
    </div>
    <uc:Footer ID="Footer1" runat="server" />
</form>
<script type="text/javascript">
    document.addEventListener('click', function (e) {
        if (e.target.className == 'chks_11') {
            var chks = document.getElementsByClassName('chks_12');
            for (var i = 0; i < chks.length; i++) {
                chks[i].checked = e.target.checked;
            }
        }
    });
</script>
</body>
</html>
