Imports System.Data
Imports Cylaza.Mediware.CAS.Domain
#Region "NS_AdmitHistoryPhycExamTreatmentPlan"
Public Class NS_AdmitHistoryPhycExamTreatmentPlan
    Inherits System.Web.UI.Page

#Region "Function"
    ''' <summary>
    ''' Builds the admission history, examination and treatment plan page by filling bracketed
    ''' placeholders in an HTML template with patient and admission data, saving the result under
    ''' the PR folder and showing it in PatientRecordDiv; any exception is logged and leaves the div
    ''' unset.
    ''' </summary>
    Private Sub loadAdmitHistoryPhysiExamTreatment()
        Dim objInpatient As New InPatientBLL
        Dim dtHistory As New DataTable
        Dim dtPatientInfo As New DataTable
        Dim dtPatientAdmission As New DataTable
        Try
            Dim strContent As String = ""
            Dim directoryPath As String = Server.MapPath("~") & "\Html\"
            Dim objFile As New System.IO.FileInfo(directoryPath & "HistoryExamnAndTreatPlan.html")
            Dim sr As System.IO.StreamReader = objFile.OpenText()
            ' The whole template is read and HTML-decoded before any Replace call, so the
            ' bracketed tokens below must be present in the decoded text or they are left
            ' untouched.
            strContent = Server.HtmlDecode(sr.ReadToEnd())
            sr.Close()
            ' Request("IpNo") searches every request collection, but the Else branch reads only
            ' QueryString; without IpNo, the first admission row for the patient number supplies
            ' the IP number.
            If Request("IpNo") Is Nothing Then
                dtPatientAdmission = objInpatient.GetPatientAdmissonsList(Request("Pt_No"))
                ' With no admission rows, dtPatientInfo stays an empty table, so the patient block
                ' and the history block are both skipped and the template keeps its tokens.
                If dtPatientAdmission.Rows.Count > 0 Then
                    dtPatientInfo = objInpatient.GetInPatientInfo(dtPatientAdmission.Rows(0).Item("IP_NO").ToString())
                    strContent = strContent.Replace("[IPNO]", dtPatientAdmission.Rows(0).Item("IP_NO").ToString())
                End If
            Else
                dtPatientInfo = objInpatient.GetInPatientInfo(Request.QueryString("IpNo").ToString())
                ' The query string value is HTML-encoded before it goes into the page, while the
                ' lookup on the line above receives it unencoded.
                strContent = strContent.Replace("[IPNO]", Server.HtmlEncode(Request.QueryString("IpNo").ToString()))
            End If
            If (dtPatientInfo.Rows.Count > 0) Then
                If Not IsDBNull(dtPatientInfo.Rows(0).Item("PatientName")) Then
                    ' ProperCase capitalises each word, so "ALPHA BETA" becomes "Alpha Beta".
                    strContent = strContent.Replace("[PNAME]", StrConv(dtPatientInfo.Rows(0).Item("PatientName").ToString(), VbStrConv.ProperCase))
                Else
                    strContent = strContent.Replace("[PNAME]", "")
                End If
                If Not IsDBNull(dtPatientInfo.Rows(0).Item("YearAge")) Then
                    strContent = strContent.Replace("[AGE]", dtPatientInfo.Rows(0).Item("YearAge").ToString())
                Else
                    strContent = strContent.Replace("[AGE]", "")
                End If
                If Not IsDBNull(dtPatientInfo.Rows(0).Item("Sex")) Then
                    ' The Sex value is converted to String for GetGender, so any code other than
                    ' the four handled letters shows as "Other".
                    strContent = strContent.Replace("[SEX]", GetGender(dtPatientInfo.Rows(0).Item("Sex")))
                Else
                    strContent = strContent.Replace("[SEX]", "")
                End If
                If Not IsDBNull(dtPatientInfo.Rows(0).Item("BedNo")) Then
                    strContent = strContent.Replace("[BED]", CType(dtPatientInfo.Rows(0).Item("BedNo"), String))
                Else
                    strContent = strContent.Replace("[BED]", "")
                End If
                If Not IsDBNull(dtPatientInfo.Rows(0).Item("AdmitDate")) Then
                    Dim AdmitDate As Date = CType(dtPatientInfo.Rows(0).Item("AdmitDate"), Date)
                    ' hh is the 12-hour clock and tt adds AM or PM, and the invariant culture
                    ' keeps the slashes and AM/PM fixed regardless of server culture.
                    strContent = strContent.Replace("[DATE]", AdmitDate.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                    ' The treatment summary is fetched only here, keyed by patient number and
                    ' admit date, so a row without AdmitDate leaves dtHistory empty.
                    dtHistory = objInpatient.GetPatient_AdmissionTreatmentSummary(Request("PT_NO"), AdmitDate, "")
                Else
                    strContent = strContent.Replace("[DATE]", "")
                End If
            End If
            ' Only the first summary row is used; rows beyond it are ignored.
            If (dtHistory.Rows.Count > 0) Then
                Dim PresentingComplaints As String = ""
                If Not IsDBNull(dtHistory.Rows(0).Item("Complaints")) Then
                    PresentingComplaints = dtHistory.Rows(0).Item("Complaints")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("Followup")) Then
                    ' Complaints "Fever" and Followup "Cough" give "Fever. Cough"; with null
                    ' Complaints and a Followup the text starts with ". ".
                    PresentingComplaints = PresentingComplaints & ". " & dtHistory.Rows(0).Item("Followup")
                End If
                strContent = strContent.Replace("[PresentComplaint]", PresentingComplaints)

                If Not IsDBNull(dtHistory.Rows(0).Item("History")) Then
                    strContent = strContent.Replace("[History]", CType(dtHistory.Rows(0).Item("History"), String))
                Else
                    strContent = strContent.Replace("[History]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("OPN_RESPIRATION")) Then
                    strContent = strContent.Replace("[RR]", CType(dtHistory.Rows(0).Item("OPN_RESPIRATION"), String))
                Else
                    strContent = strContent.Replace("[RR]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("OPN_PULSE")) Then
                    strContent = strContent.Replace("[PULSE]", CType(dtHistory.Rows(0).Item("OPN_PULSE"), String))
                Else
                    strContent = strContent.Replace("[PULSE]", "")
                End If
                Dim bp As String = ""
                If Not IsDBNull(dtHistory.Rows(0).Item("OPN_SBP")) Then
                    bp = CType(dtHistory.Rows(0).Item("OPN_SBP"), String)
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("OPN_DBP")) Then
                    ' SBP 120 and DBP 80 give "120/80"; only DBP gives "/80"; neither leaves [BP]
                    ' empty.
                    bp = bp & "/" & dtHistory.Rows(0).Item("OPN_DBP")
                End If
                strContent = strContent.Replace("[BP]", bp)
                If Not IsDBNull(dtHistory.Rows(0).Item("OPN_TEMPRATURE")) Then
                    strContent = strContent.Replace("[TMP]", CType(dtHistory.Rows(0).Item("OPN_TEMPRATURE"), String))
                Else
                    strContent = strContent.Replace("[TMP]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("OPN_WEIGHT")) Then
                    strContent = strContent.Replace("[WT]", CType(dtHistory.Rows(0).Item("OPN_WEIGHT"), String))
                Else
                    strContent = strContent.Replace("[WT]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("GeneralExam")) Then
                    strContent = strContent.Replace("[GENEXAM]", CType(dtHistory.Rows(0).Item("GeneralExam"), String))
                Else
                    strContent = strContent.Replace("[GENEXAM]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("LocalExam")) Then
                    strContent = strContent.Replace("[LOCALEXAM]", CType(dtHistory.Rows(0).Item("LocalExam"), String))
                Else
                    strContent = strContent.Replace("[LOCALEXAM]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("Diagnosis")) Then
                    strContent = strContent.Replace("[ASSESMENTDIAGNOSIS]", CType(dtHistory.Rows(0).Item("Diagnosis"), String))
                Else
                    strContent = strContent.Replace("[ASSESMENTDIAGNOSIS]", "")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("ADM_ISOLATION")) Then
                    ' The label is written even for a null value, so the plan section always shows
                    ' "Isolation:", "Vital Sign:", "Diet:" and "Activity:" headings.
                    strContent = strContent.Replace("[ISOLATION]", "Isolation:" & dtHistory.Rows(0).Item("ADM_ISOLATION"))
                Else
                    strContent = strContent.Replace("[ISOLATION]", "Isolation:")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("ADM_VITALSIGN")) Then
                    strContent = strContent.Replace("[VITALSIGNS]", "Vital Sign:" & dtHistory.Rows(0).Item("ADM_VITALSIGN"))
                Else
                    strContent = strContent.Replace("[VITALSIGNS]", "Vital Sign:")
                End If
                If Not IsDBNull(dtHistory.Rows(0).Item("ADM_DIET")) Then
                    strContent = strContent.Replace("[DIET]", "Diet:" & dtHistory.Rows(0).Item("ADM_DIET"))
                Else
                    strContent = strContent.Replace("[DIET]", "Diet:")
                End If

                If Not IsDBNull(dtHistory.Rows(0).Item("ADM_ACTIVITY")) Then
                    strContent = strContent.Replace("[ACTIVITY]", "Activity:" & dtHistory.Rows(0).Item("ADM_ACTIVITY"))
                Else
                    strContent = strContent.Replace("[ACTIVITY]", "Activity:")
                End If

                If Not IsDBNull(dtHistory.Rows(0).Item("PLAN_TREATMENT")) Then
                    strContent = strContent.Replace("[PLAN]", CType(dtHistory.Rows(0).Item("PLAN_TREATMENT"), String))
                Else
                    strContent = strContent.Replace("[PLAN]", "")
                End If

                If Not IsDBNull(dtHistory.Rows(0).Item("ADM_COST")) Then
                    ' A cost of 5000 renders as "Rs.5000/", and a null cost leaves just "Rs.".
                    strContent = strContent.Replace("[APROXCOST]", "Rs." & dtHistory.Rows(0).Item("ADM_COST") & "/")
                Else
                    strContent = strContent.Replace("[APROXCOST]", "Rs.")
                End If

                ' dtHistory can only have rows when dtPatientInfo had a row, so reading
                ' dtPatientInfo.Rows(0) here is covered by the outer check.
                If Not IsDBNull(dtPatientInfo.Rows(0).Item("DoctorName")) Then
                    strContent = strContent.Replace("[DOCNAME]", CType(dtPatientInfo.Rows(0).Item("DoctorName"), String))
                Else
                    strContent = strContent.Replace("[DOCNAME]", "")
                End If
                ' This stamps the current server date, not the admit date, and drops the time
                ' part.
                strContent = strContent.Replace("[DATETIME]", Date.Now.Date.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))


            End If


            Dim strFilePath As String = ""
            ' strFilePath is always empty here, so this branch is always taken.
            If strFilePath.Length = 0 Then
                ' The file name follows whichever source gave the IP number: the admission list
                ' when IpNo was absent, otherwise the query string; if neither exists the ToString
                ' call throws and control passes to the Catch block.
                If dtPatientAdmission.Rows.Count > 0 Then
                    strFilePath = Web.HttpContext.Current.Server.MapPath("~") & "/PR/" & dtPatientAdmission.Rows(0).Item("IP_NO").ToString().Trim() & "_HistoryExamnAndTreatPlan.html"
                Else
                    strFilePath = Web.HttpContext.Current.Server.MapPath("~") & "/PR/" & Request.QueryString("IpNo").ToString().Trim() & "_HistoryExamnAndTreatPlan.html"
                End If
            End If
            ' Both paths are resolved with GetFullPath so segments such as ".." are collapsed
            ' before the prefix test, and a name that resolves outside PR is not written.
            Dim prFolder As String = System.IO.Path.GetFullPath(Web.HttpContext.Current.Server.MapPath("~") & "/PR/")
            strFilePath = System.IO.Path.GetFullPath(strFilePath)
            If strFilePath.StartsWith(prFolder, StringComparison.OrdinalIgnoreCase) Then
                ' The True argument opens the file in append mode, so each page load adds another
                ' full copy of the page to the same file.
                Dim objStreamWriter As New System.IO.StreamWriter(strFilePath, True)
                objStreamWriter.Write(strContent)
                objStreamWriter.Close()
            End If
            ' Setting srcdoc hands the filled HTML to the element inline, so display does not
            ' depend on the saved file.
            PatientRecordDiv.Attributes("srcdoc") = strContent
        Catch ex As Exception
            Dim objGen As New GenFunction
            ' The log entry carries the method name, exception message and raw URL, and the
            ' exception is swallowed, so the page still renders without the record.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Maps single-letter sex codes to labels; matching is case-sensitive, so "m" or an empty code
    ''' falls to Case Else and returns "Other".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function
#End Region

#Region "Events"
    ''' <summary>
    ''' ''Page Load Event
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This runs on every load, postbacks included, so each postback rebuilds the content and
        ' appends it to the saved file again.
        Call loadAdmitHistoryPhysiExamTreatment()
    End Sub
#End Region
End Class
#End Region
