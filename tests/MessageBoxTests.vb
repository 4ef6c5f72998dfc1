''' <summary>
''' The message box, driven by its buttons' own key events.
''' </summary>
Public Class MessageBoxTests
    ''' <summary>
    ''' The box is opened from the main form, whose start has sized the fonts.
    ''' </summary>
    Public Sub New()
        ' Boxes read the shared fonts and factors, which would otherwise be sized only by the main
        ' form's start.
        SizeGlobals.SetSizeGlobals()
    End Sub

    Private Function Open(ByVal type As UI.MessageBoxType) As UI.MessageBoxForm
        ' False leaves out the close timer. With True, the timer answers No on its own.
        Dim box As New UI.MessageBoxForm("Title", "Caption", type, False)
        box.Show()
        Application.DoEvents()
        Return box
    End Function

    Private Sub AssertMoves(ByVal box As UI.MessageBoxForm, ByVal keyCode As Keys, ByVal ParamArray names() As String)
        For Each name As String In names
            Keypad.Press(box, keyCode)
            Assert.Equal(name, box.ActiveControl.Name)
            ' Whichever button has the focus is yellow.
            Assert.Equal(Color.Yellow, box.ActiveControl.BackColor)
        Next
    End Sub

    <Fact>
    Public Sub LeftAndRightWrapOverTheShownButtons()
        Using box As UI.MessageBoxForm = Open(UI.MessageBoxType.YES_NO)
            Assert.Equal("hmlYes", box.ActiveControl.Name)
            ' On a YES_NO box, K goes right from Yes to No and then wraps to Yes. H goes left from
            ' Yes and wraps to No.
            AssertMoves(box, Keys.K, "hmlNo", "hmlYes")
            AssertMoves(box, Keys.H, "hmlNo")
        End Using
        Using box As UI.MessageBoxForm = Open(UI.MessageBoxType.YES_TO_ALL)
            ' A YES_TO_ALL box shows Yes, Yes To All and No in that order. NumPad6 and NumPad4
            ' wrap over all three.
            AssertMoves(box, Keys.NumPad6, "hmlYesToAll", "hmlNo", "hmlYes")
            AssertMoves(box, Keys.NumPad4, "hmlNo", "hmlYesToAll", "hmlYes")
        End Using
    End Sub

    <Fact>
    Public Sub EnterAnswersWithTheFocusedButtonAndCloses()
        ' Each entry pairs keys with the expected answer. The Yes To All button answers OK, and H
        ' from Yes wraps to No.
        For Each answer As KeyValuePair(Of Keys(), DialogResult) In {
                New KeyValuePair(Of Keys(), DialogResult)({Keys.J}, DialogResult.Yes),
                New KeyValuePair(Of Keys(), DialogResult)({Keys.K, Keys.J}, DialogResult.OK),
                New KeyValuePair(Of Keys(), DialogResult)({Keys.H, Keys.J}, DialogResult.No)}
            Dim box As UI.MessageBoxForm = Open(UI.MessageBoxType.YES_TO_ALL)
            Keypad.Press(box, answer.Key)
            Assert.Equal(answer.Value, box.DialogResult)
            ' Answering hides the box rather than leaving it shown.
            Assert.False(box.Visible)
        Next
    End Sub

    <Fact>
    Public Sub TheCloseTimerAnswersNo()
        Using box As New UI.MessageBoxForm("Title", "Caption", UI.MessageBoxType.YES_TO_ALL, True)
            ' A short interval lets ShowDialog return quickly. With no key pressed, the timer's No
            ' becomes the dialog's result.
            box.tmCloseTimer.Interval = 100
            Assert.Equal(DialogResult.No, box.ShowDialog())
        End Using
    End Sub

    <Fact>
    Public Sub TheLongerConstructorSizesAndPlacesTheBox()
        ' The arguments are the caption height, the box height, the top of the buttons and the
        ' location.
        Using box As New UI.MessageBoxForm("Title", "Caption", 40, 200, 60, New Point(5, 10), UI.MessageBoxType.YES_NO, False)
            Assert.Equal(40, box.txtCaption.Height)
            Assert.Equal(200, box.Height)
            Assert.Equal(New Point(5, 10), box.Location)
            Assert.Equal(60, box.Controls("hmlYes").Top)
        End Using
        Using plain As New UI.MessageBoxForm("Title", "Caption", UI.MessageBoxType.YES_NO, False),
              box As New UI.MessageBoxForm("Title", "Caption", 0, 0, 110, Point.Empty, UI.MessageBoxType.YES_NO, False)
            Assert.Equal(73, box.txtCaption.Height)
            Assert.Equal(plain.Height, box.Height)
        End Using
    End Sub
End Class
