' A small modal dialog shows a title, a caption and up to three choice labels that are picked with
' keys. Init builds the Yes, Yes To All and No labels and hides Yes To All in YES_NO boxes. Each
' label's KeyUp passes its name to OnKeyAction, which either moves focus left or right with
' wrap-around or, on the enter key, sets DialogResult and closes. Focus shows as a yellow
' background, and focus reaching the caption box is sent back to Yes. When the close timer is
' enabled, its tick answers No and closes the dialog.
Imports AlroVik.SizeGlobals
Namespace UI
Public Enum MessageBoxType
    YES_NO
    YES_TO_ALL
End Enum
Public Class MessageBoxForm

    Protected WithEvents hmlYes As HotMenuLabel
    Protected WithEvents hmlNo As HotMenuLabel
    Protected WithEvents hmlYesToAll As HotMenuLabel
    Protected m_MessageBoxType As MessageBoxType
    ''' <summary>
    ''' Initilizes an instance of MessageBoxForm
    ''' </summary>
    ''' <param name="Title">Text that appears in the Window Manager label and the lblTitle component</param>
    ''' <param name="Caption">Text that appears in the txtCaption component</param>
    ''' <param name="CaptionHeight">txtCaption Text component height</param>
    ''' <param name="MessageBoxHeight">MessageBoxForm client height</param>
    ''' <param name="VerticalButtonPosition">The height from the top where the first button is located</param>
    ''' <param name="Location">Where the MessageBoxForm should be located</param>
    ''' <param name="Type">MessageBoxType</param>
    ''' <param name="EnableCloseTimer">Whether to set the close timer to active (true) or not (false)</param>
    Public Sub New(ByVal Title As String, ByVal Caption As String, ByVal CaptionHeight As Integer, ByVal MessageBoxHeight As Integer, ByVal VerticalButtonPosition As Integer, ByVal Location As System.Drawing.Point, ByVal Type As MessageBoxType, ByVal EnableCloseTimer As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' A height of zero or less keeps the designer's height for the caption or for the form.
        If CaptionHeight <= 0 Then
            CaptionHeight = Me.txtCaption.Height
        End If
        If MessageBoxHeight <= 0 Then
            MessageBoxHeight = Me.Size.Height
        End If
        Me.txtCaption.Size = New System.Drawing.Size(Me.txtCaption.Size.Width, CaptionHeight)
        Me.Size = New System.Drawing.Size(Me.Size.Width, MessageBoxHeight)
        ' Location and VerticalButtonPosition are used as given, without SizeGlobals scaling.
        Me.Location = Location
        Init(Title, Caption, Type, EnableCloseTimer, VerticalButtonPosition)
    End Sub
    ''' <summary>
    ''' Initilizes an instance of MessageBoxForm
    ''' </summary>
    ''' <param name="Title">Text that appears in the Window Manager label and the lblTitle component</param>
    ''' <param name="Caption">Text that appears in the txtCaption component</param>
    ''' <param name="Type">MessageBoxType</param>
    ''' <param name="EnableCloseTimer">Whether to set the close timer to active (true) or not (false)</param>
    Public Sub New(ByVal Title As String, ByVal Caption As String, ByVal Type As MessageBoxType, ByVal EnableCloseTimer As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Init(Title, Caption, Type, EnableCloseTimer)
    End Sub

    ''' <summary>
    ''' Lays the labels out in one row at X 12, 85 and 160, each 65x15, at VerticalButtonPosition,
    ''' which defaults to 110.
    ''' </summary>
    Private Sub Init(ByVal Title As String, ByVal Caption As String, ByVal Type As MessageBoxType, ByVal EnableCloseTimer As Boolean, Optional ByVal VerticalButtonPosition As Integer = 110)
        hmlYes = New HotMenuLabel()
        hmlYes.Text = "Yes"
        hmlYes.Width = 50
        hmlYes.Size = New System.Drawing.Size(65, 15)
        hmlYes.Location = New System.Drawing.Point(12, VerticalButtonPosition)
        ' Names must stay distinct among the three labels, because OnKeyAction tells them apart by
        ' name.
        hmlYes.Name = "hmlYes"
        Me.Controls.Add(hmlYes)
        hmlYesToAll = New HotMenuLabel()
        hmlYesToAll.Text = "Yes To All"
        hmlYesToAll.Width = 50
        hmlYesToAll.Size = New System.Drawing.Size(65, 15)
        hmlYesToAll.Location = New System.Drawing.Point(85, VerticalButtonPosition)
        hmlYesToAll.Name = "hmlYesToAll"
        Me.Controls.Add(hmlYesToAll)
        hmlNo = New HotMenuLabel()
        hmlNo.Text = "No"
        hmlNo.Width = 50
        hmlNo.Size = New System.Drawing.Size(65, 15)
        hmlNo.Location = New System.Drawing.Point(160, VerticalButtonPosition)
        hmlNo.Name = "hmlNo"
        Me.Controls.Add(hmlNo)

        m_MessageBoxType = Type
        ' DialogResult is preset per type; the enter key and the close timer replace it before
        ' closing.
        Select Case m_MessageBoxType
            Case MessageBoxType.YES_TO_ALL
                hmlYes.Visible = True
                hmlYesToAll.Visible = True
                hmlNo.Visible = True
                hmlYes.Focus()
                Me.DialogResult = DialogResult.OK
            Case MessageBoxType.YES_NO
                hmlYes.Visible = True
                ' Hiding Yes To All makes left and right navigation skip it, since OnKeyAction
                ' checks its Visible flag.
                hmlYesToAll.Visible = False
                hmlNo.Visible = True
                hmlYes.Focus()
                Me.DialogResult = DialogResult.No
        End Select

        Me.Text = Title
        Me.lblTitle.Text = Title
        Me.txtCaption.Text = Caption
        Me.tmCloseTimer.Enabled = EnableCloseTimer
    End Sub

    ''' <summary>
    ''' ControlName is the Name of the label that raised KeyUp; other keys, or names matching no
    ''' label, do nothing. Enter maps Yes to Yes, Yes To All to OK and No to No.
    ''' </summary>
    Public Sub OnKeyAction(ByVal KeyCode As Keys, ByVal ControlName As String)
        If Program.EnterKey(KeyCode) Then
            Select Case ControlName
                Case Me.hmlYes.Name
                    DialogResult = System.Windows.Forms.DialogResult.Yes
                    Close()
                Case Me.hmlYesToAll.Name
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Close()
                Case Me.hmlNo.Name
                    DialogResult = System.Windows.Forms.DialogResult.No
                    Close()
            End Select
        ElseIf Program.LeftKey(KeyCode) Then
            ' Left moves backward and wraps: from Yes to No, and from No to Yes To All, or to Yes
            ' when Yes To All is hidden.
            Select Case ControlName
                Case Me.hmlYes.Name
                    hmlNo.Focus()
                Case Me.hmlYesToAll.Name
                    hmlYes.Focus()
                Case Me.hmlNo.Name
                    If hmlYesToAll.Visible Then
                        hmlYesToAll.Focus()
                    Else
                        hmlYes.Focus()
                    End If

            End Select
        ElseIf Program.RightKey(KeyCode) Then
            ' Right mirrors left; in a YES_NO box, pressing right twice from Yes goes to No and
            ' back to Yes.
            Select Case ControlName
                Case Me.hmlYes.Name
                    If hmlYesToAll.Visible Then
                        hmlYesToAll.Focus()
                    Else
                        hmlNo.Focus()
                    End If
                Case Me.hmlYesToAll.Name
                    hmlNo.Focus()
                Case Me.hmlNo.Name
                    hmlYes.Focus()

            End Select
        End If
    End Sub

#Region "Events"
    ''' <summary>
    ''' Sending focus on to Yes keeps keystrokes going to a label whose KeyUp handler reaches
    ''' OnKeyAction.
    ''' </summary>
    Private Sub txtCaption_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCaption.GotFocus
        hmlYes.Focus()
    End Sub
    Private Sub hmlYes_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles hmlYes.GotFocus
        ' Yellow marks the current choice; the matching LostFocus handler restores white.
        hmlYes.BackColor = Color.Yellow
    End Sub
    Private Sub hmlYes_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles hmlYes.LostFocus
        hmlYes.BackColor = Color.White
    End Sub
    ''' <summary>
    ''' Acting on KeyUp means a choice takes effect when the key is released.
    ''' </summary>
    Private Sub hmlYes_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles hmlYes.KeyUp
        OnKeyAction(e.KeyCode, hmlYes.Name)
    End Sub

    Private Sub hmlNo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles hmlNo.GotFocus
        hmlNo.BackColor = Color.Yellow
    End Sub
    Private Sub hmlNo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles hmlNo.LostFocus
        hmlNo.BackColor = Color.White
    End Sub
    Private Sub hmlNo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles hmlNo.KeyUp
        OnKeyAction(e.KeyCode, hmlNo.Name)
    End Sub

    Private Sub hmlYesToAll_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles hmlYesToAll.GotFocus
        hmlYesToAll.BackColor = Color.Yellow
    End Sub
    Private Sub hmlYesToAll_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles hmlYesToAll.LostFocus
        hmlYesToAll.BackColor = Color.White
    End Sub
    Private Sub hmlYesToAll_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles hmlYesToAll.KeyUp
        OnKeyAction(e.KeyCode, hmlYesToAll.Name)
    End Sub

    ''' <summary>
    ''' The timer always answers No, even in a YES_TO_ALL box whose preset result is OK.
    ''' </summary>
    Private Sub tmCloseTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmCloseTimer.Tick
        DialogResult = System.Windows.Forms.DialogResult.No
        Close()
    End Sub
#End Region
End Class
End Namespace
