Namespace Cylaza.Sysatro.CAS.Core
    Public Class OpConsultBLL
        ''' <summary>The other-diagnosis text (OPC_DIAGN) of the patient's last OP consultation with the doctor that has one.</summary>
        Public Function GetLastOtherDiagnosis(ByVal ptNo As String, ByVal doCode As String) As DataTable
            Return Db.Table("SELECT other_diagnosis AS ""OPC_DIAGN"" FROM consultation WHERE mode = 'OP' AND pt_no = @p0 AND do_code = @p1 AND COALESCE(other_diagnosis, '') <> '' ORDER BY vsd_date DESC, opn_key DESC LIMIT 1",
                            ptNo, doCode)
        End Function
    End Class
End Namespace
