Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    Public Class SettingsBLL
        ''' <summary>The doctor's settings; the defaults for a doctor not on file.</summary>
        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Dim settings As New DoctorSettingsDto
            ' The columns are read by position below, so this SELECT list and the four assignments
            ' must stay in the same order.
            Dim dt As DataTable = Db.Table("SELECT show_all_diagnosis, hide_diagnosis_message, hide_prescription_columns, display_prev_oth_diag FROM doctors WHERE do_code = @p0", doCode)
            ' A doctor not on file keeps the DTO's defaults: all three flags False and
            ' DisplayPrevOthDiag "N".
            If dt.Rows.Count > 0 Then
                settings.ShowAllDiagnosis = CBool(dt.Rows(0)(0))
                settings.HideDiagnosisMessage = CBool(dt.Rows(0)(1))
                settings.HidePrescriptionColumns = CBool(dt.Rows(0)(2))
                settings.DisplayPrevOthDiag = CStr(dt.Rows(0)(3))
            End If
            Return settings
        End Function
    End Class
End Namespace
