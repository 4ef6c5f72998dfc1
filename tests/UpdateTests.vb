Imports System.Runtime.InteropServices

''' <summary>
''' The update and the rules it rests on: CAlroVikV2.AlroVikProc on made-up media and the card, the
''' question answered through the message box's own key handling, the progress in the main form.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' The card is a rooted path, shared by all tests and real on the machine.
    ''' </summary>
    Private Const Card As String = "/SD Card/"
    ''' <summary>
    ''' Each test gets its own random temp folder. The trailing "/" lets names be appended directly.
    ''' </summary>
    Private ReadOnly m_Media As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
    ''' <summary>
    ''' A snapshot of the card before the test, so that Dispose removes only what the test added.
    ''' </summary>
    Private ReadOnly m_CardBefore() As String
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets a fresh form.
    ''' </summary>
    Private ReadOnly m_Form As New MainForm

    Public Sub New()
        Directory.CreateDirectory(Card)
        m_CardBefore = Directory.GetFileSystemEntries(Card)
        Directory.CreateDirectory(m_Media)
        m_Form.USBDriveRoot = m_Media
        m_Form.Show()
        Application.DoEvents()
        ' Set before any update runs, because the tests call the update directly, not through
        ' Main.
        Program.MainWindow = m_Form
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
        Directory.Delete(m_Media, True)
        ' Except against the snapshot spares whatever was on the card before.
        For Each entry As String In Directory.GetFileSystemEntries(Card).Except(m_CardBefore)
            If Directory.Exists(entry) Then Directory.Delete(entry, True) Else File.Delete(entry)
        Next
    End Sub

    ''' <summary>
    ''' Writes each file under the root, its name as its text.
    ''' </summary>
    Private Sub Put(ByVal root As String, ByVal ParamArray names() As String)
        For Each name As String In names
            Directory.CreateDirectory(Path.GetDirectoryName(root & name))
            ' Each file's text is its own name, so a copy shows which source it came from.
            File.WriteAllText(root & name, name)
        Next
    End Sub

    Private Function Update(ByVal ParamArray answer() As Keys) As Boolean
        ' The update asks its question in a modal box inside AlroVikProc. The timer, armed
        ' beforehand, answers it with these keys.
        Keypad.AnswerNextBox(answer)
        Return New CAlroVikV2(m_Media).AlroVikProc()
    End Function

    <Fact>
    Public Sub YesPullsTheLogsAndCopiesTheTickedPackages()
        Put(m_Media, "CN.exe", "CN.NKS", "Languages/de/de.txt", "Sounds/beep.wav", "Map Data/Waypoints/w.wpt")
        Put(Card, "X.XML", "CN.LOG.TXT")
        m_Form.checkSoftware.Checked = True
        m_Form.checkLanguages.Checked = True
        m_Form.checkSounds.Checked = True

        Assert.True(Update(Keys.J))
        ' Software lands in the card's root, and the German files in "de/". Replace maps
        ' "de/de.txt" back to its source "Languages/de/de.txt".
        For Each copied As String In {"CN.exe", "CN.NKS", "de/de.txt", "Sounds/beep.wav"}
            Assert.Equal(copied.Replace("de/", "Languages/de/"), File.ReadAllText(Card & copied))
        Next
        ' Map data was not ticked, so its waypoints stay off the card.
        Assert.False(Directory.Exists(Card & "Map Data/Waypoints"))
        Assert.True(File.Exists(m_Media & "Diagnostic Logs/X.XML"))
        Assert.True(File.Exists(m_Media & "Diagnostic Logs/CN.LOG.TXT"))
        Assert.Contains("Updated German Language File", File.ReadAllLines(m_Media & "UpdateLog.txt"))
    End Sub

    <Fact>
    Public Sub NoCopiesNothingAndReturnsFalse()
        Put(m_Media, "CN.exe")
        Put(Card, "CN.LOG.TXT")
        m_Form.checkSoftware.Checked = True

        ' K moves to No and J answers it. The update returns False, copies nothing and pulls no
        ' logs.
        Assert.False(Update(Keys.K, Keys.J))
        Assert.False(File.Exists(Card & "CN.exe"))
        Assert.True(File.Exists(Card & "CN.LOG.TXT"))
        Assert.False(Directory.Exists(m_Media & "Diagnostic Logs"))
    End Sub

    <Fact>
    Public Sub AProgramThatCannotBeReadFromTheMediaLeavesTheInstalledOneInPlace()
        Put(m_Media, "CN.exe")
        File.WriteAllText(Card & "CN.exe", "installed")
        m_Form.checkSoftware.Checked = True

        ' Held open with no sharing, the program on the media cannot be read.
        Using held As New FileStream(m_Media & "CN.exe", FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.True(Update(Keys.J))
        End Using
        Assert.Equal("installed", File.ReadAllText(Card & "CN.exe"))
    End Sub

    <Fact>
    Public Sub LogsAreGrabbedXmlCopiedOverOlderCopiesLogsMovedOthersLeft()
        Put(Card, "X.XML", "CN.LOG.TXT", "NOTES.TXT")
        Put(m_Media, "Diagnostic Logs/X.XML")
        File.WriteAllText(m_Media & "Diagnostic Logs/X.XML", "older")

        Assert.True(Update(Keys.J))
        ' The XML is copied over the older copy on the media and stays on the card. The log is
        ' moved, and NOTES.TXT stays on the card.
        Assert.Equal("X.XML", File.ReadAllText(m_Media & "Diagnostic Logs/X.XML"))
        Assert.True(File.Exists(Card & "X.XML"))
        Assert.Equal("CN.LOG.TXT", File.ReadAllText(m_Media & "Diagnostic Logs/CN.LOG.TXT"))
        Assert.False(File.Exists(Card & "CN.LOG.TXT"))
        Assert.True(File.Exists(Card & "NOTES.TXT"))
        Assert.False(File.Exists(m_Media & "Diagnostic Logs/NOTES.TXT"))
    End Sub

    <Fact>
    Public Sub FoldersAreOverwrittenRecursivelySkippingDotNamesAndKeepingExtrasOnTheCard()
        ' The dot-named file is not copied. Files already on the card are overwritten, extra files
        ' there are kept, and subfolders are copied too.
        Put(m_Media, "Map Data/Globe/g.dat", "Map Data/Globe/.hidden", "Map Data/Globe/sub/s.dat", "Map Data/Shape/s.shp")
        Put(Card, "Map Data/Globe/g.dat", "Map Data/Globe/extra.dat")
        File.WriteAllText(Card & "Map Data/Globe/g.dat", "older")
        m_Form.checkMapData.Checked = True

        Assert.True(Update(Keys.J))
        Assert.Equal("Map Data/Globe/g.dat", File.ReadAllText(Card & "Map Data/Globe/g.dat"))
        Assert.True(File.Exists(Card & "Map Data/Globe/sub/s.dat"))
        Assert.True(File.Exists(Card & "Map Data/Shape/s.shp"))
        Assert.False(File.Exists(Card & "Map Data/Globe/.hidden"))
        Assert.True(File.Exists(Card & "Map Data/Globe/extra.dat"))
    End Sub

    ''' <summary>
    ''' Redirecting descriptor 2 itself catches whatever is written to stderr, whichever layer
    ''' writes it.
    ''' </summary>
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function dup2(ByVal oldFd As Integer, ByVal newFd As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function open(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    End Function
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function close(ByVal fd As Integer) As Integer
    End Function

    <Fact>
    Public Sub LongCopiesSendASilentKeyEveryHundredFilesAndAfterEachFolder()
        ' This makes 250 files in Sounds plus one in a subfolder.
        Put(m_Media, Enumerable.Range(0, 250).Select(Function(i) "Sounds/" & i & ".wav").Concat({"Sounds/sub/1.wav"}).ToArray())
        m_Form.checkSounds.Checked = True
        ' The coredll.dll stand-in writes each key event to stderr: catch it in a file.
        Dim pressed As String = m_Media & "keys.txt"
        ' A copy of the original stderr, kept so it can be restored.
        Dim saved As Integer = dup(2)
        Dim catcher As Integer = open(pressed, &H241, &H1A4)
        ' From here on, descriptor 2 writes into the file.
        dup2(catcher, 2)
        Try
            Assert.True(Update(Keys.J))
        Finally
            ' Restored in Finally even if the update throws. Both spare descriptors are then
            ' closed.
            dup2(saved, 2)
            close(catcher)
            close(saved)
        End Try
        ' At files 100 and 200 and after the folder, then after its subfolder: each a silent press and release.
        Assert.Equal(Enumerable.Repeat({"key 0x51, flags 0x4", "key 0x51, flags 0x6"}, 4).SelectMany(Function(pair) pair).Select(Function(line) "keybd_event: " & line), File.ReadAllLines(pressed))
    End Sub

    <Fact>
    Public Sub TheListKeepsTheNewestLinesAndTheLogRotatesPast50000Bytes()
        ' At 50001 bytes, just past 50000, the log rotates on the first AddItem.
        File.WriteAllText(m_Media & "UpdateLog.txt", New String("x"c, 50001))
        File.WriteAllText(m_Media & "OldUpdateLog.txt", "older")

        For i As Integer = 1 To 60
            m_Form.AddItem("line " & i)
        Next
        Assert.Equal(Enumerable.Range(11, 50).Select(Function(i) "line " & i), m_Form.lstItems.Items.Cast(Of String)())
        ' The rotated 50001-byte log replaces the old copy, whose text "older" is gone.
        Assert.Equal(50001, New FileInfo(m_Media & "OldUpdateLog.txt").Length)
        ' The new log holds all 60 lines, although the list shows only 50.
        Assert.Equal(60, File.ReadAllLines(m_Media & "UpdateLog.txt").Length)
    End Sub
End Class
