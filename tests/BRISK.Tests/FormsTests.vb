Imports BRISK

' Each window of the program opens: its designer builds the controls that the code looks up.
Public Class FormsTests

    <Fact>
    Public Sub Each_form_opens()
        OnUi(Sub()
                 ' The console makes itself a window of the main window on load, so that one opens first.
                 Dim mdi As MDIFrmMain = Global.BRISK.My.MyProject.Forms.MDIFrmMain
                 mdi.Show()
                 Assert.True(mdi.IsMdiContainer)
                 Dim forms As Form() = {New frmInputs, New frmPlot, New frmOptions1, New frmprintvar, New frmEndPoints, New frmPopulate,
                                        New frmSprinklerList, New frmFire, New frmQuintiere, New frmGraph, New frmDistParam}
                 For Each f In forms
                     f.Show()
                 Next
                 Application.DoEvents()
                 For Each f In forms
                     Assert.True(f.Visible, f.Name)
                 Next
                 For Each f In forms
                     f.Close()
                 Next
                 End Sub)
    End Sub

End Class
