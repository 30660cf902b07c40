Imports System.Reflection
Imports System.Runtime.ExceptionServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stand-in phone of each test, and the SendPosition window driven as its Main starts it: the
''' steps run from a Timer tick on the window's own thread, and the test closes every dialog itself.
''' </summary>
Friend Module Phone

    ' expecting: a step waits for a dialog now; unexpected: RunMain's guard closed one.
    Private expecting, unexpected As Boolean

    ''' <summary>
    ''' Points PHONE_DIR at a new empty folder and returns it.
    ''' </summary>
    Public Function NewPhone() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("PHONE_DIR", folder)
        Return folder
    End Function

    Public Function Outbox(ByVal phoneDir As String) As String
        Dim file As String = Path.Combine(phoneDir, "outbox.txt")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    ''' <summary>
    ''' Runs frmSendPosition.Main and hands the window to the script once it is shown; the window is
    ''' closed after the script if it is still open, and what the script threw is thrown here.
    ''' </summary>
    Public Sub RunMain(ByVal script As Action(Of Form))
        Dim failure As ExceptionDispatchInfo = Nothing
        ' A dialog that no step waits for is closed, so that the test fails instead of hanging.
        Dim guard As New Timer With {.Interval = 500}
        AddHandler guard.Tick,
            Sub()
                If Not expecting AndAlso Application.OpenForms.Count > 1 Then
                    Application.OpenForms(Application.OpenForms.Count - 1).Close()
                    unexpected = True
                End If
            End Sub
        guard.Start()
        unexpected = False
        Dim start As New Timer With {.Interval = 50}
        AddHandler start.Tick,
            Sub()
                start.Stop()
                Dim main As Form = Application.OpenForms("frmSendPosition")
                Try
                    script(main)
                Catch ex As Exception
                    failure = ExceptionDispatchInfo.Capture(ex)
                End Try
                If Not main.IsDisposed Then main.Close()
            End Sub
        start.Start()
        SendPosition.frmSendPosition.Main()
        guard.Stop()
        RalreLia.VTGPS.GPS5.Stop()
        If failure IsNot Nothing Then failure.Throw()
        Assert.False(unexpected, "a dialog opened that the test did not wait for")
    End Sub

    Public Function Find(Of T As Control)(ByVal main As Form, ByVal name As String) As T
        Return CType(main.Controls(name), T)
    End Function

    Public Sub Click(ByVal main As Form, ByVal button As String)
        Find(Of Button)(main, button).PerformClick()
    End Sub

    ''' <summary>
    ''' Lets the window's own events run for a while.
    ''' </summary>
    Public Sub Wait(ByVal milliseconds As Integer)
        Dim until As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        Do While DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs the action, closes the modal dialog that it opens and returns it, or Nothing when
    ''' none opened.
    ''' </summary>
    Public Function DialogOf(ByVal action As Action) As Form
        Dim dialog As Form = Nothing
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick,
            Sub()
                For Each open As Form In Application.OpenForms
                    If open.Modal Then
                        closer.Stop()
                        dialog = open
                        open.Close()
                        Exit For
                    End If
                Next
            End Sub
        closer.Start()
        expecting = True
        action()
        expecting = False
        closer.Stop()
        Return dialog
    End Function

    ''' <summary>
    ''' The text of the message box that the action opens, read from Mono's own message box form,
    ''' or Nothing when none opened.
    ''' </summary>
    Public Function MessageOf(ByVal action As Action) As String
        Dim box As Form = DialogOf(action)
        If box Is Nothing Then Return Nothing
        Return CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
    End Function

End Module
