Namespace Cylaza.Sysatro.CAS.Core
    Public Class DiagnosisBLL
        ''' <summary>
        ''' The ICD rows of a patient's consultations of one mode (@p0 patient, @p1 mode), with the columns the
        ''' diagnosis lists bind. Favourite is for the doctor @p2, or for the consultation's doctor when @p2 is NULL;
        ''' IcdExcluded for the insurer of an IP consultation's admission.
        ''' </summary>
        Friend Const RowsSql As String =
            "SELECT c.opn_key AS ""OPN_KEY"", c.vsd_date AS ""VSD_DATE"", d.do_name AS ""DoctorName"", m.icd_desc AS ""ICD_DESC"", " &
            "i.icd_code AS ""ICD_CODE"", i.icd_version AS ""ICD_VERSION"", i.icd_version AS ""ICC_VERSION"", i.icd_level AS ""ICD_LEVEL"", " &
            "i.icd_type AS ""ICD_TYPE"", i.dgcat_code AS ""DGCAT_CODE"", CASE WHEN f.icd_code IS NULL THEN 'N' ELSE 'Y' END AS ""Favourite"", " &
            "CASE WHEN x.icd_code IS NULL THEN 'N' ELSE 'Y' END AS ""IcdExcluded"", i.user_code AS ""UserCode"", c.mode::text AS ""Mod"" " &
            "FROM consultation c JOIN consultation_icd i ON i.opn_key = c.opn_key JOIN icd_master m ON m.icd_code = i.icd_code " &
            "JOIN doctors d ON d.do_code = c.do_code " &
            "LEFT JOIN doctor_favourite_icd f ON f.do_code = COALESCE(@p2, c.do_code) AND f.icd_code = i.icd_code " &
            "LEFT JOIN ip_admission a ON c.mode = 'IP' AND a.ip_no = c.visit_no " &
            "LEFT JOIN insurer_excluded_icd x ON x.insurer_code = a.insurer_code AND x.icd_code = i.icd_code " &
            "WHERE c.pt_no = @p0 AND c.mode = @p1"

        ''' <summary>Whether the ICD is excluded by the insurer of the patient's admission (IP) visitNo.</summary>
        Public Function CheckIfExcludedICD(ByVal icdCode As String, ByVal ptNo As String, ByVal visitNo As String, ByVal doCode As String, ByVal opIp As String) As Boolean
            Return Db.Table("SELECT 1 FROM ip_admission a JOIN insurer_excluded_icd x ON x.insurer_code = a.insurer_code WHERE @p3 = 'IP' AND a.ip_no = @p0 AND a.pt_no = @p1 AND x.icd_code = @p2",
                            visitNo, ptNo, icdCode, opIp).Rows.Count > 0
        End Function

        ''' <summary>The ICD rows of the patient's OP consultations, newest first, with Removed "False".</summary>
        Public Function LoadDiagnosis(ByVal ptNo As String, ByVal opnKey As Long, ByVal doCode As String, ByVal icdCode As String) As DataTable
            Return Db.Table("SELECT q.*, 'False' AS ""Removed"" FROM (" & RowsSql & ") q ORDER BY ""VSD_DATE"" DESC, ""OPN_KEY"" DESC, ""ICD_LEVEL""",
                            ptNo, "OP", Nothing)
        End Function

        ''' <summary>
        ''' The ICD master entries whose description holds the filter (mode ICDDESC) or whose code starts with it
        ''' (ICDCODE): all of them, or only the doctor's favourites; at most 50, with Favourite Y/N for the doctor.
        ''' </summary>
        Public Function GetDiagnosisList(ByVal filter As String, ByVal mode As String, ByVal doCode As String, ByVal allIcds As Boolean) As DataTable
            Return Db.Table("SELECT m.icd_code AS ""ICD_CODE"", m.icd_desc AS ""ICD_DESC"", m.icd_version AS ""ICD_VERSION"", m.dgcat_code AS ""DGCAT_CODE"", " &
                            "CASE WHEN f.icd_code IS NULL THEN 'N' ELSE 'Y' END AS ""Favourite"" FROM icd_master m " &
                            "LEFT JOIN doctor_favourite_icd f ON f.do_code = @p2 AND f.icd_code = m.icd_code " &
                            "WHERE (@p3 OR f.icd_code IS NOT NULL) AND CASE WHEN @p1 = 'ICDCODE' THEN m.icd_code ILIKE @p0 || '%' ELSE m.icd_desc ILIKE '%' || @p0 || '%' END " &
                            "ORDER BY m.icd_code LIMIT 50",
                            If(filter, ""), mode, doCode, allIcds)
        End Function
    End Class
End Namespace
