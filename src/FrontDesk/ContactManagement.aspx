<%@ Page Language="vb" CodeFile="ContactManagement.aspx.vb" Debug="true"
    ValidateRequest="true" EnableEventValidation="false" AutoEventWireup="false" Inherits="FrontDesk_switchboard" %>

<!DOCTYPE html>
<html style="background-color: #fff;">
<head>
    <title></title>
    <link rel="Stylesheet" type="text/css" href="../resources/JQSelect20/select2.min.css" />
    <link href="../Theme/New_style.css" rel="stylesheet" type="text/css" />
    <link href="../Theme/Patient_Management.css" rel="stylesheet" type="text/css" />
    <link href="../Theme/css/jquery.confirm.css" rel="stylesheet" type="text/css" />
    <script src="../resources/JQuery/jquery-1.11.3.min.js" type="text/javascript"></script>
    <script src="../resources/JQSelect20/select2.min.js" type="text/javascript"></script>
    <script src="../resources/ajaxjs/ajaxtypeahead.js" type="text/javascript"></script>
    <script src="js/Common/common.js" type="text/javascript"></script>
    <script src="../resources/JQDateTimePicker/jquery-ui.js" type="text/javascript"></script>
    <script type="text/javascript" src="../resources/JQGrid/exportToExcel.js"></script>
    <script src="js/ContactManagement.js" type="text/javascript"></script>
    <script type="text/javascript" src="../Theme/js/CookiesActiveTabs.js"></script>
    <script src="../Theme/js/jquery.confirm.js" type="text/javascript"></script>
