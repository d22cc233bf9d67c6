Imports System.IO
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

#Region "DECLARE VARIABLES"
    ''' <summary>
    ''' Raised in ParseRowValue for each row whose enabled flag ends up nonzero, and never lowered
    ''' in this code.
    ''' </summary>
    Private _checkedRowCount As Integer  'counter of enabled rows
    ''' <summary>
    ''' Slots 1 and 3 count rows of RowTypes(0) and RowTypes(4). Slots 0 and 2 hold the 1-based
    ''' number of the first row of certain types, with 0 meaning none seen yet. SaveSqlSettings
    ''' clears all slots.
    ''' </summary>
    Private _detailValues() As Integer

#End Region

#Region "SQL"
    'Check all values inserted by user in SQL settings before saving into database
    Private Function SaveSqlSettings() As Integer
        'server-----------------------------------------------------------------------------
        If Trim(SqlServerBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoSqlServer())
            Return -1
        End If

        ' Returns 0 on success. Otherwise the code names the failing field: -1 server, -17 server
        ' list or conflict, -2 port, -3 database, -4 user.
        Dim server As String = Trim(SqlServerBox.Text)
        ' Double quotes, newlines and single quotes all become the separator, so a pasted
        ' multi-line list turns into one separator-delimited string.
        server = Replace(server, UiStrings.DoubleQuote(), UiStrings.Separator())
        server = Replace(server, UiStrings.NewLine(), UiStrings.Separator())
        server = Replace(server, UiStrings.SingleQuote(), UiStrings.Separator())

        ' The cleaned text is written back so the user sees exactly what will be stored.
        SqlServerBox.Text = server

        Dim servers() As String = Split(server, UiStrings.Separator())
        ' Server lists get extra checks; a single server skips straight to storing.
        If AppState.IsServerList(server) Then
            ' A list must contain the separator and be at least 7 characters long.
            If InStr(server, UiStrings.Separator()) <= 0 Or Len(server) < 7 Then
                AddInfor(2, 0, UiStrings.MsgServerListFormat())
                Return -17
            End If
            ' UBound 3 means exactly four parts, for example "a", "b", "c" and "d" joined by three
            ' separators; any other count is refused.
            If UBound(servers) <> 3 Then
                AddInfor(2, 0, UiStrings.MsgServerListFormat())
                Return -17
            End If

            ' Null catalog values are replaced with empty text so ToString cannot fail, and this
            ' writes the empty text into Catalog itself.
            If IsNothing(Catalog.Groups(0).Entries(2).Value) Then Catalog.Groups(0).Entries(2).Value = UiStrings.EmptyText()
            If server = Catalog.Groups(0).Entries(2).Value.ToString() Then
                AddInfor(2, 0, UiStrings.MsgServerConflict1())
                Return -17
            End If
            If IsNothing(Catalog.Groups(0).Entries(4).Value) Then Catalog.Groups(0).Entries(4).Value = UiStrings.EmptyText()
            If server = Catalog.Groups(0).Entries(4).Value.ToString() Then
                AddInfor(2, 0, UiStrings.MsgServerConflict2())
                Return -17
            End If

            If IsNothing(Catalog.Groups(1).Entries(2).Value) Then Catalog.Groups(1).Entries(2).Value = UiStrings.EmptyText()
            ' For groups 1 and 2 a clash counts only when that group's entry 0 is positive by Val;
            ' the group 0 entries are compared without that condition.
            If server = Catalog.Groups(1).Entries(2).Value.ToString() And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                AddInfor(2, 0, UiStrings.MsgServerConflict3())
                Return -17
            End If
            If IsNothing(Catalog.Groups(1).Entries(4).Value) Then Catalog.Groups(1).Entries(4).Value = UiStrings.EmptyText()
            If server = Catalog.Groups(1).Entries(4).Value.ToString() And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                AddInfor(2, 0, UiStrings.MsgServerConflict4())
                Return -17
            End If

            If IsNothing(Catalog.Groups(2).Entries(2).Value) Then Catalog.Groups(2).Entries(2).Value = UiStrings.EmptyText()
            If server = Catalog.Groups(2).Entries(2).Value.ToString() And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                AddInfor(2, 0, UiStrings.MsgServerConflict5())
                Return -17
            End If
            If IsNothing(Catalog.Groups(2).Entries(4).Value) Then Catalog.Groups(2).Entries(4).Value = UiStrings.EmptyText()
            If server = Catalog.Groups(2).Entries(4).Value.ToString() And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                AddInfor(2, 0, UiStrings.MsgServerConflict6())
                Return -17
            End If

        End If

        ' The server is stored only after every list check has passed.
        AppState.SqlConfig.Server = server

        SqlServerBox.Text = server
        'database type-----------------------------------------------------------------------------

        If SqlDbTypeComboBox.SelectedIndex < 0 Then SqlDbTypeComboBox.SelectedIndex = 0
        ' When nothing is chosen, index 0 is selected first, so DbType is never negative.
        AppState.SqlConfig.DbType = SqlDbTypeComboBox.SelectedIndex
        'port-----------------------------------------------------------------------------
        If Trim(SqlPortBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoSqlPort())
            Return -2
        End If
        ' The port wraps modulo 65536 instead of being rejected, so 70000 is stored as 4464.
        AppState.SqlConfig.Port = CInt(Val(SqlPortBox.Text) Mod 65536)
        ' Port 1433 with type 0 or 2, and 3306 with type 1 or 2, only raise a level-1 warning.
        If AppState.SqlConfig.Port = 1433 And (AppState.SqlConfig.DbType = 0 Or AppState.SqlConfig.DbType = 2) Then
            AddInfor(1, 0, UiStrings.MsgMsSqlPortWarning())
        End If
        If AppState.SqlConfig.Port = 3306 And (AppState.SqlConfig.DbType = 1 Or AppState.SqlConfig.DbType = 2) Then
            AddInfor(1, 0, UiStrings.MsgMySqlPortWarning())
        End If

        'database name-----------------------------------------------------------------------------
        If Trim(SqlDatabaseBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoSqlDatabase())
            Return -3
        Else
            AppState.SqlConfig.Database = Trim(SqlDatabaseBox.Text)
        End If

        'user-----------------------------------------------------------------------------
        If Trim(SqlUserBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoSqlUser())
            Return -4
        Else
            AppState.SqlConfig.User = Trim(SqlUserBox.Text)
        End If

        'password-----------------------------------------------------------------------------
        If Trim(SqlPasswordBox.Text) = UiStrings.EmptyText() Then
            ' An empty password only warns, and the empty value is still stored.
            AddInfor(1, 0, UiStrings.MsgNoSqlPassword())
        End If
        AppState.SqlConfig.Password = Trim(SqlPasswordBox.Text)

        'options
        AppState.SqlConfig.Options = 0
        ' AutoColumn is 0 or 1; Options is rebuilt from 0 so that only bit 1 can come from the
        ' checkbox.
        AppState.SqlConfig.AutoColumn = 0
        If SqlAutoColumnCheckBox.Checked Then AppState.SqlConfig.AutoColumn = 1
        ' Val yields 0 for empty or non-numeric text.
        AppState.SqlConfig.Period = CInt(Val(MysqlPeriodBox.Text))
        If SqlAutoByKeyCheckBox.Checked Then AppState.SqlConfig.Options = AppState.SqlConfig.Options Or 1

        ' Clears the levels and slots that ParseRowValue raises again as it parses rows.
        AppState.SqlConfig.GroupALevel = 0
        AppState.SqlConfig.GroupBLevel = 0
        Array.Clear(_detailValues, 0, _detailValues.Length)

        'Second server
        AppState.SqlConfig.Server2 = Trim(SqlServer2Box.Text)
        ' The second server's fields are stored without the checks applied to the first, and its
        ' port wraps the same way.
        AppState.SqlConfig.User2 = Trim(SqlUser2Box.Text)
        AppState.SqlConfig.Key2 = Trim(SqlKey2Box.Text)
        AppState.SqlConfig.Port2 = CInt(Val(SqlPort2Box.Text) Mod 65536)

        If SqlStrModeComboBox.SelectedIndex < 0 Then SqlStrModeComboBox.SelectedIndex = 0
        ' Runs only after every field is stored and no check has failed.
        SqlShowDB()
        Return 0
    End Function

    ''' <summary>
    ''' Builds a GridRecord from one row and copies it to record only when it returns 0, so a
    ''' failing row leaves record unchanged. With no grid it reads SqlGrid after committing any
    ''' pending edit; with a grid it passes oneByOne as True to ValidateAndParseRow. Cells may be
    ''' rewritten in normalised form, and the shared counters and levels change even when a later
    ''' check fails.
    ''' </summary>
    Private Function ParseRowValue(rowIndex As Integer, ByRef record As AppState.GridRecord, Optional grid As DataGridView = Nothing, Optional deviceNumber As Integer = 0) As Integer
        Dim rec As AppState.GridRecord = New AppState.GridRecord
        Dim ret As Integer
        Dim dgv As DataGridView
        Dim oneByOne As Boolean = False
        Dim cellText As String = UiStrings.EmptyText()

        If IsNothing(grid) Then
            'check all first
            dgv = New DataGridView
            ' EndEdit commits the cell being typed in, so the reads below see its latest text.
            dgv = SqlGrid
            dgv.EndEdit()
        Else
            'check one by one
            dgv = grid
            oneByOne = True
        End If

        ' Column 0 is always rewritten as the 1-based row number.
        dgv.Rows(rowIndex).Cells(0).Value = Format(rowIndex + 1, UiStrings.RowNumberFormat())
        If IsNothing(dgv.Rows(rowIndex).Cells(1).Value) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNoRowType())
            Return -1
        End If

        Dim parts() As String
        Dim rowType As String = Trim(dgv.Rows(rowIndex).Cells(1).Value.ToString())

        ' Each type sets Direction and Kind and may raise shared state. Levels only ever rise:
        ' GroupALevel goes 0 to 1 for RowTypes(0) or (1) and up to 2 for RowTypes(2), and
        ' GroupBLevel works the same way with (4) and (6). If the first RowTypes(2) row has index
        ' 4, _detailValues(0) becomes 5 and GroupALevel becomes 2.
        Select Case rowType
            Case AppState.RowTypes(0)
                rec.Direction = 0
                rec.Kind = 0
                _detailValues(1) += 1
                If AppState.SqlConfig.GroupALevel = 0 Then AppState.SqlConfig.GroupALevel = 1
            Case AppState.RowTypes(4)
                rec.Direction = 1
                rec.Kind = 1
                _detailValues(3) += 1
                If AppState.SqlConfig.GroupBLevel = 0 Then AppState.SqlConfig.GroupBLevel = 1
            Case AppState.RowTypes(6)
                rec.Direction = 0
                rec.Kind = 2
                If _detailValues(2) = 0 Then _detailValues(2) = rowIndex + 1
                If AppState.SqlConfig.GroupBLevel < 2 Then AppState.SqlConfig.GroupBLevel = 2
            Case AppState.RowTypes(1)
                rec.Direction = 1
                rec.Kind = 3
                If AppState.SqlConfig.GroupALevel = 0 Then AppState.SqlConfig.GroupALevel = 1
            Case AppState.RowTypes(5)
                rec.Direction = 1
                rec.Kind = 5
                If _detailValues(2) = 0 Then _detailValues(2) = rowIndex + 1
            Case AppState.RowTypes(3)
                rec.Direction = 1
                rec.Kind = 6
                If _detailValues(0) = 0 Then _detailValues(0) = rowIndex + 1
            Case AppState.RowTypes(2)
                rec.Direction = 0
                rec.Kind = 7
                If _detailValues(0) = 0 Then _detailValues(0) = rowIndex + 1
                If AppState.SqlConfig.GroupALevel < 2 Then AppState.SqlConfig.GroupALevel = 2
            Case AppState.RowTypes(7)
                rec.Direction = 0
                rec.Kind = 8
            Case AppState.RowTypes(8)
                rec.Direction = 1
                rec.Kind = 9
            Case AppState.RowTypes(9)
                rec.Direction = 0
                rec.Kind = 10
            Case Else
                AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgInvalidRowType())
                Return -1
        End Select

        ' ValidateAndParseRow fills further fields such as AddrType, and its negative result is
        ' passed back unchanged.
        ret = ValidateAndParseRow(dgv, 1, rowIndex, 2, oneByOne, rec)
        If ret < 0 Then Return ret
        If SqlStrModeComboBox.SelectedIndex < 0 Then SqlStrModeComboBox.SelectedIndex = 0
        ' StrMode is taken from the combo only for AddrType 6.
        If rec.AddrType = 6 Then
            rec.StrMode = CUShort(SqlStrModeComboBox.SelectedIndex)
        End If

        'name---------------------------------------------------------------------------------------
        If IsNothing(dgv.Rows(rowIndex).Cells(6).Value) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNoName())
            Return -4
        ElseIf Trim(dgv.Rows(rowIndex).Cells(6).Value.ToString()) = UiStrings.EmptyText() Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNoName())
            Return -5
        ElseIf Not AppState.IsValidName(Trim(dgv.Rows(rowIndex).Cells(6).Value.ToString())) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgInvalidName())
            Return -5
        End If

        rec.Src_Addr = Trim(dgv.Rows(rowIndex).Cells(6).Value.ToString())
        dgv.Rows(rowIndex).Cells(6).Value = rec.Src_Addr
        If Len(rec.Src_Addr) > 64 Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNameTooLong())
            Return -12
        End If

        'column name---------------------------------------------------------------------------------------
        If IsNothing(dgv.Rows(rowIndex).Cells(7).Value) Then dgv.Rows(rowIndex).Cells(7).Value = UiStrings.EmptyText()
        ' With auto column on and Direction 0, the trimmed text is taken as it is, even when
        ' empty.
        rec.Name = Trim(dgv.Rows(rowIndex).Cells(7).Value.ToString())
        If Not SqlAutoColumnCheckBox.Checked Or rec.Direction = 1 Then
            cellText = Trim(dgv.Rows(rowIndex).Cells(7).Value.ToString())
            If cellText = UiStrings.EmptyText() Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNoColumnName())
                Return -5
            End If
            ' Single quotes are escaped before the name check, so the 64-character limit counts
            ' the escaped length.
            cellText = Replace(cellText, UiStrings.SingleQuote(), UiStrings.EscapedQuote())
            If Not AppState.IsValidName(cellText) Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgInvalidColumnName())
                Return -5
            End If
            rec.Name = cellText
        End If

        If Len(rec.Name) > 64 Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgColumnNameTooLong())
            Return -12
        End If

        'data type---------------------------------------------------------------------------------------
        If IsNothing(dgv.Rows(rowIndex).Cells(8).Value) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNoDataType())
            Return -4
        End If
        ' The data type text in column 8 is parsed into rec.Enable.
        rec.Enable = AppState.ParseDataType(dgv.Rows(rowIndex).Cells(8).Value.ToString())

        'index---------------------------------------------------------------------------------------
        If IsNothing(dgv.Rows(rowIndex).Cells(9).Value) Then dgv.Rows(rowIndex).Cells(9).Value = UiStrings.EmptyText()
        ' Only the text after the last separator is kept and written back, so "x" joined to "12"
        ' leaves "12".
        parts = Split(dgv.Rows(rowIndex).Cells(9).Value.ToString(), UiStrings.Separator())
        If UBound(parts) >= 0 Then
            dgv.Rows(rowIndex).Cells(9).Value = parts(UBound(parts))
        End If

        ' The cell count picks the layout. Below 13 cells, column 10 holds the enabled flag;
        ' otherwise column 10 holds the local address and column 11 the flag. ret is reused as
        ' that column index.
        If dgv.Rows(rowIndex).Cells.Count < 13 Then
            ' Adding 256 before the second Mod maps negatives into 0 to 255: -1 gives 255 and 300
            ' gives 44, so Addr is 2092.
            rec.LocalAddr = CUInt((Val(dgv.Rows(rowIndex).Cells(9).Value) Mod 256 + 256) Mod 256)
            rec.Addr = rec.LocalAddr + 2048
            ret = 10
        Else
            ' Here Addr is not brought into range for negatives, so -1 gives 2047.
            rec.Addr = CInt(Val(dgv.Rows(rowIndex).Cells(9).Value) Mod 256 + 2048)
            ' And binds tighter than Or: device numbers 101 to 199, or compact mode 1, take the
            ' local address from column 9 instead of column 10.
            If deviceNumber > 100 And deviceNumber < 200 Or AppState.CompactMode = 1 Then
                rec.LocalAddr = CUInt((Val(dgv.Rows(rowIndex).Cells(9).Value) Mod 256 + 256) Mod 256)
            Else
                rec.LocalAddr = CUInt((Val(dgv.Rows(rowIndex).Cells(10).Value) Mod 256 + 256) Mod 256)
            End If
            ret = 11
        End If

        'enabled---------------------------------------------------------------------------------------
        If CBool(dgv.Rows(rowIndex).Cells(ret).Value) Then
            rec.Enabled = 1
        Else
            rec.Enabled = 0
        End If
        ' Kind 10 rows are always enabled, whatever the checkbox holds.
        If rec.Kind = 10 Then rec.Enabled = 1
        ' The flag is written back as 0 or 1 before it is counted.
        dgv.Rows(rowIndex).Cells(ret).Value = rec.Enabled
        If rec.Enabled <> 0 Then _checkedRowCount += 1

        'parameter---------------------------------------------------------------------------------------
        ret += 1
        If IsNothing(dgv.Rows(rowIndex).Cells(ret).Value) Then dgv.Rows(rowIndex).Cells(ret).Value = UiStrings.EmptyText()
        ' Only Kind 10 requires a parameter, and an empty one returns -11.
        If rec.Kind = 10 And Trim(CStr(dgv.Rows(rowIndex).Cells(ret).Value)) = UiStrings.EmptyText() Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix() & CStr(rowIndex + 1) & UiStrings.MsgNoParameter())
            Return -11
        End If
        cellText = Trim(dgv.Rows(rowIndex).Cells(ret).Value.ToString())
        ' Any failure from ParseParameter is reported to the caller as -12.
        If ParseParameter(rowIndex, cellText, rec) < 0 Then Return -12

        record = rec
        Return 0
    End Function

    ''' <summary>
    ''' Acts only on clicks in column 4 and reads the text two columns to the left. With DeviceType
    ''' 12 and text containing either editor key, it opens frmCellEditor modally.
    ''' </summary>
    Private Sub OnGridCellClick(sender As Object, e As DataGridViewCellEventArgs)
        Dim dgv As DataGridView = SqlGrid
        If dgv.Rows.Count < 1 Then Exit Sub
        Dim row As Integer = dgv.CurrentCell.RowIndex
        Dim col As Integer = dgv.CurrentCell.ColumnIndex
        If row < 0 Or col < 0 Then Exit Sub
        If col <> 4 Then Exit Sub
        ' An empty source cell ends the handler, so ToString is never called on Nothing.
        If IsNothing(dgv.Rows(row).Cells(col - 2).Value) Then Exit Sub

        Dim cellText As String = dgv.Rows(row).Cells(col - 2).Value.ToString()
        If AppState.DeviceType = 12 And (InStr(cellText, UiStrings.EditorKeyA()) > 0 Or InStr(cellText, UiStrings.EditorKeyB()) > 0) Then
            My.Forms.frmCellEditor.ShowDialog()
        End If
        dgv = Nothing
    End Sub

    Private Sub OnGridCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
        If SqlGrid.Rows.Count < 1 Then Exit Sub
        Dim row As Integer = SqlGrid.CurrentCell.RowIndex
        Dim col As Integer = SqlGrid.CurrentCell.ColumnIndex
        If row < 0 Or col < 0 Then Exit Sub
        ' A cell being edited gets size 10; OnGridCellEnter sets size 9, so the larger font lasts
        ' only while editing.
        SqlGrid.Rows(row).Cells(col).Style.Font = New Font(UiStrings.GridFontName(), 10)
    End Sub

    Private Sub OnGridCellEnter(sender As Object, e As DataGridViewCellEventArgs)
        If SqlGrid.Rows.Count < 1 Then Exit Sub
        Dim row, col As Integer
        ' Rows are normalised before the current cell is read, so the font change applies to the
        ' cell after normalisation.
        NormalizeRowCells(SqlGrid, 2)
        row = SqlGrid.CurrentCell.RowIndex
        col = SqlGrid.CurrentCell.ColumnIndex
        If row < 0 Or col < 0 Then Exit Sub
        SqlGrid.Rows(row).Cells(col).Style.Font = New Font(UiStrings.GridFontName(), 9)
    End Sub
