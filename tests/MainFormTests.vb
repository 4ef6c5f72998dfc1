''' <summary>
''' Jobs 1 to 5: the main form started on made-up media, the folder that holds AlroVik.exe, and
''' driven by its controls' own key events.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly m_Media As String = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)
    Private m_Form As MainForm

    ''' <summary>
    ''' Puts each package on the media, a folder where the name ends in "/", then starts the form.
    ''' </summary>
    Private Function Start(ByVal ParamArray packages() As String) As MainForm
        For Each package As String In packages
            If package.EndsWith("/") Then
                Directory.CreateDirectory(Path.Combine(m_Media, package))
            Else
                File.WriteAllText(Path.Combine(m_Media, package), "")
            End If
        Next
        m_Form = New MainForm
        m_Form.Show()
        Application.DoEvents()
        Return m_Form
    End Function

    Private Function Boxes(ByVal form As MainForm) As CheckBox()
        Return {form.checkSoftware, form.checkLanguages, form.checkMapData, form.checkWaypoints, form.checkAirspace, form.checkSounds}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_Form.IsDisposed Then m_Form.Dispose()
        File.Delete(Path.Combine(m_Media, "CN.exe"))
        For Each folder As String In {"Languages", "Map Data", "Sounds"}
            If Directory.Exists(Path.Combine(m_Media, folder)) Then Directory.Delete(Path.Combine(m_Media, folder), True)
        Next
    End Sub

    <Fact>
    Public Sub StartEnablesWhatTheMediaHoldsAndFocusesDontUpdate()
        Dim form As MainForm = Start("CN.exe", "Languages/de/", "Sounds/")

        Assert.Equal(Screen.PrimaryScreen.Bounds.Size + New Size(10, 10), form.Size)
        Assert.Equal({True, True, False, False, False, True}, Boxes(form).Select(Function(box) box.Enabled))
        Assert.Equal("hmlDontUpdate", form.ActiveControl.Name)
        Assert.Equal(Color.Yellow, form.ActiveControl.BackColor)
    End Sub

    <Fact>
    Public Sub UpAndDownWrapAndSkipDisabledBoxes()
        Dim form As MainForm = Start("CN.exe", "Sounds/")

        For Each expected As String In {"hmlSelectAll", "checkSoftware", "checkSounds", "hmlUpdate", "hmlDontUpdate"}
            Keypad.Press(form, Keys.N)
            Assert.Equal(expected, form.ActiveControl.Name)
            Assert.Equal(Color.Yellow, form.ActiveControl.BackColor)
        Next
        Keypad.Press(form, Keys.U, Keys.NumPad8)
        Assert.Equal("checkSounds", form.ActiveControl.Name)
        Assert.Equal(Color.White, form.Controls("hmlUpdate").BackColor)
        Keypad.Press(form, Keys.NumPad8)
        Assert.Equal("checkSoftware", form.ActiveControl.Name)
        Assert.Equal(Color.Silver, form.checkSounds.BackColor)
    End Sub

    <Fact>
    Public Sub EnterTogglesABox()
        Dim form As MainForm = Start("CN.exe")

        Keypad.Press(form, Keys.N, Keys.N, Keys.J)
        Assert.True(form.checkSoftware.Checked)
        Keypad.Press(form, Keys.NumPad5)
        Assert.False(form.checkSoftware.Checked)
    End Sub

    <Fact>
    Public Sub SelectAllTicksTheEnabledBoxesAndMovesToUpdate()
        Dim form As MainForm = Start("CN.exe", "Languages/de/", "Sounds/")

        Keypad.Press(form, Keys.N, Keys.J)
        Assert.Equal({True, True, False, False, False, True}, Boxes(form).Select(Function(box) box.Checked))
        Assert.Equal("hmlUpdate", form.ActiveControl.Name)
    End Sub

    <Fact>
    Public Sub DontUpdateNowExitsWithNothingChanged()
        Dim form As MainForm = Start("CN.exe")

        Keypad.Press(form, Keys.J)
        Assert.True(form.IsDisposed)
        Assert.False(form.checkSoftware.Checked)
        Assert.False(File.Exists(Path.Combine(m_Media, "UpdateLog.txt")))
    End Sub
End Class
