Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data

''' <summary>
''' Page where the logged-in user's nurse hands patients over to another nurse, cancels their own
''' pending handovers, or approves handovers waiting for them. Three radio buttons choose which list
''' is shown, and every list is rebuilt by LoadPatientList.
''' </summary>
Public Class NS_NursingHandover
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents txtReason As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents lblFromNurses As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtFromNurses As Global.System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' Holds the code of the nurse mapped to the logged-in user. It is filled once per list load
    ''' from the first matching row.
    ''' </summary>
    Protected WithEvents hdnfromNurse As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblToNurses As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtNurses As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnToNurses As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Savedata takes the receiving nurse from this field (as Tonursecode), not from hdnToNurses. A
    ''' handover is refused when this field is empty, even if txtNurses shows a name.
    ''' </summary>
    Protected WithEvents hdnToNursesUser As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Label1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtremarks As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents hdnremarks As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents AppSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Cancel reason collected on the client. Savedata requires it before any ticked cancel row can
    ''' be saved.
    ''' </summary>
    Protected WithEvents hdnreason As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents rdBtn_ListAll As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdBtn_Handover As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rdBtn_Pending As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents FilterDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents RptPatientList As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents RptApprovalPending As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnFill As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents UpdatePanel As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shared helper used for logging and for the script calls that pass the page explicitly. The
    ''' page's own RunScript is used elsewhere.
    ''' </summary>
    Dim _genFun As New GenFunction
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first request builds the list here. On later postbacks the list is rebuilt by
        ' the radio handlers and by Savedata, so viewstate keeps the repeaters in between.
        If Not IsPostBack Then
            LoadPatientList()
        End If

    End Sub
    Private Sub LoadPatientList()
        Dim objInpBLL As New Cylaza.Mediware.CAS.Domain.InPatientBLL
        Dim objUserProfileBLL As New Cylaza.Mediware.CAS.Domain.UserProfileBLL
        Dim dtList As New DataTable
        Dim dtToNurse As New DataTable
        Dim searchstr As String = ""
        Try
            ' The logged-in user must map to a nurse record. The first row supplies both the
            ' displayed name and the code used as the handing-over nurse.
            dtToNurse = objUserProfileBLL.GetNurseUserbyUsCode(HttpContext.Current.Session("UserCode"))
            If Not IsNothing(dtToNurse) AndAlso dtToNurse.Rows.Count > 0 Then
                txtFromNurses.Value = dtToNurse.Rows(0)("NurseName")
                hdnfromNurse.Value = dtToNurse.Rows(0)("NurseCode")
                txtNurses.Disabled = False
                txtremarks.Disabled = False
                btSave.Enabled = True
            Else
                ' With no mapped nurse, the inputs and Save are disabled and the method returns
                ' before any patient list is fetched. The repeaters keep whatever they last held.
                _genFun.RunScript(Me, "ShowError('Warning','Please map a nurse with loggined user to continue');", True)
                txtNurses.Disabled = True
                txtremarks.Disabled = True
                btSave.Enabled = False
                Exit Sub
            End If
            ' A station code that is present and not "X" (compared case-insensitively) narrows the
            ' list to that station. Otherwise the same query runs with an empty station code.
            If Session("NSCode") <> Nothing AndAlso Session("NSCode").ToString().ToUpper() <> "X" Then


                ' The user code is passed only for the Pending and Handover filters; List All
                ' passes an empty string. The Boolean after it is true only for the Handover
                ' filter. So the three radio states produce three different queries from one call.
                dtList = objInpBLL.GetInPatientList(Session("OutletCode"), Session("NSCode"), False, Nothing, True, "NS", searchstr, (If(rdBtn_Pending.Checked Or rdBtn_Handover.Checked, System.Web.HttpContext.Current.Session("UserCode"), "")), rdBtn_Handover.Checked, "")

            Else

                dtList = objInpBLL.GetInPatientList(Session("OutletCode"), "", False, Nothing, True, "NS", searchstr, (If(rdBtn_Pending.Checked Or rdBtn_Handover.Checked, System.Web.HttpContext.Current.Session("UserCode"), "")), rdBtn_Handover.Checked, "")

            End If

            ' List All and Handover share RptPatientList, while Pending uses RptApprovalPending.
            ' Hiding the other repeater matters because Savedata walks both repeaters' items.
            ' Binding here raises the matching ItemDataBound handler once per row.
            If rdBtn_ListAll.Checked Or rdBtn_Handover.Checked Then
                RptApprovalPending.Visible = False
                RptPatientList.Visible = True

                RptPatientList.DataSource = dtList
                RptPatientList.DataBind()
            ElseIf rdBtn_Pending.Checked Then
                RptApprovalPending.Visible = True
                RptPatientList.Visible = False
                RptApprovalPending.DataSource = dtList
                RptApprovalPending.DataBind()
            End If
            ' These scripts are registered during the postback and run in the browser after the
            ' response. They highlight the first table row, then resize the window and set up
            ' table scrolling.
            RunScript("$('#tblPatientList tr:first-child').addClass('selectedCell');", True)
            RunScript("Setwindow();", False)
            RunScript("scrolltbl();", True)

        Catch ex As Exception
            Dim objError As New GenFunction
            ' Errors are logged with the method name and the request URL, then reported to the
            ' user. The exception is not rethrown, so callers such as Savedata carry on normally.
            objError.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
            RunScript("ShowError('Error','Failed to load patient list');")
        End Try
    End Sub
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag = True Then
            ' Wrapping in a jQuery ready handler delays the script until the page's DOM is loaded.
            ' Calls that pass False run the script as soon as the block is parsed.
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' ScriptManager ignores a second block registered with the same type and key. The key is a
        ' second-resolution timestamp plus the next Rnd value, so several scripts registered in
        ' one request still get distinct keys.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), (Date.Now.ToString("yyyyMMddHHmmss")) & Rnd(1500), Script, True)
    End Sub

    Protected Sub btnFill_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFill.ServerClick


    End Sub
    ''' <summary>
    ''' Reads the ticked checkboxes from both repeaters and saves them in two separate back-end
    ''' calls: handovers with cancellations, then approvals. The list is always reloaded at the end,
    ''' whether the save succeeds or fails.
    ''' </summary>
    Public Sub Savedata()
        Dim HandoverList As New List(Of Cylaza.Mediware.CAS.Core.NursingHandoverPntDtls)
        Dim CancelList As New List(Of Cylaza.Mediware.CAS.Core.NursingHandoverPntDtls)
        Dim ApprovePatList As New List(Of Cylaza.Mediware.CAS.Core.NursingHandoverPntDtls)
        Dim objNurseCall As New Cylaza.Mediware.CAS.Domain.NurseCallLogBLL
        Dim objAllocObj As New Cylaza.Mediware.CAS.Core.NursingHandover
        Try
            objAllocObj.remarks = txtremarks.Value
            objAllocObj.dutydate = Date.Now
            objAllocObj.Tonursecode = hdnToNursesUser.Value
            ' Single quotes are doubled before the reason is handed on. For example, "patient's
            ' request" becomes "patient''s request".
            objAllocObj.CancelReason = hdnreason.Value.Replace("'", "''")
            ' The loop covers every item of this repeater, including when it is hidden because the
            ' Pending filter is active. In that case the checkboxes come from viewstate of the
            ' last bind.
            With RptPatientList
                For i As Integer = 0 To .Items.Count - 1

                    Dim PatDetails As New Cylaza.Mediware.CAS.Core.NursingHandoverPntDtls
                    Dim chkConfirm As New System.Web.UI.HtmlControls.HtmlInputCheckBox
                    Dim chkCancel As New System.Web.UI.HtmlControls.HtmlInputCheckBox
                    chkConfirm = .Items(i).FindControl("chkConfirm")
                    chkCancel = .Items(i).FindControl("chkCancel")
                    ' Confirm takes priority over cancel: a row with both boxes ticked goes only
                    ' to HandoverList. Only confirmed rows carry the station code.
                    If chkConfirm.Checked Then
                        PatDetails.HandOverSlno = CType(.Items(i).FindControl("hidHandOverSlno"), HtmlInputHidden).Value
                        PatDetails.PtNO = CType(.Items(i).FindControl("hidPtNo"), HtmlInputHidden).Value
                        PatDetails.nsCode = CType(.Items(i).FindControl("hidnsSlno"), HtmlInputHidden).Value
                        HandoverList.Add(PatDetails)
                    ElseIf chkCancel.Checked Then
                        PatDetails.HandOverSlno = CType(.Items(i).FindControl("hidHandOverSlno"), HtmlInputHidden).Value
                        PatDetails.PtNO = CType(.Items(i).FindControl("hidPtNo"), HtmlInputHidden).Value
                        ' One ticked cancel row without a reason aborts the whole save, including
                        ' rows already collected. The client is asked for a reason via
                        ' cancelreason(), and the user must press Save again.
                        If hdnreason.Value = "" Then
                            RunScript("cancelreason();")
                            Exit Sub
                        Else
                            CancelList.Add(PatDetails)
                        End If
                    End If
                Next
            End With
            With RptApprovalPending
                ' Approval rows are marked with nsApprove "Y" and collected separately. They need
                ' no nurse selection or reason.
                For j As Integer = 0 To .Items.Count - 1

                    Dim PatDetails As New Cylaza.Mediware.CAS.Core.NursingHandoverPntDtls
                    Dim chkApproved As New System.Web.UI.HtmlControls.HtmlInputCheckBox

                    chkApproved = .Items(j).FindControl("ChkApprove")
                    If chkApproved.Checked Then
                        PatDetails.HandOverSlno = CType(.Items(j).FindControl("hidHandOverSlno"), HtmlInputHidden).Value
                        PatDetails.PtNO = CType(.Items(j).FindControl("hidPtNo"), HtmlInputHidden).Value
                        PatDetails.nsCode = CType(.Items(j).FindControl("hidnsSlno"), HtmlInputHidden).Value
                        PatDetails.nsApprove = "Y"
                        ApprovePatList.Add(PatDetails)


                    End If
                Next
            End With
            ' The warning is shown only when all three lists are empty. Ticking a single cancel or
            ' approve box is enough to proceed.
            If HandoverList.Count = 0 Then
                If CancelList.Count = 0 Then
                    If ApprovePatList.Count = 0 Then
                        RunScript("ShowError('Warning','Please select atleast one patient');")

                        Exit Sub
                    End If

                End If
            End If


            ' Nurse fields are checked only when there are handovers. A cancel-only or
            ' approve-only save passes even with the from and to boxes empty.
            If HandoverList.Count > 0 Then
                If txtFromNurses.Value = "" Then
                    _genFun.RunScript(Me, "ShowError('Warning','Please select handover from nurse'); $('#txtFromNurses').focus(); ", False)
                    Exit Sub
                ElseIf txtNurses.Value = "" Or hdnToNursesUser.Value = "" Then
                    _genFun.RunScript(Me, "ShowError('Warning','Please select handover to nurse');$('#txtNurses').val(''); $('#txtNurses').focus(); ", False)
                    Exit Sub
                End If
            End If
            ' Handovers and cancellations go to the back end in one call, together with the header
            ' object. If both the handover and approval groups are non-empty, both calls run and
            ' each shows its own message.
            If HandoverList.Count > 0 Or CancelList.Count > 0 Then
                If objNurseCall.SaveNursingHandover(objAllocObj, HandoverList, CancelList) = True Then
                    RunScript("ShowError('Info','Data updated successfully');")
                    ' Inputs are cleared only after a successful save. On failure the user's
                    ' entries stay for another attempt.
                    txtFromNurses.Value = ""
                    txtNurses.Value = ""
                    txtremarks.Value = ""
                    txtReason.Value = ""
                    hdnreason.Value = ""
                    hdnToNursesUser.Value = ""


                Else
                    RunScript("ShowError('Error','Failed to save');")
                End If
            End If
            If ApprovePatList.Count <> 0 Then
                ' Runs independently of the call above: approvals are still sent even if the
                ' handover save reported failure.
                If objNurseCall.ApprovalMarkingNursingHandover(ApprovePatList) = True Then
                    RunScript("ShowError('Info','Data updated successfully');")
                    txtFromNurses.Value = ""
                    txtNurses.Value = ""
                    txtremarks.Value = ""
                    txtReason.Value = ""
                    hdnreason.Value = ""
                    hdnToNursesUser.Value = ""
                Else
                    RunScript("ShowError('Error','Failed to save');")
                End If
            End If

            ' Rebinding here refreshes the status icons and clears the checkboxes. On the error
            ' path below it also runs after logging.
            LoadPatientList()
        Catch ex As Exception
            Dim objError As New GenFunction
            objError.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
            RunScript("ShowError('Error','Failed to save');")
            LoadPatientList()
        End Try
    End Sub
    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btSave.Click
        Savedata()

        ' Registered without the ready wrapper, after any scripts Savedata registered for this
        ' request.
        RunScript("Setwindow();")


    End Sub

    ''' <summary>
    ''' Runs once per row while RptPatientList binds, so it sees the radio state LoadPatientList
    ''' used. Each row with a handover number makes its own GetHandOverDetails call.
    ''' </summary>
    Protected Sub RptPatientList_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptPatientList.ItemDataBound
        ' Header, footer and separator items have none of these controls, so only data rows are
        ' handled.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objNurseCall As New Cylaza.Mediware.CAS.Domain.NurseCallLogBLL
            If rdBtn_ListAll.Checked Or rdBtn_Handover.Checked Then

                ' A handover number of "N" skips the lookup. Cancel and both status images are
                ' then hidden (the outer else).
                If (CType(e.Item.FindControl("hidHandOverSlno"), HtmlInputHidden).Value <> "N") Then
                    Dim dtHandover As New DataTable
                    dtHandover = objNurseCall.GetHandOverDetails("", Nothing, CType(e.Item.FindControl("hidHandOverSlno"), HtmlInputHidden).Value, CType(e.Item.FindControl("hidPtNo"), HtmlInputHidden).Value)
                    If (dtHandover.Rows.Count > 0) Then
                        CType(e.Item.FindControl("tdFromNurse"), HtmlTableCell).InnerText = dtHandover.Rows(0)("FromNurse").ToString
                        CType(e.Item.FindControl("tdToNurse"), HtmlTableCell).InnerText = dtHandover.Rows(0)("ToNurse").ToString
                        CType(e.Item.FindControl("tdDutyDate"), HtmlTableCell).InnerText = dtHandover.Rows(0)("ndd_dutydate").ToString
                        ' The cancel box appears only when the nurse recorded on the handover is
                        ' the logged-in user and the handover is not yet approved. An approved
                        ' handover hides cancel for everyone.
                        If dtHandover.Rows(0)("ndc_nurseuscode") = HttpContext.Current.Session("UserCode").ToString() AndAlso CType(e.Item.FindControl("hidHandOverSlno"), HtmlInputHidden).Value <> "N" Then
                            If dtHandover.Rows(0)("ApproveStatus").ToString = "Y" Then
                                ' Under the Handover filter the approved image is never switched
                                ' on here, though the marked image is still hidden.
                                If Not rdBtn_Handover.Checked Then
                                    CType(e.Item.FindControl("imgApproved"), HtmlImage).Visible = True
                                End If
                                CType(e.Item.FindControl("chkCancel"), HtmlInputCheckBox).Visible = False
                                CType(e.Item.FindControl("imgMarked"), HtmlImage).Visible = False
                            Else
                                CType(e.Item.FindControl("chkCancel"), HtmlInputCheckBox).Visible = True
                                CType(e.Item.FindControl("imgApproved"), HtmlImage).Visible = False
                                CType(e.Item.FindControl("imgMarked"), HtmlImage).Visible = True
                            End If
                        Else
                            CType(e.Item.FindControl("chkCancel"), HtmlInputCheckBox).Visible = False
                            If dtHandover.Rows(0)("ApproveStatus").ToString = "Y" Then
                                If Not rdBtn_Handover.Checked Then
                                    CType(e.Item.FindControl("imgApproved"), HtmlImage).Visible = True
                                End If
                                CType(e.Item.FindControl("imgMarked"), HtmlImage).Visible = False
                            Else
                                CType(e.Item.FindControl("imgApproved"), HtmlImage).Visible = False
                                CType(e.Item.FindControl("imgMarked"), HtmlImage).Visible = True


                            End If
                        End If
                    Else
                        ' No details row found: both images are hidden, and the cancel box keeps
                        ' the visibility set in the markup.
                        CType(e.Item.FindControl("imgApproved"), HtmlImage).Visible = False
                        CType(e.Item.FindControl("imgMarked"), HtmlImage).Visible = False
                    End If
                Else
                    CType(e.Item.FindControl("chkCancel"), HtmlInputCheckBox).Visible = False
                    CType(e.Item.FindControl("imgApproved"), HtmlImage).Visible = False
                    CType(e.Item.FindControl("imgMarked"), HtmlImage).Visible = False
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Fills the pending-approval table, including remarks, which the main list does not show. It
    ''' acts only while the Pending filter is selected.
    ''' </summary>
    Protected Sub RptApprovalPending_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptApprovalPending.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim objNurseCall As New Cylaza.Mediware.CAS.Domain.NurseCallLogBLL
            If rdBtn_Pending.Checked Then

                If (CType(e.Item.FindControl("hidHandOverSlno"), HtmlInputHidden).Value <> "N") Then
                    Dim dtHandover As New DataTable
                    dtHandover = objNurseCall.GetHandOverDetails("", Nothing, CType(e.Item.FindControl("hidHandOverSlno"), HtmlInputHidden).Value, CType(e.Item.FindControl("hidPtNo"), HtmlInputHidden).Value)
                    If (dtHandover.Rows.Count > 0) Then
                        CType(e.Item.FindControl("tdFromNurse"), HtmlTableCell).InnerText = dtHandover.Rows(0)("FromNurse").ToString
                        CType(e.Item.FindControl("tdToNurse"), HtmlTableCell).InnerText = dtHandover.Rows(0)("ToNurse").ToString
                        CType(e.Item.FindControl("tdDutyDate"), HtmlTableCell).InnerText = dtHandover.Rows(0)("ndd_dutydate").ToString
                        CType(e.Item.FindControl("tdRemarks"), HtmlTableCell).InnerText = dtHandover.Rows(0)("ndc_remarks").ToString
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every filter change rebuilds the list from scratch, switching which repeater is visible and
    ''' rebinding it.
    ''' </summary>
    Protected Sub rdBtn_ListAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdBtn_ListAll.CheckedChanged
        LoadPatientList()
    End Sub

    Protected Sub rdBtn_Pending_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdBtn_Pending.CheckedChanged
        LoadPatientList()
    End Sub
    Protected Sub rdBtn_Handover_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rdBtn_Handover.CheckedChanged
        LoadPatientList()
    End Sub


End Class
