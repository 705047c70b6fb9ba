Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>One in-patient consultation (table consultation, mode IP).</summary>
    Public Class IPConsultDto
        ''' <summary>The consultation's key; 0 while none is saved.</summary>
        Public Property OpnKey As Long
        Public Property IPOthrDiagnosis As String = ""
        Public Property DoctorCode As String
        ''' <summary>The IP number of the admission.</summary>
        Public Property VisitSlNo As String
        Public Property PatientNo As String
        Public Property CVSlno As String
        Public Property TRSlno As String
        Public Property VisitDate As Date
        Public Property UserCode As String
    End Class
End Namespace
