' Sends and receives SMS through the managed Windows Mobile messaging API. StartReceiving attaches
' a MessageInterceptor, and its callback reduces the sender's address with ParseNumber and raises
' the shared SMSReceived event; StopReceiving detaches and disposes it. SendMessage checks
' coverage with GSMCoverage, drops a leading +39 and sends through SmsMessage, reporting any
' failure as False. Every field is shared, so the class holds at most one interceptor, and no
' SMSReceived event fires before StartReceiving.
Option Strict On
Option Explicit On

Imports Microsoft.WindowsMobile.PocketOutlook.MessageInterception
Imports Microsoft.WindowsMobile.PocketOutlook
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text


Namespace ELVENEX
    Public Class SMS
        Private Sub New()
        End Sub
#Region "SMS 5"

        Private Shared msgInterceptor As MessageInterceptor
        Public Shared Event SMSReceived(ByVal Tel As String, ByVal Message As String, ByVal DateReceived As DateTime)
        Private Shared pEnabled As Boolean = False
        Public Shared ReadOnly Property Enabled() As Boolean
            Get
                Return pEnabled
            End Get
        End Property

        Public Shared Sub StartReceiving()
            ' Notify lets the message still reach the inbox after the handler sees it, and False
            ' turns off form synchronization, so handlers are not marshalled to a form's thread.
            msgInterceptor = New MessageInterceptor(InterceptionAction.Notify, False)
            ' Set up our event handler that will process the newly arrived
            ' SMS message
            AddHandler msgInterceptor.MessageReceived, AddressOf smsInterceptor_MessageReceived
            pEnabled = True
        End Sub

        Public Shared Sub StopReceiving()
            ' Returns when receiving was never started or was already stopped, because the field
            ' is cleared below.
            If msgInterceptor Is Nothing Then
                Return
            End If
            RemoveHandler msgInterceptor.MessageReceived, AddressOf smsInterceptor_MessageReceived
            msgInterceptor.Dispose()
            msgInterceptor = Nothing
            pEnabled = False
        End Sub

        Private Shared Sub smsInterceptor_MessageReceived(ByVal sender As Object, _
            ByVal e As MessageInterceptorEventArgs)

            ' Nothing here means the intercepted item was not an SmsMessage, and it is then
            ' ignored.
            Dim msg As SmsMessage = TryCast(e.Message, SmsMessage)

            If msg Is Nothing Then
                ' This should never happen.
            Else
                Dim senderNumber As String
                ' Process the newly arrived SMS message.
                Try
                    ' Exceptions from ParseNumber or from any SMSReceived subscriber are caught
                    ' and discarded here.
                    senderNumber = ParseNumber(msg.From.Address)
                    RaiseEvent SMSReceived(senderNumber, msg.Body, msg.Received)
                Catch ex As Exception

                End Try

            End If
        End Sub
        ''' <summary>
        ''' Takes the text after the first "&lt;" (or all of it when there is none, since -1 + 1 is
        ''' 0) and keeps only digits and "+", so "Office &lt;+12 345-67&gt;" gives "+1234567".
        ''' </summary>
        Public Shared Function ParseNumber(ByVal Text As String) As String

            Dim ParsedString As New StringBuilder()

            Text = Text.Substring(Text.IndexOf("<") + 1)

            Dim letter As Char
            For Each letter In Text
                If letter = "+"c OrElse Char.IsDigit(letter) Then
                    ParsedString.Append(letter)
                End If

            Next letter
            Return ParsedString.ToString

        End Function

#End Region

        Public Shared Function SendMessage(ByVal sPhoneNumber As String, ByVal sMessage As String) As Boolean
            Try
                If Not GSMCoverage() Then
                    Return False
                End If
                sPhoneNumber = Trim(sPhoneNumber)
                ' Left and Mid are 1-based, so "+39123" becomes "123"; other international
                ' prefixes keep their plus sign.
                If Left(sPhoneNumber, 3) = "+39" Then
                    sPhoneNumber = Mid(sPhoneNumber, 4)
                End If
                Dim msgMessage As Microsoft.WindowsMobile.PocketOutlook.SmsMessage

                msgMessage = New Microsoft.WindowsMobile.PocketOutlook.SmsMessage
                msgMessage.To.Add(New Microsoft.WindowsMobile.PocketOutlook.Recipient(sPhoneNumber))
                msgMessage.Body = sMessage

                Try
                    msgMessage.Send()
                Catch ex As Microsoft.WindowsMobile.PocketOutlook.SmsException
                    Return False
                End Try


                ' True means Send returned without an exception.
                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function
        Public Shared Function GSMCoverage() As Boolean
            ' Both conditions must hold: the radio is on and the phone reports service.
            Return Not (Microsoft.WindowsMobile.Status.SystemState.PhoneRadioOff OrElse _
                    Microsoft.WindowsMobile.Status.SystemState.PhoneNoService)

        End Function

    End Class

End Namespace
