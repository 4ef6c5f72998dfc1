' Presents a keyboard-driven menu of three labels and six check boxes, plus a list that shows
' progress messages. The constructor first registers a crash logger that restarts the executable.
' It then builds and sizes the controls, finds the folder that holds the executable, and disables
' each check box whose file or folder is missing there. The Up/Down key handlers move focus
' through a fixed order, skipping disabled boxes and wrapping between Don't Update and Update.
' Enter toggles a box, checks every enabled box, exits, or calls UpdateLoop. AddItem and ClearList
' go through Invoke to reach the list on the UI thread, and each added message is also appended to
' a log file that is rotated by size.
#Region "Imports"
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Threading
Imports System.IO
Imports System.Reflection
#End Region

Public Class MainForm
    ''' <summary>
    ''' Signature for mAddItem, so AddItem can hand it to Invoke with the message as its single
    ''' argument.
    ''' </summary>
    Delegate Sub UpdateList(ByVal Item As String)
    ''' <summary>
    ''' Parameterless signature for mClearList, used the same way by ClearList.
    ''' </summary>
    Delegate Sub ClearListBox()
    ''' <summary>
    ''' Kept as a field so the constructor can subscribe ErrorHandler to this domain's
    ''' UnhandledException event.
    ''' </summary>
    Private currentDomain As AppDomain = AppDomain.CurrentDomain
    ''' <summary>
    ''' Unhandled-exception handler for the whole AppDomain. It appends a UTC timestamp and the
    ''' exception text to a crash log next to the executable, then, once the form has been created,
    ''' starts the executable again.
    ''' </summary>
    Sub ErrorHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim ex As Exception = CType(args.ExceptionObject, Exception)

        ' The crash log goes in the folder of the running assembly's first module. Cutting after
        ' the last separator keeps that separator, so "\Card\Upd.exe" becomes "\Card\" before the
        ' file name is appended.
        Dim mods() As [Module] = System.Reflection.Assembly.GetExecutingAssembly.GetModules()
        Dim logfile As String = mods(0).FullyQualifiedName
        logfile = logfile.Substring(0, logfile.LastIndexOf(Path.DirectorySeparatorChar) + 1)
        logfile = logfile & "UpdaterCrashLog.txt"

        Try
            ' Opened in append mode, so each crash adds a timestamp line and the exception text
            ' after any earlier entries.
            Dim mylog As New StreamWriter(logfile, True)
            ' The time is converted to UTC, so entries from different crashes compare without
            ' regard to local time settings.
            mylog.WriteLine(DateTime.Now.ToUniversalTime.ToString())
            mylog.WriteLine(ex.ToString)
            mylog.Close()
        Catch ex1 As Exception
        Finally

            ' The restart runs whether or not the log was written. A crash before the form has
            ' been created would recur in the fresh copy, so it starts none.
            If Created Then
                ' The path of the running assembly is started as a new process with an empty
                ' argument string.
                Dim StartPath As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase

                Dim startInfo As New ProcessStartInfo(StartPath, "")
                Process.Start(startInfo)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Built in the constructor rather than placed on the form, and declared WithEvents so the
    ''' Handles clauses below can bind their focus and key events.
    ''' </summary>
    Protected WithEvents hmlUpdate As HotMenuLabel
    Protected WithEvents hmlDontUpdate As HotMenuLabel
    Protected WithEvents hmlSelectAll As HotMenuLabel

    Protected Event OnEnterKeyPressed(ByVal ControlName As String)
    Protected Event OnUpKeyPressed(ByVal ControlName As String)
    Protected Event OnDownKeyPressed(ByVal ControlName As String)

    Private m_IgnoreButton As Boolean = True
    ''' <summary>
    ''' Built from USBDriveRoot in the constructor; its USBRootDir is the base for every existence
    ''' check that enables or disables a check box.
    ''' </summary>
    Private updater As CAlroVikV2

    ''' <summary>
    ''' File and folder names looked up under USBRootDir. Each folder constant ends in a backslash
    ''' so the names concatenate directly: USBRootDir &amp; MAP_DATA &amp; AIRSPACE_DIR gives a path
    ''' ending in "Map Data\SUAs\".
    ''' </summary>
    Const EXE_NAME As String = "CN.exe"
    Const MAP_DATA As String = "Map Data\"
    Const LANGUAGES_DIR As String = "Languages\"
    Const WAYPOINTS_DIR As String = "Waypoints\"
    Const AIRSPACE_DIR As String = "SUAs\"
    Const SOUNDS As String = "Sounds\"
    Const EN_DIR As String = "en\"
    Const DE_DIR As String = "de\"
    Const ES_DIR As String = "es\"
    Const FR_DIR As String = "fr\"
    ''' <summary>
    ''' Upper bound on the number of lines kept in lstItems; mAddItem drops the oldest line to stay
    ''' within it.
    ''' </summary>
    Private Const MAX_LIST_ITEMS As Integer = 50
    ''' <summary>
    ''' Folder of the executable, ending in a separator. mAddItem writes UpdateLog.txt and
    ''' OldUpdateLog.txt here.
    ''' </summary>
    Private m_USBDriveRoot As String

    ''' <summary>
    ''' Assigning a new value later changes where mAddItem writes its log, but the updater keeps the
    ''' folder it was given at construction.
    ''' </summary>
    Public Property USBDriveRoot() As String
        Get
            Return m_USBDriveRoot
        End Get
        Set(ByVal value As String)
            m_USBDriveRoot = value
        End Set
    End Property
    Public Sub New()
        ' Registered before InitializeComponent, so exceptions thrown while the form is being
        ' built are also logged.
        AddHandler currentDomain.UnhandledException, AddressOf ErrorHandler
        InitializeComponent()


        ' The Width set here is replaced by the Size on the following line. The three labels are
        ' stacked at y = 25, 45 and 175 before SetSizes adjusts them.
        hmlDontUpdate = New HotMenuLabel
        hmlDontUpdate.Text = "Don't Update Now"
        hmlDontUpdate.Width = 50
        hmlDontUpdate.Size = New Size(115, 15)

        hmlDontUpdate.Location = New Point(50, 25)
        hmlDontUpdate.Name = "hmlDontUpdate"
        Controls.Add(hmlDontUpdate)

        hmlSelectAll = New HotMenuLabel
        hmlSelectAll.Text = "Select All"
        hmlSelectAll.Width = 50
        hmlSelectAll.Size = New Size(115, 15)

        hmlSelectAll.Location = New Point(50, 45)
        hmlSelectAll.Name = "hmlSelectAll"
        Controls.Add(hmlSelectAll)

        hmlUpdate = New HotMenuLabel
        hmlUpdate.Text = "Update"
        hmlUpdate.Width = 50
        hmlUpdate.Size = New Size(115, 15)

        hmlUpdate.Location = New Point(50, 175)
        hmlUpdate.Name = "hmlUpdate"
        Controls.Add(hmlUpdate)

        ' Both calls run only after all three labels exist and have been added, because SetSizes
        ' passes each of them to SizeMoveHML.
        SetSizeGlobals()
        SetSizes()
        ' Don't Update starts with the focus, so an Enter pressed straight away exits without
        ' calling UpdateLoop.
        hmlDontUpdate.Select()

        ' Derived the same way as the crash log folder: the first module's full path, cut after
        ' the last separator.
        m_USBDriveRoot = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName
        m_USBDriveRoot = m_USBDriveRoot.Substring(0, m_USBDriveRoot.LastIndexOf(Path.DirectorySeparatorChar) + 1)

        updater = New CAlroVikV2(USBDriveRoot)


        ' The software box needs the executable file itself. The other boxes each need a folder,
        ' and Waypoints and Airspace look inside Map Data. A disabled box is skipped both by
        ' Select All and by arrow-key navigation.
        If Not File.Exists(updater.USBRootDir & EXE_NAME) Then
            checkSoftware.Enabled = False
        End If


        If Not Directory.Exists(updater.USBRootDir & LANGUAGES_DIR) Then
            checkLanguages.Enabled = False
        End If

        If Not Directory.Exists(updater.USBRootDir & MAP_DATA) Then
            checkMapData.Enabled = False
        End If

        If Not Directory.Exists(updater.USBRootDir & MAP_DATA & WAYPOINTS_DIR) Then
            checkWaypoints.Enabled = False
        End If

        If Not Directory.Exists(updater.USBRootDir & MAP_DATA & AIRSPACE_DIR) Then
            checkAirspace.Enabled = False
        End If

        If Not Directory.Exists(updater.USBRootDir & SOUNDS) Then
            checkSounds.Enabled = False
        End If

    End Sub
    Private Sub SetSizes()
        ' The form is made 10 pixels wider and taller than ScreenWidth and ScreenHeight.
        Size = New Size(ScreenWidth + 10, ScreenHeight + 10)

        ' Each control is resized and moved by the helper that matches its kind and font. The list
        ' box instead gets its size and location adjusted and its font set directly.
        SizeMoveLblFont10Bold(lblTitle)

        SizeMoveHML(hmlDontUpdate)
        SizeMoveHML(hmlSelectAll)
        SizeMoveHML(hmlUpdate)

        SizeMoveCheckBoxFont8Bold(checkLanguages)
        SizeMoveCheckBoxFont8Bold(checkMapData)
        SizeMoveCheckBoxFont8Bold(checkAirspace)
        SizeMoveCheckBoxFont8Bold(checkWaypoints)
        SizeMoveCheckBoxFont8Bold(checkSoftware)
        SizeMoveCheckBoxFont8Bold(checkSounds)

        SizeMoveControl(lstItems.Size, lstItems.Location)
        lstItems.Font = TheFonts.Font8


    End Sub

    ''' <summary>
    ''' GotFocus and Paint both set MainWindowHasFocus to True; nothing in this form sets it back to
    ''' False.
    ''' </summary>
    Private Sub MainForm_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        MainWindowHasFocus = True
    End Sub

    Private Sub MainForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        MainWindowHasFocus = True
    End Sub
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Load runs on the UI thread, so this lowers the priority of the thread that draws the
        ' form and handles keys.
        Thread.CurrentThread.Priority = Threading.ThreadPriority.BelowNormal

    End Sub

    ''' <summary>
    ''' Invoke runs mAddItem on the thread that owns the form and blocks the caller until it
    ''' returns, so worker threads can report progress. The form's window handle must already exist.
    ''' </summary>
    Public Sub AddItem(ByVal Item As String)


        Dim args() As Object = {Item}
        Invoke(New UpdateList(AddressOf mAddItem), args)

    End Sub
    ''' <summary>
    ''' Uses the same Invoke hand-off as AddItem, so the list can be cleared from any thread.
    ''' </summary>
    Public Sub ClearList()
        Invoke(New ClearListBox(AddressOf mClearList))
    End Sub
    Private Sub mClearList()
        lstItems.Items.Clear()
    End Sub
    ''' <summary>
    ''' Runs on the UI thread. It appends the message to the log file first and then shows it in the
    ''' list.
    ''' </summary>
    Private Sub mAddItem(ByVal Item As String)
        Dim Logfile As String
        ' The log file sits beside the executable, using the folder kept in m_USBDriveRoot.
        Logfile = m_USBDriveRoot & "UpdateLog.txt"

        Try
            If File.Exists(Logfile) Then
                Dim fi As New FileInfo(Logfile)

                ' Rotation happens only when the file is strictly larger than 50,000 bytes. A
                ' 50,001-byte log becomes OldUpdateLog.txt, replacing any earlier one, and the
                ' message then starts a fresh UpdateLog.txt; a file of exactly 50,000 bytes is
                ' kept as it is.
                If fi.Length > 50000L Then
                    If (File.Exists(m_USBDriveRoot & "OldUpdateLog.txt")) Then
                        File.Delete(m_USBDriveRoot & "OldUpdateLog.txt")
                    End If
                    fi.MoveTo(m_USBDriveRoot & "OldUpdateLog.txt")
                End If

            End If
            ' Append mode creates the file when it is missing. Any failure in rotation or writing
            ' is swallowed by the catch below, so the list is updated even when logging fails.
            Dim objwriter As New StreamWriter(Logfile, True)
            objwriter.WriteLine(Item)
            objwriter.Close()
        Catch ex As Exception

        End Try

        ' The check runs before the add, so the list settles at MAX_LIST_ITEMS entries. For
        ' example, with 50 items one is removed and one added, leaving 50.
        If lstItems.Items.Count >= MAX_LIST_ITEMS Then lstItems.Items.RemoveAt(0)

        lstItems.Items.Add(Item)
        ' Selecting the newest line keeps the latest message highlighted at the bottom of the
        ' list.
        lstItems.SelectedIndex = lstItems.Items.Count() - 1


    End Sub

    Private Sub hmlDontUpdate_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmlDontUpdate.GotFocus

        ' The focused control turns yellow. Labels return to white when they lose focus, and check
        ' boxes return to silver.
        hmlDontUpdate.BackColor = Color.Yellow
    End Sub
    Private Sub hmlDontUpdate_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmlDontUpdate.LostFocus

        hmlDontUpdate.BackColor = Color.White
    End Sub

    Private Sub hmlSelectAll_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmlSelectAll.GotFocus

        hmlSelectAll.BackColor = Color.Yellow
    End Sub
    Private Sub hmlSelectAll_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmlSelectAll.LostFocus

        hmlSelectAll.BackColor = Color.White
    End Sub

    Private Sub checkSoftware_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSoftware.GotFocus

        ' Same highlight pattern as the labels, except that a check box's resting colour is
        ' silver.
        checkSoftware.BackColor = Color.Yellow
    End Sub
    Private Sub checkSoftware_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSoftware.LostFocus

        checkSoftware.BackColor = Color.Silver
    End Sub

    Private Sub checkLanguages_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkLanguages.GotFocus

        checkLanguages.BackColor = Color.Yellow
    End Sub
    Private Sub checkLanguages_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkLanguages.LostFocus

        checkLanguages.BackColor = Color.Silver
    End Sub

    Private Sub checkMapData_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkMapData.GotFocus

        checkMapData.BackColor = Color.Yellow
    End Sub
    Private Sub checkMapData_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkMapData.LostFocus

        checkMapData.BackColor = Color.Silver
    End Sub


    Private Sub checkWaypoints_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkWaypoints.GotFocus

        checkWaypoints.BackColor = Color.Yellow
    End Sub
    Private Sub checkWaypoints_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkWaypoints.LostFocus

        checkWaypoints.BackColor = Color.Silver
    End Sub


    Private Sub checkAirspace_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkAirspace.GotFocus

        checkAirspace.BackColor = Color.Yellow
    End Sub
    Private Sub checkAirspace_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkAirspace.LostFocus

        checkAirspace.BackColor = Color.Silver
    End Sub

    Private Sub checkSounds_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSounds.GotFocus

        checkSounds.BackColor = Color.Yellow
    End Sub
    Private Sub checkSounds_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSounds.LostFocus

        checkSounds.BackColor = Color.Silver
    End Sub

    Private Sub hmlUpdate_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmlUpdate.GotFocus

        hmlUpdate.BackColor = Color.Yellow
    End Sub
    Private Sub hmlUpdate_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hmlUpdate.LostFocus

        hmlUpdate.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Handles KeyUp. Up and Down wrap the menu, so Up from here reaches Update and Down from
    ''' Update returns here.
    ''' </summary>
    Private Sub hmlDontUpdate_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles hmlDontUpdate.KeyUp

        If EnterKey(e.KeyCode) Then 'exit now without updating
            Application.Exit()
            Exit Sub
        End If


        If UpKey(e.KeyCode) Then
            ' Up from the first menu item wraps to the last one, Update.
            hmlUpdate.Focus()

        ElseIf DownKey(e.KeyCode) Then
            ' Select All is always the next item down, because labels are never disabled.
            hmlSelectAll.Focus()


        End If
    End Sub
    Private Sub hmlSelectAll_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles hmlSelectAll.KeyUp


        If EnterKey(e.KeyCode) Then
            ' Only boxes that are enabled and unchecked are changed; boxes already checked stay
            ' checked, and none are unchecked. Focus then moves to Update, so a second Enter
            ' starts the update.
            If checkSoftware.Checked = False And checkSoftware.Enabled Then checkSoftware.Checked = True
            If checkLanguages.Checked = False And checkLanguages.Enabled Then checkLanguages.Checked = True

            If checkMapData.Checked = False And checkMapData.Enabled Then checkMapData.Checked = True

            If checkWaypoints.Checked = False And checkWaypoints.Enabled Then checkWaypoints.Checked = True

            If checkAirspace.Checked = False And checkAirspace.Enabled Then checkAirspace.Checked = True


            If checkSounds.Checked = False And checkSounds.Enabled Then checkSounds.Checked = True


            hmlUpdate.Focus()
        ElseIf UpKey(e.KeyCode) Then
            ' Up from Select All goes back to Don't Update.
            hmlDontUpdate.Focus()

        ElseIf DownKey(e.KeyCode) Then
            ' Down takes the first enabled box in the order Software, Languages, Map Data,
            ' Waypoints, Airspace, Sounds, and goes to Update when all six are disabled.
            If checkSoftware.Enabled Then
                checkSoftware.Focus()
            ElseIf (checkLanguages.Enabled) Then
                checkLanguages.Focus()
            ElseIf (checkMapData.Enabled) Then
                checkMapData.Focus()
            ElseIf (checkWaypoints.Enabled) Then
                checkWaypoints.Focus()
            ElseIf (checkAirspace.Enabled) Then
                checkAirspace.Focus()
            ElseIf (checkSounds.Enabled) Then
                checkSounds.Focus()
            Else
                hmlUpdate.Focus()
            End If


        End If
    End Sub

    Private Sub checkSoftware_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles checkSoftware.KeyUp

        If EnterKey(e.KeyCode) Then
            ' Enter toggles the box. Arrow keys only move the focus and never change the checked
            ' state.
            If checkSoftware.Checked = False Then
                checkSoftware.Checked = True
            ElseIf checkSoftware.Checked = True Then
                checkSoftware.Checked = False
            End If


        ElseIf UpKey(e.KeyCode) Then
            ' Software is the first box, so Up always returns to Select All.
            hmlSelectAll.Focus()


        ElseIf DownKey(e.KeyCode) Then
            ' Down searches the boxes after this one in menu order and stops at the first enabled
            ' box, falling through to Update if there is none.
            If (checkLanguages.Enabled) Then
                checkLanguages.Focus()
            ElseIf (checkMapData.Enabled) Then
                checkMapData.Focus()
            ElseIf (checkWaypoints.Enabled) Then
                checkWaypoints.Focus()
            ElseIf (checkAirspace.Enabled) Then
                checkAirspace.Focus()
            ElseIf (checkSounds.Enabled) Then
                checkSounds.Focus()
            Else
                hmlUpdate.Focus()
            End If

        End If

    End Sub
    Private Sub checkLanguages_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles checkLanguages.KeyUp

        If EnterKey(e.KeyCode) Then
            If checkLanguages.Checked = False Then
                checkLanguages.Checked = True
            ElseIf checkLanguages.Checked = True Then
                checkLanguages.Checked = False
            End If


        ElseIf UpKey(e.KeyCode) Then
            ' Up searches back through the earlier boxes and stops at the first enabled one, or at
            ' Select All when none is enabled.
            If checkSoftware.Enabled Then
                checkSoftware.Focus()
            Else
                hmlSelectAll.Focus()
            End If

        ElseIf DownKey(e.KeyCode) Then
            If (checkMapData.Enabled) Then
                checkMapData.Focus()
            ElseIf (checkWaypoints.Enabled) Then
                checkWaypoints.Focus()
            ElseIf (checkAirspace.Enabled) Then
                checkAirspace.Focus()
            ElseIf (checkSounds.Enabled) Then
                checkSounds.Focus()
            Else
                hmlUpdate.Focus()
            End If

        End If

    End Sub

    Private Sub checkMapData_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles checkMapData.KeyUp

        If EnterKey(e.KeyCode) Then
            If checkMapData.Checked = False Then
                checkMapData.Checked = True
            ElseIf checkMapData.Checked = True Then
                checkMapData.Checked = False
            End If


        ElseIf UpKey(e.KeyCode) Then
            ' For example, with Languages disabled and Software enabled, Up from Map Data lands on
            ' Software.
            If checkLanguages.Enabled Then
                checkLanguages.Focus()
            ElseIf checkSoftware.Enabled Then
                checkSoftware.Focus()
            Else
                hmlSelectAll.Focus()
            End If

        ElseIf DownKey(e.KeyCode) Then
            If (checkWaypoints.Enabled) Then
                checkWaypoints.Focus()
            ElseIf (checkAirspace.Enabled) Then
                checkAirspace.Focus()
            ElseIf (checkSounds.Enabled) Then
                checkSounds.Focus()
            Else
                hmlUpdate.Focus()
            End If

        End If

    End Sub

    Private Sub checkWaypoints_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles checkWaypoints.KeyUp
        If EnterKey(e.KeyCode) Then
            If checkWaypoints.Checked = False Then
                checkWaypoints.Checked = True
            ElseIf checkWaypoints.Checked = True Then
                checkWaypoints.Checked = False
            End If
        ElseIf UpKey(e.KeyCode) Then
            ' Same backward search, starting from Map Data.
            If checkMapData.Enabled Then
                checkMapData.Focus()

            ElseIf checkLanguages.Enabled Then
                checkLanguages.Focus()

            ElseIf checkSoftware.Enabled Then
                checkSoftware.Focus()
            Else
                hmlSelectAll.Focus()
            End If

        ElseIf DownKey(e.KeyCode) Then
            ' Only Airspace and Sounds follow Waypoints, so the search ends at Update after two
            ' checks.
            If checkAirspace.Enabled Then
                checkAirspace.Focus()

            ElseIf checkSounds.Enabled Then
                checkSounds.Focus()

            Else
                hmlUpdate.Focus()
            End If

        End If

    End Sub

    Private Sub checkAirspace_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles checkAirspace.KeyUp

        If EnterKey(e.KeyCode) Then
            If checkAirspace.Checked = False Then
                checkAirspace.Checked = True
            ElseIf checkAirspace.Checked = True Then
                checkAirspace.Checked = False
            End If
        ElseIf UpKey(e.KeyCode) Then
            ' Four earlier boxes are tried from nearest to farthest before falling back to Select
            ' All.
            If checkWaypoints.Enabled Then
                checkWaypoints.Focus()

            ElseIf checkMapData.Enabled Then
                checkMapData.Focus()

            ElseIf checkLanguages.Enabled Then
                checkLanguages.Focus()

            ElseIf checkSoftware.Enabled Then
                checkSoftware.Focus()
            Else
                hmlSelectAll.Focus()
            End If

        ElseIf DownKey(e.KeyCode) Then
            ' Sounds is the only box after Airspace.
            If checkSounds.Enabled Then
                checkSounds.Focus()

            Else
                hmlUpdate.Focus()
            End If

        End If

    End Sub

    Private Sub checkSounds_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles checkSounds.KeyUp

        If EnterKey(e.KeyCode) Then
            If checkSounds.Checked = False Then
                checkSounds.Checked = True
            ElseIf checkSounds.Checked = True Then
                checkSounds.Checked = False
            End If
        ElseIf UpKey(e.KeyCode) Then
            ' Backward search over all five earlier boxes, nearest first.
            If checkAirspace.Enabled Then
                checkAirspace.Focus()

            ElseIf checkWaypoints.Enabled Then
                checkWaypoints.Focus()

            ElseIf checkMapData.Enabled Then
                checkMapData.Focus()

            ElseIf checkLanguages.Enabled Then
                checkLanguages.Focus()

            ElseIf checkSoftware.Enabled Then
                checkSoftware.Focus()
            Else
                hmlSelectAll.Focus()
            End If

        ElseIf DownKey(e.KeyCode) Then
            ' Sounds is the last box, so Down always goes to Update.
            hmlUpdate.Focus()
        End If

    End Sub

    Private Sub hmlUpdate_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles hmlUpdate.KeyUp


        If EnterKey(e.KeyCode) Then
            ' UpdateLoop is called directly from the key handler, on the UI thread, with whatever
            ' boxes are checked at that moment.
            UpdateLoop()
        ElseIf UpKey(e.KeyCode) Then
            ' Up from Update goes to the last enabled box, searching from Sounds back to Software,
            ' and reaches Select All only when every box is disabled.
            If checkSounds.Enabled Then
                checkSounds.Focus()

            ElseIf checkAirspace.Enabled Then
                checkAirspace.Focus()

            ElseIf checkWaypoints.Enabled Then
                checkWaypoints.Focus()

            ElseIf checkMapData.Enabled Then
                checkMapData.Focus()

            ElseIf checkLanguages.Enabled Then
                checkLanguages.Focus()

            ElseIf checkSoftware.Enabled Then
                checkSoftware.Focus()
            Else
                hmlSelectAll.Focus()
            End If

        ElseIf DownKey(e.KeyCode) Then
            ' Down from the last item wraps to the first, completing the cycle with Up from Don't
            ' Update.
            hmlDontUpdate.Focus()
        End If

    End Sub

End Class
