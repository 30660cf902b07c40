Imports System.Threading
Imports RalreLia
Imports RalreLia.ELVENEX

Public Class RalreLiaTests

    ''' <summary>
    ''' Each entry joins the number, the text and whether the message's date lay within five seconds
    ''' of now, so a single string comparison checks all three; xUnit builds a new instance for each
    ''' test, so the list starts empty every time.
    ''' </summary>
    Private ReadOnly received As New List(Of String)
    Private ReadOnly arrived As New AutoResetEvent(False)

    Private Sub OnSMSReceived(ByVal tel As String, ByVal message As String, ByVal dateReceived As DateTime)
        ' Concatenation turns the Boolean into "True" or "False", which the expected strings
        ' ending in "|True" rely on.
        received.Add(tel & "|" & message & "|" & (DateTime.Now - dateReceived < TimeSpan.FromSeconds(5)))
        ' Wakes Receive, which waits at most five seconds for the first message.
        arrived.Set()
    End Sub

    ''' <summary>
    ''' Appends the line to inbox.txt while receiving is on, and another line once it is off.
    ''' </summary>
    Private Sub Receive(ByVal line As String, ByVal startReceiving As Action, ByVal stopReceiving As Action)
        ' NewPhone points PHONE_DIR at an empty folder, so inbox.txt holds only the lines written
        ' here.
        Dim inbox As String = Path.Combine(NewPhone(), "inbox.txt")
        startReceiving()
        File.AppendAllText(inbox, line & vbLf)
        ' The five-second limit makes a missing message fail the test instead of hanging it.
        Assert.True(arrived.WaitOne(5000))
        stopReceiving()
        ' This line goes out after stopping. If receiving still ran, OnSMSReceived would add a
        ' second entry and the single-element assertions in the callers would fail.
        File.AppendAllText(inbox, "3331234567" & vbTab & "after" & vbLf)
        ' Gives a receiver that kept running time to pick up the "after" line before the caller
        ' checks the list.
        Thread.Sleep(300)
    End Sub

    <Fact>
    Public Sub SmsReceivesThroughTheInterceptorUntilStopped()
        AddHandler SMS.SMSReceived, AddressOf OnSMSReceived
        ' The sender "Casa 2 <+39 333-1234567>" is expected back as "+393331234567", with the
        ' name, spaces and dash dropped.
        Receive("Casa 2 <+39 333-1234567>" & vbTab & "Ciao", AddressOf SMS.StartReceiving, AddressOf SMS.StopReceiving)
        RemoveHandler SMS.SMSReceived, AddressOf OnSMSReceived
        Assert.Equal({"+393331234567|Ciao|True"}, received)
        Assert.False(SMS.Enabled)
    End Sub

    <Fact>
    Public Sub Sms2003ReceivesThroughMapiruleUntilStopped()
        AddHandler SMS2003.SMSReceived, AddressOf OnSMSReceived
        ' Here the number passes unchanged, and the accented "è" must survive the round trip
        ' through inbox.txt.
        Receive("+393331234567" & vbTab & "Ciao è", AddressOf SMS2003.StartReceiving, AddressOf SMS2003.StopReceiving)
        RemoveHandler SMS2003.SMSReceived, AddressOf OnSMSReceived
        Assert.Equal({"+393331234567|Ciao è|True"}, received)
        Assert.False(SMS2003.Enabled)
    End Sub

    <Fact>
    Public Sub StopReceivingBeforeStartReceivingDoesNothing()
        NewPhone()
        SMS.StopReceiving()
        SMS2003.StopReceiving()
        Assert.False(SMS.Enabled)
        Assert.False(SMS2003.Enabled)
    End Sub

    <Fact>
    Public Sub ParseNumberKeepsPlusAndDigitsAfterTheFirstAngleBracket()
        ' Only "+" and the digits after the first "<" are kept, so the "2" in "Casa 2" is lost.
        ' Without "<", every digit is kept.
        Assert.Equal("+393331234567", SMS.ParseNumber("Casa 2 <+39 333-1234567>"))
        Assert.Equal("3331234567", SMS.ParseNumber("333 123 4567"))
    End Sub

    <Fact>
    Public Sub Sms2003SendsThroughSmsDllWithoutThePrefix()
        Dim phoneDir As String = NewPhone()
        ' The outbox line lacks the leading space and the "+39", leaving "3331234567".
        Assert.True(SMS2003.SendMessage(" +393331234567", "Ciao è"))
        Assert.Equal("3331234567" & vbTab & "Ciao è" & vbLf, Outbox(phoneDir))
    End Sub

    <Fact>
    Public Sub NoServiceStopsBothSenders()
        Dim phoneDir As String = NewPhone()
        ' With "noservice", SystemState.PhoneNoService is true while PhoneRadioOff stays false.
        File.WriteAllText(Path.Combine(phoneDir, "radio.txt"), "noservice")
        Assert.False(SMS.GSMCoverage())
        Assert.False(SMS2003.GSMCoverage())
        Assert.False(SMS.SendMessage("+393331234567", "Ciao"))
        Assert.False(SMS2003.SendMessage("+393331234567", "Ciao"))
        Assert.Equal("", Outbox(phoneDir))
    End Sub

    <Fact>
    Public Sub SetSystemTimeSetsThePhoneClock()
        Dim phoneDir As String = NewPhone()
        ' clock.txt receives the time down to milliseconds: 400 becomes ".400".
        WinApi.SetSystemTime(New DateTime(2026, 12, 16, 10, 20, 30, 400))
        Assert.Equal("2026-12-16 10:20:30.400" & vbLf, File.ReadAllText(Path.Combine(phoneDir, "clock.txt")))
    End Sub

    <Fact>
    Public Sub SetForegroundRunsOnAShownForm()
        Using form As New Form
            form.Show()
            ' There is no assertion: the test passes as long as the call does not throw on a shown
            ' window.
            WinApi.SetForeground(form)
        End Using
    End Sub

    <Fact>
    Public Sub WorkerThreadJoinsAfterItsHandlersAlsoWhenOneThrows()
        Dim done As Boolean = False
        Dim worker As New WorkerThread
        AddHandler worker.DoJob, Sub()
                                     Thread.Sleep(200)
                                     done = True
                                 End Sub
        worker.Start()
        ' Join returns only after the handler's 200 ms sleep, so done is already true.
        worker.Join()
        Assert.True(done)

        Dim failing As New WorkerThread
        AddHandler failing.DoJob, Sub() Throw New InvalidOperationException()
        failing.Start()
        ' Join runs on a pool thread, so a Join that never returns after a throwing handler fails
        ' the test after five seconds instead of hanging it.
        Assert.True(Tasks.Task.Run(AddressOf failing.Join).Wait(5000))
    End Sub

    <Fact>
    Public Sub Gps5ReadsAValidFixOnlyWhileRunning()
        Dim gps As String = Path.Combine(NewPhone(), "gps.txt")
        ' Without gps.txt, Start leaves the receiver stopped. Once the file exists, even with
        ' "searching", Start starts it.
        VTGPS.GPS5.Start()
        Assert.False(VTGPS.GPS5.isRunning)
        File.WriteAllText(gps, "searching")
        VTGPS.GPS5.Start()
        Assert.True(VTGPS.GPS5.isRunning)
        Assert.False(VTGPS.GPS5.GetPosition().isValid)
        ' A fix is written as latitude and longitude separated by a space.
        File.WriteAllText(gps, "-33.5 151.25")
        Dim position As VTGPS.GPS5.Position = VTGPS.GPS5.GetPosition()
        Assert.True(position.isValid)
        Assert.Equal(-33.5, position.Latitude)
        Assert.Equal(151.25, position.Longitude)
        VTGPS.GPS5.Stop()
        Assert.False(VTGPS.GPS5.isRunning)
        ' After Stop the position is invalid even though gps.txt still holds a fix.
        Assert.False(VTGPS.GPS5.GetPosition().isValid)
        ' A second Stop on a stopped receiver must not throw.
        VTGPS.GPS5.Stop()
    End Sub

End Class
