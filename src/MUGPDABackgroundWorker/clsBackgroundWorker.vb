''' <summary>
''' A component that runs DoWork on a pool thread and raises RunWorkerCompleted on the thread that
''' called RunWorkerAsync (the UI thread, for a form's worker). The work is handed to the
''' framework's BackgroundWorker; its events are passed on with this part's argument types.
''' </summary>
Public Class clsBackgroundWorker
    Inherits System.ComponentModel.Component

    Private WithEvents m_oWorker As New System.ComponentModel.BackgroundWorker()

    Public Event DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
    Public Event RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

    Public Property WorkerReportsProgress() As Boolean
        Get
            Return Me.m_oWorker.WorkerReportsProgress
        End Get
        Set(ByVal bVal As Boolean)
            Me.m_oWorker.WorkerReportsProgress = bVal
        End Set
    End Property

    Public Property WorkerSupportsCancellation() As Boolean
        Get
            Return Me.m_oWorker.WorkerSupportsCancellation
        End Get
        Set(ByVal bVal As Boolean)
            Me.m_oWorker.WorkerSupportsCancellation = bVal
        End Set
    End Property

    Public ReadOnly Property IsBusy() As Boolean
        Get
            Return Me.m_oWorker.IsBusy
        End Get
    End Property

    Public Sub RunWorkerAsync()
        Me.m_oWorker.RunWorkerAsync()
    End Sub

    Private Sub m_oWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_oWorker.DoWork
        Dim oArgs As New DoWorkEventArgs()
        ' An exception thrown by a handler ends up in RunWorkerCompletedEventArgs.Error.
        RaiseEvent DoWork(Me, oArgs)
        e.Result = oArgs.Result
    End Sub

    Private Sub m_oWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_oWorker.RunWorkerCompleted
        ' The framework's Result throws when the work failed, so it is read only on success.
        If e.Error Is Nothing Then
            RaiseEvent RunWorkerCompleted(Me, New RunWorkerCompletedEventArgs(e.Result, Nothing))
        Else
            RaiseEvent RunWorkerCompleted(Me, New RunWorkerCompletedEventArgs(Nothing, e.Error))
        End If
    End Sub

End Class

''' <summary>What DoWork hands back: Result reaches RunWorkerCompleted.</summary>
Public Class DoWorkEventArgs
    Inherits System.EventArgs

    Private m_oResult As Object

    Public Property Result() As Object
        Get
            Return Me.m_oResult
        End Get
        Set(ByVal oVal As Object)
            Me.m_oResult = oVal
        End Set
    End Property
End Class

''' <summary>The outcome of the work: its Result, or the Error it threw (Result is then Nothing).</summary>
Public Class RunWorkerCompletedEventArgs
    Inherits System.EventArgs

    Private m_oResult As Object
    Private m_oError As Exception

    Public Sub New(ByVal oResult As Object, ByVal oError As Exception)
        Me.m_oResult = oResult
        Me.m_oError = oError
    End Sub

    Public ReadOnly Property Result() As Object
        Get
            Return Me.m_oResult
        End Get
    End Property

    Public ReadOnly Property [Error]() As Exception
        Get
            Return Me.m_oError
        End Get
    End Property
End Class
