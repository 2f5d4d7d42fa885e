<%@ Page Language="VB" AutoEventWireup="false" Inherits="Theatre_THPatientSelect" %>
<!DOCTYPE html>
<html>
<head>
    <title>Select Patient</title>
    <script src="../node_modules/jquery/dist/jquery.min.js"></script>
    <script>
        // Shows a warning's title and message on the page.
        function ShowError(title, message) {
            $('#divError').text(title + ': ' + message).show();
        }

        // This page runs in a dialog of the request-entry page, which gets the seven values when
        // the page has a parent window.
        function SwitchtoRequestEntryPage(ptNo, appId, admitDate, docCode, patientType, orderStatus, visitNo) {
            if (window.parent !== window) {
                window.parent.SwitchtoRequestEntryPage(ptNo, appId, admitDate, docCode, patientType, orderStatus, visitNo);
            }
        }
    </script>
</head>
<body>
    <form id="PatientSelect" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <asp:UpdateProgress ID="UpdateProgress1" runat="server">
            <ProgressTemplate>Searching...</ProgressTemplate>
        </asp:UpdateProgress>
        <div id="divPatientTitle" runat="server">
            Select Patient
            <button type="button" id="btClose" style="display: none" onclick="window.parent.$('.ui-dialog-content').dialog('close');">Close</button>
        </div>
        <div id="divMessage" style="display: none"></div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <div id="divError" style="display: none; color: #b00"></div>
                <div id="AppSearchs" runat="server">
                    Patient No <input type="text" id="txtSearchPatientID" runat="server" />
                    Mobile <input type="text" id="txtSearchMobile" runat="server" />
                    Name <input type="text" id="txtSearchFullName" runat="server" />
                    Gender <input type="text" id="txtSearchGender" runat="server" />
                    Birth Date <input type="text" id="txtSearchDOB" runat="server" placeholder="dd/MM/yyyy" />
                    Email <input type="text" id="txtSearchEmail" runat="server" />
                    Nationality <input type="text" id="txtSearchNationality" runat="server" />
                    <button id="btnSearch" runat="server" onclick="$('#hidHeight').val(Math.floor(($(window).height() - 200) / 30));">Search</button>
                    <button id="btnClear" runat="server">Clear</button>
                </div>
                <input type="hidden" id="hidHeight" runat="server" />
                <div id="SearchListDiv" runat="server" style="display: none">
                    <asp:GridView ID="grdPatients" runat="server" AllowPaging="true" AutoGenerateColumns="false">
                        <Columns>
                            <asp:TemplateField>
                                <ItemTemplate>
                                    <asp:LinkButton ID="lnkSelect" runat="server" Text="Select" CommandName="SelectItem" CommandArgument='<%# Eval("PtNo") %>' />
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:BoundField DataField="PtNo" HeaderText="Patient No" />
                            <asp:BoundField DataField="PtFullName" HeaderText="Name" />
                            <asp:BoundField DataField="PtMobile" HeaderText="Mobile" />
                            <asp:BoundField DataField="PtGender" HeaderText="Gender" />
                            <asp:BoundField DataField="PtDOB" HeaderText="Birth Date" DataFormatString="{0:dd/MM/yyyy}" />
                            <asp:BoundField DataField="PtEmail" HeaderText="Email" />
                            <asp:BoundField DataField="PtNationality" HeaderText="Nationality" />
                        </Columns>
                    </asp:GridView>
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdatePanel ID="UpdatePanel2" runat="server">
            <ContentTemplate>
                <div id="AppHistoryDiv" runat="server">
                    <asp:GridView ID="AppHistoryGrid" runat="server" />
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
