Namespace Cylaza.Sysatro.CAS.Core
    Public Class IPDischargeBLL
        ''' <summary>The admission's discharge date as dd/MM/yyyy; "" while the patient is not discharged.</summary>
        Public Function CheckDischarge(ByVal ipNo As String) As String
            Dim dt As DataTable = Db.Table("SELECT to_char(discharge_date, 'DD/MM/YYYY') FROM ip_admission WHERE ip_no = @p0 AND discharge_date IS NOT NULL", ipNo)
            If dt.Rows.Count = 0 Then Return ""
            Return CStr(dt.Rows(0)(0))
        End Function
    End Class
End Namespace
