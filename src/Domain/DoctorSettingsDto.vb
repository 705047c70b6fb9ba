Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A doctor's screen settings (table doctors).</summary>
    Public Class DoctorSettingsDto
        Public Property ShowAllDiagnosis As Boolean
        Public Property HideDiagnosisMessage As Boolean
        Public Property HidePrescriptionColumns As Boolean
        ''' <summary>"Y" prefills Other Diagnosis from earlier consultations.</summary>
        Public Property DisplayPrevOthDiag As String = "N"
    End Class
End Namespace
