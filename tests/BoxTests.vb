Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports Resources

''' <summary>The box's FTP service: Debian's pyftpdlib on 127.0.0.1 at the port tests/App.config gives the program, serving a temp folder with the box's folders.</summary>
Public Class BoxFtpServer
    Implements IDisposable
    ''' <summary>
    ''' The "N" format gives 32 hex digits with no hyphens, so each fixture instance serves its own
    ''' folder under the temp path.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "box" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _server As Process

    Public Sub New()
        ' The folders exist before the server starts, so the upload tests can land files such as
        ' mqtt/cert/ca.crt at once.
        For Each d In {"mqtt/cert", "mqtt/key", "url/cert", "url/key", "urlser/cert"}
            Directory.CreateDirectory(Path.Combine(Root, d))
        Next
        ' pyftpdlib's -w switch allows writing, so uploads and deletes reach Root. Start returns
        ' only once the port accepts connections, or once its polling runs out.
        _server = BoxTest.Start("/usr/bin/python3", "-m pyftpdlib -w -i 127.0.0.1 -p " & BoxTest.FtpPort & " -d " & Root, BoxTest.FtpPort)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is killed and waited for before Root is deleted, so it no longer holds files
        ' inside the folder.
        BoxTest.StopProcess(_server)
        Directory.Delete(Root, True)
    End Sub
End Class

Module BoxTest
    ''' <summary>The box's ports that tests/App.config gives the program's settings.</summary>
    Public Const FtpPort As Integer = 2184, ValuePort As Integer = 5084

    ''' <summary>
    ''' Mono reads settings from the entry assembly's config file, and the test host has none (the
    ''' first read falls back to System.dll.config); the
    ''' program's settings are pointed at App.Tests.dll.config (tests/App.config), as App.exe's are at App.exe.config.
    ''' </summary>
    Private Sub UseTestConfig()
        ' This makes the redirection happen once: after the reload, BoxFtpPort reads 2184 from
        ' tests/App.config and every later call returns here.
        If My.Settings.BoxFtpPort = FtpPort Then Return
        ' Reflection reaches the settings provider's private "impl" object. If these private field
        ' names are absent, GetField returns Nothing and the next call throws.
        Dim impl As Object = GetType(Configuration.LocalFileSettingsProvider).GetField("impl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(My.Settings.Providers("LocalFileSettingsProvider"))
        Dim field = Function(n As String) impl.GetType().GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The config map is pointed at this AppDomain's configuration file, and the cached values
        ' are cleared so that Reload reads from that file.
        CType(field("exeMapCurrent").GetValue(impl), Configuration.ExeConfigurationFileMap).ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        field("values").SetValue(impl, Nothing)
        My.Settings.Reload()
    End Sub

    ''' <summary>Starts a program and waits until it accepts connections on 127.0.0.1:port.</summary>
    Public Function Start(ByVal file As String, ByVal args As String, ByVal port As Integer) As Process
        ' Every start runs this first, so the settings are redirected before the first server or
        ' BoxStub process starts, whichever test comes first.
        UseTestConfig()
        Dim p As Process = Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False})
        ' Polls up to 100 times at 100 ms, about 10 seconds. If the port never opens, the loop
        ' ends and the process is returned anyway.
        For i As Integer = 1 To 100
            Try
                ' The probe connection is closed at once. Only whether it succeeded matters.
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return p
    End Function

    Public Sub StopProcess(ByVal p As Process)
        p.Kill()
        ' Waiting for exit after Kill lets the process end before the next start on the same port.
        p.WaitForExit()
    End Sub

    ''' <summary>The value-read stand-in (stubs/BoxStub) at ValuePort, answering with these values.</summary>
    Public Function StartStub(ParamArray values() As String) As Process
        ' BoxStub.exe is run through mono from the test assembly's folder. The port comes first,
        ' so values(i) answers index i. For example, StartStub("7", "21.5") answers index 1 with
        ' 21.5, and any index from 2 up goes unanswered.
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BoxStub.exe")
        Return Start("mono", exe & " " & ValuePort & " " & String.Join(" ", values), ValuePort)
    End Function

    ''' <summary>Answers the next showing of this file dialog with a path (typed into its name box, then Open).</summary>
    Public Sub AnswerFile(ByVal dialog As FileDialog, ByVal fileName As String)
        ' The name box and the Open button are private fields of the Windows Forms FileDialog,
        ' read by reflection.
        Dim field = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)
        ' A modal dialog runs its own message loop, so this timer still ticks while ShowDialog
        ' blocks. It must be armed before the click that shows the dialog.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' The timer stops only after the name box is visible, so one call
                               ' answers exactly one showing.
                               If Not CType(field("fileNameComboBox"), Control).Visible Then Return
                               t.Stop()
                               CType(field("fileNameComboBox"), ComboBox).Text = fileName
                               CType(field("openSaveButton"), Button).PerformClick()
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Presses OK on the next message box and returns its text.</summary>
    Public Function MessageOf(ByVal action As Action) As String
        Dim text As String = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each w As Form In Application.OpenForms
                                   ' The message box window is found by its type name. Its private
                                   ' msgbox_text field holds the text, and its first button is
                                   ' pressed.
                                   If w.GetType().Name = "MessageBoxForm" Then
                                       t.Stop()
                                       text = CStr(w.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w))
                                       w.Controls.OfType(Of Button)().First().PerformClick()
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
        ' The action runs on this thread, and the box's modal loop lets the timer close it so that
        ' the action can return. If no box appears, the result is Nothing and the timer keeps
        ' ticking.
        action()
        Return text
    End Function

    Public Function LastMessage(ByVal f As ParameterManager.frmMain) As String
        ' Cell 2 of the last row of the info grid. On an empty grid the index is -1, and the row
        ' lookup throws.
        Return CStr(f.InfoGrid.Rows(f.InfoGrid.Rows.Count - 1).Cells(2).Value)
    End Function

    ''' <summary>Shows one upload target's panel (View > Data upload, then the target's view).</summary>
    Public Sub ShowTarget(ByVal f As ParameterManager.frmMain, ByVal view As String)
        f.DataUploadMenuItem.PerformClick()
        ' The view name must be a private frmMain method that takes a sender and EventArgs. It is
        ' invoked with a Nothing sender.
        GetType(ParameterManager.frmMain).GetMethod(view, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
        ' DoEvents lets pending layout and visibility messages run before the test clicks the
        ' panel's buttons.
        Application.DoEvents()
    End Sub

    Public Function TempFile(ByVal name As String, ByVal text As String) As String
        ' Every file goes into the shared boxfiles folder, and an existing file of the same name
        ' is overwritten. Names are chosen per test because the upload's target folder depends on
        ' the file name.
        Dim p As String = Path.Combine(Path.GetTempPath(), "boxfiles", name)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, text)
        Return p
    End Function
