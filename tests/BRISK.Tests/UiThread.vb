' All the forms live on one thread with a message loop, as in the program, whichever thread runs
' the test. An exception that escapes to that loop fails the test, but for Mono's messages to a
' form already disposed (it goes on sending mouse moves to a closed MDI child).
Friend Module UiThread
    Private ui As Form
    Friend ReadOnly UiErrors As New List(Of Exception)

    Friend Sub OnUi(ByVal act As Action)
        If ui Is Nothing Then
            Dim ready As New Threading.ManualResetEvent(False)
            Dim th As New Threading.Thread(Sub()
                                               ui = New Form
                                               Dim h = ui.Handle
                                               ready.Set()
                                               AddHandler Application.ThreadException, Sub(o, e) If TypeOf e.Exception IsNot ObjectDisposedException Then UiErrors.Add(e.Exception)
                                               Application.Run()
                                           End Sub)
            th.SetApartmentState(Threading.ApartmentState.STA)
            th.IsBackground = True
            th.Start()
            ready.WaitOne()
        End If
        ui.Invoke(act)
    End Sub
End Module
