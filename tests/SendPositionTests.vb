Imports RalreLia.VTGPS

Public Class SendPositionTests

    <Fact>
    Public Sub StartShowsMenuIconAndSwitchesTheGpsOnAfterOneSecond()
        ' The fix is written before Main runs, so the GPS that the window switches on finds it.
        File.WriteAllText(Path.Combine(NewPhone(), "gps.txt"), "45.46421 9.19003")
        RunMain(Sub(main)
                    ' The order matters: later tests click item 0 for Chiudi and item 1 for About.
                    Assert.Equal({"Chiudi", "About"}, From item As MenuItem In main.Menu.MenuItems Select item.Text)
                    Assert.NotNull(main.Icon)
                    Dim status As StatusBar = Find(Of StatusBar)(main, "Status")
                    Assert.Equal("", status.Text)
                    ' Wait pumps the window's events. 1500 ms leaves half a second beyond the
                    ' one-second delay before the GPS is switched on.
                    Wait(1500)
                    Assert.True(GPS5.isRunning)
                    Assert.Equal("Il GPS è acceso", status.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub TypingRebuildsTheSmsCount()
        NewPhone()
        RunMain(Sub(main)
                    Find(Of TextBox)(main, "txtLat").Text = "45.1"
                    Find(Of TextBox)(main, "txtLong").Text = "9.2"
                    ' Filling either coordinate box already updates the count. "45.1;9.2;" fits in
                    ' one SMS.
                    Assert.Equal("(1 SMS)", Find(Of Label)(main, "lblChars").Text)
                    ' "45.1;9.2;" is 9 characters: 152 more make 161, the second SMS.
                    Find(Of TextBox)(main, "txtDescrizione").Text = New String("x"c, 152)
                    Assert.Equal("(2 SMS)", Find(Of Label)(main, "lblChars").Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub LeggiDalGpsFillsLatAndLon()
        File.WriteAllText(Path.Combine(NewPhone(), "gps.txt"), "45.46421 9.19003")
        RunMain(Sub(main)
                    Click(main, "btnGPS")
                    ' The expected text uses the same "#.#####" format under the current culture,
                    ' so the test holds whatever the machine's decimal separator is.
                    Assert.Equal((45.46421).ToString("#.#####"), Find(Of TextBox)(main, "txtLat").Text)
                    Assert.Equal((9.19003).ToString("#.#####"), Find(Of TextBox)(main, "txtLong").Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub LeggiDalGpsWarnsWithoutAFixAndWhenTheGpsIsOff()
        Dim gps As String = Path.Combine(NewPhone(), "gps.txt")
        RunMain(Sub(main)
                    ' With no gps.txt the GPS cannot start, so the click warns that location is
                    ' off and the status bar says so.
                    Assert.StartsWith("Le funzioni di localizzazione non sono attivate", MessageOf(Sub() Click(main, "btnGPS")))
                    Assert.Equal("Il GPS è spento", Find(Of StatusBar)(main, "Status").Text)
                    File.WriteAllText(gps, "searching")
                    ' Once "searching" is written, the next click finds the GPS running but
                    ' without a fix, and the latitude box stays empty.
                    Assert.StartsWith("Il Gps non ha fornito una posizione valida", MessageOf(Sub() Click(main, "btnGPS")))
                    Assert.Equal("", Find(Of TextBox)(main, "txtLat").Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub InviaSendsLatLonAndMessage()
        Dim phoneDir As String = NewPhone()
        RunMain(Sub(main)
                    ' The leading space and the comma still yield "45.46421" in the outbox, so the
                    ' sent latitude is trimmed and its comma becomes a point.
                    Find(Of TextBox)(main, "txtLat").Text = " 45,46421"
                    Find(Of TextBox)(main, "txtLong").Text = "9.19003"
                    Find(Of TextBox)(main, "txtDescrizione").Text = "Ciao"
                    Assert.Equal("Messaggio inviato", MessageOf(Sub() Click(main, "btnSend")))
                End Sub)
        ' The outbox is read after RunMain returns and the window has closed. The recipient
        ' "0000000000" is the one the form sends to, since no number is entered.
        Assert.Equal("0000000000" & vbTab & "45.46421;9.19003;Ciao" & vbLf, Outbox(phoneDir))
    End Sub

    <Fact>
    Public Sub InviaValidatesLatAndLonBeforeSending()
        Dim phoneDir As String = NewPhone()
        RunMain(Sub(main)
                    Dim lat As TextBox = Find(Of TextBox)(main, "txtLat"), lon As TextBox = Find(Of TextBox)(main, "txtLong")
                    lon.Text = "9.19003"
                    ' With latitude empty, the empty-field message comes before any format check.
                    Assert.Equal("Inserire latitudine e longitudine", MessageOf(Sub() Click(main, "btnSend")))
                    ' A letter ("45N") and a second point ("45.46.421") both fail the latitude
                    ' format.
                    lat.Text = "45N"
                    Assert.Equal("Formato latitudine non corretto. Specificare GG.DDDDD", MessageOf(Sub() Click(main, "btnSend")))
                    lat.Text = "45.46.421"
                    Assert.Equal("Formato latitudine non corretto. Specificare GG.DDDDD", MessageOf(Sub() Click(main, "btnSend")))
                    ' The latitude is made valid first, because longitude errors appear only once
                    ' latitude passes.
                    lat.Text = "45.46421"
                    lon.Text = "9.1900E"
                    Assert.Equal("Formato longitudine non corretto. Specificare GG.DDDDD", MessageOf(Sub() Click(main, "btnSend")))
                    lon.Text = "9-19003"
                    Assert.Equal("Formato longitudine non corretto. Specificare GG.DDDDD", MessageOf(Sub() Click(main, "btnSend")))
                End Sub)
        ' None of the five clicks reached the outbox.
        Assert.Equal("", Outbox(phoneDir))
    End Sub

    <Fact>
    Public Sub InviaReportsAnErrorWithTheRadioOff()
        Dim phoneDir As String = NewPhone()
        ' "off" makes PhoneRadioOff true, so sending fails and the form reports the error.
        File.WriteAllText(Path.Combine(phoneDir, "radio.txt"), "off")
        RunMain(Sub(main)
                    Find(Of TextBox)(main, "txtLat").Text = "45.46421"
                    Find(Of TextBox)(main, "txtLong").Text = "9.19003"
                    Assert.Equal("Errore nell'invio del messaggio", MessageOf(Sub() Click(main, "btnSend")))
                End Sub)
        Assert.Equal("", Outbox(phoneDir))
    End Sub

    <Fact>
    Public Sub ChiudiStopsTheGpsAndClosesTheWindow()
        File.WriteAllText(Path.Combine(NewPhone(), "gps.txt"), "45.46421 9.19003")
        RunMain(Sub(main)
                    ' The click starts the GPS, giving Chiudi something to stop.
                    Click(main, "btnGPS")
                    Assert.True(GPS5.isRunning)
                    main.Menu.MenuItems(0).PerformClick()
                    Assert.False(GPS5.isRunning)
                    ' Closing disposes the window, so RunMain skips its own Close, and Main
                    ' returns.
                    Assert.True(main.IsDisposed)
                End Sub)
    End Sub

    <Fact>
    Public Sub AboutOpensTheAboutDialog()
        NewPhone()
        RunMain(Sub(main)
                    ' DialogOf closes the modal About dialog once it is shown. Without that,
                    ' PerformClick would not return.
                    Dim about As Form = DialogOf(Sub() main.Menu.MenuItems(1).PerformClick())
                    Assert.Equal("frmAbout", about.Name)
                    Assert.Equal("About", about.Text)
                    ' The program label holds "SendPosition " followed by further text.
                    Assert.StartsWith("SendPosition ", about.Controls("lblProgramma").Text)
                End Sub)
    End Sub

End Class
