' A Windows Forms screen that sends a position by SMS as "latitude;longitude;description", with
' latitude and longitude typed in or read from the GPS. Any edit to the three text boxes rebuilds
' the message and its SMS count. Sending first validates the coordinates and rewrites them in
' normalized form, and that rewrite rebuilds the message before it goes out. The GPS is started
' one second after load, again before each reading, and stopped when the form is closed from the
' menu.
Imports RalreLia.VTGPS.GPS5
Public Class frmSendPosition

    Shared Sub Main()
        System.Windows.Forms.Application.Run(frmSendPosition)
    End Sub

    ''' <summary>
    ''' Built only by CalcolaRimanente and read by btnSend_Click, so it matches the text boxes as of
    ''' their last change.
    ''' </summary>
    Dim pSMS As String = ""

    Private Sub txtDescrizione_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescrizione.TextChanged, _
                                                                                            txtLat.TextChanged, txtLong.TextChanged
        CalcolaRimanente()
    End Sub

    Private Sub CalcolaRimanente()
        ' Commas become dots, so "45,1" and "45.1" give the same message.
        pSMS = txtLat.Text.Trim.Replace(",", ".") & ";" & txtLong.Text.Trim.Replace(",", ".") & ";" & _
                            txtDescrizione.Text.Trim
        ' Rounds up, at 160 characters per SMS: 160 characters give 1 SMS and 161 give 2. pSMS
        ' always holds its two semicolons, so it is never empty.
        lblChars.Text = "(" & CStr((pSMS.Length - 1) \ 160 + 1) & " SMS)"
    End Sub

    Private Sub btnGPS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGPS.Click
        ' Starts the GPS only if it is not already running, so a reading can follow straight
        ' after.
        AccendiGPS()
        If RalreLia.VTGPS.GPS5.isRunning Then
            Dim pPos As RalreLia.VTGPS.GPS5.Position
            Dim pGiri As Integer = 0

            Using New WaitCursor
                ' Makes at most 10 attempts with no pause between them and keeps the last
                ' position, valid or not.
                Do
                    pPos = RalreLia.VTGPS.GPS5.GetPosition()
                    pGiri += 1
                Loop Until pPos.isValid Or pGiri = 10
            End Using

            If pPos.isValid Then
                ' Rounds to five decimals: 9.1234567 becomes "9.12346". Setting the text fires
                ' TextChanged, so the message is rebuilt.
                txtLong.Text = pPos.Longitude.ToString("#.#####")
                txtLat.Text = pPos.Latitude.ToString("#.#####")
            Else
                MsgBox("Il Gps non ha fornito una posizione valida. Assicurarsi che sia acceso e che sia in vista dei satelliti e riprovare.", MsgBoxStyle.Exclamation, "Posizione non disponibile")
            End If
        Else
            MsgBox("Le funzioni di localizzazione non sono attivate. Se si utilizza un GPS BlueTooth, controllare che il Bluetooth sul palmare sia attivato e che il GPS sia acceso.", MsgBoxStyle.Exclamation, "Posizione non disponibile")
        End If
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        'mandare posizione
        CalcolaRimanente()
        ' Validate rewrites txtLat and txtLong, which fires TextChanged again, so pSMS carries the
        ' normalized coordinates.
        If Not Validate() Then Exit Sub

        Dim pWait As WaitCursor = New WaitCursor

        If RalreLia.ELVENEX.SMS.SendMessage(Me.txtNumero.Text, Me.pSMS) Then
            ' The wait cursor is released in each branch before MsgBox, so the message box does
            ' not show with the wait cursor.
            pWait.Dispose()
            MsgBox("Messaggio inviato", MsgBoxStyle.Information, "Invio SMS")
        Else
            pWait.Dispose()
            MsgBox("Errore nell'invio del messaggio", MsgBoxStyle.Exclamation, "Invio SMS")
        End If

    End Sub

    Private Function Validate() As Boolean

        Dim pLat As String = txtLat.Text.Trim.Replace(",", ".")
        Dim pLong As String = txtLong.Text.Trim.Replace(",", ".")
        Dim vC As Char, vD As Char

        If pLat = "" Or pLong = "" Then
            MsgBox("Inserire latitudine e longitudine")
            Return False
        End If

        For Each vC In pLat
            ' Val skips spaces, so "45 .1" becomes 45.1; the number itself is checked after the
            ' loop, because Val would turn "1.2.3" into 1.2 and "-" into 0.
            If "-. 01234567890".IndexOf(vC) < 0 Then
                MsgBox("Formato latitudine non corretto. Specificare GG.DDDDD")
                Return False
            End If
        Next
        ' Spaces are removed, and only a sign and one decimal point are allowed in the invariant
        ' culture. "1.2.3" and a lone "-" fail, while "45 .1" passes as 45.1.
        If Not Double.TryParse(pLat.Replace(" ", ""), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, Nothing) Then
            MsgBox("Formato latitudine non corretto. Specificare GG.DDDDD")
            Return False
        End If
        For Each vD In pLong
            If "-. 01234567890".IndexOf(vD) < 0 Then
                MsgBox("Formato longitudine non corretto. Specificare GG.DDDDD")
                Return False
            End If
        Next
        If Not Double.TryParse(pLong.Replace(" ", ""), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, Nothing) Then
            MsgBox("Formato longitudine non corretto. Specificare GG.DDDDD")
            Return False
        End If
        ' Both checks have passed, so Val gives the full value: " 45.10" is written back as
        ' "45.1".
        txtLat.Text = Val(pLat).ToString
        txtLong.Text = Val(pLong).ToString
        Return True
    End Function

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Using New WaitCursor
            ' Stops the GPS before the form closes.
            RalreLia.VTGPS.GPS5.Stop()
            Me.Close()
        End Using
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        frmAbout.ShowDialog()
    End Sub

    Private Sub frmSendPosition_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts the GPS one second after load instead of inside Load.
        Timer.Interval = 1000
        Timer.Enabled = True
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' Disabled first, so the tick runs only once.
        Timer.Enabled = False
        AccendiGPS()
    End Sub

    Private Sub AccendiGPS()
        Using New WaitCursor
            If Not RalreLia.VTGPS.GPS5.isRunning Then
                Status.Text = "Accensione GPS in corso..."
                ' Refresh repaints the status now, because Start() keeps the UI thread busy until
                ' it returns.
                Status.Refresh()
                RalreLia.VTGPS.GPS5.Start()
            End If
        End Using
        ' Checked again after Start, so the status shows whether starting worked.
        If RalreLia.VTGPS.GPS5.isRunning Then
            Status.Text = "Il GPS è acceso"
            Status.Refresh()
        Else
            Status.Text = "Il GPS è spento"
            Status.Refresh()
        End If
    End Sub
End Class
