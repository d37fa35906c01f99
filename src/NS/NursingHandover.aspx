<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="NursingHandover.aspx.vb"
    Inherits="NS_NursingHandover" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1">
    <title>Nursing Handover
    </title>
    <link href="../Content/themes/base/jquery.ui.all.css" rel="stylesheet" type="text/css" />
    <script src="../Scripts/jquery-1.7.1.min.js" type="text/javascript"></script>
    <script src="../Scripts/jquery-ui-1.8.20.min.js" type="text/javascript"></script>
    <script src="NursingHandover.js" type="text/javascript"></script>
</head>
<body style="height: 100%; overflow: hidden; margin: 0; padding: 0">
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server">
        </asp:ScriptManager>
        <asp:UpdateProgress ID="updateProgress1" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus" style="top: 40px">
                    Working...Please Wait...
                </div>
            </ProgressTemplate>
        </asp:UpdateProgress>

        <div id="divErrorMessage">
        </div>
        <asp:UpdatePanel runat="server" ID="UpdatePanel">
            <ContentTemplate>
                <div id="divCancelReason" title="Cancel Reason" style="display: none">
                    <textarea id="txtReason" runat="server" class="multy" style="width: 95%; height: 70px"></textarea>
                </div>
                <div id="divMedAccept" style="overflow: hidden;">
                    <div runat="server" id="AppSearch" style="display: block">
                        <table width="100%">
                            <tr>
                                <td align="left" nowrap="nowrap" style="width: 6%;">
                                    <label id="lblFromNurses" for="txtFromNurses" runat="server" style="font-weight: bold; color: white;">
                                            Handover from
                                        </label>
                                    </td>
                                    <td align="left" nowrap="nowrap" style="width: 6%;">
                                        <input type="text" class="Mandatory" style="width: 250px;" placeholder="Handover from Nurse" name="txtFromNurses" id="txtFromNurses" runat="server" disabled="disabled" />
                                        <input type="hidden" id="hdnfromNurse" runat="server" />
                                    </td>
                                    <td align="left" nowrap="nowrap" style="width: 2%;">
                                        <label id="lblToNurses" for="txtNurses" runat="server" style="font-weight: bold; color: white;">
                                            Handover to
                                        </label>
                                    </td>
                                    <td align="left" nowrap="nowrap" style="width: 6%;">
                                        <input type="text" name="txtToNurses" class="Mandatory" style="width: 250px;" placeholder="Handover to Nurse" id="txtNurses" runat="server" />
                                        <input type="hidden" id="hdnToNurses" runat="server" />
                                        <input type="hidden" id="hdnToNursesUser" runat="server" />
                                    </td>
                                    <td align="left" nowrap="nowrap" style="width: 2%;">
                                        <label id="Label1" for="txtremarks" runat="server" style="font-weight: bold; color: white;">
                                            Remarks
                                        </label>
                                    </td>
                                    <td align="left" nowrap="nowrap" style="width: 89%;">
                                        <textarea runat="server" class="multy" name="txtremarks" id="txtremarks" maxlength="500" style="width: 97%; resize: none;" placeholder="Remarks"></textarea>
                                        <input type="hidden" id="hdnremarks" runat="server" />
                                    </td>
                                </tr>
                            </table>
                        </div>
                    <div id="divbillmst" style="height: 93%; overflow: hidden !important; background-color: white;" class="LGBorder LGShadow">
                        <input id="hdnreason" runat="server" type="hidden" class="multy" />
                        <div runat="server" id="FilterDiv" class="LGBorder LGShadow" style="width: 100%; background-color: rgb(14, 152, 218); color: black; padding: 5px">
                            <div style="display: inline; color: white;">
                                Filter Search:
                            </div>
                            <div style="display: inline;">
                                <asp:RadioButton runat="server" ID="rdBtn_ListAll" Checked="true" AutoPostBack="true" GroupName="GridFilter" Text="All" CssClass="RbtnStyle" />
                                <asp:RadioButton runat="server" ID="rdBtn_Handover" AutoPostBack="true" GroupName="GridFilter" Text="Approved" CssClass="RbtnStyle" />
                                <asp:RadioButton runat="server" ID="rdBtn_Pending" AutoPostBack="true" GroupName="GridFilter" Text="Approval Pending" CssClass="RbtnStyle" />
                            </div>
                        </div>
                        <asp:Repeater runat="server" ID="RptPatientList" Visible="true">
                            <HeaderTemplate>
                                <table id="tblPatientList">
                                <tbody>
                                    <tr class='RwHead'>
                                        <th runat="server" style="width: 5%;" id="thConfirm">Handover<input type="checkbox" id="ChkMarkall" runat="server" />
                                            </th>
                                        <th runat="server" style="width: 7%;" id="thDutyDate">Duty Date
                                            </th>
                                        <th runat="server" style="width: 13%;" id="thHandoverFrom">Handover From
                                            </th>
                                        <th runat="server" style="width: 13%;" id="thHandoverTo">Handover To
                                            </th>
                                        <th runat="server" style="width: 5%;" id="thCancel">Cancel
                                            </th>
                                    </tr>
                            </HeaderTemplate>
                            <ItemTemplate>
                                <tr class='RwData'>
                                    <td id='thsl' class='tblRwIndx'>
                                        <%# (Container.ItemIndex + 1)%>
                                    </td>
                                    <td>
                                        <%# Format(Container.DataItem("IPD_DATE"), "dd/MM/yyyy")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("PT_NO")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("PatientName")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("RMC_DESC")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("BedNo")%>
                                    </td>
                                    <td>Dr. <%# Container.DataItem("DoctorName")%>
                                    </td>
                                    <td style="text-align: center;">
                                        <input type="checkbox" id="chkConfirm" runat="server" class="Approve" visible='<%# If(Container.DataItem("ndc_slno") = "N" Or rdBtn_Handover.Checked, "true", "false") %>' />
                                        <img alt="mark" id="imgMarked" runat="server" title="Handovering Approval Pending"
                                            src="~/img/Approvalreq.png" />
                                        
                                        <img alt="mark" id="imgApproved" runat="server" title="Handovering Approved" src="~/img/Approved.png" visible="false" />
                                    </td>
                                    <td id="tdDutyDate" runat="server"></td>
                                    <td id="tdFromNurse" runat="server"></td>
                                    <td id="tdToNurse" runat="server"></td>
                                    <td id="tdCancel" runat="server" style="text-align: center;">
                                        
                                        <input type="checkbox" id="chkCancel" runat="server" class="cncl" />
                                        <input type="text" id="txtReasonEach" runat="server" class="multy" style="display: none;" maxlength="50" />
                                    </td>
                                    
                                    <td style='display: none;'>
                                        <input type="hidden" id="hidPtNo" runat="server" value='<%# Container.DataItem("PT_NO")%>' />
                                        <input type="hidden" id="hidHandOverSlno" runat="server" value='<%# Container.DataItem("ndc_slno")%>' />
                                        <input type="hidden" id="hidnsSlno" runat="server" value='<%# Container.DataItem("ns_Code")%>' />
                                    </td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate>
                                </tbody> </table>
                            </FooterTemplate>
                        </asp:Repeater>

                        <asp:Repeater runat="server" ID="RptApprovalPending" Visible="false">
                            <HeaderTemplate>
                                <table>
                                <tbody>
                                    <tr class='RwHead'>
                                        <th runat="server" style="width: 4%;" id="thDutyDate">Duty Date
                                            </th>
                                        <th runat="server" style="width: 13%;" id="thHandoverFrom">Handover From
                                            </th>
                                        <th runat="server" style="width: 13%;" id="thHandoverTo">Handover To
                                            </th>
                                        <th runat="server" style="width: 25%;" id="th1">Remarks
                                            </th>
                                        <th runat="server" style="width: 2%;" id="thApprove">Approve<input type="checkbox" id="chkApproveAll" runat="server" />
                                            </th>
                                    </tr>
                            </HeaderTemplate>
                            <ItemTemplate>
                                <tr class='RwData'>
                                    <td id='thsl' class='tblRwIndx'>
                                        <%# (Container.ItemIndex + 1)%>
                                    </td>
                                    <td>
                                        <%# Format(Container.DataItem("IPD_DATE"), "dd/MM/yyyy")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("PT_NO")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("PatientName")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("RMC_DESC")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("BedNo")%>
                                    </td>
                                    <td>Dr. <%# Container.DataItem("DoctorName")%>
                                    </td>
                                    <td id="tdDutyDate" runat="server"></td>
                                    <td id="tdFromNurse" runat="server"></td>
                                    <td id="tdToNurse" runat="server"></td>
                                    <td id="tdRemarks" runat="server" style="text-align: left; white-space: pre-wrap; word-break: break-word; width: 25%;"></td>
                                    <td id="tdApprove" runat="server" style="text-align: center">
                                        <input type="checkbox" id="ChkApprove" runat="server" class="Approve1" />
                                    </td>
                                    <td style='display: none;'>
                                        <input type="hidden" id="hidPtNo" runat="server" value='<%# Container.DataItem("PT_NO")%>' />
                                        <input type="hidden" id="hidHandOverSlno" runat="server" value='<%# Container.DataItem("ndc_slno")%>' />
                                        <input type="hidden" id="hidnsSlno" runat="server" value='<%# Container.DataItem("ns_Code")%>' />
                                    </td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate>
                                </tbody> </table>
                            </FooterTemplate>
                        </asp:Repeater>
                    </div>

                    <asp:Button runat="server" ID="btSave" CssClass="NewButton" Text="Save " Style="margin-right: 4px; width: 5%;" UseSubmitBehavior="false" />
                    <input type="button" id="btClose" class="NewButton" value="Close " style="margin-right: 40px; width: 5%;" />
                    <button id="btnFill" class="NewButton" runat="server" style="height: 35px; width: 80px; display: none; visibility: hidden"></button>
                </div>
            </ContentTemplate>
            <Triggers>
                <asp:AsyncPostBackTrigger ControlID="btSave" EventName="Click" />
                <asp:AsyncPostBackTrigger ControlID="btnFill" EventName="ServerClick" />
            </Triggers>
        </asp:UpdatePanel>
    </form>
</body>
</html>
