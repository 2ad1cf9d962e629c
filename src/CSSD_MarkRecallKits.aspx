<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CSSD_MarkRecallKits.aspx.vb" Inherits="CSSD_MarkRecallKits" %>

<!DOCTYPE html>
<html>
<head>
    <title>CSSD - Mark Recall Kits</title>
    <link rel="stylesheet" href="node_modules/jquery-ui/dist/themes/base/jquery-ui.min.css" />
    <style>
        body { font-family: sans-serif; font-size: 13px; }
        table.grid { border-collapse: collapse; margin: 6px 0; }
        table.grid th, table.grid td { border: 1px solid #aaa; padding: 3px 5px; vertical-align: top; }
        table.grid th { background: #e8e8e8; }
    </style>
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/jquery-ui/dist/jquery-ui.min.js"></script>
    <script src="node_modules/datatables.net/js/jquery.dataTables.min.js"></script>
    <script>
        function updateDates() {
            $('#txtFrom, #txtTo').datepicker({ dateFormat: 'dd/mm/yy' });
        }
        function ShowError(title, message) {
            $('<div></div>').text(message).dialog({
                title: title, modal: true,
                buttons: { OK: function () { $(this).dialog('close'); } },
                close: function () { $(this).dialog('destroy').remove(); }
            });
        }
        function SetDataTable() {
            if (!$.fn.dataTable.isDataTable('#tblItemcall')) {
                $('#tblItemcall').DataTable({ paging: false });
            }
        }
        function showView() {
            $('#divItemCall').hide(); $('#divItemCallView').show(); $('#divItemCallEdit').hide(); $('#btnPrevious').hide(); $('#hdnStatus').val('V'); $('#btSave').hide();
        }
        function showMarking() {
            $('#divItemCall').show(); $('#divItemCallView').hide(); $('#divItemCallEdit').hide(); $('#btnPrevious').hide(); $('#hdnStatus').val('N'); $('#btSave').show();
        }
        function openEdit(itemCode, batchNo) {
            $('#hdnitcode1').val(itemCode); $('#hdnbatchcode').val(batchNo); $('#btnEdit').click();
            return false;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <h3>CSSD - Mark Recall Kits</h3>
        <asp:UpdateProgress ID="divLoadMessage" runat="server" AssociatedUpdatePanelID="UpdParameter1">
            <ProgressTemplate>Please wait...</ProgressTemplate>
        </asp:UpdateProgress>
        <asp:UpdatePanel ID="UpdParameter1" runat="server">
            <ContentTemplate>
                <input type="button" id="btnview" runat="server" value="View Marked" onclick="showView();" />
                <input type="button" id="btndisplayback" runat="server" value="Back to Marking" onclick="showMarking();" />

                <div id="divItemCall">
                    <asp:Repeater ID="rptItemcall" runat="server">
                        <HeaderTemplate>
                            <table id="tblItemcall" class="grid">
                                <thead>
                                    <tr><th>Select</th><th>Sl No</th><th>Item Code</th><th>Item Name</th><th>Outlet</th><th>Batch No</th><th>Total</th><th>Returned</th><th>Pending</th><th>Recall Reason</th><th>Recalled Date</th><th>Action Taken</th><th>Remarks</th></tr>
                                </thead>
                                <tbody>
                        </HeaderTemplate>
                        <ItemTemplate>
                            <tr>
                                <td><asp:CheckBox ID="chkSelect" runat="server" />
                                    <input type="hidden" id="hdnitcode" runat="server" value='<%# Eval("Item Code") %>' />
                                    <input type="hidden" id="hdnbatchno" runat="server" value='<%# Eval("Batch No") %>' />
                                    <input type="hidden" id="hdnslno" runat="server" value='<%# Eval("STN_SLNO") %>' />
                                    <input type="hidden" id="hdncountCSSD" runat="server" value='<%# Eval("CountCSSD") %>' />
                                    <input type="hidden" id="hdnCountOTH" runat="server" value='<%# Eval("CountOTH") %>' /></td>
                                <td><%# Eval("Sl No") %></td>
                                <td><%# Eval("Item Code") %></td>
                                <td><%# Eval("Item Name") %></td>
                                <td><%# Eval("Outlet") %></td>
                                <td><%# Eval("Batch No") %></td>
                                <td><%# Eval("Total") %></td>
                                <td><%# Eval("Returned") %></td>
                                <td><%# Eval("Pending") %></td>
                                <td><%# Eval("Recall Reason") %></td>
                                <td><%# Eval("Recalled Date") %></td>
                                <td><textarea id="txtActTaken" runat="server" rows="2" value='<%# Eval("Action Taken") %>'></textarea></td>
                                <td><textarea id="txtReamrks" runat="server" rows="2" value='<%# Eval("Remarks") %>'></textarea></td>
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                                </tbody>
                            </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </div>

                <div id="divItemCallView" style="display: none">
                    <div id="divDate1" runat="server">
                        <div id="divsearch" runat="server">
                            <label id="lbldate" runat="server">From</label>
                            <input type="text" id="txtFrom" runat="server" />
                            <label id="Label1" runat="server">To</label>
                            <input type="text" id="txtTo" runat="server" />
                            <asp:Button ID="btnSearch" runat="server" Text="Search" />
                        </div>
                    </div>
                    <asp:Repeater ID="rptView" runat="server">
                        <HeaderTemplate>
                            <table id="tblView" class="grid">
                                <tr><th>Sl No</th><th>Item Code</th><th>Item Name</th><th>Outlet</th><th>Batch No</th><th>Returned</th><th>Pending</th><th>Recall Reason</th><th>Recalled Date</th><th>Action Taken</th><th>Remarks</th><th></th></tr>
                        </HeaderTemplate>
                        <ItemTemplate>
                                <tr>
                                    <td><%# Eval("Sl No") %></td>
                                    <td><%# Eval("Item Code") %></td>
                                    <td><%# Eval("Item Name") %></td>
                                    <td><%# Eval("Outlet") %></td>
                                    <td><%# Eval("Batch No") %></td>
                                    <td><%# Eval("Returned") %></td>
                                    <td><%# Eval("Pending") %></td>
                                    <td><%# Eval("Recall Reason") %></td>
                                    <td><%# Eval("Recalled Date") %></td>
                                    <td><%# Eval("Action Taken") %></td>
                                    <td><%# Eval("Remarks") %></td>
                                    <td><a href="#" onclick='return openEdit(<%# HttpUtility.JavaScriptStringEncode(Eval("Item Code"), True) %>, <%# HttpUtility.JavaScriptStringEncode(Eval("Batch No"), True) %>);'>Edit</a></td>
                                </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                            </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </div>

                <div id="divItemCallEdit" style="display: none">
                    <asp:Repeater ID="rptItemcallEdit" runat="server">
                        <HeaderTemplate>
                            <table id="tblItemcallEdit" class="grid">
                                <tr><th>Sl No</th><th>Item Name</th><th>Batch No</th><th>Recall Reason</th><th>Action Taken</th><th>Remarks</th><th></th></tr>
                        </HeaderTemplate>
                        <ItemTemplate>
                                <tr>
                                    <td><%# Eval("SLno") %>
                                        <input type="hidden" id="hidSLno" runat="server" value='<%# Eval("SLno") %>' />
                                        <input type="hidden" id="hdnitcode" runat="server" value='<%# Eval("IT_CODE") %>' />
                                        <input type="hidden" id="hdnitname" runat="server" value='<%# Eval("ITC_DESC") %>' />
                                        <input type="hidden" id="hdnbatchno" runat="server" value='<%# Eval("ITC_BATCHNO") %>' />
                                        <input type="hidden" id="hdnstnslno" runat="server" value='<%# Eval("STN_SLNO") %>' />
                                        <input type="hidden" id="hdnrkcReason" runat="server" value='<%# Eval("RKC_RECALLREASON") %>' />
                                        <input type="hidden" id="hdnActTaken" runat="server" value='<%# Eval("RKC_ACTIONTAKEN") %>' />
                                        <input type="hidden" id="hdnRemarks" runat="server" value='<%# Eval("RKC_REMARKS") %>' />
                                        <input type="hidden" id="hidEdit" runat="server" value='<%# Eval("EditMode") %>' />
                                        <input type="hidden" id="hidRemove" runat="server" value='<%# Eval("RemoveMode") %>' />
                                        <input type="hidden" id="hidSaved" runat="server" value='<%# Eval("SaveMode") %>' /></td>
                                    <td><%# Eval("ITC_DESC") %></td>
                                    <td><%# Eval("ITC_BATCHNO") %></td>
                                    <td><%# Eval("RKC_RECALLREASON") %></td>
                                    <td><%# Eval("RKC_ACTIONTAKEN") %></td>
                                    <td><%# Eval("RKC_REMARKS") %></td>
                                    <td><asp:LinkButton ID="lnkEdit" runat="server" CommandName="EditRow" CommandArgument='<%# Eval("SLno") %>' Text="Edit" />
                                        <asp:LinkButton ID="lnkDelete" runat="server" CommandName="DeleteRow" CommandArgument='<%# Eval("SLno") %>' Text="Delete" /></td>
                                </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                                <tr>
                                    <td><input type="hidden" id="hidFootItemSlno" runat="server" />
                                        <input type="hidden" id="txthiditcode" runat="server" />
                                        <input type="hidden" id="hidstnslno" runat="server" />
                                        <input type="hidden" id="hidbatchno" runat="server" /></td>
                                    <td><asp:TextBox ID="txthiditmename" runat="server" ReadOnly="true" /></td>
                                    <td><asp:TextBox ID="txthidbatchno" runat="server" ReadOnly="true" /></td>
                                    <td><asp:TextBox ID="txthidrkcReason" runat="server" ReadOnly="true" /></td>
                                    <td><textarea id="txthidActTaken" runat="server" rows="2"></textarea></td>
                                    <td><textarea id="txthidRemarks" runat="server" rows="2"></textarea></td>
                                    <td><asp:ImageButton ID="imgAdd" runat="server" CommandName="AddRow" ImageUrl="~/images/add.svg" AlternateText="Add" ToolTip="Add" Visible="false" />
                                        <asp:LinkButton ID="clearBaseRow" runat="server" CommandName="clearBaseRow" Text="Clear" /></td>
                                </tr>
                            </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </div>

                <input type="button" id="btnPrevious" runat="server" value="Previous" style="display: none" />
                <input type="button" id="btSave" runat="server" value="Save" />
                <input type="button" id="btnEdit" runat="server" style="display: none" />
                <input type="button" id="btnpreviousView" runat="server" style="display: none" onclick="showView();" />
                <input type="hidden" id="hdnStatus" runat="server" value="N" />
                <input type="hidden" id="hdnMode" runat="server" />
                <input type="hidden" id="hdnitcode1" runat="server" />
                <input type="hidden" id="hdnbatchcode" runat="server" />
                <input type="hidden" id="hdndocno" runat="server" />
                <input type="hidden" id="hdndoctype" runat="server" />
                <input type="hidden" id="hdndocslno" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
