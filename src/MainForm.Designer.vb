<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstItems = New System.Windows.Forms.ListBox
        Me.checkWaypoints = New System.Windows.Forms.CheckBox
        Me.checkMapData = New System.Windows.Forms.CheckBox
        Me.checkAirspace = New System.Windows.Forms.CheckBox
        Me.checkSoftware = New System.Windows.Forms.CheckBox
        Me.checkLanguages = New System.Windows.Forms.CheckBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.checkSounds = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lstItems
        '
        Me.lstItems.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lstItems.Location = New System.Drawing.Point(9, 194)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(216, 93)
        Me.lstItems.TabIndex = 0
        '
        'checkWaypoints
        '
        Me.checkWaypoints.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.checkWaypoints.Location = New System.Drawing.Point(5, 119)
        Me.checkWaypoints.Name = "checkWaypoints"
        Me.checkWaypoints.Size = New System.Drawing.Size(100, 15)
        Me.checkWaypoints.TabIndex = 2
        Me.checkWaypoints.Text = "Waypoints"
        '
        'checkMapData
        '
        Me.checkMapData.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.checkMapData.Location = New System.Drawing.Point(5, 100)
        Me.checkMapData.Name = "checkMapData"
        Me.checkMapData.Size = New System.Drawing.Size(100, 15)
        Me.checkMapData.TabIndex = 3
        Me.checkMapData.Text = "Map Data"
        '
        'checkAirspace
        '
        Me.checkAirspace.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.checkAirspace.Location = New System.Drawing.Point(5, 138)
        Me.checkAirspace.Name = "checkAirspace"
        Me.checkAirspace.Size = New System.Drawing.Size(100, 15)
        Me.checkAirspace.TabIndex = 4
        Me.checkAirspace.Text = "Airspace"
        '
        'checkSoftware
        '
        Me.checkSoftware.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.checkSoftware.Location = New System.Drawing.Point(5, 62)
        Me.checkSoftware.Name = "checkSoftware"
        Me.checkSoftware.Size = New System.Drawing.Size(200, 15)
        Me.checkSoftware.TabIndex = 5
        Me.checkSoftware.Text = "Software"
        '
        'checkLanguages
        '
        Me.checkLanguages.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.checkLanguages.Location = New System.Drawing.Point(5, 81)
        Me.checkLanguages.Name = "checkLanguages"
        Me.checkLanguages.Size = New System.Drawing.Size(100, 15)
        Me.checkLanguages.TabIndex = 6
        Me.checkLanguages.Text = "Languages"
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(9, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(196, 15)
        Me.lblTitle.Text = "Software and Data Updater"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'checkSounds
        '
        Me.checkSounds.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.checkSounds.Location = New System.Drawing.Point(5, 157)
        Me.checkSounds.Name = "checkSounds"
        Me.checkSounds.Size = New System.Drawing.Size(100, 15)
        Me.checkSounds.TabIndex = 7
        Me.checkSounds.Text = "Sounds"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(238, 295)
        Me.ControlBox = False
        Me.Controls.Add(Me.checkSounds)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.checkLanguages)
        Me.Controls.Add(Me.checkSoftware)
        Me.Controls.Add(Me.checkAirspace)
        Me.Controls.Add(Me.checkMapData)
        Me.Controls.Add(Me.checkWaypoints)
        Me.Controls.Add(Me.lstItems)
        Me.Name = "MainForm"
        Me.Text = "PrinoVik Updater"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstItems As System.Windows.Forms.ListBox
    Friend WithEvents checkWaypoints As System.Windows.Forms.CheckBox
    Friend WithEvents checkMapData As System.Windows.Forms.CheckBox
    Friend WithEvents checkAirspace As System.Windows.Forms.CheckBox
    Friend WithEvents checkSoftware As System.Windows.Forms.CheckBox
    Friend WithEvents checkLanguages As System.Windows.Forms.CheckBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents checkSounds As System.Windows.Forms.CheckBox
End Class
