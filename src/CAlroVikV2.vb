' Copies update content from the update media root onto the device's SD card, and moves diagnostic
' logs from the card back to the media. AlroVikProc waits for the main window to have focus and
' asks for confirmation. It then always grabs the logs first and runs each update step whose
' checkbox on the main window is checked. Each step checks the shared m_Abort flag and reports
' progress through Program.MainWindow.AddItem. Most steps hand off to UpdateDirectory, which
' copies recursively with overwrite and sends a synthetic key press through Keybd_Event to keep
' the screen from dimming.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.IO


Public Class CAlroVikV2
	''' <summary>
	''' Root of the update media. Paths are built by plain concatenation, so it must end with a
	''' separator: a root of "\USB\" gives "\USB\CN.exe", while "\USB" would give "\USBCN.exe".
	''' </summary>
	Private m_USBRootDir As String

	''' <summary>
	''' Every destination path on the device is built from this absolute root, for example "\SD
	''' Card\Map Data\Globe\".
	''' </summary>
	Private Const SD_CARD As String = "\SD Card\"
	Private Const MAP_DATA As String = "Map Data\"
	Private Const EXE_NAME As String = "CN.exe"
	Private Const PRINOVIK_BOOT As String = "PrinoVikBoot.exe"
	Private Const AUTORUN_DIR As String = "Autorun\"
	Private Const DIAGS_DIR As String = "\Diagnostic Logs\"
	Private Const SOUNDS As String = "Sounds\"
	Private Const LANGUAGES_DIR As String = "Languages\"
	Private Const WAYPOINTS_DIR As String = "Waypoints\"
	Private Const AIRSPACE_DIR As String = "SUAs\"
	Private Const SHAPE As String = "Shape\"
	Private Const GLOBE As String = "Globe\"
	''' <summary>
	''' The language folder names are used in two places: under LANGUAGES_DIR on the media and
	''' directly under SD_CARD on the device. So media "Languages\de\" is copied to "\SD Card\de\".
	''' </summary>
	Private Const EN_DIR As String = "en\"
	Private Const DE_DIR As String = "de\"
	Private Const ES_DIR As String = "es\"
	Private Const FR_DIR As String = "fr\"
	Private Const IT_DIR As String = "it\"
	Private Const CN_SECURITY_FILE As String = "CN.NKS"

	Private Const MAX_LOGFILE_NUM As Integer = 30
	Private Const PC_LOG_SRC_DIR As String = "C:\BRIVEVEL\GNIII\GNIIIPC\bin\Release\"
	Private Const PC_LOG_DEST_DIR As String = "C:\TestTemp"

	''' <summary>
	''' GrabDebugLogs matches these case-insensitively anywhere in a file name, so both "syslog.txt"
	''' and "Route.Xml" match.
	''' </summary>
	Private Const LOG_STRING As String = "LOG.TXT"
	Private Const XML_STRING As String = ".XML"

	''' <summary>
	''' One instance is shared by every recursive UpdateDirectory call to send the keep-awake key
	''' presses.
	''' </summary>
	Private KeyboardMsg As New Keybd_Event

	#Region "Methods"
	''' <summary>
	''' The abort flag is cleared here, so every step starts enabled for a new instance.
	''' </summary>
	Public Sub New(ByVal USBRootDir As String)
		m_USBRootDir = USBRootDir
		m_Abort = False
	End Sub
	#End Region

	#Region "Properties"

	Public Property USBRootDir() As String
		Get
			Return m_USBRootDir
		End Get
		Set (ByVal Value As String)
			m_USBRootDir = Value
		End Set
	End Property

	''' <summary>
	''' Full installed program path on the device, "\SD Card\CN.exe".
	''' </summary>
	Public ReadOnly Property CN_EXE() As String
		Get
			Return SD_CARD & EXE_NAME
		End Get
	End Property
	#End Region

	#Region "Update Methods"


	'
	' Update PrinoVik application
	'
	Private Function UpdatePrinoVikProgram() As Boolean

        ' Every step opens with this check and returns True when aborting, so a raised abort skips
        ' the remaining work without reporting a failure.
        If m_Abort Then Return True

		Program.MainWindow.AddItem("Updating PrinoVikigator Program.... ")
		'
		'Copy PrinoVik program and security key
		Try
			' The security file is replaced only when the media carries one. It is deleted first
			' because File.Copy without the overwrite flag throws if the destination exists.
			If File.Exists(USBRootDir & CN_SECURITY_FILE) = True Then
				If File.Exists(SD_CARD & CN_SECURITY_FILE) = True Then
					File.Delete(SD_CARD & CN_SECURITY_FILE)
				End If
				File.Copy(USBRootDir & CN_SECURITY_FILE, SD_CARD & CN_SECURITY_FILE)
			End If
            ' A missing program is reported but still returns True. By this point the security
            ' file may already have been replaced.
            If Not File.Exists(USBRootDir & EXE_NAME) Then
                Program.MainWindow.AddItem("No CN.exe program found on update media")
                Return True
            End If
            ' The new program is copied beside the installed one first, so a copy that fails
            ' leaves the installed program in place.
            File.Copy(USBRootDir & EXE_NAME, SD_CARD & EXE_NAME & ".new", True)
            ' File.Move does not replace an existing file, so the installed program is deleted
            ' before the ".new" copy is renamed into its place.
            If File.Exists(SD_CARD & EXE_NAME) = True Then
                File.Delete(SD_CARD & EXE_NAME)
            End If
            File.Move(SD_CARD & EXE_NAME & ".new", SD_CARD & EXE_NAME)
        Catch ex As Exception
            Program.MainWindow.AddItem(ex.Message)
            Return False
        End Try
        Program.MainWindow.AddItem("Done")

        Return True
    End Function


    '
    'Update Language files
    '
    Private Function UpdateLanguage() As Boolean

        If m_Abort Then Return True

        ' Each of the five languages is handled on its own. A folder missing on the media only
        ' adds a message, and the remaining languages still update.
        Program.MainWindow.AddItem("Updating Language Files.....")

        '
        'US English
        '
        If Not Directory.Exists(USBRootDir & LANGUAGES_DIR & EN_DIR) Then
            Program.MainWindow.AddItem("No Update found for US english on update media")
        Else
            UpdateDirectory(USBRootDir & LANGUAGES_DIR & EN_DIR, SD_CARD & EN_DIR, True)
            Program.MainWindow.AddItem("Updated Engish Language File")
        End If

        '
        'DEUTCSH
        '
        If Not Directory.Exists(USBRootDir & LANGUAGES_DIR & DE_DIR) Then
            Program.MainWindow.AddItem("No Update found for German on update media")
        Else
            UpdateDirectory(USBRootDir & LANGUAGES_DIR & DE_DIR, SD_CARD & DE_DIR, True)
            Program.MainWindow.AddItem("Updated German Language File")
        End If

        '
        'ESPANOL
        '
        If Not Directory.Exists(USBRootDir & LANGUAGES_DIR & ES_DIR) Then
            Program.MainWindow.AddItem("No Update found for Spanish on update media")
        Else
            UpdateDirectory(USBRootDir & LANGUAGES_DIR & ES_DIR, SD_CARD & ES_DIR, True)
            Program.MainWindow.AddItem("Updated Spanish Language File")
        End If

        '
        'FRANCAISE
        '
        If Not Directory.Exists(USBRootDir & LANGUAGES_DIR & FR_DIR) Then
            Program.MainWindow.AddItem("No Update found for French on update media")
        Else
            UpdateDirectory(USBRootDir & LANGUAGES_DIR & FR_DIR, SD_CARD & FR_DIR, True)
            Program.MainWindow.AddItem("Updated French Language File")
        End If

        '
        'ITALIANO
        '
        If Not Directory.Exists(USBRootDir & LANGUAGES_DIR & IT_DIR) Then
            Program.MainWindow.AddItem("No Update found for Italian on update media")
        Else
            UpdateDirectory(USBRootDir & LANGUAGES_DIR & IT_DIR, SD_CARD & IT_DIR, True)
            Program.MainWindow.AddItem("Updated Italian Language File")
        End If

        Return True
    End Function

    '
    'Update Map Data
    '
    Private Function UpdateMapData() As Boolean

        If m_Abort Then Return True

        Program.MainWindow.AddItem("Updating Globe Data.....")
        'GLOBE
        If Directory.Exists(USBRootDir & MAP_DATA & GLOBE) = False Then
            Program.MainWindow.AddItem("No Globe data on update media")
        Else
            UpdateDirectory(USBRootDir & MAP_DATA & GLOBE, SD_CARD & MAP_DATA & GLOBE, True)
        End If

        Program.MainWindow.AddItem("Updating Shape Data.....")
        'SHAPE
        If Directory.Exists(USBRootDir & MAP_DATA & SHAPE) = False Then
            Program.MainWindow.AddItem("No Shape data on update media")
            Return True
        End If
        UpdateDirectory(USBRootDir & MAP_DATA & SHAPE, SD_CARD & MAP_DATA & SHAPE, True)

        Program.MainWindow.AddItem("Done")
    End Function

    ''' <summary>
    ''' Shared by every step and by UpdateDirectory, which checks it before each file and each
    ''' subdirectory. A copy therefore stops between files, never partway through one.
    ''' </summary>
    Private m_Abort As Boolean

    '
    'Update Waypoint Data
    '
    Private Function UpdateWaypointData() As Boolean

        If m_Abort Then Return True

        Program.MainWindow.AddItem("Updating Waypoint Data.....")

        If Directory.Exists(USBRootDir & MAP_DATA & WAYPOINTS_DIR) = False Then
            Program.MainWindow.AddItem("No waypoint data on update media")
            Return True
        End If
        ' Passing showFileNames as True lists every copied waypoint file in the main window.
        UpdateDirectory(USBRootDir & MAP_DATA & WAYPOINTS_DIR, SD_CARD & MAP_DATA & WAYPOINTS_DIR, True, True)

        Program.MainWindow.AddItem("Done")
    End Function

    '
    'Update Airspace Data
    '
    Private Function UpdateAirspace() As Boolean

        If m_Abort Then Return True

        Program.MainWindow.AddItem("Updating Airspace Data.....")

        If Directory.Exists(USBRootDir & MAP_DATA & AIRSPACE_DIR) = False Then
            Program.MainWindow.AddItem("No Airspace data found on update media")
            Return True
        End If
        UpdateDirectory(USBRootDir & MAP_DATA & AIRSPACE_DIR, SD_CARD & MAP_DATA & AIRSPACE_DIR, True, True)

        Program.MainWindow.AddItem("Done")
    End Function

    Private Function UpdateSounds() As Boolean
        If m_Abort Then Return True

        Program.MainWindow.AddItem("Updating Sound Files.....")

        If Directory.Exists(USBRootDir & SOUNDS) = False Then
            Program.MainWindow.AddItem("No Sound data found on update media")
            Return True
        End If
        UpdateDirectory(USBRootDir & SOUNDS, SD_CARD & SOUNDS, True, True)

        Program.MainWindow.AddItem("Done")

    End Function

    Private Function UpdateSimIGC() As Boolean
        If m_Abort Then Return True

        Program.MainWindow.AddItem("Updating Sim IGC file Data.....")

        ' Copies the media's "Flights\" folder, with its subfolders, to "\SD Card\Flights\".
        If Directory.Exists(USBRootDir & "Flights\") = False Then
            Program.MainWindow.AddItem("No igc file data found on update media")
            Return True
        End If
        UpdateDirectory(USBRootDir & "Flights\", SD_CARD & "Flights\", True, True)

        Program.MainWindow.AddItem("Done")

    End Function

    ''' <summary>
    ''' Scans only the files directly under the SD card root, not its subfolders. XML files are
    ''' copied, so they stay on the card, while LOG.TXT files are moved off it. A single file that
    ''' fails is only reported. Only a failure creating the destination folder or listing the card
    ''' returns False.
    ''' </summary>
    Private Function GrabDebugLogs() As Boolean
        If m_Abort Then Return True

        Program.MainWindow.AddItem("Moving Diagnostic logs....")
        Dim NumLogsMoved As Integer = 0
        Dim DestString As String
        Dim SrcString As String
        Dim i As Integer
        Dim FileString As String
        Dim FilePath As String

        Try
            SrcString = SD_CARD
            DestString = USBRootDir
            DestString &= DIAGS_DIR
            If Directory.Exists(DestString) = False Then
                Directory.CreateDirectory(DestString)
            End If

            Dim fileEntries As String() = Directory.GetFiles(SrcString)
            For Each FilePath In fileEntries
                ' Extracts the bare file name after the last separator, for example "\SD
                ' Card\CNLOG.TXT" gives "CNLOG.TXT".
                i = FilePath.LastIndexOf(Path.DirectorySeparatorChar)
                FileString = FilePath.Substring(i + 1)
                ' Removes any earlier copy on the media so the non-overwriting File.Copy below can
                ' succeed. The name must contain ".xml" after its first character, so ".xml" by
                ' itself is not deleted. File.Delete does not throw when the target is absent.
                If ((FileString.ToLower.IndexOf(".xml")) > 0) Then
                    File.Delete(DestString & "\" & FileString)
                End If
                If StringContainsString(FileString, XML_STRING) Then
                    Try
                        File.Copy(FilePath, DestString & "\" & FileString)
                        Program.MainWindow.AddItem("Grabbed " & FileString)
                        NumLogsMoved += 1
                    Catch ex As Exception
                        Program.MainWindow.AddItem("Copy failed on " & FileString)
                    End Try
                End If

                If StringContainsString(FileString, LOG_STRING) Then
                    Try
                        ' A LOG.TXT file that already exists on the media makes File.Move throw.
                        ' That file is then reported as "Move failed" and stays on the card.
                        File.Move(FilePath, DestString & "\" & FileString)
                        Program.MainWindow.AddItem("Grabbed " & FileString)
                        NumLogsMoved += 1
                    Catch ex As Exception
                        Program.MainWindow.AddItem("Move failed on " & FileString)
                    End Try
                End If
            Next
        Catch ex As Exception
            Program.MainWindow.AddItem("Failure during logfile move")
            Return False
        End Try

        ' The count includes both copied XML files and moved log files.
        If NumLogsMoved <= 0 Then
            Program.MainWindow.AddItem("No logs moved")
        Else
            Program.MainWindow.AddItem(NumLogsMoved.ToString & " logs moved")
        End If

        Program.MainWindow.AddItem("Done")

        Return True

    End Function

    Public Function AlroVikProc() As Boolean
        Dim Question As String

        ' The confirmation text shows the program version and creation date above the question.
        Question = Program.GetProgramVersion() & vbCrLf & Program.GetCreateDate() & vbCrLf & "Are you sure you want to run the Update program?"

        ' Blocks the calling thread, polling every 100 ms, until the main window reports focus, so
        ' the message box appears over it.
        While Not (Program.MainWindowHasFocus)
            Thread.Sleep(100)
        End While

        ' Declining is the only path that returns False.
        If Program.ShowMessageBox("Update", Question) <> DialogResult.Yes Then
            Return False
        End If


        ' Runs before any update, whatever the checkboxes say, so logs leave the card before new
        ' files are written to it.
        GrabDebugLogs()

        If Program.MainWindow.checkSoftware.Checked = True Then
            UpdatePrinoVikProgram()
        End If

        If Program.MainWindow.checkLanguages.Checked = True Then
            UpdateLanguage()
        End If

        If Program.MainWindow.checkMapData.Checked = True Then
            UpdateMapData()
        End If

        If Program.MainWindow.checkWaypoints.Checked = True Then
            UpdateWaypointData()
        End If

        If Program.MainWindow.checkAirspace.Checked = True Then
            UpdateAirspace()
        End If

        If Program.MainWindow.checkSounds.Checked Then
            UpdateSounds()
        End If

        ' Step results are not examined, so once the update is confirmed this returns True.
        Return True
    End Function


    ''' <summary>
    ''' Copies the files at this level, overwriting existing ones, then recurses into each
    ''' subdirectory with the same flags. Files on the device that are absent from the source are
    ''' left in place.
    ''' </summary>
    Private Sub UpdateDirectory(ByVal sourceDirName As String, _
    ByVal destDirName As String, ByVal copySubDirs As Boolean, _
    Optional ByVal showFileNames As Boolean = False)

        If m_Abort Then Return

        ' Get the subdirectories for the specified directory.
        Dim dir As DirectoryInfo = New DirectoryInfo(sourceDirName)

        ' create an array of directories
        Dim dirs() As DirectoryInfo = dir.GetDirectories()

        ' Raises DirectoryNotFoundException with the source path when the source folder is
        ' missing. Callers check that the folder exists before calling.
        If Not dir.Exists Then
            Throw New System.IO.DirectoryNotFoundException( _
                "Source directory does not exist or could not be found: " _
                 & sourceDirName)
        End If

        ' If the destination directory doesn't exist, create it. 
        If Not System.IO.Directory.Exists(destDirName) Then
            System.IO.Directory.CreateDirectory(destDirName)
        End If

        Dim fileEntries As String() = Directory.GetFiles(sourceDirName)
        Dim fileString As String

        ' return the number of files in fileEntries array
        Dim fileCnt As Integer = fileEntries.Length

        Dim fileName As String = ""
        For i As Integer = 0 To fileCnt - 1
            If m_Abort Then Return
            fileString = fileEntries(i)
            Try
                ' Do this in case there are bad characters in the file name(#,!)
                fileName = System.IO.Path.GetFileName(fileString)
                ' IndexOf returns 0 only for names that begin with a dot, so those files are
                ' skipped. Names with no dot return -1 and are copied.
                If fileName.IndexOf(".") <> 0 Then
                    System.IO.File.Copy(fileString, destDirName & "\" & fileName, True)
                    If showFileNames Then
                        Program.MainWindow.AddItem(fileName)
                    End If
                End If
            Catch ex As Exception
                ' A failed copy is reported under its file name, and the loop continues with the
                ' next file.
                Program.MainWindow.AddItem(fileName & " Error")
            End Try

            ' Sends a key press on every hundredth file after the first. With 250 files, presses
            ' go out at index 100 and 200, plus one more after the loop.
            If i > 0 Then
                If i Mod 100 = 0 Then	'Give the screen a kick on long transfers, so it doesn't disimate
                    KeyboardMsg.FakeKey()
                End If
            End If

        Next

        ' Sent once per directory level, even for an empty folder, so deep trees with few files
        ' still keep the screen awake.
        KeyboardMsg.FakeKey()					 ' don't let the screen dimm.

        ' If copying subdirectories, copy them and their contents to new location. 
        If copySubDirs Then
            For Each subdir As DirectoryInfo In dirs
                If m_Abort Then Return
                Dim StartTime As DateTime
                Dim cd As TimeSpan
                Dim temppath As String

                ' The elapsed time reported covers the subdirectory's whole subtree, nested levels
                ' included.
                StartTime = DateTime.Now

                temppath = Path.Combine(destDirName, subdir.Name)
                Program.MainWindow.AddItem("Updating Directory:" & subdir.Name)

                UpdateDirectory(subdir.FullName, temppath, copySubDirs, showFileNames)
                cd = DateTime.Now - StartTime
                Program.MainWindow.AddItem("Done " & cd.ToString)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive substring test that slides a window the length of searchstr across
    ''' objectstr. For "a.xml" against ".XML", i runs from 0 to 1, and i = 1 matches. When searchstr
    ''' is longer, the upper bound is negative, the loop never runs, and the result is False.
    ''' </summary>
    Private Function StringContainsString(ByVal objectstr As String, ByVal searchstr As String) As Boolean
        Dim lastcomp As Integer
        Dim i, srchlen, objlen As Integer
        srchlen = searchstr.Length
        objlen = objectstr.Length

        For i = 0 To objlen - srchlen
            Dim tmpobj As String


            tmpobj = objectstr.Substring(i, srchlen)
            lastcomp = String.Compare(tmpobj, searchstr, True)
            If lastcomp = 0 Then		  'Found it
                Return True
            End If
        Next

        Return False
    End Function

    #End Region
End Class
