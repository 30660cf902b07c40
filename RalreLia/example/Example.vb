''' <summary>
''' One short example of the RalreLia library, doing a caller's part: Example.exe NUMBER TEXT
''' </summary>
Module Example

    ''' <summary>
    ''' Expects the phone number as the first argument and the message text as the second, and
    ''' passes both unchanged to each sender.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim number As String = args(0), text As String = args(1)

        Console.WriteLine("ELVENEX.SMS.SendMessage: " & ELVENEX.SMS.SendMessage(number, text))
        ' SMS2003 trims the number and drops a leading "+39" before sending, and returns False
        ' instead of throwing on any failure, including no radio coverage.
        Console.WriteLine("ELVENEX.SMS2003.SendMessage: " & ELVENEX.SMS2003.SendMessage(number, text))

        AddHandler ELVENEX.SMS.SMSReceived, Sub(tel, message, received) Console.WriteLine("ELVENEX.SMS.SMSReceived: " & tel & " " & message & " " & received)
        ' SMS2003 raises its event on its own polling thread, and it swallows any exception a
        ' handler throws.
        AddHandler ELVENEX.SMS2003.SMSReceived, Sub(tel, message, received) Console.WriteLine("ELVENEX.SMS2003.SMSReceived: " & tel & " " & message & " " & received)
        ELVENEX.SMS.StartReceiving()
        ELVENEX.SMS2003.StartReceiving()
        Console.WriteLine("Receiving for 10 seconds")
        Threading.Thread.Sleep(10000)
        ELVENEX.SMS.StopReceiving()
        ' This sets the stop flag and joins the polling thread before it unloads mapirule.dll, so
        ' no SMS2003 event follows this line.
        ELVENEX.SMS2003.StopReceiving()

        VTGPS.GPS5.Start()
        ' isValid is True only when the driver answers and reports both latitude and longitude, so
        ' check it before using the coordinates.
        Dim position As VTGPS.GPS5.Position = VTGPS.GPS5.GetPosition()
        Console.WriteLine("VTGPS.GPS5: running " & VTGPS.GPS5.isRunning & ", valid " & position.isValid & ", " & position.Latitude & " " & position.Longitude)
        VTGPS.GPS5.Stop()

        Dim worker As New WorkerThread
        AddHandler worker.DoJob, Sub() Console.WriteLine("WorkerThread: DoJob")
        worker.Start()
        worker.Join()
        Console.WriteLine("WorkerThread: joined")

        ' The native SetSystemTime reads the fields as UTC, so a UTC value is taken here and
        ' passed on.
        Dim now As DateTime = DateTime.UtcNow
        WinApi.SetSystemTime(now)
        Console.WriteLine("WinApi.SetSystemTime: " & now.ToString("yyyy-MM-dd HH:mm:ss.fff"))

        Using form As New Form With {.Text = "RalreLia"}
            form.Show()
            ' The form must be shown first, because GetHWnd finds its handle by briefly taking
            ' mouse capture.
            WinApi.SetForeground(form)
            Console.WriteLine("WinApi.SetForeground: " & form.Text)
        End Using
    End Sub

End Module