#End Region

#Region "FILE UPLOAD"
    ''' <summary>
    ''' Lets the user pick a file, refuses files over the size limit, chooses an upload folder from
    ''' words in the file name, and reports the FTP result.
    ''' </summary>
    Private Sub OnBrowseFileClick(sender As Object, e As EventArgs)
        Dim result As String = UiStrings.EmptyText()
        Dim fileName As String = UiStrings.EmptyText()
        Dim lowerName As String = UiStrings.EmptyText()
        Dim targetFolder As String = UiStrings.EmptyText()

        BrowseFileDialog.FileName = UiStrings.EmptyText()
        With BrowseFileDialog
            .Title = UiStrings.BrowseFileTitle()
            .Filter = UiStrings.BrowseFileFilter()
            ' DefaultFolder is filled on first use and used only when no earlier file path is
            ' stored.
            If AppState.DefaultFolder = UiStrings.EmptyText() Then AppState.DefaultFolder = UiStrings.DefaultBrowseFolder()
            If AppState.LastFilePath <> UiStrings.EmptyText() Then
                .InitialDirectory = AppState.LastFilePath
            Else
                .InitialDirectory = AppState.DefaultFolder
            End If
        End With

        If BrowseFileDialog.ShowDialog() = DialogResult.OK Then
            ' The path is saved before the size check, so a rejected file still sets where the
            ' next browse starts.
            AppState.LastFilePath = BrowseFileDialog.FileName
            Dim info As New FileInfo(AppState.LastFilePath)
            'file size limit 1 MB
            If info.Length \ 1024 > 1024 Then
                AddInfor(2, 0, UiStrings.MsgFileTooLarge() & AppState.LastFilePath)
                Exit Sub
            End If

            fileName = AppState.GetFileName(AppState.LastFilePath)
            ' Matching is done on the lowercased name, and the first key that matches wins, so
            ' folder A is chosen before folder B.
            lowerName = LCase(fileName)
            If InStr(lowerName, UiStrings.FolderAFileKey1()) > 0 OrElse InStr(lowerName, UiStrings.FolderAFileKey2()) > 0 OrElse InStr(lowerName, UiStrings.FolderAFileKey3()) > 0 OrElse InStr(lowerName, UiStrings.FolderAFileKey4()) > 0 OrElse InStr(lowerName, UiStrings.FolderAFileKey5()) > 0 Then
                targetFolder = UiStrings.UploadFolderA()
            ElseIf InStr(lowerName, UiStrings.FolderBFileKey()) > 0 Then
                targetFolder = UiStrings.UploadFolderB()
            Else
                targetFolder = UiStrings.UploadFolderDefault()
            End If

            ' The info grid is cleared so it shows only this upload's outcome.
            InfoGrid.Rows.Clear()
            result = FileFtpToBox(AppState.LastFilePath, targetFolder, UiStrings.EmptyText(), False)
            ' Any text other than ResultOk counts as failure and is added to the message.
            If result = UiStrings.ResultOk() Then
                AddInfor(0, 0, UiStrings.MsgUploadPrefix() & fileName & UiStrings.MsgUploadDone())
                Exit Sub
            End If
            AddInfor(2, 0, UiStrings.MsgUploadPrefix() & fileName & UiStrings.MsgUploadFailed() & result)
        End If
    End Sub

    Private Sub OnClearFolderClick(sender As Object, e As EventArgs)
        ' The same result handling as the upload: ResultOk reports success, and any other text is
        ' added to the error message.
        Dim result As String = FtpClearFolder(UiStrings.ClearFolderPath(), UiStrings.EmptyText(), False)
        If result = UiStrings.ResultOk() Then
            AddInfor(0, 0, UiStrings.MsgFolderCleared())
            Exit Sub
        End If
        AddInfor(2, 0, UiStrings.MsgClearFolderFailed() & result)
    End Sub
