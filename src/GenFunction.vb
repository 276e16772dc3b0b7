Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Helpers shared by the pages: scripts for the browser and the error log.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Makes the browser run the script after this request, a full postback or an UpdatePanel
        ''' async postback alike. Each call gets a key of its own, so every script registered in one
        ''' request runs.
        ''' </summary>
        ''' <param name="page">The page.</param>
        ''' <param name="script">The script, without script tags.</param>
        ''' <param name="startup">True: a startup script, run once the form is loaded; False: a client script block.</param>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal startup As Boolean)
            Dim key As String = Guid.NewGuid().ToString("N")
            If startup Then
                ScriptManager.RegisterStartupScript(page, page.GetType(), key, script, True)
            Else
                ScriptManager.RegisterClientScriptBlock(page, page.GetType(), key, script, True)
            End If
        End Sub

        ''' <summary>
        ''' Appends the message and the exception to the log file named by the LogFile setting.
        ''' </summary>
        ''' <param name="message">The message.</param>
        ''' <param name="ex">The exception.</param>
        ''' <param name="sUser">Not used by the log file.</param>
        ''' <param name="sModule">Not used by the log file.</param>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal sUser As String, ByVal sModule As String)
            Dim logPath As String = Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFile"))
            Directory.CreateDirectory(Path.GetDirectoryName(logPath))
            File.AppendAllText(logPath, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & vbCrLf & ex.ToString() & vbCrLf)
        End Sub

    End Class

End Namespace
