Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports Xunit

''' <summary>The business layer's rules, against the seeded PostgreSQL database.</summary>
Public Class BusinessLayerTests
    ''' <summary>
    ''' Builds a diagnosis entry for doctor D001 and user ADMIN, with ICD version 10 and category
    ''' "X" fixed, so each test only varies the code, level (1 is Principal, 2 Secondary), type and
    ''' Removed flag.
    ''' </summary>
    Private Shared Function Icd(ByVal code As String, ByVal level As Integer, ByVal type As Integer, Optional ByVal removed As Boolean = False) As DiagnosisDto
        Return New DiagnosisDto With {.ICD_Code = code, .ICD_Version = "10", .Level = level, .Type = type, .CatCode = "X", .Do_Code = "D001", .UserCode = "ADMIN", .Removed = removed}
    End Function

    <Fact>
    Public Sub SaveCreatesThenUpdatesTheConsultationAndItsRows()
        Dim consults As New IPConsultBLL
        Dim diagnoses As New IpDiagnosisBLL
        ' Re-queries on each call, so every use sees the database as it stands; an OpnKey of 0
        ' means no consultation matches the visit, patient, doctor, date and serial numbers.
        Dim find = Function() consults.GetIPConsultation("IP2001", "PT1001", "D001", #12/1/2026#, "51", "1", Date.MinValue)
        ' Nothing exists yet for these keys, so the first Save below must insert the consultation.
        Assert.Equal(0L, find().OpnKey)
        Dim consult As New IPConsultDto With {.DoctorCode = "D001", .VisitSlNo = "IP2001", .PatientNo = "PT1001", .CVSlno = "51", .TRSlno = "1", .VisitDate = #12/1/2026#, .UserCode = "ADMIN", .IPOthrDiagnosis = "Patient''s BP"}
        ' The third argument is an empty list; with no consultation found, this call creates one
        ' and inserts both rows under its key.
        Assert.True(diagnoses.Save(New List(Of DiagnosisDto) From {Icd("I10", 1, 1), Icd("F10.2", 2, 1)}, consult, New List(Of DiagnosisDto)))
        Dim saved = find()
        Assert.NotEqual(0L, saved.OpnKey)
        Assert.Equal("Patient's BP", saved.IPOthrDiagnosis)
        ' Filters the patient's list to the new consultation and sorts by ICD_LEVEL, so I10 (level
        ' 1) comes before F10.2 (level 2).
        Dim rows = diagnoses.LoadDiagnosis("PT1001", 0, Nothing, "D001", "", "").Select("OPN_KEY=" & saved.OpnKey, "ICD_LEVEL")
        Assert.Equal({"I10", "F10.2"}, rows.Select(Function(r) r("ICD_CODE")))
        Assert.Equal({"N", "Y"}, rows.Select(Function(r) r("IcdExcluded")))

        consult.IPOthrDiagnosis = "Changed"
        ' The second save must update rather than insert: the OpnKey stays the same, I10 takes
        ' type 2 and the Removed F10.2 row is deleted.
        Assert.True(diagnoses.Save(New List(Of DiagnosisDto) From {Icd("I10", 1, 2), Icd("F10.2", 2, 1, removed:=True)}, consult, New List(Of DiagnosisDto)))
        Assert.Equal(saved.OpnKey, find().OpnKey)
        Assert.Equal("Changed", find().IPOthrDiagnosis)
        rows = diagnoses.LoadDiagnosis("PT1001", 0, Nothing, "D001", "", "").Select("OPN_KEY=" & saved.OpnKey)
        Assert.Equal("I10", Assert.Single(rows)("ICD_CODE"))
        Assert.Equal(2, rows(0)("ICD_TYPE"))
    End Sub

    <Fact>
    Public Sub DiagnosisListsCarryTheFlagsAndColumnsThePageBinds()
        Dim ip = New IpDiagnosisBLL().LoadDiagnosis("PT1001", 0, Nothing, "D002", "", "")
        ' These are the columns the page binds; a missing one fails with its name as the message.
        For Each column In {"OPN_KEY", "VSD_DATE", "DoctorName", "ICD_DESC", "ICD_CODE", "ICD_VERSION", "ICC_VERSION", "ICD_LEVEL", "ICD_TYPE", "DGCAT_CODE", "Favourite", "IcdExcluded", "UserCode", "Mod"}
            Assert.True(ip.Columns.Contains(column), column)
        Next
        ' The IP list has no Removed column, while the OP list below carries one as the string
        ' "False".
        Assert.False(ip.Columns.Contains("Removed"))
        Assert.Equal("Y", ip.Select("OPN_KEY=2 AND ICD_CODE='J18.9'")(0)("Favourite"))
        Assert.Equal("N", ip.Select("OPN_KEY=1 AND ICD_CODE='I10'")(0)("Favourite"))
        Assert.Equal("IP", ip.Rows(0)("Mod"))

        ' The OP list keeps its returned order and tags each row "OP", where the IP list tags
        ' "IP".
        Dim op = New DiagnosisBLL().LoadDiagnosis("PT1002", 0, "", "")
        Assert.Equal({"J45.9", "R50.9", "A09"}, op.Rows.Cast(Of DataRow).Select(Function(r) r("ICD_CODE")))
        Assert.Equal(#11/15/2026#, op.Rows(0)("VSD_DATE"))
        Assert.Equal("False", op.Rows(0)("Removed"))
        Assert.Equal("OP", op.Rows(0)("Mod"))
        Assert.Equal("N", op.Rows(0)("IcdExcluded"))

        Dim prev = New IpDiagnosisBLL().LoadPreviousIPOtherDiag("PT1001", 2)
        ' The last row carries the seeded doctor's display name, and VSD_DATE comes back as a
        ' Date, not text.
        Assert.Equal("Dr. Anil Kumar", prev.Rows(prev.Rows.Count - 1)("DOC_NAME"))
        Assert.IsType(Of Date)(prev.Rows(0)("VSD_DATE"))
        Assert.Equal("Wheeze on exertion", New OpConsultBLL().GetLastOtherDiagnosis("PT1002", "D001").Rows(0)("OPC_DIAGN"))
    End Sub

    <Fact>
    Public Sub AdmissionChecksAndRights()
        Dim discharge As New IPDischargeBLL
        ' An admission not yet discharged gives an empty string; a discharged one gives its
        ' discharge date as text.
        Assert.Equal("", discharge.CheckDischarge("IP2001"))
        Assert.Equal("08/11/2026", discharge.CheckDischarge("IP2003"))
        Dim check As New DiagnosisBLL
        Assert.True(check.CheckIfExcludedICD("F10.2", "PT1001", "IP2001", "D001", "IP"))
        Assert.False(check.CheckIfExcludedICD("I10", "PT1001", "IP2001", "D001", "IP"))
        ' Exclusion depends on the patient and visit as well as the code: F10.2 is not excluded
        ' for PT1003.
        Assert.False(check.CheckIfExcludedICD("F10.2", "PT1003", "IP2003", "D001", "IP"))
        Dim menu As New MenuBLL
        ' Only ADMIN under H01 gets the PREVICDDELETE right; DOCTOR1 lacks it, and under H02 even
        ' ADMIN gets no rows.
        Assert.Equal({"PREVICDDELETE"}, menu.GetUserMenuData("H01", "ADMIN", "Admin", "EMR", "S", "").Rows.Cast(Of DataRow).Select(Function(r) r("CMENU_UNIQUEID")))
        Assert.DoesNotContain("PREVICDDELETE", menu.GetUserMenuData("H01", "DOCTOR1", "Doctor", "EMR", "S", "").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CMENU_UNIQUEID"))))
        Assert.Equal(0, menu.GetUserMenuData("H02", "ADMIN", "Admin", "EMR", "S", "").Rows.Count)
    End Sub
End Class
