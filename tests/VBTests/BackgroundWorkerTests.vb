' clsBackgroundWorker: DoWork off the UI thread, RunWorkerCompleted back on it.
Public Class BackgroundWorkerTests

    ''' <summary>
    ''' Chains two workers in one message loop: oOk's completion starts oFail, and oFail's
    ''' completion closes the form, which ends Application.Run.
    ''' </summary>
    <Fact> Public Sub ResultAndErrorReachCompletedOnTheUIThread()
        Dim oForm As New Form()
        Dim oOk As New MUGPDABackgroundWorker.clsBackgroundWorker()
        Dim oFail As New MUGPDABackgroundWorker.clsBackgroundWorker()
        Dim iUIThread As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim iWorkThread As Integer = -1
        Dim oThreads As New Collections.Generic.List(Of Integer)
        Dim oResult As Object = Nothing, oError As Exception = Nothing
        AddHandler oOk.DoWork, Sub(s, e)
                                   iWorkThread = Threading.Thread.CurrentThread.ManagedThreadId
                                   e.Result = 42
                               End Sub
        AddHandler oOk.RunWorkerCompleted, Sub(s, e)
                                               oThreads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
                                               oResult = e.Result
                                               ' Started from a completion handler, so the second
                                               ' run also begins on the UI thread.
                                               oFail.RunWorkerAsync()
                                           End Sub
        AddHandler oFail.DoWork, Sub(s, e)
                                     Throw New InvalidOperationException("boom")
                                 End Sub
        AddHandler oFail.RunWorkerCompleted, Sub(s, e)
                                                 oThreads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
                                                 ' The exception thrown in DoWork arrives here as
                                                 ' e.Error instead of escaping on the worker thread.
                                                 oError = e.Error
                                                 oForm.Close()
                                             End Sub
        ' Starting from Shown means Application.Run is already pumping messages when the first
        ' worker reports back.
        AddHandler oForm.Shown, Sub(s, e) oOk.RunWorkerAsync()
        ' Closes the form after 10 s if a completion never comes, so the test fails on its asserts
        ' instead of hanging.
        Dim oTimeout As New Timer With {.Interval = 10000}
        AddHandler oTimeout.Tick, Sub(s, e) oForm.Close()
        oTimeout.Start()
        Application.Run(oForm)
        oTimeout.Dispose()

        Assert.NotEqual(iUIThread, iWorkThread)
        ' Exactly two entries, both the UI thread's id, one from each completion handler.
        Assert.Equal(New Integer() {iUIThread, iUIThread}, oThreads.ToArray())
        Assert.Equal(42, oResult)
        Assert.Equal("boom", oError.Message)
    End Sub
End Class
