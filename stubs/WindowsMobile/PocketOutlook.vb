' Stand-in for the phone's Microsoft.WindowsMobile.PocketOutlook (a device API): only the members
' that RalreLia calls. Send appends one line "number<TAB>text" a recipient to outbox.txt.
Namespace PocketOutlook

    Public Class Message
    End Class

    Public Class Recipient
        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        Public ReadOnly Property Address As String
    End Class

    Public Class SmsMessage
        Inherits Message

        Public ReadOnly Property [To] As New List(Of Recipient)
        Public Property From As Recipient
        Public Property Body As String
        Public Property Received As DateTime

        Public Sub Send()
            For Each number As Recipient In [To]
                IO.File.AppendAllText(Phone.File("outbox.txt"), number.Address & vbTab & Body & vbLf)
            Next
        End Sub
    End Class

    Public Class SmsException
        Inherits Exception
    End Class

End Namespace
