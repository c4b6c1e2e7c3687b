Option Strict On
Option Explicit On

Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>
        ''' Sets the folders that the program reads (the user's documents, the risk data folder
        ''' from My.Settings.riskdatafolder or else B-RISK\riskdata under the documents, created
        ''' when missing, and the program's own folder), then opens the main window.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Dim sep As String = Global.System.IO.Path.DirectorySeparatorChar
            Global.BRISK.GLOBAL_Renamed.UserPersonalDataFolder = Global.System.Environment.GetFolderPath(Global.System.Environment.SpecialFolder.MyDocuments)
            Global.BRISK.GLOBAL_Renamed.DefaultRiskDataDirectory = Global.System.IO.Path.Combine(Global.BRISK.GLOBAL_Renamed.UserPersonalDataFolder, "B-RISK", "riskdata") & sep
            Dim folder As String = My.Settings.riskdatafolder
            If String.IsNullOrEmpty(folder) Then folder = Global.BRISK.GLOBAL_Renamed.DefaultRiskDataDirectory
            If Not folder.EndsWith(sep) AndAlso Not folder.EndsWith("\") Then folder &= sep
            Global.System.IO.Directory.CreateDirectory(folder)
            Global.BRISK.GLOBAL_Renamed.RiskDataDirectory = folder
            Global.BRISK.GLOBAL_Renamed.ProjectDirectory = folder
            Global.BRISK.GLOBAL_Renamed.ApplicationPath = My.Application.Info.DirectoryPath
            Me.MainForm = Global.BRISK.MDIFrmMain
        End Sub

    End Class

End Namespace
