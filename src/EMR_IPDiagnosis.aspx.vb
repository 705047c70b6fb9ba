Imports System
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Web.UI
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain.Extensions

Partial Class EMR_IPDiagnosis
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the doctor's "hide diagnosis message" setting for this request. When True, deleting a
    ''' previous diagnosis skips the confirmation dialog and triggers the hidden delete button
    ''' straight away.
    ''' </summary>
    Dim _IsHideDiagnosisMsg As Boolean = False
    ''' <summary>
    ''' Holds the doctor's "hide prescription columns" setting for this request. Page_Load reads it
    ''' to hide the display-all checkbox.
    ''' </summary>
    Dim _IsHideColumns As Boolean = False
    ''' <summary>
    ''' Shared helper; the event handlers use it mostly to write exceptions to the log file.
    ''' </summary>
    Dim _genfun As New GenFunction


    ''' <summary>
    ''' On first load the page pulls doctor settings, user rights and the diagnosis lists. On a
    ''' postback it only marks the page as changed and runs the client IpadChanges script. In both
    ''' cases the settings flags are read again first.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim gencal As New GenFunction
            ' Must run on every request before the postback branch and before any event handler. A
            ' new page instance starts both flags as False, and rptPrevDiagnosis_ItemCommand and
            ' the checkbox logic below read them.
            MandatoryVeriableSet()
            If IsPostBack = False Then

                gencal.CheckSession()
                'load doctor settings
                Dim Doctors As New DoctorSettingsDto
                Dim DoctorBLL As New SettingsBLL
                ' Settings are keyed by the DoCode request value. MandatoryVeriableSet repeats the
                ' same lookup.
                Doctors = DoctorBLL.GetDoctorSettings(Request("DoCode"))

                chkDispAll.Checked = Doctors.ShowAllDiagnosis

                ' Kept in a hidden field so LoadDiagnosis can compare it with "Y". That decides
                ' whether an empty other-diagnosis box is prefilled from earlier notes.
                hdnDispPrevOtherDiag.Value = Doctors.DisplayPrevOthDiag

                ' The true flag makes RunScript wrap this in document.ready, so the client
                ' function runs once the markup exists.
                RunScript("changeCheckbox();", True)
                ' Must run before LoadDiagnosis. rptPrevDiagnosis_ItemDataBound reads
                ' hdnPrevIcdDelRights while binding to decide whether each remove image is shown.
                LoadSpecificRights()
                LoadDiagnosis()
                ' "N" means no excluded-ICD warning has been confirmed yet.
                ' rptItemSelection_ItemCommand prompts while it is "N" and resets it to "N" after
                ' a confirmed add.
                hdnExclueICDVerified.Value = "N"
            Else
                ' Any postback flags the page as changed. SaveDiagnosis sets it back to "0" after
                ' a successful save.
                hdnChanged.Value = "1"
                gencal.RunScript(Me, " IpadChanges();", True)
            End If

            ' Evaluated on every request, so the checkbox stays hidden across postbacks whenever
            ' the doctor setting is on.
            If _IsHideColumns = True Then
                chkDispAll.Style("display") = "none"
            End If

        Catch ex As Exception
            ' Failures are only logged. The page still renders whatever was bound before the
            ' exception.
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Copies two doctor switches into the page fields. The fields only move from False to True
    ''' here, and a new page instance is created per request, so they always reflect the current
    ''' settings.
    ''' </summary>
    Private Sub MandatoryVeriableSet()
        Try
            Dim Doctors As New DoctorSettingsDto
            Dim DoctorBLL As New SettingsBLL
            Doctors = DoctorBLL.GetDoctorSettings(Request("DoCode"))

            If Doctors.HideDiagnosisMessage = True Then
                _IsHideDiagnosisMsg = True
            End If

            If Doctors.HidePrescriptionColumns = True Then
                _IsHideColumns = True
            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the current selection from the posted rows of rptItemSelection, then appends rows
    ''' from rptPrevDiagnosis and rebinds. It appends every previous row when bAllItems is True,
    ''' otherwise only the ticked ones. Returns True on success, or False after logging and showing
    ''' an error.
    ''' </summary>
    Private Function RepeatItems(ByVal bAllItems As Boolean) As Boolean
        Dim gencal As New GenFunction
        Try
            Dim ItemSubTable As New DataTable
            Dim oDiagnosisBLL As New DiagnosisBLL
            Dim NewRow As DataRow
            Dim iCount = 0
            ' Same twelve columns as the tables built in rptItemSelection_ItemCommand. The item
            ' template therefore finds the same fields whichever method bound it.
            ItemSubTable.Columns.Add("SlNo")
            ItemSubTable.Columns.Add("ICD_DESC")
            ItemSubTable.Columns.Add("ICD_CODE")
            ItemSubTable.Columns.Add("ICD_VERSION")
            ItemSubTable.Columns.Add("ICD_LEVEL")
            ItemSubTable.Columns.Add("ICD_TYPE")
            ItemSubTable.Columns.Add("DGCAT_CODE")
            ItemSubTable.Columns.Add("Favourite")
            ItemSubTable.Columns.Add("ICC_VERSION")
            ItemSubTable.Columns.Add("Removed")
            ItemSubTable.Columns.Add("UserCode")
            ItemSubTable.Columns.Add("IcdExcluded")
            With rptItemSelection

                ' Existing rows are carried over as they are, including rows marked Removed.
                ' Soft-deleted rows stay hidden but are still sent by SaveDiagnosis.
                For i As Integer = 0 To rptItemSelection.Items.Count - 1
                    NewRow = ItemSubTable.NewRow
                    iCount = iCount + 1
                    ' Serial numbers are reassigned 1..n in repeater order on every rebuild, so a
                    ' row's SlNo can change between postbacks.
                    NewRow("SlNo") = iCount
                    NewRow("ICD_DESC") = CType(.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value
                    NewRow("ICD_CODE") = CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value
                    ' Level and type are read from the hidden txtLevel and txtType fields written
                    ' at the last bind, not from the cmbLevel and cmbType dropdowns.
                    NewRow("ICD_LEVEL") = CType(.Items(i).FindControl("txtLevel"), HtmlInputHidden).Value
                    NewRow("ICD_TYPE") = CType(.Items(i).FindControl("txtType"), HtmlInputHidden).Value
                    NewRow("ICD_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                    NewRow("DGCAT_CODE") = CType(.Items(i).FindControl("TxtCatCode"), HtmlInputHidden).Value
                    ' ICC_VERSION is filled from the same txtIcdVersion field as ICD_VERSION.
                    NewRow("ICC_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                    Dim Favourite As HtmlImage = CType(.Items(i).FindControl("imgFav"), HtmlImage)

                    ' A data-fav value of "1", after trimming, gives "Y"; any other value gives
                    ' "N".
                    If Not IsNothing(Favourite.Attributes("data-fav")) And Favourite.Attributes("data-fav").Trim = "1" Then
                        NewRow("Favourite") = "Y"
                    Else
                        NewRow("Favourite") = "N"
                    End If

                    NewRow("Removed") = CType(.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value
                    NewRow("UserCode") = CType(.Items(i).FindControl("hdnUserCode"), HtmlInputHidden).Value
                    NewRow("IcdExcluded") = CType(.Items(i).FindControl("hdnICDExcluded"), HtmlInputHidden).Value
                    ItemSubTable.Rows.Add(NewRow)
                Next
            End With

            ' bAdded records whether any previous row was appended, and iSelected counts how many
            ' were chosen. Together they pick the warning shown below.
            Dim bAdded As Boolean = False
            Dim iSelected As Integer = 0
            With rptPrevDiagnosis
                For i As Integer = 0 To .Items.Count - 1
                    ' In repeat-all mode every previous row is a candidate, whatever the state of
                    ' its checkbox.
                    If bAllItems Or CType(.Items(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked = True Then
                        iSelected = iSelected + 1
                        ' A previous code is skipped when an active row with the same ICD code is
                        ' already in the selection. A row with that code marked Removed does not
                        ' block it, so re-adding a deleted code creates a new row.
                        If ItemSubTable.Select("ICD_CODE='" & CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value & "' AND Removed<>'True'").Count = 0 Then
                            NewRow = ItemSubTable.NewRow
                            iCount = iCount + 1
                            NewRow("SlNo") = iCount
                            NewRow("ICD_DESC") = CType(.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value
                            NewRow("ICD_CODE") = CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value
                            NewRow("ICD_LEVEL") = CType(.Items(i).FindControl("txtLevel"), HtmlInputHidden).Value
                            NewRow("ICD_TYPE") = CType(.Items(i).FindControl("txtType"), HtmlInputHidden).Value
                            NewRow("ICD_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            NewRow("DGCAT_CODE") = CType(.Items(i).FindControl("TxtCatCode"), HtmlInputHidden).Value
                            NewRow("ICC_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            Dim Favourite As HtmlImage = CType(.Items(i).FindControl("imgFav"), HtmlImage)

                            If Not IsNothing(Favourite.Attributes("data-fav")) And Favourite.Attributes("data-fav").Trim = "1" Then
                                NewRow("Favourite") = "Y"
                            Else
                                NewRow("Favourite") = "N"
                            End If

                            ' Appended rows start active and are attributed to the session user,
                            ' not to whoever recorded the earlier diagnosis.
                            NewRow("Removed") = "False"
                            NewRow("UserCode") = Session.Item("Usercode").ToString.Trim
                            ' Excluded status is looked up for this patient, IP number and doctor
                            ' in the "IP" context. It is stored as Y or N so the row template can
                            ' flag it.
                            If oDiagnosisBLL.CheckIfExcludedICD(CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value, Request("pt_no"), Request("IpNo"), Request("DoCode"), "IP") Then
                                NewRow("IcdExcluded") = "Y"
                            Else
                                NewRow("IcdExcluded") = "N"
                            End If
                            ItemSubTable.Rows.Add(NewRow)
                            bAdded = True
                        End If
                    End If
                Next
            End With

            ItemSubTable.AcceptChanges()

            ' Example: two previous rows ticked and both already present gives iSelected 2 and
            ' bAdded False, so "already added" is shown. Nothing ticked gives iSelected 0 and the
            ' "select at least one" warning. Repeat-all never warns.
            If bAllItems = False And bAdded = False And iSelected > 0 Then
                gencal.RunScript(Me, "ShowError('Warning','Diagnosis already added')", False)
            End If
            If bAllItems = False And bAdded = False And iSelected = 0 Then
                gencal.RunScript(Me, "ShowError('Warning','Please select atleast one item to add')", False)
            End If

            ' Rebinding replaces the whole selection list; rptItemSelection_ItemDataBound then
            ' hides rows whose Removed value is "True".
            rptItemSelection.DataSource = ItemSubTable
            rptItemSelection.DataBind()
            Return True


        Catch ex As Exception
            gencal.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Add Diagnosis.');", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the current IP consultation and splits the patient's diagnoses into rows of the
    ''' current note, matched by OPN_KEY, and earlier rows. It binds both repeaters and fills the
    ''' other-diagnosis box. Called on first load and again after every successful save; returns
    ''' False after logging and showing an error.
    ''' </summary>
    Private Function LoadDiagnosis() As Boolean


        Dim objDiagnosisIPSaveBO As New IpDiagnosisBLL
        Dim objDiagnosisBo As New DiagnosisBLL
        Dim objIPConsultationDto As New IPConsultDto
        Dim objIPConsultationBll As New IPConsultBLL
        Dim datVisitDate As Date
        Dim objGenFun As New GenFunction
        Dim dtDiagnosis As New DataTable
        Dim dtAllICD As New DataTable
        Try
            Dim iItemSlNo As Integer = 0
            Dim iCountPrnDiag As Integer = 0
            Dim dsTemp As New DataTable


            ' The admit date must parse as dd/MM/yyyy. Otherwise the exception goes to the catch,
            ' which shows the load error and returns False.
            If Not objGenFun.ConvertToDate(Request("Admitdate"), datVisitDate, "dd/MM/yyyy") Then
                Throw New Exception("Invalid Admit Date")
            End If

            ' The consultation's OpnKey identifies the current IP note, and every split below
            ' compares row OPN_KEY against it. Date.MinValue is passed as the last argument.
            objIPConsultationDto = objIPConsultationBll.GetIPConsultation(Request("IPno"), Request("pt_no"), Request("DoCode"), datVisitDate, Request("CvSlno"), Request("TrSlno"), Date.MinValue)

            ' Previous other-diagnosis text is bound first. That method has its own try/catch, so
            ' a failure there does not stop the rest of the load.
            loadPrevOtherDiagnosis(objIPConsultationDto.OpnKey)

            ' One call returns the patient's diagnoses for this doctor. Slno and Removed are added
            ' so the rows carry the fields the repeater templates and command handlers read back.
            dtDiagnosis = objDiagnosisIPSaveBO.LoadDiagnosis(Request("pt_no"), 0, Nothing, Request("DoCode"), "", "")
            dtDiagnosis.Columns.Add("Slno")
            dtDiagnosis.Columns.Add("Removed")

            ' Rows of the current note are numbered, and principals counted, only when a
            ' consultation key greater than zero exists.
            If objIPConsultationDto.OpnKey > 0 Then
                ' Ordering by ICD_LEVEL ascending puts level 1 first. Slno follows that order, and
                ' iCountPrnDiag counts level-1 rows so the footer default can be set at the end.
                For Each dr In dtDiagnosis.Select("OPN_KEY=" & objIPConsultationDto.OpnKey, "ICD_LEVEL asc")
                    iItemSlNo = iItemSlNo + 1
                    dr("Slno") = iItemSlNo
                    dr("Removed") = "False"
                    If dr("ICD_LEVEL") = 1 Then iCountPrnDiag = iCountPrnDiag + 1

                Next
            End If

            ' Select returns rows of the same table, so the Slno and Removed values just set
            ' appear in the bound items.
            rptItemSelection.DataSource = dtDiagnosis.Select("OPN_KEY=" & objIPConsultationDto.OpnKey, "ICD_LEVEL asc")
            rptItemSelection.DataBind()


            ' Numbering restarts for the earlier notes. The resulting count also decides whether
            ' SelButtonDiv is shown.
            iItemSlNo = 0


            ' Previous rows are numbered newest visit first by VSD_DATE. They are bound below in
            ' OPN_KEY order, so Slno need not follow display order.
            For Each dr In dtDiagnosis.Select("OPN_KEY<>" & objIPConsultationDto.OpnKey, "VSD_DATE desc")
                iItemSlNo = iItemSlNo + 1
                dr("Slno") = iItemSlNo
                dr("Removed") = "False"
            Next
            ' SelButtonDiv is hidden when the patient has no rows from other IP notes, and shown
            ' otherwise.
            If iItemSlNo = 0 Then
                RunScript("$('#SelButtonDiv').hide();", True)
            Else
                RunScript("$('#SelButtonDiv').show();", True)
            End If

            ' Earlier rows are grouped by OPN_KEY descending, then level, then visit date.
            rptPrevDiagnosis.DataSource = dtDiagnosis.Select("OPN_KEY<>" & objIPConsultationDto.OpnKey, "OPN_KEY desc,ICD_LEVEL asc,VSD_DATE desc")
            rptPrevDiagnosis.DataBind()

            ' With no earlier IP diagnoses, the list falls back to OP consultation diagnoses, and
            ' the heading is relabelled with the visit date.
            If rptPrevDiagnosis.Items.Count = 0 Then
                dtDiagnosis = objDiagnosisBo.LoadDiagnosis(Request("pt_no"), 0, "", "")
                If dtDiagnosis.Rows.Count > 0 Then
                    ' The heading date is taken from the first row of the OP result in the order
                    ' LoadDiagnosis returns them.
                    RunScript(";$('#DivPrevDiag').html('Previous Diagnosis From OP Consultation - " & Format(dtDiagnosis.Rows(0).Item("vSd_Date"), "dd/MM/yyyy") & "')", True)
                End If
                ' max(OPN_KEY) is a DataTable aggregate inside the filter, so only rows of the
                ' highest OP note key are listed.
                rptPrevDiagnosis.DataSource = dtDiagnosis.Select("OPN_KEY= max(OPN_KEY)", "OPN_KEY desc,ICD_LEVEL asc,VSD_DATE desc")
                rptPrevDiagnosis.DataBind()
                ' Shown in the fallback branch even when the OP result is empty.
                RunScript("$('#SelButtonDiv').show();", True)

            End If
            ' Counts the bound current rows. On this path none are marked Removed yet.
            hidDiagCount.Value = rptItemSelection.Items.Count
            txtOtherDiagnosis.Value = objIPConsultationDto.IPOthrDiagnosis
            ' Prefill only happens when the current note has no other-diagnosis text and the
            ' doctor setting held in hdnDispPrevOtherDiag is "Y".
            If txtOtherDiagnosis.Value.Length = 0 And hdnDispPrevOtherDiag.Value = "Y" Then
                dtAllICD = objDiagnosisIPSaveBO.GetAllDiagnosis(Request("IPno"), Request("pt_no"))
                ' If the IP source returns rows, the Diagnosis text of the highest other OPN_KEY
                ' with a non-null value is used. If it returns none, the doctor's last OP
                ' OPC_DIAGN is used. When IP rows exist but none qualify, nothing is prefilled.
                If Not dtAllICD Is Nothing AndAlso dtAllICD.Rows.Count > 0 Then

                    Dim drOtherDiag = dtAllICD.Select("OPN_KEY<>" & objIPConsultationDto.OpnKey & " and diagnosis is not null ", "OPN_KEY desc")
                    If drOtherDiag.Length > 0 Then
                        txtOtherDiagnosis.Value = drOtherDiag(0).Item("Diagnosis")
                        'Load last other diagnosis
                    End If

                Else
                    Dim dtOtherDiagnosis As New DataTable
                    Dim objOpConsultationBLL As New OpConsultBLL
                    dtOtherDiagnosis = objOpConsultationBLL.GetLastOtherDiagnosis(Request("pt_no"), Request("DoCode"))
                    If dtOtherDiagnosis.Rows.Count > 0 Then
                        txtOtherDiagnosis.Value = dtOtherDiagnosis.Rows(0).Item("OPC_DIAGN").ToString
                    End If
                End If

            End If

            ' Free-text other diagnosis alone counts as one diagnosis, so hidDiagCount becomes 1
            ' instead of 0.
            If txtOtherDiagnosis.Value <> "" And Val(hidDiagCount.Value) = 0 Then
                hidDiagCount.Value = 1
            End If


            ' The footer is the repeater's last control. When a principal already exists, its
            ' level dropdown defaults to index 1. AddRow stores index plus one, so a new entry
            ' defaults to level 2 rather than 1.
            If iCountPrnDiag >= 1 Then CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("cmbLevel"), HtmlSelect).SelectedIndex = 1
            Return True
        Catch ex As Exception

            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

            RunScript("ShowError('Error','Failed to Load Diagnosis.');", False)

            Return False
        Finally
            ' Disposes whichever table dtDiagnosis last refers to, which is the OP fallback result
            ' when that branch ran. The repeaters are already bound by then.
            dtDiagnosis.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Handles three commands from the current-diagnosis list. AddRow takes the footer entry as a
    ''' new row or as an edit. DeleteRow soft-removes a code, and EditRow copies a row into the
    ''' footer. The list lives only in the posted controls, so each command rebuilds a DataTable
    ''' from them and rebinds.
    ''' </summary>
    Protected Sub rptItemSelection_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptItemSelection.ItemCommand

        Dim dtItemSubTable As New DataTable
        Dim idx As Integer = 0
        Dim NewRow As DataRow
        Dim objDiagnosisBLL As New IpDiagnosisBLL
        Dim objDiagBLL As New DiagnosisBLL
        Dim gencal As New GenFunction
        Dim iCountPrnDiag As Integer = 0
        Try
            ' Cleared first so btSave_Click can tell from "Y" that this call really added the
            ' footer entry. Every early exit leaves it empty.
            Me.ViewState("Added") = ""

            Select Case e.CommandName
                Case "AddRow"
                    With rptItemSelection
                        dtItemSubTable.Columns.Add("SlNo")
                        dtItemSubTable.Columns.Add("ICD_DESC")
                        dtItemSubTable.Columns.Add("ICD_CODE")
                        dtItemSubTable.Columns.Add("ICD_VERSION")
                        dtItemSubTable.Columns.Add("ICD_LEVEL")
                        dtItemSubTable.Columns.Add("ICD_TYPE")
                        dtItemSubTable.Columns.Add("DGCAT_CODE")
                        dtItemSubTable.Columns.Add("Favourite")
                        dtItemSubTable.Columns.Add("ICC_VERSION")
                        dtItemSubTable.Columns.Add("Removed")
                        dtItemSubTable.Columns.Add("UserCode")
                        dtItemSubTable.Columns.Add("IcdExcluded")
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            NewRow = dtItemSubTable.NewRow
                            idx = idx + 1
                            NewRow("SlNo") = idx
                            NewRow("ICD_DESC") = CType(.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value
                            NewRow("ICD_CODE") = CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value
                            ' Unlike RepeatItems and DeleteRow, AddRow reads level and type from
                            ' the dropdowns, so level or type changes made in the list are kept.
                            NewRow("ICD_LEVEL") = CType(.Items(i).FindControl("cmbLevel"), HtmlSelect).Value
                            NewRow("ICD_TYPE") = CType(.Items(i).FindControl("cmbType"), HtmlSelect).Value
                            NewRow("ICD_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            NewRow("DGCAT_CODE") = CType(.Items(i).FindControl("TxtCatCode"), HtmlInputHidden).Value
                            NewRow("ICC_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            Dim Favourite As HtmlImage = CType(.Items(i).FindControl("imgFav"), HtmlImage)
                            If Not IsNothing(Favourite.Attributes("data-fav")) And Favourite.Attributes("data-fav").Trim = "1" Then
                                NewRow("Favourite") = "Y"
                            Else
                                NewRow("Favourite") = "N"
                            End If
                            NewRow("IcdExcluded") = CType(.Items(i).FindControl("hdnICDExcluded"), HtmlInputHidden).Value

                            ' Counts active level-1 rows while copying. A second one stops the
                            ' command with a warning, focuses that row's level dropdown and leaves
                            ' the list unbound and unchanged.
                            If NewRow("ICD_LEVEL") = 1 And CType(.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value <> "True" Then iCountPrnDiag = iCountPrnDiag + 1
                            If iCountPrnDiag > 1 Then
                                RunScript("ShowError('Warning','You can choose only one diagnosis as Principal');", False)
                                CType(.Items(i).FindControl("cmbLevel"), HtmlSelect).Focus()

                                Exit Sub
                            End If

                            NewRow("Removed") = CType(.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value
                            NewRow("UserCode") = CType(.Items(i).FindControl("hdnUserCode"), HtmlInputHidden).Value
                            dtItemSubTable.Rows.Add(NewRow)
                        Next

                        ' The footer is the repeater's last child control; its first child is the
                        ' container holding the entry fields.
                        Dim vFooterItem As Control = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                        'Adding new row in the footer
                        Dim chksave As String = ""
                        ' The excluded-code check comes before the duplicate check. While
                        ' hdnExclueICDVerified is "N", the source and args are parked in session
                        ' and a client confirmation is shown. btnAddExcludedMeds_ServerClick later
                        ' sets the flag to "Y" and replays this handler. That pass resets the
                        ' flag, so the next excluded code is asked about again.
                        If objDiagBLL.CheckIfExcludedICD(CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value, Request("pt_no"), Request("IpNo"), Request("DoCode"), "IP") Then
                            If hdnExclueICDVerified.Value = "N" Then
                                Session("RptrItemSel_ExcICDAdd_Source") = source
                                Session("RptrItemSel_ExcICDAdd_EventArg") = e
                                ' The code and description are JavaScript-encoded because they are
                                ' placed inside a quoted script argument.
                                gencal.RunScript(Me, "ShowExcludedICDValidate('" & HttpUtility.JavaScriptStringEncode(CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value & " : " & CType(vFooterItem.FindControl("txtDiagnosis"), HtmlInputText).Value) & "')", False)
                                Exit Sub
                            Else
                                hdnExclueICDVerified.Value = "N"
                            End If
                        End If

                        ' In edit mode, set by EditRow, a footer hidFooterItemslno that matches a
                        ' rebuilt SlNo means that row is overwritten in place rather than
                        ' appended. SlNo was just renumbered in repeater order, so the match is by
                        ' position in the list.
                        If dtItemSubTable.Select("SlNo='" & CType(vFooterItem.FindControl("hidFooterItemslno"), HtmlInputHidden).Value & "'").Count <> 0 And hdnMode.Value = "E" Then
                            NewRow = dtItemSubTable.Select("SlNo='" & CType(vFooterItem.FindControl("hidFooterItemslno"), HtmlInputHidden).Value & "'").FirstOrDefault
                            chksave = "E"
                        ElseIf dtItemSubTable.Select("ICD_CODE='" & CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value & "' AND Removed<>'True'").Count = 0 Then 'If item not exists then add new row
                            NewRow = dtItemSubTable.NewRow
                            idx += 1
                            ' A new row takes the next serial after the copied rows; with three
                            ' rows copied it gets SlNo 4.
                            NewRow("SlNo") = idx
                        Else
                            RunScript("ShowError('Warning','Diagnosis already added');", False)
                            CType(vFooterItem.FindControl("txtDiagnosis"), HtmlInputText).Focus()

                            'Exit if item exist in the list already
                            Exit Sub
                        End If
                        NewRow("ICD_DESC") = CType(vFooterItem.FindControl("txtDiagnosis"), HtmlInputText).Value
                        NewRow("ICD_CODE") = CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value
                        ' Footer level and type are stored as selected index plus one, so the
                        ' first option becomes 1 and the second 2.
                        NewRow("ICD_LEVEL") = CType(vFooterItem.FindControl("cmbLevel"), HtmlSelect).SelectedIndex + 1
                        NewRow("ICD_TYPE") = CType(vFooterItem.FindControl("cmbType"), HtmlSelect).SelectedIndex + 1
                        NewRow("ICD_VERSION") = CType(vFooterItem.FindControl("txtIcdVersion"), HtmlInputHidden).Value
                        NewRow("DGCAT_CODE") = CType(vFooterItem.FindControl("hidcatCode"), HtmlInputHidden).Value
                        NewRow("ICC_VERSION") = CType(vFooterItem.FindControl("txtIcdVersion"), HtmlInputHidden).Value
                        ' Favourite status for a footer entry comes from the doctor's favourite
                        ' list for this code, not from an image attribute.
                        Dim dtDiag = objDiagnosisBLL.GetDocFavoriteDiagnosis(Request("DoCode").Trim, CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value, "")
                        If Not IsNothing(dtDiag) AndAlso dtDiag.Rows.Count > 0 Then
                            NewRow("Favourite") = "Y"
                        Else
                            NewRow("Favourite") = "N"
                        End If
                        If NewRow("ICD_LEVEL") = 1 Then iCountPrnDiag = iCountPrnDiag + 1
                        NewRow("Removed") = "False"
                        NewRow("UserCode") = Session("UserCode").ToString.Trim
                        ' Both description and code must be non-empty. An edited row is already in
                        ' the table, so it is changed in place and not added again.
                        If NewRow("ICD_DESC").ToString <> String.Empty And NewRow("ICD_CODE").ToString <> String.Empty Then
                            If chksave <> "E" Then
                                dtItemSubTable.Rows.Add(NewRow)
                            End If
                        Else
                            RunScript("ShowError('Warning','Invalid ICD. Please enter valid ICD.');", False)
                            CType(vFooterItem.FindControl("txtDiagnosis"), HtmlInputText).Focus()
                            Exit Sub


                        End If
                        ' Set after the row is added, which works because NewRow refers to the row
                        ' now in the table. This also refreshes the flag on an edited row.
                        If objDiagBLL.CheckIfExcludedICD(CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value, Request("pt_no"), Request("IpNo"), Request("DoCode"), "IP") Then
                            NewRow("IcdExcluded") = "Y"
                        Else
                            NewRow("IcdExcluded") = "N"
                        End If


                        vFooterItem = Nothing

                        dtItemSubTable.AcceptChanges()

                        ' Catches a second principal created by the footer entry itself. Example:
                        ' one active level-1 row plus a footer entry at index 0 gives a count of
                        ' 2, and nothing is rebound.
                        If dtItemSubTable.Select("ICD_LEVEL=1 AND Removed<>'True'").Count > 1 Then
                            RunScript("ShowError('Warning','You can choose only one diagnosis as Principal');", False)

                            Exit Sub
                        End If

                        .DataSource = dtItemSubTable
                        ' Binding creates a fresh, empty footer, so focus and the default level
                        ' below apply to the new footer controls.
                        .DataBind()

                        rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtDiagnosis").Focus()
                        ' Same rule as in LoadDiagnosis: once a principal exists, the footer
                        ' defaults to index 1.
                        If iCountPrnDiag >= 1 Then CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("cmbLevel"), HtmlSelect).SelectedIndex = 1

                        Me.ViewState("Added") = "Y"
                    End With
                ' Soft delete: rows are marked Removed "True" rather than dropped. SaveDiagnosis
                ' still sends them with the flag set, and ItemDataBound hides them.
                Case "DeleteRow"
                    With rptItemSelection
                        dtItemSubTable.Columns.Add("SlNo")
                        dtItemSubTable.Columns.Add("ICD_DESC")
                        dtItemSubTable.Columns.Add("ICD_CODE")
                        dtItemSubTable.Columns.Add("ICD_VERSION")
                        dtItemSubTable.Columns.Add("ICD_LEVEL")
                        dtItemSubTable.Columns.Add("ICD_TYPE")
                        dtItemSubTable.Columns.Add("DGCAT_CODE")
                        dtItemSubTable.Columns.Add("Favourite")
                        dtItemSubTable.Columns.Add("ICC_VERSION")
                        dtItemSubTable.Columns.Add("Removed")
                        dtItemSubTable.Columns.Add("UserCode")
                        dtItemSubTable.Columns.Add("IcdExcluded")

                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            NewRow = dtItemSubTable.NewRow
                            idx = idx + 1
                            ' Matching is by ICD code against the command argument, so every row
                            ' carrying that code is marked, including earlier removed ones.
                            If e.CommandArgument <> CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value Then
                                NewRow("Removed") = CType(.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value
                            Else
                                NewRow("Removed") = "True"
                            End If
                            NewRow("SlNo") = idx
                            NewRow("ICD_DESC") = CType(.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value
                            NewRow("ICD_CODE") = CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value
                            NewRow("ICD_LEVEL") = CType(.Items(i).FindControl("txtLevel"), HtmlInputHidden).Value
                            ' Removed rows are not counted. After deleting the only principal the
                            ' count is 0, and the footer keeps its template default.
                            If NewRow("ICD_LEVEL") = 1 And NewRow("Removed") <> "True" Then iCountPrnDiag = iCountPrnDiag + 1
                            NewRow("ICD_TYPE") = CType(.Items(i).FindControl("txtType"), HtmlInputHidden).Value
                            NewRow("ICD_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            NewRow("DGCAT_CODE") = CType(.Items(i).FindControl("TxtCatCode"), HtmlInputHidden).Value
                            NewRow("ICC_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            Dim Favourite As HtmlImage = CType(.Items(i).FindControl("imgFav"), HtmlImage)
                            If Not IsNothing(Favourite.Attributes("data-fav")) And Favourite.Attributes("data-fav").Trim = "1" Then
                                NewRow("Favourite") = "Y"
                            Else
                                NewRow("Favourite") = "N"
                            End If

                            NewRow("UserCode") = CType(.Items(i).FindControl("hdnUserCode"), HtmlInputHidden).Value
                            'Add NewRow to dtItemSubTable table

                            dtItemSubTable.Rows.Add(NewRow)
                            ' Assigned after Rows.Add, but the row object in the table is updated
                            ' directly, so the value still lands in the table.
                            NewRow("IcdExcluded") = CType(.Items(i).FindControl("hdnICDExcluded"), HtmlInputHidden).Value
                        Next

                        dtItemSubTable.AcceptChanges()

                        .DataSource = dtItemSubTable
                        .DataBind()

                        If iCountPrnDiag >= 1 Then CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("cmbLevel"), HtmlSelect).SelectedIndex = 1

                    End With
                Case Else
                    ' EditRow sets hdnMode to "E" and copies the matching row into the footer.
                    ' That includes hdnItemSlno into hidFooterItemslno, which AddRow uses to find
                    ' the row to overwrite. The list is not rebound here.
                    If e.CommandName = "EditRow" Then
                        hdnMode.Value = "E"
                        With rptItemSelection
                            For i As Integer = 0 To rptItemSelection.Items.Count - 1
                                If e.CommandArgument = CType(rptItemSelection.Items(i).FindControl("txtICD"), HtmlInputHidden).Value Then
                                    Dim vFooterItem As Control = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                                    CType(vFooterItem.FindControl("txtDiagnosis"), HtmlInputText).Value = CType(rptItemSelection.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value
                                    CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value = CType(rptItemSelection.Items(i).FindControl("txtICD"), HtmlInputHidden).Value
                                    ' Selected indexes are copied, not values, so the footer shows
                                    ' the same positions as the row's dropdowns.
                                    CType(vFooterItem.FindControl("cmbLevel"), HtmlSelect).SelectedIndex = CType(rptItemSelection.Items(i).FindControl("cmbLevel"), HtmlSelect).SelectedIndex
                                    CType(vFooterItem.FindControl("cmbType"), HtmlSelect).SelectedIndex = CType(rptItemSelection.Items(i).FindControl("cmbType"), HtmlSelect).SelectedIndex
                                    CType(vFooterItem.FindControl("txtIcdVersion"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                                    CType(vFooterItem.FindControl("hidcatCode"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("TxtCatCode"), HtmlInputHidden).Value


                                    CType(vFooterItem.FindControl("hidFooterItemslno"), HtmlInputHidden).Value = CType(rptItemSelection.Items(i).FindControl("hdnItemSlno"), HtmlInputHidden).Value


                                    vFooterItem = Nothing
                                End If
                            Next
                            rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtDiagnosis").Focus()
                        End With
                    End If
            End Select

        Catch ex As Exception

            ' Any failure in a command leaves the list as last bound and shows one combined
            ' add/remove error.
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Add/Remove Diagnosis.');", False)

        End Try
    End Sub

    ''' <summary>
    ''' Syncs each data row's dropdowns from its hidden level and type fields and hides removed
    ''' rows. Header and footer items are skipped.
    ''' </summary>
    Protected Sub rptItemSelection_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptItemSelection.ItemDataBound

        Try
            If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
                ' txtLevel and txtType carry the bound values. RepeatItems and DeleteRow read
                ' these back, while AddRow and SaveDiagnosis read the dropdowns.
                CType(e.Item.FindControl("cmbLevel"), HtmlSelect).Value = CType(e.Item.FindControl("txtLevel"), HtmlInputHidden).Value
                CType(e.Item.FindControl("cmbType"), HtmlSelect).Value = CType(e.Item.FindControl("txtType"), HtmlInputHidden).Value
                ' Removed rows are only hidden. They remain in the Items collection that the
                ' rebuilding loops and SaveDiagnosis iterate.
                If CType(e.Item.FindControl("hdnRemoved"), HtmlInputHidden).Value = "True" Then
                    e.Item.Visible = False
                End If
            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Blocks saving for a discharged patient and collects every current row, removed ones flagged.
    ''' It enforces a single active principal, builds the consultation data from request values,
    ''' then saves and reloads. Returns False on a block, a validation stop or a failed save.
    ''' </summary>
    Private Function SaveDiagnosis() As Boolean
        Try
            Dim objDiagnosisBO As New IpDiagnosisBLL
            Dim RptIcdSubTable As List(Of DiagnosisDto) = New List(Of DiagnosisDto)()
            Dim DictParaToBackDat As List(Of DiagnosisDto) = New List(Of DiagnosisDto)()
            Dim objPatientDischargedb As New IPDischargeBLL
            Dim objIPConsultationDto As New IPConsultDto
            Dim objIPConsultationBll As New IPConsultBLL
            Dim objGenFun As New GenFunction
            Dim datVisitDate As Date, iCountPrnDiag As Integer = 0


            ' A non-empty result from CheckDischarge is treated as already discharged.
            Dim Discharged As String = objPatientDischargedb.CheckDischarge(Request("IPNo"))
            If Discharged <> "" Then
                RunScript("ShowError('Warning','Patient Already Discharged');", False)
                Return False
            End If

            ' The item count includes hidden removed rows, so a list holding only removed rows
            ' still passes this check.
            If rptItemSelection.Items.Count = 0 And txtOtherDiagnosis.Value = "" Then
                RunScript("ShowError('Warning','No Diagnosis Selected.');", False)
                Return False
            End If

            'For rptIcdItemSelection
            For Idx = 0 To rptItemSelection.Items.Count - 1
                Dim objIcdDto = New DiagnosisDto
                objIcdDto.ICD_Code = CType(rptItemSelection.Items(Idx).FindControl("txtICD"), HtmlInputHidden).Value
                objIcdDto.ICD_Version = CType(rptItemSelection.Items(Idx).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                ' Type and level are taken from the dropdown values shown in the list.
                objIcdDto.Type = CType(rptItemSelection.Items(Idx).FindControl("cmbType"), HtmlSelect).Value
                objIcdDto.Level = CType(rptItemSelection.Items(Idx).FindControl("cmbLevel"), HtmlSelect).Value
                objIcdDto.CatCode = CType(rptItemSelection.Items(Idx).FindControl("TxtCatCode"), HtmlInputHidden).Value
                objIcdDto.Do_Code = Request("DoCode")
                ' Each row keeps the user code stored in its hidden field, so earlier rows keep
                ' the user who added them.
                objIcdDto.UserCode = CType(rptItemSelection.Items(Idx).FindControl("hdnUserCode"), HtmlInputHidden).Value
                If CType(rptItemSelection.Items(Idx).FindControl("hdnRemoved"), HtmlInputHidden).Value = "True" Then
                    objIcdDto.Removed = True
                Else
                    objIcdDto.Removed = False
                End If
                ' Only active level-1 rows count. A second one stops the save before anything is
                ' sent and focuses that row's level dropdown.
                If objIcdDto.Level = 1 And Not objIcdDto.Removed Then iCountPrnDiag = iCountPrnDiag + 1
                If iCountPrnDiag > 1 Then
                    RunScript("ShowError('Warning','You can choose only one diagnosis as Principal');", False)
                    CType(rptItemSelection.Items(Idx).FindControl("cmbLevel"), HtmlSelect).Focus()

                    Return False
                End If
                ' Removed rows are added too with Removed True, so the save call receives
                ' deletions along with kept rows.
                RptIcdSubTable.Add(objIcdDto)


            Next


            If objGenFun.ConvertToDate(Request("AdmitDate"), datVisitDate, "dd/MM/yyyy") = False Then
                Throw New Exception("Invalid Admit Date")
            End If

            objIPConsultationDto.DoctorCode = Request("DoCode")
            ' The visit serial number is filled from the IpNo request value.
            objIPConsultationDto.VisitSlNo = Request("IpNo")
            objIPConsultationDto.PatientNo = Request("pt_no")
            objIPConsultationDto.CVSlno = Request("CvSlno")

            objIPConsultationDto.TRSlno = Request("TrSlno")

            objIPConsultationDto.VisitDate = datVisitDate
            objIPConsultationDto.UserCode = Session("UserCode")
            ' Single quotes in the free text are doubled before it is passed to the save.
            objIPConsultationDto.IPOthrDiagnosis = txtOtherDiagnosis.Value.Replace("'", "''")

            ' DictParaToBackDat stays empty in this method and is passed to Save as is. Any
            ' collected row, a positive hidDiagCount or other-diagnosis text lets the save go
            ' ahead.
            If RptIcdSubTable.Count > 0 Or hidDiagCount.Value > 0 Or txtOtherDiagnosis.Value <> "" Or DictParaToBackDat.Count > 0 Then
                If (objDiagnosisBO.Save(RptIcdSubTable, objIPConsultationDto, DictParaToBackDat) = True) Then
                    RunScript("ShowSuccess();", False)
                    hdnChanged.Value = "0"
                    ' After a save, hidDiagCount is 1 when any row was sent and 0 otherwise. The
                    ' free-text rule below can raise 0 to 1.
                    If RptIcdSubTable.Count > 0 Then
                        hidDiagCount.Value = 1
                    Else
                        hidDiagCount.Value = 0
                    End If

                    If txtOtherDiagnosis.Value <> "" And Val(hidDiagCount.Value) = 0 Then
                        hidDiagCount.Value = 1
                    End If
                    ' Reloading rebinds from the database, so removed rows drop out and serials
                    ' are renumbered.
                    LoadDiagnosis()

                    Return True


                Else
                    ' A False result from Save shows no message here.
                    Return False
                End If
            Else
                ' With nothing to save, the method returns True and resets hidConfirm to "0".
                RunScript("ShowError('Warning','No Data to Save')", False)
                hidConfirm.Value = "0"
                Return True
            End If
        Catch ex As Exception

            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Save Diagnosis.');", False)
            Return False
        Finally
            ' Runs on every exit path, including the early returns, so the save button is always
            ' re-enabled.
            RunScript("$('#btSave').removeAttr('disabled');")

        End Try


    End Function

    ''' <summary>
    ''' Checks discharge again; if discharged, it shows a warning and keeps the save button
    ''' disabled. If the footer holds both a description and a code, the entry is added first by
    ''' replaying the footer's imgAdd command. The save then runs only if that add set ViewState
    ''' "Added" to "Y", so a rejected or pending entry stops the save.
    ''' </summary>
    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSave.Click
        Try

            Dim objPatientDischargedb As New IPDischargeBLL
            Dim Discharged As String = objPatientDischargedb.CheckDischarge(Request("IPNo"))
            If Discharged <> "" Then
                RunScript("ShowError('Warning','Patient Already Discharged');", False)
                RunScript("$('#btSave').attr('disabled', 'disabled'); ", True)
                Exit Sub
            End If

            Dim vFooterItem As Control = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
            If CType(vFooterItem.FindControl("txtDiagnosis"), HtmlInputText).Value <> "" And CType(vFooterItem.FindControl("txtICD"), HtmlInputText).Value <> "" Then
                Dim imgbutton As ImageButton = CType(vFooterItem.FindControl("imgAdd"), ImageButton)
                Dim eventargument As CommandEventArgs = New CommandEventArgs(imgbutton.CommandName, imgbutton.CommandArgument)
                ' The args are built from the footer item, the image button and its CommandName
                ' and CommandArgument, so the handler branches as if the button had been clicked.
                Dim eva As RepeaterCommandEventArgs = New RepeaterCommandEventArgs(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1), imgbutton, eventargument)
                rptItemSelection_ItemCommand(imgbutton, eva)
                ' When the add stops for the excluded-code prompt, no save happens here. The
                ' confirmed replay in btnAddExcludedMeds_ServerClick only adds the row.
                If Me.ViewState("Added") = "Y" Then
                    SaveDiagnosis()
                    Me.ViewState("Added") = ""
                End If
            Else
                SaveDiagnosis()
            End If
            vFooterItem = Nothing
            ' Re-enables the save button after both the add-then-save and plain save paths.
            RunScript("$('#btSave').removeAttr('disabled');")

        Catch ex As Exception

            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Appends only the ticked previous diagnoses.
    ''' </summary>
    Protected Sub btnRepeatSelected_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRepeatSelected.ServerClick
        RepeatItems(False)
    End Sub
    ''' <summary>
    ''' Appends every previous diagnosis, without the ticked/none warnings.
    ''' </summary>
    Protected Sub btnRepeatAll_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRepeatAll.ServerClick
        RepeatItems(True)
    End Sub

    ''' <summary>
    ''' Registers a client script block. The key joins the current time to the second with an Rnd
    ''' value, so several scripts registered in the same request get separate keys instead of being
    ''' dropped as duplicates.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            ' Wrapping defers the script until the document is ready.
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Handles removal of an earlier diagnosis in two passes. The first pass shows a confirmation
    ''' dialog, or triggers the hidden delete button directly when the doctor hides messages. A pass
    ''' with hidConfirm other than "0" marks the row Removed and rebinds. Only DeleteRow is handled.
    ''' </summary>
    Protected Sub rptPrevDiagnosis_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptPrevDiagnosis.ItemCommand
        Dim subtable As New DataTable
        Dim NewSubTableRow As DataRow
        Dim gencal As New GenFunction
        Dim sText As String
        Try
            subtable.Columns.Add("VSD_DATE")
            subtable.Columns.Add("DoctorName")
            subtable.Columns.Add("ICD_DESC")
            subtable.Columns.Add("ICD_CODE")
            subtable.Columns.Add("Favourite")
            subtable.Columns.Add("ICC_VERSION")
            subtable.Columns.Add("ICD_LEVEL")
            subtable.Columns.Add("ICD_VERSION")
            subtable.Columns.Add("DGCAT_CODE")
            subtable.Columns.Add("OPN_KEY")
            subtable.Columns.Add("Removed")
            subtable.Columns.Add("ICD_TYPE")
            subtable.Columns.Add("Mod")

            Select Case e.CommandName

                Case "DeleteRow"

                    With rptPrevDiagnosis
                        subtable.Clear()
                        ' The argument is split on ";". The first part is matched against
                        ' hidOpnKey and the second against txtICD.
                        Dim slnoarray As String() = e.CommandArgument.ToString.Split(";")

                        For i As Integer = 0 To rptPrevDiagnosis.Items.Count - 1
                            sText = ""
                            NewSubTableRow = subtable.NewRow

                            NewSubTableRow("Removed") = CType(.Items(i).FindControl("hidRemoved"), HtmlInputHidden).Value
                            If slnoarray(0) = CType(.Items(i).FindControl("hidOpnKey"), HtmlInputHidden).Value And slnoarray(1) = CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value Then
                                ' With messages hidden, the keys go into the hidden fields and
                                ' btnhidItemCommand is clicked client-side. That handler deletes
                                ' in the database and rebinds, so this one exits without
                                ' rebinding.
                                If _IsHideDiagnosisMsg = True Then

                                    hidPrevOPNKey.Value = slnoarray(0).ToString.Trim
                                    hidprevIcd.Value = slnoarray(1).ToString.Trim

                                    RunScript("$('#btnhidItemCommand').click();", True)
                                    Exit Sub
                                End If
                                If hidConfirm.Value = "0" Then '' in-order to prevent recursive calling for this method in second pass a value stored as 1 and passed to the method
                                    gencal.RunScript(Me, "$('#DivCon').html('');", True)
                                    sText = "<h4>Are you sure to delete diagnosis <h4>"
                                    ' The description and code are HTML-encoded here, and the
                                    ' whole message is JavaScript-encoded below, because it is
                                    ' injected through jQuery html() inside a quoted string.
                                    sText = sText + "<span>" + HttpUtility.HtmlEncode(CType(.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value.Replace("'", "")) + "(" + HttpUtility.HtmlEncode(CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value) + ") ? </span>"
                                    gencal.RunScript(Me, "$('#DivCon').html('" + HttpUtility.JavaScriptStringEncode(sText) + "');", True)
                                    gencal.RunScript(Me, "$('#dialogDelete').dialog('open');", True)
                                    ' The keys are also written client-side into hidPrevOPNKey and
                                    ' hidprevIcd, which btnhidItemCommand_ServerClick reads.
                                    gencal.RunScript(Me, "$('#hidPrevOPNKey').val('" + HttpUtility.JavaScriptStringEncode(slnoarray(0)) + "');", True)
                                    gencal.RunScript(Me, "$('#hidprevIcd').val('" + HttpUtility.JavaScriptStringEncode(slnoarray(1)) + "');", True)
                                    ' The event source and args are kept in session under "sender"
                                    ' and "object".
                                    Session("sender") = source
                                    Session("object") = e
                                    Exit Sub
                                Else

                                    sText = ""
                                    ' This pass only hides the row in the rebound list. It does
                                    ' not call DeleteDiagnosis.
                                    NewSubTableRow("Removed") = "True"
                                    hidConfirm.Value = "0" 'set hidden value as 0, to allow future operations

                                End If

                            End If
                            ' All other fields come from per-row hidden fields, so the rebound
                            ' list matches what was shown.
                            NewSubTableRow("VSD_DATE") = CType(.Items(i).FindControl("hidVSDDate"), HtmlInputHidden).Value
                            NewSubTableRow("ICD_DESC") = CType(.Items(i).FindControl("txtDiagnosis"), HtmlInputHidden).Value
                            NewSubTableRow("ICD_CODE") = CType(.Items(i).FindControl("txtICD"), HtmlInputHidden).Value
                            NewSubTableRow("Favourite") = CType(.Items(i).FindControl("hidFavourite"), HtmlInputHidden).Value
                            NewSubTableRow("ICC_VERSION") = CType(.Items(i).FindControl("hidICCVersion"), HtmlInputHidden).Value

                            NewSubTableRow("ICD_LEVEL") = CType(.Items(i).FindControl("txtLevel"), HtmlInputHidden).Value
                            NewSubTableRow("ICD_VERSION") = CType(.Items(i).FindControl("txtIcdVersion"), HtmlInputHidden).Value
                            NewSubTableRow("DGCAT_CODE") = CType(.Items(i).FindControl("TxtCatCode"), HtmlInputHidden).Value
                            NewSubTableRow("OPN_KEY") = CType(.Items(i).FindControl("hidOpnKey"), HtmlInputHidden).Value
                            NewSubTableRow("DoctorName") = CType(.Items(i).FindControl("hidDoctorName"), HtmlInputHidden).Value
                            NewSubTableRow("ICD_TYPE") = CType(.Items(i).FindControl("txtType"), HtmlInputHidden).Value
                            NewSubTableRow("Mod") = CType(.Items(i).FindControl("hidMode"), HtmlInputHidden).Value
                            subtable.Rows.Add(NewSubTableRow)
                        Next

                        ' Rebinding runs rptPrevDiagnosis_ItemDataBound, which hides the row just
                        ' marked Removed.
                        rptPrevDiagnosis.DataSource = subtable.Select()
                        rptPrevDiagnosis.DataBind()
                    End With

            End Select

        Catch ex As Exception

            gencal.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Hides removed rows, and hides each remove image when hdnPrevIcdDelRights is "N".
    ''' </summary>
    Protected Sub rptPrevDiagnosis_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptPrevDiagnosis.ItemDataBound
        Try

            If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
                If (CType(e.Item.FindControl("hidRemoved"), HtmlInputHidden).Value = "True") Then
                    e.Item.Visible = False
                End If

                If hdnPrevIcdDelRights.Value = "N" Then
                    CType(e.Item.FindControl("imgRemove"), Image).Visible = False
                End If
            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub
    ''' <summary>
    ''' Performs the database delete of an earlier diagnosis, then refreshes only the previous list
    ''' using the same selection and OP fallback as LoadDiagnosis.
    ''' </summary>
    Protected Sub btnhidItemCommand_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnhidItemCommand.ServerClick
        Dim dtPreviousDiagnosis As DataTable
        Dim objDiagnosisBLL As New IpDiagnosisBLL
        Dim objIPConsultationDto As New IPConsultDto
        Dim objIPConsultationBll As New IPConsultBLL
        Dim objOPDiagBll As New DiagnosisBLL
        Dim objGenFun As New GenFunction
        dtPreviousDiagnosis = New DataTable
        Dim datVisitDate As Date
        Try
            Dim lngOpnKey As Long
            Dim strIcdCode As String

            ' CLng throws on an empty or non-numeric value. The catch then shows the delete
            ' failure.
            lngOpnKey = CLng(hidPrevOPNKey.Value)
            strIcdCode = hidprevIcd.Value
            ' Rights are re-read from the menu data here, so the check below uses the server's
            ' result rather than the posted hdnPrevIcdDelRights value.
            LoadSpecificRights()

            ' Delete only runs with a non-zero note key, a non-empty code and the delete right.
            If lngOpnKey <> 0 And strIcdCode <> "" And hdnPrevIcdDelRights.Value = "Y" Then
                If objDiagnosisBLL.DeleteDiagnosis(lngOpnKey, strIcdCode) Then

                    ' Resets the confirmation flag so the next delete starts again from the dialog
                    ' pass.
                    hidConfirm.Value = "0"
                    If objGenFun.ConvertToDate(Request("Admitdate"), datVisitDate, "dd/MM/yyyy") = False Then
                        Throw New Exception("Invalid Admit Date")
                    End If
                    objIPConsultationDto = objIPConsultationBll.GetIPConsultation(Request("IPno"), Request("pt_no"), Request("DoCode"), datVisitDate, Request("CvSlno"), Request("TrSlno"), Date.MinValue)
                    dtPreviousDiagnosis = objDiagnosisBLL.LoadDiagnosis(Request("pt_no"), 0, Nothing, Request("DoCode"), "", "")
                    dtPreviousDiagnosis.Columns.Add("Slno")
                    dtPreviousDiagnosis.Columns.Add("Removed")

                    rptPrevDiagnosis.DataSource = dtPreviousDiagnosis.Select("OPN_KEY<>" & objIPConsultationDto.OpnKey, "OPN_KEY desc,ICD_LEVEL asc,VSD_DATE desc")
                    rptPrevDiagnosis.DataBind()
                    ' Same OP fallback as in LoadDiagnosis when no earlier IP diagnoses remain.
                    If rptPrevDiagnosis.Items.Count = 0 Then
                        dtPreviousDiagnosis = objOPDiagBll.LoadDiagnosis(Request("pt_no"), 0, "", "")
                        If dtPreviousDiagnosis.Rows.Count > 0 Then
                            RunScript(";$('#DivPrevDiag').html('Previous Diagnosis From OP Consultation - " & Format(dtPreviousDiagnosis.Rows(0).Item("vSd_Date"), "dd/MM/yyyy") & "')", True)
                        End If
                        rptPrevDiagnosis.DataSource = dtPreviousDiagnosis.Select("OPN_KEY= max(OPN_KEY)", "OPN_KEY desc,ICD_LEVEL asc,VSD_DATE desc")
                        rptPrevDiagnosis.DataBind()
                    End If

                End If
            End If

        Catch ex As Exception

            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Delete Diagnosis.');", False)

        End Try
    End Sub

    ''' <summary>
    ''' Replays the AddRow command parked in session once the user confirms an excluded ICD. Setting
    ''' the flag to "Y" first makes the handler skip the prompt. The stored args only steer the
    ''' command branch; the footer values added are read from the current page's repeater.
    ''' </summary>
    Protected Sub btnAddExcludedMeds_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddExcludedMeds.ServerClick
        Try
            Dim objsender As Object = Session("RptrItemSel_ExcICDAdd_Source")
            Dim objeentargs As System.Web.UI.WebControls.RepeaterCommandEventArgs = Session("RptrItemSel_ExcICDAdd_EventArg")
            hdnExclueICDVerified.Value = "Y"
            rptItemSelection_ItemCommand(objsender, objeentargs)
        Catch ex As Exception

            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    ''' <summary>
    ''' Sets hdnPrevIcdDelRights to "N", then to "Y" if the user's menu data for this module
    ''' contains CMENU_UNIQUEID "PREVICDDELETE". On error it returns False with the right left at
    ''' "N".
    ''' </summary>
    Private Function LoadSpecificRights() As Boolean
        Dim dtusermenu As New DataTable
        Dim drMenu As DataRow
        Dim objMenuBO As New MenuBLL
        Try
            hdnPrevIcdDelRights.Value = "N"
            ' The lookup uses the session's HoCode, UserCode and UserName with the Cmodule request
            ' value.
            dtusermenu = objMenuBO.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), Request("Cmodule"), "S", "")

            If dtusermenu.Rows.Count > 0 Then
                For Each drMenu In dtusermenu.Select
                    If drMenu("CMENU_UNIQUEID") = "PREVICDDELETE" Then
                        hdnPrevIcdDelRights.Value = "Y"
                    End If
                Next
            End If

            Return True
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Binds earlier IP other-diagnosis text for the patient using the given note key. Both
    ''' branches bind the same table, so an empty result clears the repeater.
    ''' </summary>
    Sub loadPrevOtherDiagnosis(ByVal nOpnKey As Long)
        Dim dtPrevOtherDiagnosis As New DataTable
        Dim objIpDiagnosisBLL As New IpDiagnosisBLL

        Try
            dtPrevOtherDiagnosis = objIpDiagnosisBLL.LoadPreviousIPOtherDiag(Request("Pt_no"), nOpnKey)
            If dtPrevOtherDiagnosis.Rows.Count > 0 Then
                rptPrevOtherDiag.DataSource = dtPrevOtherDiagnosis
                rptPrevOtherDiag.DataBind()
            Else
                rptPrevOtherDiag.DataSource = dtPrevOtherDiagnosis
                rptPrevOtherDiag.DataBind()
            End If
        Catch ex As Exception
            _genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
