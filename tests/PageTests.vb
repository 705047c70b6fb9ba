Imports Xunit

''' <summary>The IP Diagnosis page's jobs, used over HTTP against the started site as a browser posts back.</summary>
Public Class PageTests
    ''' <summary>
    ''' Counts consultations by doctor and CV serial only, so a test can prove a repeated Save
    ''' creates no second row.
    ''' </summary>
    Private Shared Function Consultations(ByVal doCode As String, ByVal cvSlno As String) As Long
        Return CLng(Browser.Scalar("SELECT count(*) FROM consultation WHERE do_code = @p0 AND cv_slno = @p1", doCode, cvSlno))
    End Function

    ''' <summary>
    ''' Renders each saved ICD row of visit IP2001 as code, colon, level then type, sorted by code
    ''' and comma-joined; for example I10 at level 1, type 1 gives "I10:11", and no rows give "".
    ''' </summary>
    Private Shared Function SavedCodes(ByVal doCode As String, ByVal cvSlno As String) As String
        Return CStr(Browser.Scalar("SELECT COALESCE(string_agg(i.icd_code || ':' || i.icd_level || i.icd_type, ',' ORDER BY i.icd_code), '') FROM consultation c JOIN consultation_icd i USING (opn_key) WHERE c.visit_no = 'IP2001' AND c.do_code = @p0 AND c.cv_slno = @p1", doCode, cvSlno))
    End Function

    <Fact>
    Public Sub OpenShowsTheConsultationThePreviousListsAndTheSettings()
        ' D002's consultation on this admission already holds J18.9, so the current list shows it
        ' and its other-diagnosis text.
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D002"))
        Assert.Equal({"J18.9"}, b.Codes())
        Assert.Contains("I10", b.Codes("rptPrevDiagnosis"))
        Assert.Equal("Cough and fever for 3 days", b.Fields("txtOtherDiagnosis"))
        Assert.Contains("Poorly controlled BP on admission", b.Fields.Values)
        ' D002's settings hide the show-all checkbox; D001's settings show it.
        Assert.False(b.Fields.ContainsKey("chkDispAll"))
        ' The previous-list row for I10 renders a remove button under the name the Row helper
        ' derives.
        Assert.Contains("name=""" & b.Row("I10", "imgRemove", "rptPrevDiagnosis") & """", b.Html)
        ' the doctor's settings: D001 shows all diagnoses
        Assert.True(New Browser().Open(Browser.Page("PT1001", "IP2001", "D001")).Fields.ContainsKey("chkDispAll"))
    End Sub

    <Fact>
    Public Sub OpenFallsBackToTheOPHistoryAndPrefillsOtherDiagnosis()
        ' PT1002 has no earlier IP diagnosis, so the previous list falls back to the OP
        ' consultation, titled with its visit date; OP rows get no remove button.
        Dim b = New Browser().Open(Browser.Page("PT1002", "IP2002", "D001", "05/12/2026"))
        Assert.Contains("Previous Diagnosis From OP Consultation - 15/11/2026", b.Html)
        Assert.Equal({"J45.9", "R50.9"}, b.Codes("rptPrevDiagnosis"))
        Assert.DoesNotContain("$imgRemove""", b.Html)
        ' D001 does not prefill the other-diagnosis text.
        Assert.Equal("", b.Fields("txtOtherDiagnosis"))
        ' DisplayPrevOthDiag Y: the admission's latest text, or without one the doctor's last OP text
        Dim latest = Browser.Scalar("SELECT other_diagnosis FROM consultation WHERE visit_no = 'IP2001' AND other_diagnosis <> '' ORDER BY opn_key DESC LIMIT 1")
        ' With the prefill setting, the text is the admission's latest non-empty text by highest
        ' opn_key.
        Assert.Equal(latest, New Browser().Open(Browser.Page("PT1001", "IP2001", "D002", cvSlno:="3")).Fields("txtOtherDiagnosis"))
        ' PT1002 has no IP text, so D002's last OP text is used.
        Assert.Equal("Seasonal allergic rhinitis", New Browser().Open(Browser.Page("PT1002", "IP2002", "D002", "05/12/2026")).Fields("txtOtherDiagnosis"))
    End Sub

    <Fact>
    Public Sub OpenRefusesABadAdmitDateAndAnUnsignedUser()
        ' An admit date in year-month-day form fails to parse, and the page reports the load
        ' failure instead of showing data.
        Assert.Contains("ShowError('Error','Failed to Load Diagnosis.')", New Browser().Open(Browser.Page("PT1001", "IP2001", "D002", "2026-12-01")).Html)
        ' Passing Nothing as the user opens the page unsigned, which redirects to the login page.
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D002"), Nothing)
        Assert.Equal("/Login.aspx", b.Address.AbsolutePath)
    End Sub

    <Fact>
    Public Sub AddRowAddsTheEntryAndKeepsItsRules()
        ' Each test uses its own CV serial, so its consultation and saved rows never collide with
        ' another test's.
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="11"))
        b.Add("I10", "Essential (primary) hypertension", "Principal")
        Assert.Equal({"I10"}, b.Codes())
        ' A Principal row binds level "1", and after it is added the entry's level defaults to
        ' Secondary.
        Assert.Equal("1", b.Fields(b.Row("I10", "cmbLevel")))
        Assert.Contains("data-fav=""1""", b.Html)
        Assert.Equal("Secondary", b.Fields(b.Entry("cmbLevel")))
        ' A duplicate code, an empty code and a second Principal are each refused with a warning,
        ' and the list stays unchanged.
        Assert.Contains("ShowError('Warning','Diagnosis already added')", b.Add("I10", "Essential (primary) hypertension").Html)
        Assert.Contains("ShowError('Warning','Invalid ICD. Please enter valid ICD.')", b.Add("", "").Html)
        Assert.Contains("ShowError('Warning','You can choose only one diagnosis as Principal')", b.Add("E11.9", "Type 2 diabetes", "Principal").Html)
        Assert.Equal({"I10"}, b.Codes())
    End Sub

    <Fact>
    Public Sub AnExcludedICDIsAddedOnlyWhenConfirmed()
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="12"))
        b.Add("F10.2", "Alcohol dependence, patient's own words")
        Assert.Contains("ShowExcludedICDValidate('F10.2 : Alcohol dependence, patient\u0027s own words')", b.Html)
        Assert.Empty(b.Codes())
        ' The dialog's confirm posts this button, which adds the held entry and marks it with an
        ' Excluded ICD title.
        b.Post("btnAddExcludedMeds")
        Assert.Equal({"F10.2"}, b.Codes())
        Assert.Contains("title='Excluded ICD'", b.Html)
    End Sub

    <Fact>
    Public Sub EditRowChangesTheRowInPlace()
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="13"))
        b.Add("I10", "Essential (primary) hypertension", "Principal").Add("E11.9", "Type 2 diabetes mellitus", "Secondary")
        ' Edit loads the row into the entry, so re-adding the same code replaces it in place
        ' rather than warning of a duplicate; type Final binds "2".
        b.Post(image:=b.Row("E11.9", "imgEdit"))
        Assert.Equal("E11.9", b.Fields(b.Entry("txtICD")))
        b.Add("E11.9", "Type 2 diabetes mellitus", "Secondary", "Final")
        Assert.Equal({"I10", "E11.9"}, b.Codes())
        Assert.Equal("2", b.Fields(b.Row("E11.9", "cmbType")))
    End Sub

    <Fact>
    Public Sub RemovedRowsGoNowAndFromTheDatabaseOnSave()
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="14"))
        ' Save writes both rows: I10 at level 1 type 1, N18.3 at level 2 type 1.
        b.Add("I10", "Essential (primary) hypertension", "Principal").Add("N18.3", "Chronic kidney disease", "Secondary").Post("btSave")
        Assert.Equal("I10:11,N18.3:21", SavedCodes("D001", "14"))
        ' Delete removes the row from the page at once, but the database keeps it until the next
        ' Save.
        b.Post(image:=b.Row("N18.3", "imgDelete"))
        Assert.Equal({"I10"}, b.Codes())
        b.Post("btSave")
        Assert.Contains("ShowSuccess();", b.Html)
        Assert.Equal("I10:11", SavedCodes("D001", "14"))
        ' a removed Principal no longer counts: a new row, or a row set to Principal, takes its place
        b.Post(image:=b.Row("I10", "imgDelete"))
        ' A removed Principal no longer counts, so a new Principal is accepted.
        b.Add("E11.9", "Type 2 diabetes mellitus", "Principal")
        Assert.Equal({"E11.9"}, b.Codes())
        ' Removing the unsaved E11.9 and setting N18.3 to level 1 leaves N18.3 as the only
        ' Principal.
        b.Add("N18.3", "Chronic kidney disease", "Secondary").Post(image:=b.Row("E11.9", "imgDelete"))
        b.Fields(b.Row("N18.3", "cmbLevel")) = "1"
        b.Post("btSave")
        ' E11.9 was never saved and I10 was removed, so only N18.3 remains, now at level 1.
        Assert.Equal("N18.3:11", SavedCodes("D001", "14"))
        ' Re-adding a code that was just removed is not treated as a duplicate.
        b.Post(image:=b.Row("N18.3", "imgDelete")).Add("N18.3", "Chronic kidney disease", "Principal")
        Assert.Equal({"N18.3"}, b.Codes())
    End Sub

    <Fact>
    Public Sub RepeatJoinsPreviousRowsOnce()
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="15"))
        ' Repeating with no row ticked warns and adds nothing.
        Assert.Contains("ShowError('Warning','Please select atleast one item to add')", b.Post("btnRepeatSelected").Html)
        ' A ticked checkbox posts "on", as a browser would.
        b.Fields(b.Row("I10", "chkSelect", "rptPrevDiagnosis")) = "on"
        b.Post("btnRepeatSelected")
        Assert.Equal({"I10"}, b.Codes())
        ' Repeating the same ticked row again is refused as a duplicate.
        Assert.Contains("ShowError('Warning','Diagnosis already added')", b.Post("btnRepeatSelected").Html)
        b.Post("btnRepeatAll")
        ' Repeat All joins each distinct previous code once and skips I10, which is already
        ' present.
        Assert.Equal(b.Codes("rptPrevDiagnosis").Distinct().Count(), b.Codes().Count)
        Assert.Equal(1, Enumerable.Count(b.Codes(), Function(c) c = "I10"))
        ' a removed row stays removed through a repeat, so Save deletes it
        b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="19"))
        b.Add("N18.3", "Chronic kidney disease", "Secondary").Add("J44.1", "COPD with acute exacerbation", "Secondary").Post("btSave")
        b.Post(image:=b.Row("N18.3", "imgDelete"))
        b.Fields(b.Row("I10", "chkSelect", "rptPrevDiagnosis")) = "on"
        ' The repeated I10 keeps its previous row's level and type (1 and 2), and the removed
        ' N18.3 stays removed through the repeat, so Save deletes it.
        b.Post("btnRepeatSelected").Post("btSave")
        Assert.Equal("I10:12,J44.1:21", SavedCodes("D001", "19"))
    End Sub

    <Fact>
    Public Sub APreviousDiagnosisIsDeletedAfterConfirmation()
        ' Seeds a saved consultation with two codes for D001 under serial 16, so the next page
        ' lists them as previous diagnoses.
        Call New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="16")).Add("N39.0", "Urinary tract infection", "Principal").Add("K29.7", "Gastritis", "Secondary").Post("btSave")
        ' D001 asks first; the dialog's Yes posts the hidden button with the row's key
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001"))
        b.Post(image:=b.Row("N39.0", "imgRemove", "rptPrevDiagnosis"))
        ' D001's page only opens the confirm dialog; the saved rows are untouched until the hidden
        ' button is posted.
        Assert.Contains("$('#dialogDelete').dialog('open');", b.Html)
        Assert.Equal("K29.7:21,N39.0:11", SavedCodes("D001", "16"))
        ' Reads the consultation key from the script the server emitted to fill the hidden field.
        Dim key = System.Text.RegularExpressions.Regex.Match(b.Html, "\$\('#hidPrevOPNKey'\)\.val\('(\d+)'\)").Groups(1).Value
        b.Fields("hidPrevOPNKey") = key
        b.Fields("hidprevIcd") = "N39.0"
        ' Posting the hidden button deletes only that ICD from that consultation; K29.7 stays.
        b.Post("btnhidItemCommand")
        Assert.Equal("K29.7:21", SavedCodes("D001", "16"))
        Assert.DoesNotContain("N39.0", b.Codes("rptPrevDiagnosis"))
        ' without the PREVICDDELETE right there is no delete button, and a posted key deletes nothing
        Dim d = New Browser().Open(Browser.Page("PT1001", "IP2001", "D002"), "DOCTOR1")
        Assert.DoesNotContain("$imgRemove""", d.Html)
        d.Fields("hidPrevOPNKey") = key
        d.Fields("hidprevIcd") = "K29.7"
        d.Post("btnhidItemCommand")
        Assert.Equal("K29.7:21", SavedCodes("D001", "16"))
        ' D002 hides the message: the server fills the key and clicks the hidden button itself
        b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D002"))
        ' With D002's settings the server fills the key and scripts the hidden button's click, so
        ' posting that button completes the delete without a dialog.
        b.Post(image:=b.Row("K29.7", "imgRemove", "rptPrevDiagnosis"))
        Assert.Contains("$('#btnhidItemCommand').click();", b.Html)
        b.Post("btnhidItemCommand")
        Assert.Equal("", SavedCodes("D001", "16"))
    End Sub

    <Fact>
    Public Sub SaveStoresTheListAndTheTextAndCreatesTheConsultationOnce()
        Dim b = New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="17"))
        b.Add("J44.1", "COPD with acute exacerbation", "Principal")
        ' The entry is filled but not added; Save still stores it as a Secondary row, giving
        ' R50.9:21.
        b.Fields(b.Entry("txtICD")) = "R50.9"
        b.Fields(b.Entry("txtDiagnosis")) = "Fever, unspecified"
        ' Apostrophes and double quotes in the text must be stored exactly as typed.
        b.Fields("txtOtherDiagnosis") = "Patient's wife: ""night sweats"""
        b.Post("btSave")
        Assert.Contains("ShowSuccess();", b.Html)
        Assert.Equal("J44.1:11,R50.9:21", SavedCodes("D001", "17"))
        Assert.Equal("Patient's wife: ""night sweats""", Browser.Scalar("SELECT other_diagnosis FROM consultation WHERE visit_no = 'IP2001' AND do_code = 'D001' AND cv_slno = '17'"))
        ' A second Save updates the same consultation, so the count stays at one.
        b.Post("btSave")
        Assert.Equal(1L, Consultations("D001", "17"))
        Assert.Equal({"J44.1", "R50.9"}, New Browser().Open(Browser.Page("PT1001", "IP2001", "D001", cvSlno:="17")).Codes())
    End Sub

    <Fact>
    Public Sub SaveRefusesADischargedAdmissionAndAnEmptyList()
        ' IP2003 is already discharged, so Save is refused and no consultation is written for it.
        Dim b = New Browser().Open(Browser.Page("PT1003", "IP2003", "D001", "01/11/2026"))
        b.Add("I10", "Essential (primary) hypertension", "Principal").Post("btSave")
        Assert.Contains("ShowError('Warning','Patient Already Discharged')", b.Html)
        Assert.Equal(0L, CLng(Browser.Scalar("SELECT count(*) FROM consultation WHERE visit_no = 'IP2003'")))
        ' The fifth argument is the CV serial; saving an empty list is refused, and no
        ' consultation is created.
        b = New Browser().Open(Browser.Page("PT1002", "IP2002", "D001", "05/12/2026", "18"))
        Assert.Contains("ShowError('Warning','No Diagnosis Selected.')", b.Post("btSave").Html)
        Assert.Equal(0L, Consultations("D001", "18"))
    End Sub
End Class
