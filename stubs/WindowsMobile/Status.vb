' Stand-in for the phone's Microsoft.WindowsMobile.Status (a device API): radio.txt "off" turns the
' radio off, "noservice" leaves it without service; without the file the radio is on with service.
Namespace Status

    Public Class SystemState
        Public Shared ReadOnly Property PhoneRadioOff As Boolean
            Get
                Return Phone.ReadState("radio.txt") = "off"
            End Get
        End Property

        Public Shared ReadOnly Property PhoneNoService As Boolean
            Get
                Return Phone.ReadState("radio.txt") = "noservice"
            End Get
        End Property
    End Class

End Namespace
