Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>One ICD row of a consultation (table consultation_icd).</summary>
    Public Class DiagnosisDto
        Public Property ICD_Code As String
        Public Property ICD_Version As String
        ''' <summary>1 Provisional, 2 Final.</summary>
        Public Property Type As Integer
        ''' <summary>1 Principal, 2 Secondary.</summary>
        Public Property Level As Integer
        Public Property CatCode As String
        Public Property Do_Code As String
        Public Property UserCode As String
        ''' <summary>True: the row is deleted on save.</summary>
        Public Property Removed As Boolean
    End Class
End Namespace