#End Region

#Region "MQTT"
    ''' <summary>
    ''' Returns 0 on success. Otherwise the code names the failing field: -1 broker, -17 broker
    ''' length, -2 port, -4 user, -5 password, -3 client ID.
    ''' </summary>
    Private Function SaveMqttSettings() As Integer

        'broker-----------------------------------------------------------------------------
        If Trim(MqttBrokerComboBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoBroker())
            Return -1
        End If

        Dim broker As String = Trim(MqttBrokerComboBox.Text)
        broker = Replace(broker, UiStrings.DoubleQuote(), UiStrings.SingleQuote())
        broker = Replace(broker, UiStrings.NewLine(), UiStrings.Separator())
        ' The box gets the text before single quotes are escaped, so the user never sees the
        ' escape sequence.
        MqttBrokerComboBox.Text = broker
        broker = Replace(broker, UiStrings.SingleQuote(), UiStrings.EscapedQuote())
        ' The limit of 64 applies after escaping, so each escaped quote counts at its longer
        ' length.
        If Len(broker) > 64 Then
            AddInfor(2, 0, UiStrings.MsgBrokerTooLong())
            Return -17
        End If
        ' A broker containing the alias key is replaced entirely by the alias host, and this
        ' happens after the length check.
        If InStr(broker, UiStrings.BrokerAliasKey()) > 0 Then
            broker = UiStrings.BrokerAliasHost()
        End If
        AppState.MqttConfig.Broker = broker

        'port----------------------------------------------------------------------------
        If Trim(MqttPortBox.Text) = UiStrings.EmptyText() Or Val(MqttPortBox.Text) < 0 Then
            AddInfor(2, 0, UiStrings.MsgNoMqttPort())
            Return -2
        End If
        ' Unlike the SQL ports, this value is not wrapped with Mod 65536; a negative one was refused
        ' above.
        AppState.MqttConfig.Port = CUInt(Val(MqttPortBox.Text))

        'user-----------------------------------------------------------------------------
        If Trim(MqttUserNameBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoMqttUser())
            Return -4
        End If
        ' User name, password and client ID are trimmed and have single quotes escaped before they
        ' are stored.
        AppState.MqttConfig.UserName = Replace(Trim(MqttUserNameBox.Text), UiStrings.SingleQuote(), UiStrings.EscapedQuote())

        'password-----------------------------------------------------------------------------
        If Trim(MqttPasswordBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoMqttPassword())
            Return -5
        End If
        AppState.MqttConfig.Password = Replace(Trim(MqttPasswordBox.Text), UiStrings.SingleQuote(), UiStrings.EscapedQuote())

        'client Id-----------------------------------------------------------------------------
        If Trim(MqttClientIdBox.Text) = UiStrings.EmptyText() Then
            AddInfor(2, 0, UiStrings.MsgNoMqttClientId())
            Return -3
        End If
        AppState.MqttConfig.ClientId = Replace(Trim(MqttClientIdBox.Text), UiStrings.SingleQuote(), UiStrings.EscapedQuote())

        ' A combo with nothing selected is set to index 0, and its index is stored as the value.
        If MqttQosComboBox.SelectedIndex < 0 Then MqttQosComboBox.SelectedIndex = 0
        AppState.MqttConfig.Qos = MqttQosComboBox.SelectedIndex
        If MqttRetainComboBox.SelectedIndex < 0 Then MqttRetainComboBox.SelectedIndex = 0
        AppState.MqttConfig.Retain = CShort(MqttRetainComboBox.SelectedIndex)
        ' Empty or non-numeric text gives a keep-alive of 0.
        AppState.MqttConfig.KeepAlive = CInt(Val(MqttKeepAliveBox.Text))
        If MqttPingBrokerCheckBox.Checked Then
            AppState.MqttConfig.PingBroker = 1
        Else
            AppState.MqttConfig.PingBroker = 0
        End If
        If MqttClearSessionComboBox.SelectedIndex < 0 Then MqttClearSessionComboBox.SelectedIndex = 0
        AppState.MqttConfig.ClearSession = MqttClearSessionComboBox.SelectedIndex
        ' The string mode combo is defaulted here, but its index is not stored in MqttConfig by
        ' this method.
        If MqttStrModeComboBox.SelectedIndex < 0 Then MqttStrModeComboBox.SelectedIndex = 0

        ' Runs only when every required MQTT field has passed.
        MqttShowDB()
        Return 0
    End Function

#End Region

End Class
End Namespace
