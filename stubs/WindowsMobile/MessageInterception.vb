Imports System.Threading
Imports Microsoft.WindowsMobile.PocketOutlook

' Stand-in for the phone's Microsoft.WindowsMobile.PocketOutlook.MessageInterception (a device
' API): every line "number<TAB>text" appended to inbox.txt while an interceptor lives arrives once
' as an SMS from that number, received now, on the interceptor's own thread.
Namespace PocketOutlook.MessageInterception

    ''' <summary>
    ''' Only Notify exists in this stub, while the device enum also has NotifyAndDelete.
    ''' </summary>
    Public Enum InterceptionAction
        Notify
    End Enum

    Public Class MessageInterceptorEventArgs
        Inherits EventArgs

        Public Property Message As Message
    End Class

    Public Delegate Sub MessageInterceptorEventHandler(ByVal sender As Object, ByVal e As MessageInterceptorEventArgs)

    Public Class MessageInterceptor
        Implements IDisposable

        Public Event MessageReceived As MessageInterceptorEventHandler

        Private readFrom As Long
        Private disposed As Boolean = False

        ''' <summary>
        ''' Both arguments are ignored in this stub, so events always arrive on the poller thread,
        ''' unlike the device class, which uses the form thread when useFormThread is True.
        ''' </summary>
        Public Sub New(ByVal action As InterceptionAction, ByVal useFormThread As Boolean)
            readFrom = InboxLength()
            Dim poller As New Thread(AddressOf Poll)
            poller.IsBackground = True
            poller.Start()
        End Sub

        Private Shared Function InboxLength() As Long
            Dim inbox As New IO.FileInfo(Phone.File("inbox.txt"))
            Return If(inbox.Exists, inbox.Length, 0)
        End Function

        Private Sub Poll()
            Do Until disposed
                For Each line As String In NewLines()
                    Dim fields() As String = line.Split(New Char() {ControlChars.Tab}, 2)
                    Dim sms As New SmsMessage With {.From = New Recipient(fields(0)), .Received = DateTime.Now,
                        .Body = If(fields.Length > 1, fields(1), "")}
                    RaiseEvent MessageReceived(Me, New MessageInterceptorEventArgs With {.Message = sms})
                Next
                Thread.Sleep(50)
            Loop
        End Sub

        ''' <summary>
        ''' The whole lines appended to inbox.txt since the last call.
        ''' </summary>
        Private Function NewLines() As String()
            If InboxLength() <= readFrom Then
                Return New String() {}
            End If
            Dim bytes() As Byte
            Using inbox As New IO.FileStream(Phone.File("inbox.txt"), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                inbox.Position = readFrom
                bytes = New Byte(CInt(inbox.Length - readFrom) - 1) {}
                inbox.Read(bytes, 0, bytes.Length)
            End Using
            Dim whole As Integer = Array.LastIndexOf(bytes, CByte(10)) + 1
            readFrom += whole
            Return Text.Encoding.UTF8.GetString(bytes, 0, whole).Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            disposed = True
        End Sub
    End Class

End Namespace
