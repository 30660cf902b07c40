Public Class WaitCursor
    Implements IDisposable
    Private PreviousCursor As Cursor
    Public Sub New()
        PreviousCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the wait cursor appear before the caller's blocking work starts.
        Application.DoEvents()
    End Sub 'New

    ' Flag  to detect redundant calls
    Private disposedValue As [Boolean] = False
    ' IDisposable

    Protected Overridable Overloads Sub Dispose(ByVal disposing As [Boolean])
        ' Only the first Dispose restores the cursor; later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Cursor.Current = PreviousCursor
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
