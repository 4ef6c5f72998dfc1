''' <summary>
''' The main form started on made-up media, the folder that holds AlroVik.exe, and
''' driven by its controls' own key events.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' The form looks for its packages in the folder of its own assembly, so the test files are
    ''' written there.
    ''' </summary>
    Private ReadOnly m_Media As String = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)
    ''' <summary>
    ''' The form under test. Every test sets it, because Dispose reads it without a check.
    ''' </summary>
    Private m_Form As MainForm

    ''' <summary>
    ''' Puts each package on the media, a folder where the name ends in "/", then starts the form.
    ''' </summary>
    Private Sub PutOnMedia(ByVal ParamArray packages() As String)
        For Each package As String In packages
            ' A trailing "/" makes a folder, for example "Languages/de/" creates Languages and de
            ' inside it. Any other name becomes an empty file, whose presence is all that matters.
            If package.EndsWith("/") Then
                Directory.CreateDirectory(Path.Combine(m_Media, package))
            Else
                File.WriteAllText(Path.Combine(m_Media, package), "")
            End If
        Next
    End Sub

    Private Function Start(ByVal ParamArray packages() As String) As MainForm
        PutOnMedia(packages)
        ' The form is shown and its messages are pumped before returning, so that loading has set
        ' the enabled boxes, the focus and the colours that the tests assert.
        m_Form = New MainForm
        m_Form.Show()
        Application.DoEvents()
        Return m_Form
    End Function

    Private Function Boxes(ByVal form As MainForm) As CheckBox()
        ' This order matches the Boolean arrays in the assertions: software, languages, map data,
        ' waypoints, airspace, sounds.
        Return {form.checkSoftware, form.checkLanguages, form.checkMapData, form.checkWaypoints, form.checkAirspace, form.checkSounds}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Don't Update may already have disposed the form.
        If Not m_Form.IsDisposed Then m_Form.Dispose()
        ' The rooted "/SD Card/de" makes Path.Combine return it unchanged, so it removes the card
        ' file from the crash test. File.Delete does not throw when a file is missing.
        For Each made As String In {"CN.exe", "UpdateLog.txt", "UpdaterCrashLog.txt", "/SD Card/de"}
            File.Delete(Path.Combine(m_Media, made))
        Next
        For Each folder As String In {"Languages", "Map Data", "Sounds", "Diagnostic Logs"}
            If Directory.Exists(Path.Combine(m_Media, folder)) Then Directory.Delete(Path.Combine(m_Media, folder), True)
        Next
    End Sub

    <Fact>
    Public Sub StartEnablesWhatTheMediaHoldsAndFocusesDontUpdate()
        Dim form As MainForm = Start("CN.exe", "Languages/de/", "Sounds/")

        ' The form is expected to be 10 pixels wider and taller than the primary screen.
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size + New Size(10, 10), form.Size)
        ' Only software, languages and sounds have something on the media here, so those three
        ' alone are enabled.
        Assert.Equal({True, True, False, False, False, True}, Boxes(form).Select(Function(box) box.Enabled))
        Assert.Equal("hmlDontUpdate", form.ActiveControl.Name)
        Assert.Equal(Color.Yellow, form.ActiveControl.BackColor)
    End Sub

    <Fact>
    Public Sub UpAndDownWrapAndSkipDisabledBoxes()
        Dim form As MainForm = Start("CN.exe", "Sounds/")

        ' N moves down from Don't Update. The languages box is disabled, so it is skipped between
        ' software and sounds, and after Update the focus wraps back to Don't Update.
        For Each expected As String In {"hmlSelectAll", "checkSoftware", "checkSounds", "hmlUpdate", "hmlDontUpdate"}
            Keypad.Press(form, Keys.N)
            Assert.Equal(expected, form.ActiveControl.Name)
            Assert.Equal(Color.Yellow, form.ActiveControl.BackColor)
        Next
        ' U and NumPad8 both move up: first from Don't Update to Update, then from Update to
        ' sounds. The button left behind turns back to white.
        Keypad.Press(form, Keys.U, Keys.NumPad8)
        Assert.Equal("checkSounds", form.ActiveControl.Name)
        Assert.Equal(Color.White, form.Controls("hmlUpdate").BackColor)
        ' Moving up from sounds skips the disabled languages box. A box that loses the focus turns
        ' silver, not white.
        Keypad.Press(form, Keys.NumPad8)
        Assert.Equal("checkSoftware", form.ActiveControl.Name)
        Assert.Equal(Color.Silver, form.checkSounds.BackColor)
    End Sub

    <Fact>
    Public Sub EnterTogglesABox()
        Dim form As MainForm = Start("CN.exe")

        ' Two Ns lead from Don't Update through Select All to software, where J ticks it. NumPad5
        ' then unticks it.
        Keypad.Press(form, Keys.N, Keys.N, Keys.J)
        Assert.True(form.checkSoftware.Checked)
        Keypad.Press(form, Keys.NumPad5)
        Assert.False(form.checkSoftware.Checked)
    End Sub

    <Fact>
    Public Sub SelectAllTicksTheEnabledBoxesAndMovesToUpdate()
        Dim form As MainForm = Start("CN.exe", "Languages/de/", "Sounds/")

        ' J on Select All ticks only the enabled boxes, then moves the focus to Update.
        Keypad.Press(form, Keys.N, Keys.J)
        Assert.Equal({True, True, False, False, False, True}, Boxes(form).Select(Function(box) box.Checked))
        Assert.Equal("hmlUpdate", form.ActiveControl.Name)
    End Sub

    <Fact>
    Public Sub DontUpdateNowExitsWithNothingChanged()
        Dim form As MainForm = Start("CN.exe")

        ' J on the first focus, Don't Update, disposes the form. Keypad then skips the KeyUp, and
        ' no update log is written.
        Keypad.Press(form, Keys.J)
        Assert.True(form.IsDisposed)
        Assert.False(form.checkSoftware.Checked)
        Assert.False(File.Exists(Path.Combine(m_Media, "UpdateLog.txt")))
    End Sub

    <Fact>
    Public Sub ACrashWhileTheFormIsBuiltIsLoggedAndStartsNoCopy()
        m_Form = New MainForm
        ' A copy would fail the same way. Mono cannot start the file:// restart: an attempt throws.
        m_Form.ErrorHandler(Nothing, New UnhandledExceptionEventArgs(New IOException(), True))
        ' The handler works on a form that was never shown, and writes the exception's type name
        ' to the crash log in the media folder.
        Assert.Contains("System.IO.IOException", File.ReadAllText(Path.Combine(m_Media, "UpdaterCrashLog.txt")))
    End Sub

    <Fact>
    Public Sub AnExceptionDuringTheUpdateIsWrittenToTheCrashLog()
        ' A plain file where the German folder goes on the card makes the update throw.
        PutOnMedia("Languages/de/", "Languages/de/de.txt")
        Directory.CreateDirectory("/SD Card")
        ' The test creates the card folder itself and puts the blocking plain file into it.
        File.WriteAllText("/SD Card/de", "")
        ' The program runs on a thread of its own, with a message queue of its own. The keys are
        ' pressed once the window is painted, inside its message handling, as a user's are.
        Dim run As New Threading.Thread(Sub()
                                            ' The form is built on the thread that runs Main, so
                                            ' its window belongs to that thread's message queue.
                                            m_Form = New MainForm
                                            Program.MainWindow = m_Form
                                            AddHandler m_Form.Paint, Sub()
                                                                         ' Paint fires again during and after the update.
                                                                         ' Once languages is ticked, the keys have already
                                                                         ' been sent, so later paints do nothing.
                                                                         If m_Form.checkLanguages.Checked Then Return
                                                                         ' The answer is armed first, because the update's
                                                                         ' question opens a modal loop inside Press, and the
                                                                         ' timer ticks in that loop.
                                                                         Keypad.AnswerNextBox(Keys.J)
                                                                         Try
                                                                             ' From Don't Update: N to Select All, N to languages
                                                                             ' (the only enabled box), J ticks it, N to Update,
                                                                             ' and J starts the update.
                                                                             Keypad.Press(m_Form, Keys.N, Keys.N, Keys.J, Keys.N, Keys.J)
                                                                         Finally
                                                                             ' Closing in Finally lets Main return even when the
                                                                             ' presses throw.
                                                                             m_Form.Close()
                                                                         End Try
                                                                     End Sub
                                            ' Mono cannot start the file:// restart: that ends Main, and is the host's.
                                            Record.Exception(AddressOf Program.Main)
                                        End Sub)
        run.Start()
        ' Join waits until Main has returned, so the crash log is complete before it is read.
        run.Join()

        Dim crashLog() As String = File.ReadAllLines(Path.Combine(m_Media, "UpdaterCrashLog.txt"))
        ' The first line is a UTC time stamp within the last minute, and the second names the
        ' exception.
        Assert.InRange(Date.Parse(crashLog(0)), Date.UtcNow.AddMinutes(-1), Date.UtcNow)
        Assert.Contains("System.IO.IOException", crashLog(1))
    End Sub
End Class
