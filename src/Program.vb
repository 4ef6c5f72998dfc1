' Starts the program by running the main form and holds helpers shared across it: mapping keys to
' directions, a modal message box, and version and build-date text. StartMainThread launches
' UpdateLoop on a background thread. UpdateLoop passes the running module's directory to
' CAlroVikV2 and exits the application once AlroVikProc returns. When AlroVikProc succeeds, it
' first posts a message to the main form and pauses.
Imports System.Threading
Public Module Program
    Public MainWindow As New MainForm
    Public MainWindowHasFocus As Boolean
    ''' <summary>
    ''' Created once with the module; a Thread can be started only once, so a second call to
    ''' StartMainThread would throw.
    ''' </summary>
    Private m_UpdateLoop As New Threading.Thread(AddressOf UpdateLoop)
    Private m_UpdaterObj As AlroVik.CAlroVikV2
    ''' <summary>
    ''' Each key helper accepts a letter around J on a QWERTY keyboard or the matching numeric
    ''' keypad digit, so both layouts drive the same navigation, with J or NumPad5 as the centre
    ''' key.
    ''' </summary>
    Function UpKey(ByVal kCode As Keys) As Boolean
        If kCode = Keys.U Or kCode = Keys.NumPad8 Then
            Return True
        End If
        Return False
    End Function
    Function DownKey(ByVal kCode As Keys) As Boolean
        If kCode = Keys.N Or kCode = Keys.NumPad2 Then
            Return True
        End If
        Return False
    End Function
    Function LeftKey(ByVal kCode As Keys) As Boolean
        If kCode = Keys.H Or kCode = Keys.NumPad4 Then
            Return True
        End If
        Return False
    End Function
    Function RightKey(ByVal kCode As Keys) As Boolean
        If kCode = Keys.K Or kCode = Keys.NumPad6 Then
            Return True
        End If
        Return False
    End Function
    Function EnterKey(ByVal kCode As Keys) As Boolean
        If kCode = Keys.J Or kCode = Keys.NumPad5 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' ShowDialog blocks until the form closes, and Using disposes the form afterwards, so only the
    ''' DialogResult leaves this function; the defaults give a Yes/No box with its close timer on.
    ''' </summary>
    Public Function ShowMessageBox(ByVal Title As String, ByVal Caption As String, Optional ByVal Type As UI.MessageBoxType = UI.MessageBoxType.YES_NO, Optional ByVal EnableCloseTimer As Boolean = True) As DialogResult
        Using MsgBox As UI.MessageBoxForm = New UI.MessageBoxForm(Title, Caption, Type, EnableCloseTimer)

            Return MsgBox.ShowDialog()
        End Using
    End Function

    Private Function GetExeFileVerson(ByRef name As String) As String
        Dim rtnstr As String = ""


        Return rtnstr
    End Function
    ''' <summary>
    ''' Splits the assembly full name at each comma and keeps the first piece containing "Version=";
    ''' a piece such as " Version=x.y.z.w" comes back as "Version: x.y.z.w". If no piece matches,
    ''' the result is an empty string.
    ''' </summary>
    Public Function GetProgramVersion() As String
        Dim rtnstr As String = System.Reflection.Assembly.GetExecutingAssembly.FullName
        Dim strLst As New List(Of String)
        Dim verstr As String = ""
        Dim sub1 As String
        While rtnstr.IndexOf(",") <> -1
            sub1 = rtnstr.Substring(0, rtnstr.IndexOf(","))
            strLst.Add(sub1)
            rtnstr = rtnstr.Remove(0, rtnstr.IndexOf(",") + 1)
        End While
        strLst.Add(rtnstr)
        For Each s As String In strLst
            If s.IndexOf("Version=") <> -1 Then
                verstr = s
                Exit For
            End If
        Next
        verstr = verstr.Replace("=", ": ").Trim
        Return verstr
    End Function
    ''' <summary>
    ''' Uses the file system creation time of the first module's file, in the current culture's
    ''' short date format.
    ''' </summary>
    Public Function GetCreateDate() As String

        Dim winmod() As System.Reflection.Module = Reflection.Assembly.GetExecutingAssembly.GetModules
        Dim createdate As String
        Dim filename As String = winmod(0).FullyQualifiedName

        createdate = System.IO.File.GetCreationTime(filename).ToShortDateString()

        Return "Built: " & createdate
    End Function
    Public Sub UpdateLoop()
        ' Keeps the directory of the running module, with its trailing backslash. A path with no
        ' directory separator gives "", and the update is skipped.
        Dim USBRootDir As String = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName
        USBRootDir = USBRootDir.Substring(0, USBRootDir.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)

        If USBRootDir = "" Then
            Return
        End If

        m_UpdaterObj = New CAlroVikV2(USBRootDir)
        If m_UpdaterObj.AlroVikProc() Then
            MainWindow.AddItem("Update Finshed")
            Application.DoEvents()
            Thread.Sleep(5000)
            Application.Exit()
        Else
            Application.Exit()
        End If
    End Sub
    Public Sub StartMainThread()
        MainWindowHasFocus = False
        ' A background thread does not keep the process alive once the UI thread returns from
        ' Application.Run.
        m_UpdateLoop.IsBackground = True
        m_UpdateLoop.Name = "Update Loop"
        m_UpdateLoop.Priority = Threading.ThreadPriority.Highest
        m_UpdateLoop.Start()

    End Sub
    Public Sub Main()
        ' Mono's WinForms hands exceptions from event handlers to ThreadException, not to the
        ' AppDomain handler, so they are passed on to ErrorHandler here.
        AddHandler Application.ThreadException, Sub(sender, e) MainWindow.ErrorHandler(sender, New UnhandledExceptionEventArgs(e.Exception, False))
        Application.Run(MainWindow)

    End Sub
End Module
