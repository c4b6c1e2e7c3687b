Option Strict Off
Option Explicit On

Imports System.IO

Partial Class MDIFrmMain

    ''' <summary>
    ''' File that the next Save Base Model writes without asking (set by the tests); when empty, a
    ''' dialog asks for it.
    ''' </summary>
    Friend SaveBaseFileName As String = ""

    ''' <summary>
    ''' Saves the loaded base model (Save_BaseFile_xml) to a base*.xml file, which becomes the
    ''' current base file and, as on opening one, its folder the project folder.
    ''' </summary>
    Private Sub SaveBaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBaseToolStripMenuItem.Click
        Try
            Dim filename As String = SaveBaseFileName
            If filename = "" Then
                Using dlg As New SaveFileDialog()
                    dlg.Title = "Save Base File"
                    dlg.Filter = "Base Files (base*.xml)|base*.xml|All Files (*.*)|*.*"
                    dlg.InitialDirectory = RiskDataDirectory
                    dlg.FileName = Path.GetFileName(basefile)
                    If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                    filename = dlg.FileName
                End Using
            End If

            Save_BaseFile_xml(filename)
            basefile = filename
            RiskDataDirectory = Path.GetDirectoryName(filename) & "\"
            ProjectDirectory = RiskDataDirectory
            frmInputs.ToolStripStatusLabel1.Text = Path.GetFileName(filename) & " saved"
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Exception in SaveBaseToolStripMenuItem_Click")
        End Try
    End Sub

End Class
