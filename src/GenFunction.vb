Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Common functions of the site.
    ''' </summary>
    Public Class GenFunction

#Region "Function"
        ''' <summary>
        ''' Appends an entry to the site's error log, App_Data/ErrorLog.txt.
        ''' </summary>
        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strUser As String, ByVal strRemarks As String)
            Dim directoryPath As String = Web.Hosting.HostingEnvironment.MapPath("~/App_Data/")
            System.IO.Directory.CreateDirectory(directoryPath)
            System.IO.File.AppendAllText(System.IO.Path.Combine(directoryPath, "ErrorLog.txt"),
                                         Date.Now.ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & " " & strMessage & " " & strUser & " " & strRemarks & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub
#End Region
    End Class
End Namespace
