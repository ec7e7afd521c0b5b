Imports System.IO
Imports Npgsql
Imports Xunit

''' <summary>
''' Opens the page on the site that start.sh serves, on rows of the tests' own.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' The tests send real HTTP requests, so the site must already be running at this address.
    ''' </summary>
    Private Const SiteUrl As String = "http://127.0.0.1:8080/Admithistoryphycexamtreatmentplan.aspx"
    Private Const ConnectionString As String = "Host=127.0.0.1;Port=5432;Database=hospital;Username=hospital;Password=hospital"
    ''' <summary>
    ''' Going up four levels from the test output folder reaches src, where the site writes report
    ''' copies and its error log.
    ''' </summary>
    Private ReadOnly SiteRoot As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src")

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this seed runs before each one. It first
    ''' deletes the fixed test rows so that reruns start from the same data. The inserts without
    ''' column lists rely on each table's column order.
    ''' </summary>
    Public Sub New()
        Using con As New NpgsqlConnection(ConnectionString)
            con.Open()
            Dim cmd As New NpgsqlCommand(
                "DELETE FROM admission_notes WHERE ip_no IN ('TIP1', 'TIP2'); DELETE FROM ip_admission WHERE pt_no = 'TPT1'; DELETE FROM patient WHERE pt_no = 'TPT1';" &
                "INSERT INTO patient VALUES ('TPT1', 'asha verma', 'F', '1990-03-15');" &
                "INSERT INTO ip_admission VALUES ('TIP1', 'TPT1', '2025-02-10 08:00', 'A-1', 'Dr. Old'), ('TIP2', 'TPT1', '2026-06-01 16:45', 'W-7', 'Dr. Sen');" &
                "INSERT INTO admission_notes (ip_no, complaints) VALUES ('TIP1', 'Cough');" &
                "INSERT INTO admission_notes VALUES ('TIP2', 'Chest pain', 'Since two days', 'Diabetic', '18', '88', '140', '90', '99.1', '61', 'Alert', 'Clear', 'Angina', 'None', 'Hourly', 'Low salt', 'Bed rest', 'Aspirin', 25000)", con)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Opens the page and returns the report that its preview shows, or Nothing.</summary>
    Private Function Preview(ByVal query As String) As String
        ' The report is taken from the page's srcdoc attribute and HTML-decoded once. A page
        ' without that attribute yields Nothing.
        Dim html As String = New Net.WebClient().DownloadString(SiteUrl & query)
        Dim m = Text.RegularExpressions.Regex.Match(html, "srcdoc=""([^""]*)""")
        Return If(m.Success, Net.WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    <Fact>
    Public Sub PatientNumberShowsLatestAdmissionAndKeepsACopy()
        ' The copy is deleted first, so the equality check below proves that this request wrote
        ' it.
        Dim copy As String = Path.Combine(SiteRoot, "PR/TIP2_HistoryExamnAndTreatPlan.html")
        File.Delete(copy)
        ' Only the patient number is given, so the page picks TIP2, admitted 2026-06-01 after
        ' TIP1. Age 36 is counted from 1990-03-15 to that date.
        Dim report As String = Preview("?Pt_No=TPT1")
        For Each expected In {"IP No: TIP2", "Name: Asha Verma", "Age: 36", "Sex: Female", "Bed: W-7", "Admitted: 01/06/2026 04:45:00 PM",
                              "Chest pain. Since two days", "BP: 140/90", "Isolation:None", "Vital Sign:Hourly", "Diet:Low salt", "Activity:Bed rest",
                              "Plan: Aspirin", "Rs.25000.00/", "Doctor: Dr. Sen"}
            Assert.Contains(expected, report)
        Next
        Assert.Equal(report, File.ReadAllText(copy))
    End Sub

    <Fact>
    Public Sub IpNumberShowsThatAdmissionWithNullNotesLeftEmpty()
        ' TIP1's notes have only complaints filled in. The other fields render empty, so each
        ' expected text stops at the next tag's "<".
        Dim report As String = Preview("?IpNo=TIP1&Pt_No=TPT1")
        For Each expected In {"IP No: TIP1", "Age: 34", "Presenting complaints: Cough<", "History: <", "BP: <", "Isolation:<", "Diet:<", "Rs.<", "Doctor: Dr. Old"}
            Assert.Contains(expected, report)
        Next
        ' An IP number without an admission still shows the form, with the number as text.
        Assert.Contains("IP No: T&amp;9<", Preview("?IpNo=T%269&Pt_No=TPT1"))
    End Sub

    <Fact>
    Public Sub UnknownPatientIsLoggedAndShowsNoReport()
        ' The random suffix makes the log line unique to this run, so finding it proves this
        ' request was logged.
        Dim ptNo As String = "NONE" & Guid.NewGuid().ToString("N")
        Assert.Null(Preview("?Pt_No=" & ptNo))
        Assert.Contains("Pt_No=" & ptNo, File.ReadAllText(Path.Combine(SiteRoot, "App_Data/ErrorLog.txt")))
    End Sub
End Class
