' Scales a layout drawn for a 240 by 320 screen to the primary screen. SetSizeGlobals must run
' first: it sets WidthTimes and HeightTimes from the screen bounds and builds TheFonts, whose
' shared fields stay Nothing until then. The helpers multiply a control's size and location by
' those factors. When the screen is more than 1.7 times the base height, they also trim 6 pixels
' of height and shift controls by 6 pixels per stack step.
Imports System.Windows.Forms
Imports System.Drawing
''' <summary>
''' The shared fields are set in the instance constructor, so each New replaces the fonts for every
''' user. Scaled sizes are whole points: HeightTimes 2.0 gives Font14Bold 28. Above 1.5, the small
''' fonts jump to fixed 10, 12 and 14 point sizes.
''' </summary>
Public Class TheFonts
    Public Shared Font14Bold As Font
    Public Shared Font12Bold As Font
    Public Shared Font11Bold As Font
    Public Shared Font10Bold As Font
    Public Shared Font8Bold As Font
    Public Shared Font8 As Font
    Public Shared Font7Regular As Font
    Public Sub New()
        Font14Bold = New Font("Tahoma", CInt(14 * SizeGlobals.HeightTimes), FontStyle.Bold)
        Font12Bold = New Font("Tahoma", CInt(12 * SizeGlobals.HeightTimes), FontStyle.Bold)
        Font10Bold = New Font("Tahoma", CInt(10 * SizeGlobals.HeightTimes), FontStyle.Bold)
        Font11Bold = New Font("Tahoma", CInt(11 * SizeGlobals.HeightTimes), FontStyle.Bold)
        If SizeGlobals.HeightTimes > 1.5 Then
            Font7Regular = New Font("Tahoma", 10, FontStyle.Regular)
            Font8 = New Font("Tahoma", 12, FontStyle.Regular)
            Font8Bold = New Font("Tahoma", 14, FontStyle.Bold)
        Else
            Font7Regular = New Font("Tahoma", 7, FontStyle.Regular)
            Font8 = New Font("Tahoma", 8, FontStyle.Regular)
            Font8Bold = New Font("Tahoma", 8, FontStyle.Bold)

        End If

    End Sub
End Class
Module SizeGlobals
    Public ScreenWidth As Integer = 240
    Public ScreenHeight As Integer = 320
    Public WidthTimes As Double = 1
    Public HeightTimes As Double = 1
    Public tf As TheFonts

    Public Sub SetSizeGlobals()
        Dim rect As New Rectangle
        rect = Screen.PrimaryScreen.Bounds
        ScreenWidth = rect.Width
        ScreenHeight = rect.Height
        WidthTimes = ScreenWidth / 240
        HeightTimes = ScreenHeight / 320
        tf = New TheFonts
    End Sub
    ''' <summary>
    ''' At factor 2.0, size 100x20 at 10,30 scales to 200x40 at 20,60, then becomes 200x34 at 20,66.
    ''' A Y of 0 or less is left in place so top-edge controls are not pushed down.
    ''' </summary>
    Public Sub SizeMoveControl(ByRef sz As System.Drawing.Size, ByRef loc As System.Drawing.Point)
        SetSize(sz)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            sz.Height -= 6
            If Not loc.Y <= 0 Then
                loc.Y += 6
            End If

        End If
    End Sub
    ''' <summary>
    ''' With stackNum 3 at factor 2.0, a scaled Y of 60 becomes 78.
    ''' </summary>
    Public Sub SizeMoveStackedControl(ByRef sz As System.Drawing.Size, ByRef loc As System.Drawing.Point, ByVal stackNum As Integer)
        SetSize(sz)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            sz.Height -= 6
            If Not loc.Y <= 0 Then
                loc.Y += (6 * stackNum)
            End If

        End If
    End Sub
    Public Sub MoveStackedControl(ByRef loc As System.Drawing.Point, ByVal stackNum As Integer)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            If Not loc.Y <= 0 Then
                loc.Y += (6 * stackNum)
            End If
        End If
    End Sub
    Public Sub SizeMoveControlScreenTop(ByRef sz As System.Drawing.Size, ByRef loc As System.Drawing.Point)
        SetSize(sz)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            sz.Height -= 6
            If Not loc.Y <= 0 Then
                loc.Y -= 6
            End If

        End If
    End Sub
    ''' <summary>
    ''' Unlike the other helpers, this shifts up even when Y is 0, so a menu at the top lands at -6.
    ''' </summary>
    Public Sub moveMenu(ByRef loc As System.Drawing.Point)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            loc.Y -= 6
        End If
    End Sub
    ''' <summary>
    ''' The stacked overload adds 6 per stackNum, while the single-argument overload subtracts 4; at
    ''' factor 2.0, SetY(50) gives 96 and SetY(50, 2) gives 112.
    ''' </summary>
    Public Function SetY(ByVal y As Integer, ByVal stackNum As Integer) As Integer
        Dim rtny As Integer = CInt(y * HeightTimes)
        If HeightTimes > 1.7 Then
            rtny += (6 * stackNum)
        End If
        Return rtny
    End Function
    Public Function SetY(ByVal y As Integer) As Integer
        Dim rtny As Integer = CInt(y * HeightTimes)
        If HeightTimes > 1.7 Then
            rtny -= 4
        End If
        Return rtny
    End Function
    Public Sub SetLocation(ByRef loc As System.Drawing.Point)
        ' CInt rounds to the nearest integer, halves to even; with WidthTimes 1.333 on a 320-wide
        ' screen, X 10 becomes 13.
        loc.X = CInt(loc.X * WidthTimes)
        loc.Y = CInt(loc.Y * HeightTimes)

    End Sub
    ''' <summary>
    ''' Passing the Size and Location properties ByRef works because VB copies each into a temporary
    ''' and writes it back to the property when the call returns.
    ''' </summary>
    Public Sub SizeMoveHML(ByRef hml As HotMenuLabel)
        SizeMoveControl(hml.Size, hml.Location)
    End Sub
    ''' <summary>
    ''' Same shift as SizeMoveControl but without the 6-pixel height trim; the font wrappers below
    ''' use it for labels, text boxes and check boxes.
    ''' </summary>
    Public Sub SizeMoveLbl(ByRef sz As System.Drawing.Size, ByRef loc As System.Drawing.Point)
        SetSize(sz)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            If Not loc.Y <= 0 Then
                loc.Y += 6
            End If
        End If
    End Sub
    Public Sub SizeMoveLblFont8Bold(ByRef lbl As Label)
        SizeMoveLbl(lbl.Size, lbl.Location)
        lbl.Font = TheFonts.Font8Bold
    End Sub
    Public Sub SizeMoveTextBoxFont8(ByRef tbx As TextBox)
        SizeMoveLbl(tbx.Size, tbx.Location)
        tbx.Font = TheFonts.Font8
    End Sub
    Public Sub SizeMoveLblFont8(ByRef lbl As Label)
        SizeMoveLbl(lbl.Size, lbl.Location)
        lbl.Font = TheFonts.Font8
    End Sub
    Public Sub SizeMoveLblFont10Bold(ByRef lbl As Label)
        SizeMoveLbl(lbl.Size, lbl.Location)
        lbl.Font = TheFonts.Font10Bold
    End Sub
    Public Sub SizeMoveCheckBoxFont8Bold(ByRef chb As CheckBox)
        SizeMoveLbl(chb.Size, chb.Location)
        chb.Font = TheFonts.Font8Bold
    End Sub
    Public Sub SizeMoveCheckBoxFont8(ByRef chb As CheckBox)
        SizeMoveLbl(chb.Size, chb.Location)
        chb.Font = TheFonts.Font8
    End Sub
    Public Sub SizeMoveTabs(ByRef sz As System.Drawing.Size, ByRef loc As System.Drawing.Point)
        SetSize(sz)
        SetLocation(loc)
        If HeightTimes > 1.7 Then
            sz.Height -= 6
        End If
    End Sub
    Public Sub SetSize(ByRef sz As System.Drawing.Size)
        sz.Width = CInt(sz.Width * WidthTimes)
        sz.Height = CInt(sz.Height * HeightTimes)
    End Sub
    Public Sub SetHeight(ByRef sz As System.Drawing.Size)
        sz.Height = CInt(sz.Height * HeightTimes)
    End Sub
End Module
