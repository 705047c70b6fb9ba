Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    Public Class IPConsultBLL
        ''' <summary>
        ''' Save in IpDiagnosisBLL runs this inside its transaction with ExecuteScalar, so opn_key
        ''' must stay the first column; with several matches the newest key wins.
        ''' </summary>
        Friend Const FindSql As String = "SELECT opn_key, COALESCE(other_diagnosis, '') FROM consultation WHERE mode = 'IP' AND visit_no = @p0 AND pt_no = @p1 AND do_code = @p2 AND cv_slno = @p3 AND tr_slno = @p4 ORDER BY opn_key DESC LIMIT 1"

        ''' <summary>The doctor's consultation in the admission for the CV/TR serials; OpnKey 0 when there is none yet.</summary>
        Public Function GetIPConsultation(ByVal ipNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal visitDate As Date, ByVal cvSlno As String, ByVal trSlno As String, ByVal consultDate As Date) As IPConsultDto
            Dim consult As New IPConsultDto With {.VisitSlNo = ipNo, .PatientNo = ptNo, .DoctorCode = doCode, .VisitDate = visitDate, .CVSlno = cvSlno, .TRSlno = trSlno}
            ' Values are bound in @p0..@p4 order: admission, patient, doctor, CV serial, TR
            ' serial.
            Dim dt As DataTable = Db.Table(FindSql, ipNo, ptNo, doCode, cvSlno, trSlno)
            If dt.Rows.Count > 0 Then
                ' With no row, OpnKey keeps 0 and IPOthrDiagnosis its "" default; COALESCE in the
                ' query keeps CStr from meeting NULL.
                consult.OpnKey = CLng(dt.Rows(0)(0))
                consult.IPOthrDiagnosis = CStr(dt.Rows(0)(1))
            End If
            Return consult
        End Function
    End Class
End Namespace