End Module

Public Class BoxFileTests
    Implements IClassFixture(Of BoxFtpServer)
    ''' <summary>
    ''' xUnit builds one BoxFtpServer for the whole class, so files left on the box by one test are
    ''' still there in the next.
    ''' </summary>
    Private ReadOnly _box As BoxFtpServer

    Public Sub New(ByVal box As BoxFtpServer)
        _box = box
    End Sub

    Private Function OnBox(ByVal remote As String) As Boolean
        ' Checks the served folder on disk directly rather than listing it over FTP.
        Return File.Exists(Path.Combine(_box.Root, remote))
    End Function

    ''' <summary>Browses a file for one upload button and returns the message shown.</summary>
    Private Function Send(ByVal button As Button, ByVal dialog As FileDialog, ByVal file As String) As String
        ' The answer is armed before the click because the click blocks in ShowDialog until the
        ' timer fills in the name.
        BoxTest.AnswerFile(dialog, file)
        button.PerformClick()
        ' This is the last info message, which reflects this upload only if the handler added a
        ' message.
        Return BoxTest.LastMessage(My.MyProject.Forms.frmMain)
    End Function

    <Fact>
    Public Sub EachButtonPairSendsToItsFolderAndClearsIt()
        Dim f = UiTest.StartMain()
        BoxTest.ShowTarget(f, "ShowMqttView")
        Send(f.mqttCaFileButton, f.BrowseFileDialog, BoxTest.TempFile("ca.crt", "mqtt ca"))
        Assert.True(OnBox("mqtt/cert/ca.crt"))
        ' Clearing the folder removes the file that was just uploaded, so the two checks bracket
        ' the clear.
        f.mqttCaClearButton.PerformClick()
        Assert.False(OnBox("mqtt/cert/ca.crt"))
        Assert.Equal(UiStrings.MsgFolderCleared, BoxTest.LastMessage(f))

        BoxTest.ShowTarget(f, "ShowUrlView")
        ' The URL buttons browse with importFileDialog, while the mqtt button uses
        ' BrowseFileDialog.
        Send(f.UrlDownCaButton, f.importFileDialog, BoxTest.TempFile("url.crt", "url ca"))
        Assert.True(OnBox("url/cert/url.crt"))
        f.UrlClearCaButton.PerformClick()
        Assert.False(OnBox("url/cert/url.crt"))
        Send(f.UrlSerDownCaButton, f.importFileDialog, BoxTest.TempFile("ser.pem", "server cert"))
        Assert.True(OnBox("urlser/cert/ser.pem"))
        f.UrlSerClearCaButton.PerformClick()
        Assert.False(OnBox("urlser/cert/ser.pem"))
        ' Only the last clear's message is compared, the one for the URL server folder.
        Assert.Equal(UiStrings.AltFolderClearedMessage, BoxTest.LastMessage(f))
    End Sub

    <Fact>
    Public Sub FolderFollowsTheFileNameAndBigFilesAreRefused()
        Dim f = UiTest.StartMain()
        BoxTest.ShowTarget(f, "ShowMqttView")
        ' client.key goes to mqtt/key, and notes.txt, which matches neither name key, lands in the
        ' mqtt root.
        Send(f.mqttCaFileButton, f.BrowseFileDialog, BoxTest.TempFile("client.key", "k"))
        Send(f.mqttCaFileButton, f.BrowseFileDialog, BoxTest.TempFile("notes.txt", "n"))
        Assert.True(OnBox("mqtt/key/client.key") And OnBox("mqtt/notes.txt"))
        ' 1049600 \ 1024 = 1025, which is above 1024, so this file is refused.
        Dim big As String = BoxTest.TempFile("big.crt", New String("x"c, 1049600))
        ' The refusal message is MsgFileTooLarge followed by the full local path.
        Assert.Equal(UiStrings.MsgFileTooLarge & big, Send(f.mqttCaFileButton, f.BrowseFileDialog, big))
        Assert.False(OnBox("mqtt/cert/big.crt"))

        BoxTest.ShowTarget(f, "ShowUrlView")
        Send(f.UrlDownCaButton, f.importFileDialog, BoxTest.TempFile("url.key", "k"))
        Send(f.UrlDownCaButton, f.importFileDialog, BoxTest.TempFile("plain.txt", "p"))
        ' For the URL button a name matching no key goes to the box root, as plain.txt shows.
        Assert.True(OnBox("url/key/url.key") And OnBox("plain.txt"))
        Send(f.UrlSerDownCaButton, f.importFileDialog, BoxTest.TempFile("ser.crt", "c"))
        Assert.True(OnBox("urlser/cert/ser.crt"))
    End Sub

    <Fact>
    Public Sub UploadWindowSendsTheParameterFile()
        Dim f = UiTest.StartMain()
        Dim saved As String = Core.AppState.FilePath
        ' FilePath points to an empty temp file, which the upload window shows and sends.
        Core.AppState.FilePath = BoxTest.TempFile("upload.par", "")
        ' Mail notify on one extension only and no upload target checked, so the parameter check passes.
        Dim notify As Object = f.dtgpartamodel.Rows(18).Cells(2).Value
        f.dtgpartamodel.Rows(18).Cells(2).Value = Core.FormTemplates.SecondaryValues(0)
        Dim target As Integer = Core.AppState.AnalogParameterType
        Core.AppState.AnalogParameterType = 0
        f.UploadMenu.PerformClick()
        Dim w = My.MyProject.Forms.frmUpload
        Assert.True(w.Visible)
        ' The send button is the window's only button.
        w.Controls.OfType(Of Button)().First().PerformClick()
        ' The local file and the copy on the box must have the same text.
        Assert.Equal(File.ReadAllText(Core.AppState.FilePath), File.ReadAllText(Path.Combine(_box.Root, "upload.par")))
        w.Hide()
        f.dtgpartamodel.Rows(18).Cells(2).Value = notify
        Core.AppState.AnalogParameterType = target
        Core.AppState.FilePath = saved
    End Sub
End Class

Public Class ValueReadTests
    ''' <summary>Picks point n in the SQL target's grid and presses Read value while the stand-in answers with values (none: not running).</summary>
    Private Sub Read(ByVal f As ParameterManager.frmMain, ByVal n As String, ParamArray values() As String)
        ReadIn(f, f.SqlGrid, n, values)
    End Sub

    ''' <summary>As Read, in the SQL grid or in the SMB grid (its other cells left empty).</summary>
    Private Sub ReadIn(ByVal f As ParameterManager.frmMain, ByVal grid As DataGridView, ByVal n As String, ByVal values() As String)
        BoxTest.ShowTarget(f, If(grid Is f.SqlGrid, "ShowSqlView", "ShowDeviceView"))
        ' The grid is cleared and gets a single row with only the point number in cell 0. That
        ' cell is made current so the read acts on it.
        grid.Rows.Clear()
        grid.Rows.Add(1)
        grid.Rows(0).Cells(0).Value = n
        grid.CurrentCell = grid.Rows(0).Cells(0)
        ' With no values, no BoxStub process runs, so the value port refuses the connection.
        Dim stub As Process = If(values.Length > 0, BoxTest.StartStub(values), Nothing)
        Try
            f.IconDataCheck.PerformClick()
        Finally
            ' The Finally block stops BoxStub and clears the grid even when the click throws.
            If stub IsNot Nothing Then BoxTest.StopProcess(stub)
            grid.Rows.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub ReadValueShowsThePointsValue()
        Dim f = UiTest.StartMain()
        Read(f, "2", "7", "21.5")
        ' 21.5 is values(1), so the read for point "2" asked BoxStub for index 1. The point is
        ' shown as "02".
        Assert.Equal(UiStrings.PointReadPrefix & "02" & UiStrings.PointNameSeparator & UiStrings.NamedPointValueSeparator & "21.5", BoxTest.LastMessage(f))
        ReadIn(f, f.CustomGrid, "2", {"7", "21.5"})
        ' The device grid's message uses PointValueSeparator and no name separator, because its
        ' other cells are left empty.
        Assert.Equal(UiStrings.PointReadPrefix & "02" & UiStrings.PointValueSeparator & "21.5", BoxTest.LastMessage(f))
    End Sub

    <Fact>
    Public Sub RefusedLinkAndUnansweredReadShowTheirCodes()
        Dim f = UiTest.StartMain()
        ' The refused link shows a message box. MessageOf closes it and returns the text with the
        ' code.
        Assert.Equal(UiStrings.ConnectionFailedPrefix & "10061", BoxTest.MessageOf(Sub() Read(f, "5")))
        Read(f, "5", "7")
        ' With one value, BoxStub has no answer for this point's index and closes unanswered, so
        ' the read reports -1.
        Assert.Equal(UiStrings.PointReadPrefix & "05" & UiStrings.PointReadFailedMiddle & "-1", BoxTest.LastMessage(f))
    End Sub
End Class

Public Class TagFileTests
    Private Function Open(ByVal file As String) As String
        Dim f = UiTest.StartMain()
        BoxTest.AnswerFile(f.LoadFileDialog, file)
        f.OpenTagFileMenu.PerformClick()
        Return BoxTest.LastMessage(f)
    End Function

    <Fact>
    Public Sub TagFileListsItsTagsForSending()
        ' Fields are separated by "=". The header line comes first, followed by four tag lines.
        Dim msg As String = Open(BoxTest.TempFile("tags.csv", "Tag Name=Address=Type=Length=Scan=Comment" & vbLf & "Speed=1=int=2=1=// motor speed" & vbLf & "Label=2=string=200=1=// text" &
                                                 vbLf & "Long=3=string=300=1=// long" & vbLf & "Odd=4=int=-1=1=// odd"))
        Assert.Equal(UiStrings.TagsLoadedPrefix & "4" & UiStrings.TagsLoadedSuffix, msg)
        Assert.Equal({"Speed", "Label", "Long", "Odd"}, My.MyProject.Forms.frmEthernet.cboSendData.Items.Cast(Of String)())
        ' Skip(1) skips the first tag. The test expects lengths 200 and 300 stored as 128, and -1
        ' stored as 0.
        Assert.Equal({128, 128, 0}, Core.AppState.TagList.Skip(1).Select(Function(t) CInt(t.TagLen)))
    End Sub

    <Fact>
    Public Sub EachTagFileErrorShowsItsMessage()
        Dim f = UiTest.StartMain()
        ' With CheckFileExists off, the dialog accepts a missing path, so the read-error message
        ' is reached. The setting is restored before the next open.
        f.LoadFileDialog.CheckFileExists = False
        Assert.Equal(UiStrings.TagFileReadErrorMessage, Open(Path.Combine(Path.GetTempPath(), "missing.csv")))
        f.LoadFileDialog.CheckFileExists = True
        Assert.Equal(UiStrings.TagFileEmptyMessage, Open(BoxTest.TempFile("empty.csv", "")))
        ' A tag line without the header line is reported as not being a tag file.
        Assert.Equal(UiStrings.NotTagFileMessage, Open(BoxTest.TempFile("nomarker.csv", "Speed=1=int=2=1=// motor speed")))
        Assert.Equal(UiStrings.NoTagsFoundMessage, Open(BoxTest.TempFile("notags.csv", "Tag Name=Address=Type=Length=Scan=Comment" & vbLf & "# none")))
    End Sub
End Class
