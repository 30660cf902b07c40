' Runs the DoJob handlers once on a separate thread, and Join blocks until they finish.
Imports System.Threading

Public Class WorkerThread

#Region "Private Events"
    Public Event DoJob()
#End Region

#Region "Private Members"
    Private pSemaforo As New ManualResetEvent(False)
    Private wThread As New Thread(AddressOf WorkerThreadSub)
#End Region

#Region "Public Methods"

    Public Sub Start()
        pSemaforo.Reset()
        wThread.Start()
    End Sub

    Private Sub WorkerThreadSub()
        Try
            RaiseEvent DoJob()
        Catch ex As Exception
        Finally
            ' Signalled in Finally so Join returns even when a handler throws; the exception is
            ' discarded.
            pSemaforo.Set()
        End Try

    End Sub

    Public Sub Join()
        pSemaforo.WaitOne()
    End Sub

#End Region

End Class
