' Sends and receives SMS through native libraries rather than the managed messaging API.
' SendMessage checks coverage through SMS.GSMCoverage and opens a send handle with SmsOpen. It
' then copies a fixed-size address block and the UTF-16 text into LocalAlloc memory through
' SmsMarshal and calls SmsSendMessage; its Finally closes the handle and frees both blocks.
' Receiving goes through the private SMSListener, which loads and registers mapirule.dll and polls
' it on its own thread. StartReceiving starts it and forwards each message as SMSReceived stamped
' with the local time, and StopReceiving tears it down only while receiving is enabled.
Option Strict On
Option Explicit On

Imports Microsoft.WindowsMobile.PocketOutlook.MessageInterception
Imports Microsoft.WindowsMobile.PocketOutlook
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Text


Namespace ELVENEX
Public Class SMS2003
    Private Enum PROVIDER_SPECIFIC_MESSAGE_CLASS
        PS_MESSAGE_CLASS0
        PS_MESSAGE_CLASS1
        PS_MESSAGE_CLASS2
        PS_MESSAGE_CLASS3
    End Enum
    Private Enum PROVIDER_SPECIFIC_REPLACE_OPTION
        PSRO_NONE
        PSRO_REPLACE_TYPE1
        PSRO_REPLACE_TYPE2
        PSRO_REPLACE_TYPE3
        PSRO_REPLACE_TYPE4
        PSRO_REPLACE_TYPE5
        PSRO_REPLACE_TYPE6
        PSRO_REPLACE_TYPE7
        PSRO_RETURN_CALL
        PSRO_DEPERSONALIZATION
    End Enum

    'typedef struct _TEXT_PROVIDER_SPECIFIC_DATA {
    '  DWORD                           dwMessageOptions;
    '  PROVIDER_SPECIFIC_MESSAGE_CLASS psMessageClass;         
    '  PROVIDER_SPECIFIC_REPLACE_OPTION psReplaceOption;         
    '} TEXT_PROVIDER_SPECIFIC_DATA, *PTEXT_PROVIDER_SPECIFIC_DATA;

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure TEXT_PROVIDER_SPECIFIC_DATA
        Public dwMessageOptions As Long
        Public psMessageClass As PROVIDER_SPECIFIC_MESSAGE_CLASS
        Public psReplaceOption As PROVIDER_SPECIFIC_REPLACE_OPTION
    End Structure

    Private Structure MsgSize
        Public MsgSz As Integer
    End Structure
    ''' <summary>
    ''' The result code comes back as an IntPtr, zero on success, and the provider handle is written
    ''' into psmshHandle; IntPtr.Zero is passed for the event handle.
    ''' </summary>
    <DllImport("sms.dll")> _
    Private Shared Function SmsOpen(ByVal ptsMessageProtocol As String, ByVal dwMessageModes As Integer, ByRef psmshHandle As IntPtr, ByVal phMessageAvailableEvent As IntPtr) As IntPtr
    End Function

    Private Shared SMS_MSGTYPE_TEXT As String = "Microsoft Text SMS Protocol"
    Private Shared SMS_MODE_SEND As Long = 2
    Private Shared SMS_OPTION_DELIVERY_NONE As Long = 0
    Private Shared SMS_OPTION_DELIVERY_NO_RETRY As Long = 1
    Private Shared PS_MESSAGE_OPTION_NONE As Long = 0

    Private Enum SMS_ADDRESS_TYPE
        SMSAT_UNKNOWN
        SMSAT_INTERNATIONAL
        SMSAT_NATIONAL
        SMSAT_NETWORKSPECIFIC
        SMSAT_SUBSCRIBER
        SMSAT_ALPHANUMERIC
        SMSAT_ABBREVIATED
    End Enum
    Private Enum SMS_DATA_ENCODING
        SMSDE_OPTIMAL
        SMSDE_GSM
        SMSDE_UCS2
    End Enum
    Private Structure PhoneAddress
        Public AddressType As SMS_ADDRESS_TYPE
        Public Address() As Char
    End Structure
    Private Structure ProviderDataSize
        Public ProvDataSize As Integer

    End Structure
    Public Shared Event SMSReceived(ByVal Tel As String, ByVal Message As String, ByVal DateReceived As DateTime)

    Private Shared pEnabled As Boolean = False
    Public Shared ReadOnly Property Enabled() As Boolean
        Get
            Return pEnabled
        End Get
    End Property

    ''' <summary>
    ''' The service-center address, validity period and message-ID parameters are declared as
    ''' Integer, so the call below passes 0 for each; SendMessage treats a zero return as success.
    ''' </summary>
    <DllImport("sms.dll")> _
    Private Shared Function SmsSendMessage(ByVal smshHandle As IntPtr, ByVal psmsaSMSCAddress As Integer, ByVal psmsaDestinationAddress As IntPtr, _
  ByVal pstValidityPeriod As Integer, ByVal pbData As IntPtr, ByVal dwDataSize As Integer, ByVal pbProviderSpecificData() As Byte, _
    ByVal dwProviderSpecificDataSize As Integer, ByVal smsdeDataEncoding As Integer, ByVal dwOptions As Integer, ByVal psmsmidMessageID As Integer) As IntPtr
    End Function

    <DllImport("sms.dll")> _
    Private Shared Function SmsClose(ByVal smshHandle As IntPtr) As IntPtr
    End Function
    Public Shared Function SendMessage(ByVal sPhoneNumber As String, ByVal sMessage As String) As Boolean
        ' Every handle starts at zero so the Finally block can tell which ones were set before an
        ' early exit.
        Dim openResult As IntPtr = IntPtr.Zero
        Dim hMessageProvider As IntPtr = IntPtr.Zero
        Dim hMessageData As IntPtr = IntPtr.Zero

        Dim hDestinationAddress As IntPtr
        Dim sendResult As IntPtr = IntPtr.Zero


        ' Twelve bytes, indices 0 to 11. Its length is passed as the provider data size to
        ' SmsSendMessage.
        Dim pProviderData(11) As Byte

        pProviderData(0) = &H0
        pProviderData(1) = &H0
        pProviderData(2) = &H0
        pProviderData(3) = &H0
        pProviderData(4) = &H1
        pProviderData(5) = &H0
        pProviderData(6) = &H0
        pProviderData(7) = &H0
        pProviderData(8) = &H0
        pProviderData(9) = &H0
        pProviderData(10) = &H0
        pProviderData(11) = &H0


        Try
            If Not SMS.GSMCoverage Then
                Return False
            End If
            sPhoneNumber = Trim(sPhoneNumber)
            If Left(sPhoneNumber, 3) = "+39" Then
                sPhoneNumber = Mid(sPhoneNumber, 4)
            End If

            openResult = SmsOpen(SMS_MSGTYPE_TEXT, CInt(SMS_MODE_SEND), hMessageProvider, IntPtr.Zero)
            If openResult.ToInt32 <> 0 Then
                Return False
            End If

            ' The destination buffer is the native SMS_ADDRESS: a 4-byte address type followed by
            ' 256 UTF-16 characters, 516 bytes in all. The number is copied to the start of those
            ' characters, and the zeros after it end it.
            Dim arrAddressType As Byte() = BitConverter.GetBytes(CInt(SMS_ADDRESS_TYPE.SMSAT_UNKNOWN))


            Dim arrPhoneNumber As Byte() = Encoding.Unicode.GetBytes(sPhoneNumber)

            Dim arrDestinationAddress As Byte() = New Byte(arrAddressType.Length + 2 * 256 - 1) {}

            Array.Copy(arrAddressType, 0, arrDestinationAddress, 0, arrAddressType.Length)
            ' A number longer than 256 characters gives more than 512 bytes, so this copy throws
            ' and the outer Catch returns False before any native memory is allocated.
            Array.Copy(arrPhoneNumber, 0, arrDestinationAddress, arrAddressType.Length, arrPhoneNumber.Length)
            hDestinationAddress = SmsMarshal.AllocHLocal(arrDestinationAddress.Length)
            System.Runtime.InteropServices.Marshal.Copy(arrDestinationAddress, 0, hDestinationAddress, arrDestinationAddress.Length)

            ' The text is UTF-16 with no trailing zero, and its byte count is the data size passed
            ' to SmsSendMessage: "Hi" gives 4 bytes.
            Dim arrMessage As Byte() = Encoding.Unicode.GetBytes(sMessage)

            hMessageData = SmsMarshal.AllocHLocal(arrMessage.Length)
            System.Runtime.InteropServices.Marshal.Copy(arrMessage, 0, hMessageData, arrMessage.Length)

            sendResult = SmsSendMessage(hMessageProvider, 0, hDestinationAddress, _
                0, hMessageData, arrMessage.Length, pProviderData, _
                 pProviderData.Length, CInt(SMS_DATA_ENCODING.SMSDE_OPTIMAL), CInt(SMS2003.SMS_OPTION_DELIVERY_NONE), 0)

            If sendResult = IntPtr.Zero Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ' This runs on every exit after SmsOpen, including early returns. The handle is closed
            ' only if SmsOpen set it, the two blocks are freed (FreeHLocal ignores one never
            ' allocated), and errors are ignored.
            Try
                If hMessageProvider.ToInt32() <> 0 Then
                    SmsClose(hMessageProvider)
                End If
                SmsMarshal.FreeHLocal(hDestinationAddress)
                SmsMarshal.FreeHLocal(hMessageData)
            Catch ex As Exception

            End Try
        End Try

    End Function

    ''' <summary>
    ''' Same test as SMS.GSMCoverage, which SendMessage calls instead of this one.
    ''' </summary>
    Public Shared Function GSMCoverage() As Boolean
        Return Not (Microsoft.WindowsMobile.Status.SystemState.PhoneRadioOff OrElse _
                Microsoft.WindowsMobile.Status.SystemState.PhoneNoService)

    End Function

    ''' <summary>
    ''' Static helpers over coredll's LocalAlloc, LocalFree and LocalReAlloc for native buffers;
    ''' AllocHLocal reports failure as IntPtr.Zero, while FreeHLocal and ReAllocHLocal throw.
    ''' </summary>
    Private NotInheritable Class SmsMarshal
        Private Sub New()
        End Sub


        Private Class WinApi
            Private Sub New()
            End Sub


            ''' <summary>
            ''' LPTR combines fixed allocation with zero-initialising, so every block from
            ''' AllocHLocal starts filled with zeros.
            ''' </summary>
            Public Const LPTR As Long = &H40
            Public Const LMEM_FIXED As Long = 0
            Public Const LMEM_MOVEABLE As Long = &H2
            Public Const LMEM_ZEROINIT As Long = &H40

            <DllImport("coredll.dll", SetLastError:=True)> _
            Public Shared Function LocalAlloc(ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
            End Function

            <DllImport("coredll.dll", SetLastError:=True)> _
            Public Shared Function LocalFree(ByVal hMem As IntPtr) As IntPtr
            End Function

            <DllImport("coredll.dll", SetLastError:=True)> _
            Public Shared Function LocalReAlloc(ByVal hMem As IntPtr, ByVal uBytes As Integer, ByVal fuFlags As Integer) As IntPtr
            End Function
        End Class

        Public Shared Function AllocHLocal(ByVal cb As Integer) As IntPtr
            Try

                ' LocalAlloc returns zero when it cannot allocate; if the call itself throws, the
                ' Catch falls through and the function returns its default, which is also
                ' IntPtr.Zero.
                Return WinApi.LocalAlloc(WinApi.LPTR, cb)
            Catch ex As Exception

            End Try
        End Function

        Public Shared Sub FreeHLocal(ByVal hlocal As IntPtr)
            If hlocal.ToInt32 <> 0 Then
                ' LocalFree returns zero on success and the handle on failure, which becomes a
                ' Win32Exception carrying the error recorded through SetLastError.
                If WinApi.LocalFree(hlocal).ToInt32 <> 0 Then
                    Throw New Win32Exception(Marshal.GetLastWin32Error)

                Else
                    hlocal = IntPtr.Zero
                End If
            End If

        End Sub

        Public Shared Function ReAllocHLocal(ByVal pv As IntPtr, ByVal cb As Integer) As IntPtr
            ' LMEM_MOVEABLE lets the block move, so callers must use the returned pointer; when
            ' LocalReAlloc fails it returns zero, pv is left valid, and an OutOfMemoryException is
            ' thrown.
            Dim pvTemp As IntPtr = WinApi.LocalReAlloc(pv, cb, WinApi.LMEM_MOVEABLE)
            If pvTemp.ToInt32 = 0 Then
                Throw New OutOfMemoryException()
            End If
            Return pvTemp

        End Function

        Public Shared Function StringToHLocalUni(ByVal s As String) As IntPtr

            If s Is Nothing Then
                Return IntPtr.Zero
            End If

            Dim hlocal As IntPtr
            Dim charLen As Integer
            Dim length As Integer

            length = s.Length
            ' One extra character of room: "abc" gets 2 * (1 + 3) = 8 bytes, only 6 are copied,
            ' and the zero-filled last two bytes end the string.
            charLen = 2 * (1 + length)

            hlocal = AllocHLocal(charLen)

            If hlocal.ToInt32 = 0 Then
                Throw New OutOfMemoryException()
            End If
            Marshal.Copy(s.ToCharArray(), 0, hlocal, s.Length)
            Return hlocal

        End Function

        Public Shared Function IntToHLocalUni(ByVal s As Integer) As IntPtr

            If s = 0 Then
                Return IntPtr.Zero
            End If
            Dim hlocal As IntPtr
            Dim charLen As Integer
            Dim length As Integer

            ' SizeOf on the boxed Integer gives 4, so 2 * (1 + 4) = 10 zero-filled bytes are
            ' allocated; a zero argument returned IntPtr.Zero above without allocating.
            length = Marshal.SizeOf(CObj(s))
            charLen = 2 * (1 + length)

            hlocal = AllocHLocal(charLen)

            If hlocal.ToInt32 = 0 Then
                Throw New OutOfMemoryException()
            End If
            Return hlocal
        End Function

    End Class


    ''' <summary>
    ''' Polls mapirule.dll for incoming SMS. Start loads and registers the library, begins capture
    ''' and starts a polling thread; Stop ends the loop, joins the thread and unloads the library.
    ''' All fields are shared, so the class holds a single listener state for the process.
    ''' </summary>
    Private Class SMSListener
        Implements IDisposable

        Public Shared Event SMSReceived(ByVal Tel As String, ByVal Message As String)
        Private Shared disposed As Boolean = False

        Private Shared bDone As Boolean = False
        ''' <summary>
        ''' Holds the handle from LoadLibrary while capture runs; Stop passes it to FreeLibrary and
        ''' resets it to zero.
        ''' </summary>
        Private Shared hModule As IntPtr = IntPtr.Zero
        ''' <summary>
        ''' Created as a foreground thread by default, so a running poll keeps the process alive
        ''' until Stop ends it.
        ''' </summary>
        Private Shared pollingThread As Thread

        Private Class UnmanagedAPI
            <DllImport("mapirule.dll")> _
            Public Shared Sub DllRegisterServer()
            End Sub

            <DllImport("mapirule.dll")> _
            Public Shared Sub DllUnregisterServer()
            End Sub

            <DllImport("mapirule.dll")> _
            Public Shared Function SMSMessageAvailable(ByVal message As StringBuilder, ByVal phoneNumber As StringBuilder) As Integer
            End Function

            <DllImport("mapirule.dll")> _
            Public Shared Sub CaptureSMSMessages()
            End Sub

            <DllImport("mapirule.dll")> _
            Public Shared Sub TerminateSMSMessagePassing()
            End Sub

            <DllImport("Coredll.dll", EntryPoint:="LoadLibrary")> _
            Public Shared Function LoadLibrary(ByVal LibName As String) As IntPtr
            End Function

            <DllImport("Coredll.dll", EntryPoint:="FreeLibrary")> _
            Public Shared Sub FreeLibrary(ByVal Handle As IntPtr)
            End Sub

        End Class

        Private Sub New()
        End Sub
        Public Shared Sub Start()
            hModule = UnmanagedAPI.LoadLibrary("Mapirule.dll")
            ' A zero handle means the library could not be loaded, and the exception leaves
            ' StartReceiving before pEnabled is set.
            If hModule = IntPtr.Zero Then
                Throw New System.IO.FileNotFoundException("Errore caricamento Mapirule.dll")
            End If

            UnmanagedAPI.DllRegisterServer()
            ' bDone is reset before the thread starts, so a listener stopped earlier polls again
            ' instead of leaving the loop at once.
            bDone = False
            UnmanagedAPI.CaptureSMSMessages()

            ' The polling thread raises SMSReceived, so subscribers run on it rather than on the
            ' caller's thread.
            pollingThread = New Thread(New ThreadStart(AddressOf CheckForData))
            pollingThread.Start()
        End Sub
        ''' <summary>
        ''' bDone is set first so the polling loop ends. The polling thread is joined, so it has left
        ''' the DLL before the DLL is unregistered and unloaded; when an SMSReceived handler calls
        ''' this on that thread, the thread is outside the DLL and ends when the handler returns.
        ''' </summary>
        Public Shared Sub [Stop]()
            bDone = True
            UnmanagedAPI.TerminateSMSMessagePassing()
            If pollingThread IsNot Thread.CurrentThread Then pollingThread.Join()
            UnmanagedAPI.DllUnregisterServer()
            UnmanagedAPI.FreeLibrary(hModule)
            hModule = IntPtr.Zero
        End Sub
        Private Shared Sub CheckForData()
            ' Both buffers hold 255 characters and are reused on every pass; the library writes
            ' into them, and an empty message means nothing arrived.
            Dim message As StringBuilder = New StringBuilder(255)
            Dim number As StringBuilder = New StringBuilder(255)
            ' bDone is checked once per pass, so the loop ends only after the current
            ' SMSMessageAvailable call returns.
            Do While Not bDone
                UnmanagedAPI.SMSMessageAvailable(message, number)
                If message.Length <> 0 Then
                    RaiseEvent SMSReceived(number.ToString(), message.ToString())
                End If
            Loop
        End Sub
        Private Overloads Sub Dispose(ByVal disposing As Boolean)
            ' A second call does nothing; unlike Stop, this only ends the loop and the capture,
            ' without joining the thread or unloading the library.
            If Not disposed Then
                bDone = True
                UnmanagedAPI.TerminateSMSMessagePassing()
            End If
            disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
    ''' <summary>
    ''' Start runs before the handler is attached; if it throws, pEnabled stays False and
    ''' StopReceiving will skip the teardown.
    ''' </summary>
    Public Shared Sub StartReceiving()
        SMSListener.Start()
        AddHandler SMSListener.SMSReceived, AddressOf SMSReceivedHandler
        pEnabled = True
    End Sub

    Public Shared Sub StopReceiving()
        ' The guard makes StopReceiving a no-op before StartReceiving or after an earlier stop, so
        ' Stop only runs once Start has created the polling thread.
        If pEnabled Then
            SMSListener.Stop()
            RemoveHandler SMSListener.SMSReceived, AddressOf SMSReceivedHandler
            pEnabled = False
        End If
    End Sub
    Private Shared Sub SMSReceivedHandler(ByVal Tel As String, ByVal Message As String)
        Try

            ' DateTime.Now is the local time at which the poll picked up the message; exceptions
            ' from subscribers are caught and discarded.
            RaiseEvent SMSReceived(Tel, Message, DateTime.Now)

        Catch ex As Exception

        End Try


    End Sub

End Class
End Namespace
