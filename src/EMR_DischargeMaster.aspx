<%@ Page AutoEventWireup="false" CodeBehind="EMR_DischargeMaster.aspx.vb" Inherits="EMR_DischargeMaster" %>
<!DOCTYPE html>
<html>
<head>
    <title>Discharge Summary Master</title>
    <style>
        .tab { cursor: pointer; padding: 4px 12px; border: 1px solid #999; }
        #msg { display: none; font-weight: bold; }
    </style>
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script>
        function ShowError(title, text) { $('#msg').css('color', 'red').text(title + ': ' + text).show(); }
        function ShowSuccess() { $('#msg').css('color', 'green').text('Saved successfully').show(); }
        function Disablecontrols() { $('#RowStatus, .RowcolumnName').hide(); }
        function hideDelete() { $('#RowDelete').hide(); }
        function showTab(entry) { $('#pnlDisEntry').toggle(entry); $('#pnlDisRpt').toggle(!entry); }
        function deleteTemplate(chk) {
            if (!chk.checked || !confirm('Delete this template?')) { chk.checked = false; return; }
            $.ajax({
                type: 'POST', url: 'EMR_DischargeMaster.aspx/DeleteDischargetemp', contentType: 'application/json; charset=utf-8', dataType: 'json',
                data: JSON.stringify({ paramData: { Dvslno: chk.value, Dpcode: $('#CmbDept').val() } }),
                success: function (r) {
                    if (r.d == 'true') { $('#msg').css('color', 'green').text('Deleted successfully').show(); $('#btnFillGrid').click(); }
                    else ShowError('Error', 'Failed To Delete Discharge Template');
                }
            });
        }
    </script>
</head>
<body>
    <div id="msg"></div>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <span id="tabDisEntry" runat="server" class="tab" onclick="showTab(true)">Discharge Templates</span>
        <span id="tabDisRpt" runat="server" class="tab" onclick="showTab(false)">Discharge Report</span>
        <input type="hidden" id="hdnmaxslno" runat="server" />
        <input type="hidden" id="hdnMode" runat="server" />
        <input type="hidden" id="hidDelSlNO" runat="server" />
        <input type="button" id="btnFillGrid" runat="server" style="display: none" />
        <p>Department <select id="CmbDept" runat="server"></select> <input type="button" id="BtnShow" runat="server" value="Show" /></p>
        <div id="pnlDisEntry">
            <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
                <asp:GridView ID="grdDischargeMast" runat="server" AutoGenerateColumns="false" AllowPaging="true" ShowHeader="true">
                    <Columns>
                        <asp:TemplateField HeaderText="Actual Title">
                            <HeaderTemplate>Actual Title<br /><asp:TextBox ID="txtheadActualtitle" runat="server" /><asp:HiddenField ID="hidHeadType" runat="server" Value="E" /></HeaderTemplate>
                            <ItemTemplate><asp:Label ID="lblActualTitle" runat="server" Text='<%# Eval("DTC_DESC") %>' /><asp:HiddenField ID="hidSlNo" runat="server" Value='<%# Eval("SlNo") %>' /><asp:HiddenField ID="hidType" runat="server" Value='<%# Eval("MAINTYPE") %>' /><asp:HiddenField ID="hidPageType" runat="server" Value='<%# Eval("MAINTYPE") %>' /></ItemTemplate>
                            <EditItemTemplate><asp:Label ID="lblActualTitle" runat="server" Text='<%# Eval("DTC_DESC") %>' /><asp:HiddenField ID="hidSlNo" runat="server" Value='<%# Eval("SlNo") %>' /><asp:HiddenField ID="hidType" runat="server" Value='<%# Eval("MAINTYPE") %>' /><asp:HiddenField ID="hidPageType" runat="server" Value='<%# Eval("MAINTYPE") %>' /><asp:HiddenField ID="hdnCustom" runat="server" Value='<%# Eval("DTC_CUSTOM") %>' /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Column Name<br /><asp:TextBox ID="txtheadColumnName" runat="server" /></HeaderTemplate>
                            <ItemTemplate><%# Eval("DTC_DBCOLUMNNAME") %></ItemTemplate>
                            <EditItemTemplate><span class="RowcolumnName"><asp:TextBox ID="txtEditColumnName" runat="server" Text='<%# Eval("DTC_DBCOLUMNNAME") %>' /></span></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Required Title<br /><asp:TextBox ID="txtheadReqTitle" runat="server" /></HeaderTemplate>
                            <ItemTemplate><asp:Label ID="lblReqTile" runat="server" Text='<%# Eval("DTC_DISPLAYDESC") %>' /></ItemTemplate>
                            <EditItemTemplate><asp:TextBox ID="txtEditReqTitle" runat="server" Text='<%# Eval("DTC_DISPLAYDESC") %>' /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Sort Order<br /><asp:TextBox ID="txtheadsortOrder" runat="server" Columns="2" /></HeaderTemplate>
                            <ItemTemplate><asp:Label ID="lblSortOrder" runat="server" Text='<%# Eval("DTN_SORTORDER") %>' /></ItemTemplate>
                            <EditItemTemplate><asp:TextBox ID="txtSortOrder" runat="server" Columns="2" Text='<%# Eval("DTN_SORTORDER") %>' /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Report Title<br /><asp:TextBox ID="txtheadRptTitle" runat="server" /></HeaderTemplate>
                            <ItemTemplate><asp:Label ID="lblRptTile" runat="server" Text='<%# Eval("DTC_DISPLAYDESCRPT") %>' /></ItemTemplate>
                            <EditItemTemplate><asp:TextBox ID="txtEditRptTitle" runat="server" Text='<%# Eval("DTC_DISPLAYDESCRPT") %>' /><asp:HiddenField ID="hidEditRptTitle" runat="server" /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Report Sort Order<br /><asp:TextBox ID="txtheadsortOrderRpt" runat="server" Columns="2" /></HeaderTemplate>
                            <ItemTemplate><asp:Label ID="lblSortOrderRpt" runat="server" Text='<%# Eval("DTN_SORTORDERRPT") %>' /></ItemTemplate>
                            <EditItemTemplate><asp:TextBox ID="txtSortOrderRpt" runat="server" Columns="2" Text='<%# Eval("DTN_SORTORDERRPT") %>' /><asp:HiddenField ID="hidEditSortOrderRpt" runat="server" /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Template">
                            <ItemTemplate><input type="checkbox" id="chkTemplReqd" runat="server" checked='<%# Eval("DTC_TEMPLATE").ToString() == "Y" %>' /><asp:Image ID="reportInfo" runat="server" ImageUrl="~/Images/reportinfo.svg" ToolTip="Report information" /></ItemTemplate>
                            <EditItemTemplate><input type="checkbox" id="chkTemplReqd" runat="server" checked='<%# Eval("DTC_TEMPLATE").ToString() == "Y" %>' /><asp:Image ID="reportInfo" runat="server" ImageUrl="~/Images/reportinfo.svg" ToolTip="Report information" /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Select">
                            <ItemTemplate><input type="checkbox" id="chkSelect" runat="server" /></ItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Death Summary">
                            <ItemTemplate><input type="checkbox" id="chkDSelect" runat="server" checked='<%# Eval("DTC_DEATHSUM").ToString() == "Y" %>' /></ItemTemplate>
                            <EditItemTemplate><input type="checkbox" id="chkDSelect" runat="server" checked='<%# Eval("DTC_DEATHSUM").ToString() == "Y" %>' /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Status">
                            <ItemTemplate><%# Eval("DTC_STATUS").ToString() == "N" ? "Inactive" : "Active" %></ItemTemplate>
                            <EditItemTemplate>
                                <span id="RowStatus"><select id="SelectStatus" runat="server" datasource='<%# Eval("DTC_STATUS").ToString() == "N" ? new[] { "Inactive", "Active" } : new[] { "Active", "Inactive" } %>' /></span>
                                <span id="RowDelete"><input type="checkbox" id="chkdelete" runat="server" value='<%# Eval("SlNo") %>' onclick="deleteTemplate(this)" />Delete</span>
                            </EditItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="DTC_USCODE" HeaderText="User" ReadOnly="true" />
                        <asp:BoundField DataField="DTD_EDDATE" HeaderText="Date" ReadOnly="true" />
                        <asp:TemplateField>
                            <HeaderTemplate><asp:Button ID="btnAddNew" runat="server" ClientIDMode="Static" CommandName="AddNew" Text="Add New" /></HeaderTemplate>
                            <ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                            <EditItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton ID="lnkCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </ContentTemplate></asp:UpdatePanel>
        </div>
        <div id="pnlDisRpt" style="display: none">
            <asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate>
                <input type="hidden" id="Hidden2" runat="server" />
                <input type="hidden" id="Hidden3" runat="server" />
                <input type="hidden" id="Hidden4" runat="server" />
                <input type="hidden" id="Hidden5" runat="server" />
                <input type="button" id="Button1" runat="server" style="display: none" />
                <asp:GridView ID="GrdDisSummary" runat="server" AutoGenerateColumns="false" AllowPaging="true" ShowHeader="true">
                    <Columns>
                        <asp:TemplateField>
                            <HeaderTemplate>Actual Title<br /><asp:TextBox ID="txtheadActualtitle" runat="server" /></HeaderTemplate>
                            <ItemTemplate><%# Eval("DTC_DESC") %><asp:HiddenField ID="hidSlNo" runat="server" Value='<%# Eval("SlNo") %>' /></ItemTemplate>
                            <EditItemTemplate><%# Eval("DTC_DESC") %><asp:HiddenField ID="hidSlNo" runat="server" Value='<%# Eval("SlNo") %>' /><asp:HiddenField ID="hdnCustom" runat="server" Value='<%# Eval("DTC_CUSTOM") %>' /><span class="RowcolumnName"><asp:TextBox ID="txtEditColumnName" runat="server" Text='<%# Eval("DTC_DBCOLUMNNAME") %>' /></span></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Required Title<br /><asp:TextBox ID="txtheadReqTitle" runat="server" /></HeaderTemplate>
                            <ItemTemplate><%# Eval("DTC_DISPLAYDESC") %></ItemTemplate>
                            <EditItemTemplate><asp:TextBox ID="txtEditReqTitle" runat="server" Text='<%# Eval("DTC_DISPLAYDESC") %>' /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField>
                            <HeaderTemplate>Sort Order<br /><asp:TextBox ID="txtheadsortOrder" runat="server" Columns="2" /></HeaderTemplate>
                            <ItemTemplate><%# Eval("DTN_SORTORDER") %></ItemTemplate>
                            <EditItemTemplate><asp:TextBox ID="txtSortOrder" runat="server" Columns="2" Text='<%# Eval("DTN_SORTORDER") %>' /></EditItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Status">
                            <ItemTemplate><%# Eval("DTC_STATUS").ToString() == "N" ? "Inactive" : "Active" %></ItemTemplate>
                            <EditItemTemplate>
                                <span id="RowStatus"><select id="SelectStatus" runat="server" datasource='<%# Eval("DTC_STATUS").ToString() == "N" ? new[] { "Inactive", "Active" } : new[] { "Active", "Inactive" } %>' /></span>
                                <span id="RowDelete" style="display: none"><input type="checkbox" id="chkdelete" runat="server" /></span>
                            </EditItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="DTC_USCODE" HeaderText="User" ReadOnly="true" />
                        <asp:BoundField DataField="DTD_EDDATE" HeaderText="Date" ReadOnly="true" />
                        <asp:TemplateField>
                            <HeaderTemplate><asp:Button ID="btnAddNew" runat="server" CommandName="AddNew" Text="Add New" /></HeaderTemplate>
                            <ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                            <EditItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Update" /> <asp:LinkButton ID="lnkCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </ContentTemplate></asp:UpdatePanel>
        </div>
        <input type="hidden" id="Hidden1" runat="server" />
        <asp:Button ID="btSave" runat="server" Text="Save" />
    </form>
</body>
</html>
