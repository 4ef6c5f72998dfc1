Imports System.ComponentModel

''' <summary>
''' An owner-drawn label with black bold text on white and a one-pixel black border.
''' </summary>
Public Class HotMenuLabel

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.BackColor = Color.White

    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        Dim gr As Graphics = pe.Graphics

        'Draw the string on the Graphics context.
        Dim drawFormat As New StringFormat
        drawFormat.Alignment = StringAlignment.Near
        drawFormat.LineAlignment = StringAlignment.Near
        ' The text is inset 2 pixels from the left border.
        gr.DrawString(Me.Text, TheFonts.Font8Bold, Brushes.Black, Me.ClientRectangle.X + 2, Me.ClientRectangle.Y, drawFormat)
        drawFormat.Dispose()
        ' Subtracting 1 keeps the right and bottom edges inside the client area. A 100x20 control
        ' is outlined from 0,0 to 99,19.
        gr.DrawRectangle(Pens.Black, Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
    End Sub

    ''' <summary>
    ''' OnPaint draws Text itself, so a text change must force a repaint.
    ''' </summary>
    Private Sub HotMenuLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        Invalidate()
    End Sub
End Class