</head>
<body id="MediBody">
    <form id="frmContactManagemant" runat="server">
    <asp:ScriptManager ID="ScriptManger1" runat="server">
    </asp:ScriptManager>
    <div class="ui-widget-overlay ui-front" id="divdialogoverlay" style="display: none;
        z-index: 1;">
    </div>
    <asp:UpdateProgress ID="divLoadMessage" runat="server">
        <ProgressTemplate>
            <div class="divLoadStatus">
                Processing.. Please Wait...
            </div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <div style="height: 100%; width: 100%;">
        <input type="button" id="addGrp" class="NewButton" value="New Contact" />
        <input type="button" id="btnContactGroups" class="NewButton" value="Contact Groups" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <div id="PatientSearch" runat="server" style="color: #000; height: 100%; width: 100%;
                    box-sizing: border-box; padding: 8px; margin-top: -20px;">
                    <div id="DivLeftSelection" class="LGBorder" style="width: 100%; margin-top: 14px;
                        background-color: rgba(133, 133, 133, 0.04); height: 100%;">
                        <input type="hidden" id="hidHeight" runat="server" />
                        <input type="hidden" id="hidEdit" runat="server" value="" />
                        <input type="hidden" id="hidGrpEdit" runat="server" value="" />
                        <input type="hidden" id="hdCon_Code" runat="server" value="" />
                        <div class="input_div marginp">
                            <p>
                                Provider Name
                            </p>
                            <input type="text" class="input_single" placeholder="Provider Name" pasteable name="txtProviderName"
                                id="txtProviderName" autofocus runat="server" value="" maxlength="500" autocomplete="off">
                        </div>
                        <div class="input_div">
                            <p>
                                Location
                            </p>
                            <input type="text" class="input_single" pasteable name="txtLocation" id="txtLocation" placeholder="Location" runat="server"
                                value="" maxlength="250">
                        </div>
                        <div class="input_div">
                            <p>
                                Contacts Group
                            </p>
                            <select class="input_single2 W93" id="cmbSerGroup" runat="server" name="cmbSerGroup">
                            </select>
                        </div>
                        <div class="input_div">
                            <p>
                                Status
                            </p>
                            <select class="input_single2 W93" id="cmbStatusMainSearch" runat="server" name="cmbStatusMainSearch">
                                <asp:ListItem Value="Y" Text="Active"></asp:ListItem>
                                <asp:ListItem Value="N" Text="Inactive"></asp:ListItem>
                            </select>
                        </div>
                        <asp:Button ID="btnContactSearch" runat="server" CssClass="NewButton" Text="Search[Alt+R]"
                            UseSubmitBehavior="true" Style="width: 100px; height: 30px;" AccessKey="R" ToolTip="Patient Search" />
                            <input type="button" id="btnClear" class="NewButton" runat="server" style="width: 100px;
                                height: 30px; left: 13px; float: right; margin-right: 10px;" accesskey="c" title="Click for Clear" value="Clear[Alt+C]" />
                    </div>
                </div>
                <div id="SearchListDiv" runat="server" style="height: 93%; margin: 0px; padding: 0px;
                    box-sizing: border-box;">
                    <div id="divPatientGrid" style="box-sizing: border-box; width: 99%; padding: 0px;
                        margin: 0px; left: 10px; overflow-x: auto; overflow-y: hidden;">
                        <asp:GridView ID="grdContacts" runat="server" CssClass="CommonTable dataTable grdPatient"
                            BorderStyle="None" CellSpacing="0" CellPadding="4" AllowPaging="True" AutoGenerateColumns="False"
                            PageSize="10" GridLines="None" Width="100%">
                            <RowStyle Height="25px"></RowStyle>
                            <PagerSettings Mode="NumericFirstLast" FirstPageText="First" NextPageText="Next" PreviousPageText="Prev."
                                LastPageText="Last" />
                            <PagerStyle CssClass="pgr"></PagerStyle>
                            <Columns>
                                <asp:TemplateField HeaderText="Sl#">
                                    <ItemTemplate>
                                        <%# Container.DataItemIndex + 1 %>
                                        <asp:HiddenField ID="hidcno" runat="server" Value='<%# Eval("CON_CODE") %>' />
                                    </ItemTemplate>
                                </asp:TemplateField>
                                <asp:BoundField DataField="CGN_CODE" HeaderText="contactGROUPno" HeaderStyle-CssClass="hideit"
                                    ItemStyle-CssClass="hideit" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left"
                                    Visible="false">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:TemplateField HeaderText="Provider Name">
                                    <ItemTemplate>
                                        <asp:Label ID="lblProviderName" class="spnPatientName" runat="server" Text='<%# Eval("COC_NAME") %>'></asp:Label>
                                    </ItemTemplate>
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" CssClass="PInfoTd wrapcontent" />
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="Contact Person">
                                    <ItemTemplate>
                                        <asp:Label ID="lblContactPerson" class="spnPatientName" runat="server" Text='<%# Eval("COC_CONTACTPERSON") %>'></asp:Label>
                                    </ItemTemplate>
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" CssClass="PInfoTd wrapcontent" />
                                </asp:TemplateField>
                                <asp:BoundField DataField="COC_PHONE" HeaderText="Phone" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:BoundField DataField="COC_MOBILE" HeaderText="Mobile" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:BoundField DataField="COC_EMAIL" HeaderText="Email" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:BoundField DataField="COC_LOCATION" HeaderText="Location" HeaderStyle-HorizontalAlign="Left"
                                    ItemStyle-HorizontalAlign="Left">
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" />
                                </asp:BoundField>
                                <asp:TemplateField HeaderText="Address">
                                    <ItemTemplate>
                                        <asp:Label ID="lblAddress" class="spnPatientName" runat="server" Text='<%# Eval("COC_ADDRESS") %>'></asp:Label>
                                    </ItemTemplate>
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" CssClass="PInfoTd wrapcontent" />
                                </asp:TemplateField>
                                <asp:TemplateField HeaderText="Alternative Contact">
                                    <ItemTemplate>
                                        <asp:Label ID="lblAltContact" class="spnPatientName" runat="server" Text='<%# Eval("COC_ALTCONTACT") %>'></asp:Label>
                                    </ItemTemplate>
                                    <HeaderStyle HorizontalAlign="Left" />
                                    <ItemStyle HorizontalAlign="Left" CssClass="PInfoTd wrapcontent" />
                                </asp:TemplateField>
                                <asp:TemplateField>
                                    <ItemTemplate>
                                        <asp:ImageButton ID="imgEdit" runat="server" CssClass="NewButton" CommandName="Edit1" title="Edit Contacts"
                                            ImageUrl="~/img/Edit.png" Style="margin: 0 !important; padding: 0 !important;"
                                            CommandArgument='<%# CType(Container, GridViewRow).RowIndex %>' />
                                    </ItemTemplate>
                                    <ControlStyle Height="15px" Width="15px" />
                                </asp:TemplateField>
                            </Columns>
                        </asp:GridView>
                    </div>
                </div>
                <div id="login-box1" title="Contact Groups" style="display: none;">
                    <table style="width: 100%;">
                        <tr>
                            <td>
                                Contact Group
                            </td>
                            <td>
                                <select class="input_single2 Mandatory" id="cmbConGrop" runat="server" name="cmbConGrop">
                                </select>
                            </td>
                        </tr>
                        <tr>
                            <td>
                                Name
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single Mandatory" maxlength="500" name="txtName"
                                    id="txtName" value="" placeholder="Provider Name">
                            </td>
                            <td>
                                Location
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single Mandatory" maxlength="20" placeholder="Location"
                                    name="txtCGLocation" id="txtCGLocation" value="">
                            </td>
                        </tr>
                        <tr>
                            <td>
                                Contact Person
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single Mandatory" maxlength="250" placeholder=" Contact person"
                                    name="txtContactPerson" id="txtContactPerson" value="">
                            </td>
                            <td>
                                Phone
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single Mandatory" onkeypress="return numOnly(event)"
                                    maxlength="20" placeholder="Phone Number" name="txtPhone" id="txtPhone" value="">
                            </td>
                        </tr>
                        <tr>
                            <td>
                                Email
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single" name="txtEmail" placeholder="Email"
                                    maxlength="150" id="txtEmail" value="">
                            </td>
                            <td>
                                Mobile
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single Mandatory" onkeypress="return numOnly(event)"
                                    placeholder="Mobile" name="txtMobile" maxlength="15" id="txtMobile" value="">
                            </td>
                        </tr>
                        <tr>
                            <td>
                                Alternative Contact
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single" maxlength="250" placeholder="Alternative Contact"
                                    name="txtAltContacts" id="txtAltContacts" value="">
                            </td>
                            <td>
                                Address
                            </td>
                            <td>
                                <input type="text" runat="server" class="input_single" name="txtAddress" placeholder="Address"
                                    maxlength="500" id="txtAddress" value="">
                            </td>
                        </tr>
                        <tr>
                            <td>
                                Status
                            </td>
                            <td>
                                <select runat="server" class="input_single2" style="width: 100px;" id="cmbStatus">
                                    <asp:ListItem Value="Y" Text="Active"></asp:ListItem>
                                    <asp:ListItem Value="N" Text="Inactive"></asp:ListItem>
                                </select>
                            </td>
                        </tr>
                    </table>
                    <ul class="ftr_btn" style="border-top: 0px; text-align: right; padding: 8px; background-color: #e4e4e4;">
                        <li>
                            <input type="button" id="btnContactsSave" runat="server" name="btnContactsSave" class="NewButton"
                                style="width: 100px; height: 30px;" value="Save">
                        </li>
                        <li>
                            <input type="button" id="btnCloseContacts" runat="server" name="btnCloseContacts" class="NewButton"
                                style="width: 100px; height: 30px;" value="Close">
                        </li>
                    </ul>
                </div>
                <div id="login-box2" title="Contact Groups" style="display: none;">
                    <table style="width: 100%;">
                        <tr id="trGrp1">
                            <td>
                                Contact Group Name *
                            </td>
                            <td>
                                <input type="text" style="width: 96%;" class="input_single Mandatory" maxlength="50" name="txtCGConName"
                                    id="txtCGConName" runat="server" value="" placeholder="Add New Contact Group">
                            </td>
                        </tr>
                        <tr id="trGrp2">
                            <td>
                                Status
                            </td>
                            <td>
                                <select class="input_single2" style="width: 100%;" id="cmbGroupStatus" runat="server">
                                    <asp:ListItem Value="Y" Text="Active"></asp:ListItem>
                                    <asp:ListItem Value="N" Text="Inactive"></asp:ListItem>
                                </select>
                            </td>
                        </tr>
                        <tr id="trGrp3">
                            <td>
                                Contact Group
                            </td>
                            <td>
                                <select runat="server" class="input_single2" style="width: 96%;" id="cmbCGConGroup">
                                </select>
                            </td>
                            <td>
                                <asp:ImageButton ID="ImgEditConGroup" class="NewButton" ImageUrl="~/img/Edit.png"
                                    runat="server"></asp:ImageButton>
                            </td>
                        </tr>
                    </table>
                    <ul class="ftr_btn" style="border-top: 0px; text-align: right; padding: 8px; background-color: #e4e4e4;">
                        <li>
                            <input type="button" id="btnViewConGroup" runat="server" name="btnViewConGroup" class="NewButton"
                                style="width: 100px; height: 30px;" value="Search">
                        </li>
                        <li>
                            <input type="button" id="btnSaveConGroup" runat="server" name="btnSaveConGroup" class="NewButton"
                                style="width: 100px; height: 30px;" value="Save">
                        </li>
                        <li>
                            <input type="button" id="btnCloseGroups" runat="server" name="btnCloseGroups" class="NewButton"
                                style="width: 100px; height: 30px;" value="Close">
                        </li>
                    </ul>
                </div>
            </ContentTemplate>
            <Triggers>
                <asp:AsyncPostBackTrigger ControlID="btnContactSearch" EventName="Click" />
                <asp:AsyncPostBackTrigger ControlID="btnClear" EventName="ServerClick" />
            </Triggers>
        </asp:UpdatePanel>
        <div id="divdemmy" runat="server" style="height: 20px; position: fixed; bottom: 23px;
            text-align: center; width: 100%; display: none;">
            <ul id="btnDiv" runat="server" class="ftr_btn" style="border-top: 0px; text-align: right;
                padding: 8px; background-color: #e4e4e4;">
                <li>
                    <input type="button" id="btnExportExcel" runat="server" class="NewButton" value="Export to Excel"
                        title="Click to Download as Excel" />
                </li>
                <li>
                    <input type="button" id="imgViewSearch" runat="server" class="NewButton" style="width: 70px;"
                        value="Back" title="Back to Search Screen" />
                </li>
            </ul>
        </div>
    </div>
    <asp:GridView ID="ExportGrid" runat="server" CssClass="CommonTable dataTable grdPatient"
        BorderStyle="None" CellSpacing="0" CellPadding="4" AllowPaging="True" AutoGenerateColumns="False"
        PageSize="10" GridLines="None" Width="100%" Visible="false">
        <RowStyle Height="25px"></RowStyle>
        <PagerSettings Mode="NumericFirstLast" FirstPageText="First" NextPageText="Next"
            PreviousPageText="Prev." LastPageText="Last" />
        <PagerStyle CssClass="pgr"></PagerStyle>
        <Columns>
            <asp:TemplateField HeaderText="Sl#">
                <ItemTemplate>
                    <%# Container.DataItemIndex + 1 %>
                </ItemTemplate>
            </asp:TemplateField>
            <asp:BoundField DataField="CGN_CODE" HeaderText="contactno" HeaderStyle-CssClass="hideit"
                ItemStyle-CssClass="hideit" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_NAME" HeaderText="Provider Name" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_CONTACTPERSON" HeaderText="Contact Person" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_PHONE" HeaderText="Phone" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_MOBILE" HeaderText="Mobile" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_EMAIL" HeaderText="Email" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_LOCATION" HeaderText="Location" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_ADDRESS" HeaderText="Address" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="COC_ALTCONTACT" HeaderText="Alternative Contact" HeaderStyle-HorizontalAlign="Left"
                ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:BoundField DataField="CON_CODE" HeaderText="contactno" HeaderStyle-CssClass="hideit"
                ItemStyle-CssClass="hideit" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
            </asp:BoundField>
            <asp:TemplateField>
                <ItemTemplate>
                    <asp:ImageButton ID="imgEdit" runat="server" CommandName="Edit1" class="NewButton"
                        ImageUrl="~/img/Edit.png" CommandArgument='<%# CType(Container, GridViewRow).RowIndex %>' />
                </ItemTemplate>
            </asp:TemplateField>
        </Columns>
    </asp:GridView>
    </form>
</body>
</html>
