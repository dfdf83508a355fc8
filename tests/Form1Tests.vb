''' <summary>
''' The jobs of Form1, clicked on a shown form, with the device stand-in of stubs/ attached.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class Form1Tests

    ''' <summary>
    ''' Recreated for each test by ShowForm, so no form state carries over between tests.
    ''' </summary>
    Private m_form As Form1
    ''' <summary>
    ''' The process's standard output, saved in ShowForm and put back in CloseForm so the capture
    ''' ends with the test.
    ''' </summary>
    Private m_console As IO.TextWriter
    Private m_printed As IO.StringWriter

    <SetUp>
    Public Sub ShowForm()
        m_console = Console.Out
        m_printed = New IO.StringWriter()
        ' Synchronized so that a write from another thread and a read by Outputs cannot interleave
        ' on the StringWriter.
        Console.SetOut(IO.TextWriter.Synchronized(m_printed))
        ' Index 0 is not a guider and index 1 is, so connecting has to pass over the first device;
        ' the connect test expects "USB-Guider 1.0" to be the one chosen.
        Environment.SetEnvironmentVariable("FTD2XX_DEVICES", "FT232R USB UART;USB-Guider 1.0")
        ' Drops handles left open by an earlier test, so checks on OutputPins, such as its
        ' emptiness after Disconnect, see only this test's device.
        FTD2XX.OutputPins.Clear()
        m_form = New Form1()
        m_form.Show()
        ' Lets the form handle the messages its showing queued before any button is clicked.
        Application.DoEvents()
    End Sub

    <TearDown>
    Public Sub CloseForm()
        m_form.Close()
        Console.SetOut(m_console)
    End Sub

    ' The bytes written to the device so far, as the stand-in printed them.
    Private Function Outputs() As String()
        ' The split is on LF alone, and Trim removes the CR a CRLF newline leaves; "USB-Guider
        ' outputs: &H10" becomes "&H10".
        Return m_printed.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries) _
            .Select(Function(line) line.Substring(line.IndexOf("&H")).Trim()).ToArray()
    End Function

    ' Clicks the button and closes each message box that the click shows.
    Private Sub ClickThroughMessages(ByVal button As Button)
        ' A Windows Forms timer ticks inside the modal loop of each message box, so it can close
        ' boxes while PerformClick is still blocked showing them.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    ' Every open form other than the main one is taken to be a
                                    ' message box raised by the click.
                                    Dim boxes = Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot m_form).ToList()
                                    boxes.ForEach(Sub(box) box.Close())
                                End Sub
        closer.Start()
        button.PerformClick()
        ' PerformClick has returned, so the handler and all of its boxes are done.
        closer.Dispose()
    End Sub

    ' Runs the message loop until the condition holds, for 5 s at the most.
    Private Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(5)
        ' Pumps messages between polls, so work queued to the UI thread keeps running while the
        ' test waits.
        While Not condition() And Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        ' Checks the condition once more, so the test fails with "timed out" if the deadline
        ' passed first.
        Assert.That(condition(), "timed out")
    End Sub

    Private Function DirectionAndTestEnabled() As Boolean()
        ' North, South, East, West, then Test; Take(4) elsewhere keeps only the four directions.
        Return {m_form.ButNord.Enabled, m_form.ButSud.Enabled, m_form.ButEst.Enabled, m_form.ButOuest.Enabled, m_form.TestButton.Enabled}
    End Function

    Private Function RunSequenceFor(ByVal milliseconds As Integer) As Integer
        Dim before As Integer = Outputs().Length
        m_form.TestButton.PerformClick()
        Threading.Thread.Sleep(milliseconds)
        Dim steps As Integer = Outputs().Length - before
        m_form.TestButton.PerformClick()
        Return steps
    End Function

    <Test>
    Public Sub StartShowsDisconnectedWithOutputsDisabled()
        Assert.That(m_form.Text, [Is].EqualTo("Usb Guider Tester 1.0"))
        Assert.That(m_form.LabStatus.Text, [Is].EqualTo("Déconnecté"))
        Assert.That(DirectionAndTestEnabled(), [Is].All.False)
    End Sub

    <Test>
    Public Sub ConnectOpensTheFirstGuiderAndFlashesEachOutput()
        ClickThroughMessages(m_form.Connectbutton)

        Assert.That(FT_Description, [Is].EqualTo("USB-Guider 1.0"))
        ' Each output is lit alone once, East, North, West, South, and then all are switched off.
        Assert.That(Outputs(), [Is].EqualTo({"&H10", "&H40", "&H20", "&H80", "&H00"}))
        Assert.That(m_form.LabStatus.Text, [Is].EqualTo("Interface détectée et connectée !"))
        Assert.That(m_form.Connectbutton.Text, [Is].EqualTo("Deconnect"))
        Assert.That(DirectionAndTestEnabled(), [Is].All.True)
    End Sub

    <Test>
    Public Sub ConnectWithNothingAttachedStaysDisconnected()
        Environment.SetEnvironmentVariable("FTD2XX_DEVICES", Nothing)
        ClickThroughMessages(m_form.Connectbutton)

        Assert.That(m_form.LabStatus.Text, [Is].EqualTo("Interface déconnectée ou introuvable..."))
        Assert.That(m_form.Connectbutton.Text, [Is].EqualTo("Connect"))
        Assert.That(DirectionAndTestEnabled(), [Is].All.False)
    End Sub

    <Test>
    Public Sub DisconnectClosesTheDevice()
        ClickThroughMessages(m_form.Connectbutton)
        ' A second click on the same button disconnects.
        m_form.Connectbutton.PerformClick()

        ' An empty table shows that FT_Close received the open handle.
        Assert.That(FTD2XX.OutputPins, [Is].Empty)
        Assert.That(m_form.Connectbutton.Text, [Is].EqualTo("Connect"))
        Assert.That(DirectionAndTestEnabled(), [Is].All.False)
    End Sub

    <Test>
    Public Sub EachDirectionTogglesItsOwnOutput()
        ClickThroughMessages(m_form.Connectbutton)
        For Each direction In {m_form.ButNord, m_form.ButEst, m_form.ButSud, m_form.ButOuest, m_form.ButNord}
            direction.PerformClick()
        Next

        ' Bits are North &H40, East &H10, South &H80, West &H20; e.g. &HF0 minus North &H40 gives
        ' &HB0.
        Assert.That(Outputs().Skip(5), [Is].EqualTo({"&H40", "&H50", "&HD0", "&HF0", "&HB0"}))
        Assert.That(m_form.ButNord.BackColor, [Is].EqualTo(SystemColors.Control))
        Assert.That(m_form.ButSud.BackColor, [Is].EqualTo(Color.LightGreen))
        Assert.That({m_form.ButEst.BackColor, m_form.ButOuest.BackColor}, [Is].All.EqualTo(Color.OrangeRed))
    End Sub

    <Test>
    Public Sub TestCyclesTheOutputsUntilStopped()
        ClickThroughMessages(m_form.Connectbutton)
        ' A concurrent bag, as the handler might run on any thread.
        Dim lightingThreads As New Collections.Concurrent.ConcurrentBag(Of Threading.Thread)
        For Each direction In {m_form.ButNord, m_form.ButSud, m_form.ButEst, m_form.ButOuest}
            AddHandler direction.BackColorChanged, Sub() lightingThreads.Add(Threading.Thread.CurrentThread)
        Next
        m_form.TestButton.PerformClick()
        ' Up to North in the second cycle, whose light is on when Stop is clicked.
        WaitFor(Function() Outputs().Length >= 11)

        Assert.That(Outputs().Skip(5).Take(4), [Is].EqualTo({"&H10", "&H40", "&H20", "&H80"}))
        ' Every colour change of the cycle ran on the test's own UI thread.
        Assert.That(lightingThreads, [Is].Not.Empty.And.All.SameAs(Threading.Thread.CurrentThread))
        Assert.That(m_form.TestButton.Text, [Is].EqualTo("Stop"))
        ' While running, Test stays enabled to serve as Stop, and Connect is disabled.
        Assert.That(DirectionAndTestEnabled().Take(4).Concat({m_form.Connectbutton.Enabled}), [Is].All.False)

        m_form.TestButton.PerformClick()
        Assert.That(Outputs().Last(), [Is].EqualTo("&H00"))
        Assert.That(m_form.TestButton.Text, [Is].EqualTo("Tester"))
        Assert.That(DirectionAndTestEnabled().Concat({m_form.Connectbutton.Enabled}), [Is].All.True)

        ' The message loop runs the colour changes that the cycle queued before it takes a click.
        Application.DoEvents()
        m_form.ButNord.PerformClick()
        ' Stopping cleared all outputs, so North comes on alone.
        Assert.That(Outputs().Last(), [Is].EqualTo("&H40"))
        Assert.That(m_form.ButNord.BackColor, [Is].EqualTo(Color.LightGreen))

        ' Closing the form ends a running sequence as Stop does.
        m_form.TestButton.PerformClick()
        m_form.Close()
        Assert.That(Outputs().Last(), [Is].EqualTo("&H00"))
    End Sub

    <Test>
    Public Sub SpeedSliderShortensEachStep()
        ClickThroughMessages(m_form.Connectbutton)
        Dim slowSteps As Integer = RunSequenceFor(1000)

        m_form.TrackBar1.Value = 10
        ' Setting Value raises no Scroll event, so OnScroll is invoked the way a user drag would
        ' raise it.
        GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(m_form.TrackBar1, {EventArgs.Empty})
        Dim fastSteps As Integer = RunSequenceFor(1000)

        ' Within the same second, the faster setting must produce more than four times as many
        ' steps.
        Assert.That(fastSteps, [Is].GreaterThan(4 * slowSteps))
    End Sub

End Class
