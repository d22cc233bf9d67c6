' Imports the file, folder and grid handlers behind the URL settings page of the main form. Two
' browse handlers upload a file of at most 1 MiB into a remote folder, and two clear handlers
' empty a fixed remote folder. Both kinds report through AddInfor, with level 0 for success and
' level 2 for failure. ValidateAndStoreSettings copies the header controls into
' AppState.UrlConfig. ReadGridRowIntoEntry turns one grid row into a GridRecord and returns 0 or a
' negative error code. The remaining handlers open a cell editor or change cell fonts.
Imports System.IO
Imports Core
Imports Resources


Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Uploads the chosen file into a folder picked from keywords in its lowercase name. The dialog
    ''' settings made through openDialog take effect only if GetOpenFileDialog returns the same
    ''' instance on each call, because ShowDialog is called on a fresh call.
    ''' </summary>
    Private Sub OnBrowseImportClick(sender As Object, e As EventArgs)
        Dim fileName As String = UiStrings.EmptyText
        Dim targetFolder As String = UiStrings.EmptyText

        GetOpenFileDialog().FileName = UiStrings.EmptyText
        Dim openDialog = GetOpenFileDialog()
        openDialog.Title = UiStrings.OpenFileTitle
        openDialog.Filter = UiStrings.ImportFileFilter

        ' An empty start directory is replaced with the default first. A path remembered from an
        ' earlier upload takes priority as the initial directory.
        If AppState.StartDirectory = UiStrings.EmptyText Then
            AppState.StartDirectory = UiStrings.DefaultDirectory
        End If
        If AppState.UploadFilePath <> UiStrings.EmptyText Then
            openDialog.InitialDirectory = AppState.UploadFilePath
        Else
            openDialog.InitialDirectory = AppState.StartDirectory
        End If

        openDialog = Nothing

        If GetOpenFileDialog().ShowDialog() = DialogResult.OK Then

            ' The chosen path is kept in AppState, so the next browse opens at it.
            AppState.UploadFilePath = GetOpenFileDialog().FileName

            Dim fi As FileInfo = New FileInfo(AppState.UploadFilePath)

            ' The integer division truncates. A file of 1,049,599 bytes gives 1024 and is
            ' accepted, while 1,049,600 bytes gives 1025 and is rejected.
            If fi.Length \ 1024 > 1024 Then
                AddInfor(2, 0, UiStrings.MsgFileTooLarge & AppState.UploadFilePath)
            Else
                fileName = AppState.GetFileName(AppState.UploadFilePath)
                Dim lowerName As String = LCase(fileName)

                ' The two checks are independent, so a name holding both keys goes to
                ' ImportFolderB. A name holding neither key is uploaded with an empty target
                ' folder.
                If InStr(lowerName, UiStrings.FileKeyA) > 0 Then
                    targetFolder = UiStrings.ImportFolderA
                End If

                If InStr(lowerName, UiStrings.FileKeyB) > 0 Then
                    targetFolder = UiStrings.ImportFolderB
                End If

                ' The message grid is emptied just before the upload, so only this upload's result
                ' is shown.
                InfoGrid.Rows.Clear()

                Dim rtn As String = FileFtpToBox(AppState.UploadFilePath, targetFolder, UiStrings.EmptyText, False)
                ' Any return other than ResultOk is treated as error text and appended to the
                ' message.
                If rtn = UiStrings.ResultOk Then
                    AddInfor(0, 0, UiStrings.ImportMessagePrefix & fileName & UiStrings.ImportSucceededSuffix)
                Else
                    AddInfor(2, 0, UiStrings.ImportMessagePrefix & fileName & UiStrings.ErrorSeparator & rtn)
                End If
            End If
        End If
    End Sub

    Private Sub OnClearFolderClick2(sender As Object, e As EventArgs)
        ' Clears the fixed remote folder ClearFolderName. A non-OK return is error text.
        Dim rtn As String = FtpClearFolder(UiStrings.ClearFolderName, UiStrings.EmptyText, False)
        If rtn = UiStrings.ResultOk Then
            AddInfor(0, 0, UiStrings.FolderClearedMessage)
        Else
            AddInfor(2, 0, UiStrings.FolderClearFailedMessage & rtn)
        End If

    End Sub


    ''' <summary>
    ''' Same flow as OnBrowseImportClick, but with its own filter. Either FileKeyA or FileKeyC sends
    ''' the file to ImportFolderC.
    ''' </summary>
    Private Sub OnBrowseImportAltClick(sender As Object, e As EventArgs)
        Dim fileName As String = UiStrings.EmptyText
        Dim targetFolder As String = UiStrings.EmptyText

        GetOpenFileDialog().FileName = UiStrings.EmptyText
        Dim openDialog = GetOpenFileDialog()
        openDialog.Title = UiStrings.OpenFileTitle
        openDialog.Filter = UiStrings.AltImportFileFilter

        If AppState.StartDirectory = UiStrings.EmptyText Then
            AppState.StartDirectory = UiStrings.DefaultDirectory
        End If
        If AppState.UploadFilePath <> UiStrings.EmptyText Then
            openDialog.InitialDirectory = AppState.UploadFilePath
        Else
            openDialog.InitialDirectory = AppState.StartDirectory
        End If

        openDialog = Nothing

        If GetOpenFileDialog().ShowDialog() = DialogResult.OK Then

            AppState.UploadFilePath = GetOpenFileDialog().FileName

            Dim fi As FileInfo = New FileInfo(AppState.UploadFilePath)

            If fi.Length \ 1024 > 1024 Then
                AddInfor(2, 0, UiStrings.MsgFileTooLarge & AppState.UploadFilePath)
            Else
                fileName = AppState.GetFileName(AppState.UploadFilePath)
                Dim lowerName As String = LCase(fileName)

                If InStr(lowerName, UiStrings.FileKeyA) > 0 Then
                    targetFolder = UiStrings.ImportFolderC
                End If

                If InStr(lowerName, UiStrings.FileKeyC) > 0 Then
                    targetFolder = UiStrings.ImportFolderC
                End If

                InfoGrid.Rows.Clear()

                Dim rtn As String = FileFtpToBox(AppState.UploadFilePath, targetFolder, UiStrings.EmptyText, False)
                If rtn = UiStrings.ResultOk Then
                    AddInfor(0, 0, UiStrings.AltImportMessagePrefix & fileName & UiStrings.ImportSucceededSuffix)
                Else
                    AddInfor(2, 0, UiStrings.AltImportMessagePrefix & fileName & UiStrings.ErrorSeparator & rtn)
                End If
            End If
        End If

    End Sub

    Private Sub OnClearAltFolderClick(sender As Object, e As EventArgs)
        Dim rtn As String = FtpClearFolder(UiStrings.AltClearFolderName, UiStrings.EmptyText, False)
        If rtn = UiStrings.ResultOk Then
            AddInfor(0, 0, UiStrings.AltFolderClearedMessage)
        Else
            AddInfor(2, 0, UiStrings.AltFolderClearFailedMessage & rtn)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 on success, -18 for a missing name and -17 for a name that is too long. On failure
    ''' it returns before any UrlConfig field after Address is written. Empty numeric boxes are
    ''' refilled with defaults, and Val turns non-numeric text into 0.
    ''' </summary>
    Private Function ValidateAndStoreSettings() As Integer

        If Len(Trim(GetUrlAddrNameComboBox().Text)) = 0 Then
            ' SerialLine here is the value stored by the previous call, because it is only updated
            ' further down. With SerialLine 0, an empty name falls back to the first combo entry.
            If AppState.UrlConfig.SerialLine = 0 Then

                GetUrlAddrNameComboBox().SelectedIndex = 0

            Else
                AddInfor(2, 0, UiStrings.NameRequiredMessage)
                Return -18
            End If

        End If

        Dim addressName As String = Trim(GetUrlAddrNameComboBox().Text)
        ' The three reserved characters each become SeparatorChar before the length check, so the
        ' length is measured after replacement.
        addressName = Replace(addressName, UiStrings.ReplaceCharA, UiStrings.SeparatorChar)
        addressName = Replace(addressName, UiStrings.ReplaceCharB, UiStrings.SeparatorChar)
        addressName = Replace(addressName, UiStrings.ReplaceCharC, UiStrings.SeparatorChar)

        GetUrlAddrNameComboBox().Text = addressName
        ' The name limit depends on the stored SerialLine: 128 characters when it is 0, and 64
        ' otherwise.
        If AppState.UrlConfig.SerialLine = 0 Then

            If Len(addressName) > 128 Then
                AddInfor(2, 0, UiStrings.NameTooLong128Message)
                Return -17
            End If
        Else

            If Len(addressName) > 64 Then
                AddInfor(2, 0, UiStrings.NameTooLong64Message)
                Return -17
            End If
        End If
        ' A name that contains ReservedNameKey anywhere is replaced entirely by DefaultItemName.
        If InStr(addressName, UiStrings.ReservedNameKey) > 0 Then
            addressName = UiStrings.DefaultItemName
        End If
        AppState.UrlConfig.Address = addressName

        If Trim(GetRecvTimeBox().Text) = UiStrings.EmptyText Then
            GetRecvTimeBox().Text = 100
        End If

        AppState.UrlConfig.RecvTime = Val(GetRecvTimeBox().Text)

        'version
        If GetUrlPostPutComboBox().SelectedIndex < 0 Then
            GetUrlPostPutComboBox().SelectedIndex = 0
        End If
        AppState.UrlConfig.PostPut = GetUrlPostPutComboBox().SelectedIndex
        'Mode
        If GetUrlSslComboBox().SelectedIndex < 0 Then
            GetUrlSslComboBox().SelectedIndex = 0
        End If
        AppState.UrlConfig.Ssl = GetUrlSslComboBox().SelectedIndex

        'Max
        If Trim(GetUrlPeriodPortBox().Text) = UiStrings.EmptyText Then
            GetUrlPeriodPortBox().Text = 10
        End If
        AppState.UrlConfig.Period = Val(GetUrlPeriodPortBox().Text)


        If Trim(GetUrlSerialLineBox().Text) = UiStrings.EmptyText Then

            ' An empty serial-line box defaults to 241. Because that value is nonzero, the next
            ' call applies the 64-character name limit.
            GetUrlSerialLineBox().Text = 241

        End If
        AppState.UrlConfig.SerialLine = Val(GetUrlSerialLineBox().Text)

        If GetUrlDataModeCombo().SelectedIndex < 0 Then
            GetUrlDataModeCombo().SelectedIndex = 0
        End If
        AppState.UrlConfig.DataMode = GetUrlDataModeCombo().SelectedIndex


        ' The string-mode combo is only normalized here, not stored. ReadGridRowIntoEntry reads
        ' its index directly for address type 6.
        If GetUrlStrModeComboBox().SelectedIndex < 0 Then
            GetUrlStrModeComboBox().SelectedIndex = 0
        End If

        UrlShowDB()

        Return 0
    End Function

    ''' <summary>
    ''' Fills rItem only on success (return 0). Failures return -1 (type or name missing or
    ''' unknown), -5 (bad identifier), -3 (name over 64), -4 (data type missing), -11, -12, or a
    ''' negative code from ValidateAndParseRow. Without a grid it uses the URL grid and commits any
    ''' pending edit first. A grid passed in sets repair to True.
    ''' </summary>
    Private Function ReadGridRowIntoEntry(ByVal rowIndex As Integer, ByRef rItem As AppState.GridRecord, Optional ByVal grid As DataGridView = Nothing, Optional ByVal deviceNumber As Integer = 0) As Integer
        Dim item As AppState.GridRecord = New AppState.GridRecord
        Dim cellNo As Integer
        Dim paramText As String = UiStrings.EmptyText
        Dim rowType As String

        Dim dgv As DataGridView
        Dim repair As Boolean = False

        If IsNothing(grid) Then
            dgv = New DataGridView
            dgv = GetUrlGrid()
            dgv.EndEdit()

        Else
            dgv = grid
            repair = True

        End If

        ' Column 0 is always rewritten with the 1-based row number.
        dgv.Rows(rowIndex).Cells(0).Value = Format(rowIndex + 1, UiStrings.RowNumberFormat)

        'form item type
        If IsNothing(dgv.Rows(rowIndex).Cells(1).Value) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.TypeMissingMessage)
            Return -1
        Else
            rowType = Trim(dgv.Rows(rowIndex).Cells(1).Value.ToString)
            ' Each type name maps to a fixed Direction/Kind pair. For example, UrlTypeNames(10)
            ' gives Direction 1 and Kind 1. A name not in this list is rejected with -1.
            If rowType = AppState.UrlTypeNames(4) Then
                item.Direction = 0
                item.Kind = 0

            ElseIf rowType = AppState.UrlTypeNames(10) Then
                item.Direction = 1
                item.Kind = 1

            ElseIf rowType = AppState.UrlTypeNames(8) Then
                item.Direction = 1
                item.Kind = 2

            ElseIf rowType = AppState.UrlTypeNames(2) Then
                item.Direction = 0
                item.Kind = 4

            ElseIf rowType = AppState.UrlTypeNames(7) Then
                item.Direction = 1
                item.Kind = 6

            ElseIf rowType = AppState.UrlTypeNames(1) Then
                item.Direction = 0
                item.Kind = 3

            ElseIf rowType = AppState.UrlTypeNames(5) Then
                item.Direction = 0
                item.Kind = 5

            ElseIf rowType = AppState.UrlTypeNames(0) Then
                item.Direction = 1
                item.Kind = 7

            ElseIf rowType = AppState.UrlTypeNames(11) Then
                item.Direction = 0
                item.Kind = 8

            ElseIf rowType = AppState.UrlTypeNames(12) Then
                item.Direction = 1
                item.Kind = 9

            ElseIf rowType = AppState.UrlTypeNames(13) Then
                item.Direction = 0
                item.Kind = 10

            ElseIf rowType = AppState.UrlTypeNames(6) Then
                item.Direction = 0
                item.Kind = 11

            ElseIf rowType = AppState.UrlTypeNames(3) Then
                item.Direction = 1
                item.Kind = 12

            ElseIf rowType = AppState.UrlTypeNames(9) Then
                item.Direction = 1
                item.Kind = 13
            Else
                AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.TypeInvalidMessage)
                Return -1

            End If

        End If

        'PName
        If IsNothing(dgv.Rows(rowIndex).Cells(2).Value) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.NameMissingMessage)
            Return -1
        Else
            ' A blank name becomes the prefix plus the row number, e.g. DefaultParamNamePrefix &
            ' "3" on row index 2. It is then checked like any typed name.
            If Trim(dgv.Rows(rowIndex).Cells(2).Value.ToString) = UiStrings.EmptyText Then
                dgv.Rows(rowIndex).Cells(2).Value = UiStrings.DefaultParamNamePrefix & (rowIndex + 1).ToString
            End If

            If Not AppState.IsValidIdentifier(Trim(dgv.Rows(rowIndex).Cells(2).Value.ToString)) Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.NameInvalidMessage)
                Return -5
            End If
            item.Name = Trim(dgv.Rows(rowIndex).Cells(2).Value)
            dgv.Rows(rowIndex).Cells(2).Value = item.Name

            If Len(item.Name) > 64 Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.NameTooLongMessage)
                Return -3
            End If

        End If


        'get bItemID
        cellNo = ValidateAndParseRow(dgv, 4, rowIndex, 3, repair, item)
        If cellNo < 0 Then
            Return cellNo
        End If

        'set ItemHexid
        If item.AddrType = 6 And GetUrlStrModeComboBox().SelectedIndex >= 0 Then
            item.StrMode = GetUrlStrModeComboBox().SelectedIndex
        End If

        'get ULTId
        If IsNothing(dgv.Rows(rowIndex).Cells(7).Value) Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.LengthTypeMissingMessage)
            Return -4
        Else
            item.Enable = AppState.ParseDataType(dgv.Rows(rowIndex).Cells(7).Value.ToString)
        End If

        'get bit start and len
        If IsNothing(dgv.Rows(rowIndex).Cells(8).Value) Then
            dgv.Rows(rowIndex).Cells(8).Value = UiStrings.EmptyText
        End If
        ' Only the text after the last separator is kept and written back. For example, "x" &
        ' SeparatorChar & "17" leaves "17".
        Dim parts() As String = Split(dgv.Rows(rowIndex).Cells(8).Value.ToString, UiStrings.SeparatorChar)
        If UBound(parts) >= 0 Then
            dgv.Rows(rowIndex).Cells(8).Value = parts(UBound(parts))
        End If

        ' The layout is chosen by the cell count. With fewer than 12 cells, cell 8 gives both
        ' addresses: 300 becomes LocalAddr 44 and Addr 2092. The enable flag is then in cell 9.
        If dgv.Rows(rowIndex).Cells.Count < 12 Then
            item.LocalAddr = Val(dgv.Rows(rowIndex).Cells(8).Value) Mod 256
            item.Addr = item.LocalAddr + 2048

            cellNo = 9
        Else
            ' With 12 or more cells, Addr still comes from cell 8 plus 2048, and the enable flag
            ' moves to cell 10.
            item.Addr = Val(dgv.Rows(rowIndex).Cells(8).Value) Mod 256 + 2048

            ' For deviceNumber between 101 and 199, cell 8 supplies both the start and the length.
            If deviceNumber > 100 And deviceNumber < 200 Then
                item.LocalAddr = Val(dgv.Rows(rowIndex).Cells(8).Value) Mod 256

            Else
                item.LocalAddr = Val(dgv.Rows(rowIndex).Cells(9).Value) Mod 256
            End If
            cellNo = 10

        End If


        'get Mult
        If CBool(dgv.Rows(rowIndex).Cells(cellNo).Value) Then
            item.Enabled = 1
        Else
            item.Enabled = 0
        End If
        ' Kind 10 is always enabled, whatever the checkbox says. The normalized 0 or 1 is written
        ' back to the cell.
        If item.Kind = 10 Then
            item.Enabled = 1
        End If

        dgv.Rows(rowIndex).Cells(cellNo).Value = item.Enabled

        If item.Enabled <> 0 Then
            ' The form-level counter accumulates across calls. Nothing in this method resets it.
            _checkedRowCount += 1
        End If

        'get default values
        cellNo += 1
        If IsNothing(dgv.Rows(rowIndex).Cells(cellNo).Value) Then
            dgv.Rows(rowIndex).Cells(cellNo).Value = UiStrings.EmptyText

        End If

        ' Only Kind 10 requires a default value. Other kinds pass an empty text to ParseParameter.
        If item.Kind = 10 And Trim(dgv.Rows(rowIndex).Cells(cellNo).Value) = UiStrings.EmptyText Then
            AddInfor(2, rowIndex, UiStrings.RowPrefix & (rowIndex + 1).ToString & UiStrings.DefaultValueMissingMessage)
            Return -11
        Else
            paramText = Trim(dgv.Rows(rowIndex).Cells(cellNo).Value.ToString)

            If ParseParameter(rowIndex, paramText, item) < 0 Then
                Return -12
            Else
                rItem = item
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Reacts only to column 5 and reads the text two columns to the left, in column 3. The cell
    ''' editor opens modally only when DeviceType is 12 and that text contains either editor key.
    ''' The position comes from CurrentCell, not from the event arguments.
    ''' </summary>
    Private Sub OnGridCellClick2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim dgv As DataGridView = GetUrlGrid()
        Dim row As Integer
        Dim col As Integer
        Dim cellText As String

        If dgv.Rows.Count < 1 Then Return


        row = dgv.CurrentCell.RowIndex
        col = dgv.CurrentCell.ColumnIndex

        If (row < 0 Or col < 0) = True Then
            Return
        End If

        If col <> 5 Then Return

        If IsNothing(dgv.Rows(row).Cells(col - 2).Value) Then Return


        cellText = dgv.Rows(row).Cells(col - 2).Value.ToString
        If AppState.DeviceType = 12 And (InStr(cellText, UiStrings.EditorKeyA) > 0 Or InStr(cellText, UiStrings.EditorKeyB) > 0) Then

            My.Forms.frmCellEditor.ShowDialog()

        End If

        dgv = Nothing

    End Sub

    ''' <summary>
    ''' Gives the cell being edited a 10-point grid font. OnGridCellContentClick sets it to 9
    ''' points.
    ''' </summary>
    Private Sub OnGridEditingStarted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim dgv As DataGridView = GetUrlGrid()
        Dim row As Integer
        Dim col As Integer

        If dgv.Rows.Count < 1 Then Return

        row = dgv.CurrentCell.RowIndex
        col = dgv.CurrentCell.ColumnIndex

        If (row < 0 Or col < 0) = False Then
            dgv.Rows(row).Cells(col).Style.Font = New Font(UiStrings.GridFontName, 10)
        End If


        dgv = Nothing
    End Sub

    ''' <summary>
    ''' Runs NormalizeRowCells with argument 3 on the URL grid and stores the grid back through
    ''' SetUrlGrid. It then gives the current cell a 9-point font.
    ''' </summary>
    Private Sub OnGridCellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim dgv As DataGridView = GetUrlGrid()
        Dim row As Integer
        Dim col As Integer


        If dgv.Rows.Count < 1 Then Return

        If dgv.Rows.Count >= 1 Then
            NormalizeRowCells(dgv, 3)
            SetUrlGrid(dgv)
        End If

        row = dgv.CurrentCell.RowIndex
        col = dgv.CurrentCell.ColumnIndex

        If (row < 0 Or col < 0) = False Then
            dgv.Rows(row).Cells(col).Style.Font = New Font(UiStrings.GridFontName, 9)
        End If


        dgv = Nothing

    End Sub

End Class
End Namespace
