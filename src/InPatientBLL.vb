Imports System.Data
Imports Npgsql
Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Inpatient admissions and their notes, read from the hospital database.
    ''' </summary>
    Public Class InPatientBLL

#Region "Function"
        ''' <summary>
        ''' Row 0 is the patient's latest admission because the rows are sorted by admit_date,
        ''' newest first. A patient with no admissions gives an empty table.
        ''' </summary>
        Public Function GetPatientAdmissonsList(ByVal ptNo As String) As DataTable
            Return GetDataTable("SELECT ip_no FROM ip_admission WHERE pt_no = @ptNo ORDER BY admit_date DESC", New NpgsqlParameter("ptNo", ptNo))
        End Function

        ''' <summary>
        ''' YearAge counts whole years from birth to the admission date, not to today. For example,
        ''' born 1990-03-15 and admitted 2025-02-10 gives 34, because that year's birthday had not
        ''' yet come. An unmatched number gives an empty table.
        ''' </summary>
        Public Function GetInPatientInfo(ByVal ipNo As String) As DataTable
            Return GetDataTable("SELECT p.patient_name AS PatientName, date_part('year', age(a.admit_date, p.birth_date)) AS YearAge, p.sex AS Sex, " &
                                "a.bed_no AS BedNo, a.admit_date AS AdmitDate, a.doctor_name AS DoctorName " &
                                "FROM ip_admission a JOIN patient p ON p.pt_no = a.pt_no WHERE a.ip_no = @ipNo", New NpgsqlParameter("ipNo", ipNo))
        End Function

        ''' <summary>
        ''' Only the calendar day of admitDate matters, since both sides are cast to date. A time of
        ''' 16:45 therefore still matches an admission at 08:00 on the same day.
        ''' </summary>
        Public Function GetPatient_AdmissionTreatmentSummary(ByVal ptNo As String, ByVal admitDate As Date, ByVal ipNo As String) As DataTable
            Dim strSql As String = "SELECT n.complaints AS Complaints, n.followup AS Followup, n.history AS History, n.opn_respiration, n.opn_pulse, n.opn_sbp, n.opn_dbp, " &
                                   "n.opn_temprature, n.opn_weight, n.general_exam AS GeneralExam, n.local_exam AS LocalExam, n.diagnosis AS Diagnosis, n.adm_isolation, " &
                                   "n.adm_vitalsign, n.adm_diet, n.adm_activity, n.plan_treatment, n.adm_cost " &
                                   "FROM admission_notes n JOIN ip_admission a ON a.ip_no = n.ip_no WHERE a.pt_no = @ptNo AND a.admit_date::date = @admitDate::date"
            ' In Visual Basic, Nothing compares equal to "" here. So both an empty and a missing
            ' ipNo leave out the ip_no filter, and the query returns notes for every admission of
            ' the patient that day.
            If ipNo <> "" Then
                strSql &= " AND a.ip_no = @ipNo"
            End If
            Return GetDataTable(strSql, New NpgsqlParameter("ptNo", ptNo), New NpgsqlParameter("admitDate", admitDate), New NpgsqlParameter("ipNo", ipNo))
        End Function

        ''' <summary>
        ''' Each call opens its own connection from the "ConnectionString" setting. The Using blocks
        ''' dispose the connection and command whether Fill succeeds or throws, and a query with no
        ''' rows returns an empty table.
        ''' </summary>
        Private Function GetDataTable(ByVal strSql As String, ByVal ParamArray parameters() As NpgsqlParameter) As DataTable
            Dim dt As New DataTable
            Using con As New NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString)
                Using cmd As New NpgsqlCommand(strSql, con)
                    cmd.Parameters.AddRange(parameters)
                    Dim da As New NpgsqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function
#End Region
    End Class
End Namespace
