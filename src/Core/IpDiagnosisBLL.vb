Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    Public Class IpDiagnosisBLL
        ''' <summary>The ICD rows of all the patient's IP consultations; Favourite for the doctor doCode.</summary>
        Public Function LoadDiagnosis(ByVal ptNo As String, ByVal opnKey As Long, ByVal visitDate As Object, ByVal doCode As String, ByVal icdCode As String, ByVal filter As String) As DataTable
            Return Db.Table(DiagnosisBLL.RowsSql & " ORDER BY c.vsd_date DESC, c.opn_key DESC, i.icd_level", ptNo, "IP", doCode)
        End Function

        ''' <summary>OPN_KEY and other-diagnosis text (Diagnosis, NULL when empty) of the admission's consultations.</summary>
        Public Function GetAllDiagnosis(ByVal ipNo As String, ByVal ptNo As String) As DataTable
            Return Db.Table("SELECT opn_key AS ""OPN_KEY"", NULLIF(other_diagnosis, '') AS ""Diagnosis"" FROM consultation WHERE mode = 'IP' AND visit_no = @p0 AND pt_no = @p1 ORDER BY opn_key DESC",
                            ipNo, ptNo)
        End Function

        ''' <summary>The other-diagnosis texts of the patient's IP consultations but opnKey: VSD_DATE, DOC_NAME, DIAGNOSIS.</summary>
        Public Function LoadPreviousIPOtherDiag(ByVal ptNo As String, ByVal opnKey As Long) As DataTable
            Return Db.Table("SELECT c.vsd_date AS ""VSD_DATE"", d.do_name AS ""DOC_NAME"", c.other_diagnosis AS ""DIAGNOSIS"" FROM consultation c JOIN doctors d ON d.do_code = c.do_code " &
                            "WHERE c.mode = 'IP' AND c.pt_no = @p0 AND c.opn_key <> @p1 AND COALESCE(c.other_diagnosis, '') <> '' ORDER BY c.vsd_date DESC, c.opn_key DESC",
                            ptNo, opnKey)
        End Function

        ''' <summary>The doctor's favourite ICDs; only icdCode's when it is not empty.</summary>
        Public Function GetDocFavoriteDiagnosis(ByVal doCode As String, ByVal icdCode As String, ByVal filter As String) As DataTable
            Return Db.Table("SELECT m.icd_code AS ""ICD_CODE"", m.icd_desc AS ""ICD_DESC"", m.icd_version AS ""ICD_VERSION"", m.dgcat_code AS ""DGCAT_CODE"" " &
                            "FROM doctor_favourite_icd f JOIN icd_master m ON m.icd_code = f.icd_code WHERE f.do_code = @p0 AND (@p1 = '' OR f.icd_code = @p1) ORDER BY m.icd_code",
                            doCode, If(icdCode, ""))
        End Function

        ''' <summary>Adds the ICD to the doctor's favourites (favourite True) or takes it off.</summary>
        Public Sub SetFavouriteDiagnosis(ByVal doCode As String, ByVal icdCode As String, ByVal favourite As Boolean)
            If favourite Then
                Db.Execute("INSERT INTO doctor_favourite_icd VALUES (@p0, @p1) ON CONFLICT DO NOTHING", doCode, icdCode)
            Else
                Db.Execute("DELETE FROM doctor_favourite_icd WHERE do_code = @p0 AND icd_code = @p1", doCode, icdCode)
            End If
        End Sub

        ''' <summary>
        ''' In one transaction: creates the doctor's consultation of the admission on its first save, else updates
        ''' its other diagnosis and user; then deletes each Removed ICD row and inserts or updates the others.
        ''' </summary>
        Public Function Save(ByVal diagnoses As List(Of DiagnosisDto), ByVal consult As IPConsultDto, ByVal backDated As List(Of DiagnosisDto)) As Boolean
            ' The page doubles apostrophes for SQL built as text; the values here go in as parameters.
            Dim otherDiagnosis As String = If(consult.IPOthrDiagnosis, "").Replace("''", "'")
            Using cn = Db.Connect(), tx = cn.BeginTransaction()
                Dim found As Object = Db.Command(cn, tx, IPConsultBLL.FindSql, {consult.VisitSlNo, consult.PatientNo, consult.DoctorCode, consult.CVSlno, consult.TRSlno}).ExecuteScalar()
                Dim opnKey As Long
                If found Is Nothing Then
                    opnKey = CLng(Db.Command(cn, tx, "INSERT INTO consultation (mode, pt_no, visit_no, do_code, vsd_date, cv_slno, tr_slno, other_diagnosis, user_code) VALUES ('IP', @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7) RETURNING opn_key",
                        {consult.PatientNo, consult.VisitSlNo, consult.DoctorCode, consult.VisitDate, consult.CVSlno, consult.TRSlno, otherDiagnosis, consult.UserCode}).ExecuteScalar())
                Else
                    opnKey = CLng(found)
                    Db.Command(cn, tx, "UPDATE consultation SET other_diagnosis = @p1, user_code = @p2 WHERE opn_key = @p0", {opnKey, otherDiagnosis, consult.UserCode}).ExecuteNonQuery()
                End If
                For Each diagnosis As DiagnosisDto In diagnoses
                    If diagnosis.Removed Then
                        Db.Command(cn, tx, "DELETE FROM consultation_icd WHERE opn_key = @p0 AND icd_code = @p1", {opnKey, diagnosis.ICD_Code}).ExecuteNonQuery()
                    Else
                        Db.Command(cn, tx, "INSERT INTO consultation_icd VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) ON CONFLICT (opn_key, icd_code) DO UPDATE SET " &
                                   "icd_version = EXCLUDED.icd_version, icd_level = EXCLUDED.icd_level, icd_type = EXCLUDED.icd_type, dgcat_code = EXCLUDED.dgcat_code, user_code = EXCLUDED.user_code",
                                   {opnKey, diagnosis.ICD_Code, diagnosis.ICD_Version, diagnosis.Level, diagnosis.Type, diagnosis.CatCode, diagnosis.UserCode}).ExecuteNonQuery()
                    End If
                Next
                tx.Commit()
            End Using
            Return True
        End Function

        ''' <summary>Deletes one ICD row of a consultation; True when a row was deleted.</summary>
        Public Function DeleteDiagnosis(ByVal opnKey As Long, ByVal icdCode As String) As Boolean
            Return Db.Execute("DELETE FROM consultation_icd WHERE opn_key = @p0 AND icd_code = @p1", opnKey, icdCode) > 0
        End Function
    End Class
End Namespace
