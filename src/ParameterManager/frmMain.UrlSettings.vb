Imports System.IO
Imports Core
Imports Resources


Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    Private Sub OnBrowseImportClick(sender As Object, e As EventArgs)
        Dim fullPath As String = UiStrings.EmptyText
        Dim locName As String = UiStrings.EmptyText

        GetOpenFileDialog().FileName = UiStrings.EmptyText
        Dim dxser = GetOpenFileDialog()
        dxser.Title = UiStrings.OpenFileTitle
        dxser.Filter = UiStrings.ImportFileFilter

        If AppState.StartDirectory = UiStrings.EmptyText Then
            AppState.StartDirectory = UiStrings.DefaultDirectory
        End If
        If AppState.UploadFilePath <> UiStrings.EmptyText Then
            dxser.InitialDirectory = AppState.UploadFilePath
        Else
            dxser.InitialDirectory = AppState.StartDirectory
        End If

        dxser = Nothing

        If GetOpenFileDialog().ShowDialog() = DialogResult.OK Then

            ' The full file name is kept and becomes the initial directory for the next browse.
            AppState.UploadFilePath = GetOpenFileDialog().FileName

            Dim fi As FileInfo = New FileInfo(AppState.UploadFilePath)

            ' Integer division floors the size to whole KiB, so files up to 1,049,599 bytes pass
            ' and 1,049,600 bytes or more are rejected.
            If fi.Length \ 1024 > 1024 Then
                AddInfor(2, 0, UiStrings.FileTooLargeMessage & AppState.UploadFilePath)
            Else
                fullPath = AppState.GetFileName(AppState.UploadFilePath)
                Dim lwchar As String = LCase(fullPath)

                If InStr(lwchar, UiStrings.FileKeyA) > 0 Then
                    locName = UiStrings.ImportFolderA
                End If

                ' When both keys appear, this later match wins. When neither matches, the folder
                ' name stays empty and the import still runs.
                If InStr(lwchar, UiStrings.FileKeyB) > 0 Then
                    locName = UiStrings.ImportFolderB
                End If

                ' The grid is cleared before the transfer, so it stays empty if the transfer
                ' fails.
                GetImportGrid().Rows.Clear()

                Dim rtn As String = FileFtpToBox(AppState.UploadFilePath, locName, UiStrings.EmptyText, False)
                If rtn = UiStrings.SuccessResult Then
                    AddInfor(0, 0, UiStrings.ImportMessagePrefix & fullPath & UiStrings.ImportSucceededSuffix)
                Else
                    AddInfor(2, 0, UiStrings.ImportMessagePrefix & fullPath & UiStrings.ErrorSeparator & rtn)
                End If
            End If
        End If
    End Sub

    Private Sub OnClearFolderClick2(sender As Object, e As EventArgs)
        Dim rtn As String = FtpClearFolder(UiStrings.ClearFolderName, UiStrings.EmptyText, False)
        If rtn = UiStrings.SuccessResult Then
            AddInfor(0, 0, UiStrings.FolderClearedMessage)
        Else
            AddInfor(2, 0, UiStrings.FolderClearFailedMessage & rtn)
        End If

    End Sub


    Private Sub OnBrowseImportAltClick(sender As Object, e As EventArgs)
        Dim fullPath As String = UiStrings.EmptyText
        Dim locName As String = UiStrings.EmptyText

        GetOpenFileDialog().FileName = UiStrings.EmptyText
        Dim dxser = GetOpenFileDialog()
        dxser.Title = UiStrings.OpenFileTitle
        dxser.Filter = UiStrings.AltImportFileFilter

        If AppState.StartDirectory = UiStrings.EmptyText Then
            AppState.StartDirectory = UiStrings.DefaultDirectory
        End If
        If AppState.UploadFilePath <> UiStrings.EmptyText Then
            dxser.InitialDirectory = AppState.UploadFilePath
        Else
            dxser.InitialDirectory = AppState.StartDirectory
        End If

        dxser = Nothing

        If GetOpenFileDialog().ShowDialog() = DialogResult.OK Then

            AppState.UploadFilePath = GetOpenFileDialog().FileName

            Dim fi As FileInfo = New FileInfo(AppState.UploadFilePath)

            If fi.Length \ 1024 > 1024 Then
                AddInfor(2, 0, UiStrings.FileTooLargeMessage & AppState.UploadFilePath)
            Else
                fullPath = AppState.GetFileName(AppState.UploadFilePath)
                Dim lwchar As String = LCase(fullPath)

                If InStr(lwchar, UiStrings.FileKeyA) > 0 Then
                    locName = UiStrings.ImportFolderC
                End If

                If InStr(lwchar, UiStrings.FileKeyC) > 0 Then
                    locName = UiStrings.ImportFolderC
                End If

                GetImportGrid().Rows.Clear()

                Dim rtn As String = FileFtpToBox(AppState.UploadFilePath, locName, UiStrings.EmptyText, False)
                If rtn = UiStrings.SuccessResult Then
                    AddInfor(0, 0, UiStrings.AltImportMessagePrefix & fullPath & UiStrings.ImportSucceededSuffix)
                Else
                    AddInfor(2, 0, UiStrings.AltImportMessagePrefix & fullPath & UiStrings.ErrorSeparator & rtn)
                End If
            End If
        End If

    End Sub

    Private Sub OnClearAltFolderClick(sender As Object, e As EventArgs)
        Dim rtn As String = FtpClearFolder(UiStrings.AltClearFolderName, UiStrings.EmptyText, False)
        If rtn = UiStrings.SuccessResult Then
            AddInfor(0, 0, UiStrings.AltFolderClearedMessage)
        Else
            AddInfor(2, 0, UiStrings.AltFolderClearFailedMessage & rtn)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 on success, -18 for a required name that is missing, and -17 for a name that is
    ''' too long.
    ''' </summary>
    Private Function ValidateAndStoreSettings() As Integer

        If Len(Trim(GetUrlAddrNameComboBox().Text)) = 0 Then
            ' This reads the CAN ID stored by the previous call, because the new value is only
            ' written further down. An empty name is therefore allowed only while the stored ID is
            ' 0.
            If AppState.UrlConfig.SerialLine = 0 Then

                GetUrlAddrNameComboBox().SelectedIndex = 0

            Else
                AddInfor(2, 0, UiStrings.NameRequiredMessage)
                Return -18
            End If

        End If

        Dim calLocId As String = Trim(GetUrlAddrNameComboBox().Text)
        calLocId = Replace(calLocId, UiStrings.ReplaceCharA, UiStrings.SeparatorChar)
        calLocId = Replace(calLocId, UiStrings.ReplaceCharB, UiStrings.SeparatorChar)
        calLocId = Replace(calLocId, UiStrings.ReplaceCharC, UiStrings.SeparatorChar)

        GetUrlAddrNameComboBox().Text = calLocId
        ' The length limit also follows the previously stored ID: 128 characters when it is 0,
        ' otherwise 64.
        If AppState.UrlConfig.SerialLine = 0 Then

            If Len(calLocId) > 128 Then
                AddInfor(2, 0, UiStrings.NameTooLong128Message)
                Return -17
            End If
        Else

            If Len(calLocId) > 64 Then
                AddInfor(2, 0, UiStrings.NameTooLong64Message)
                Return -17
            End If
        End If
        ' The key can appear anywhere in the name. The whole name is then replaced after the
        ' length check, so the default name is never length-checked.
        If InStr(calLocId, UiStrings.ReservedNameKey) > 0 Then
            calLocId = UiStrings.DefaultItemName
        End If
        AppState.UrlConfig.Address = calLocId

        If Trim(GetRecvTimeBox().Text) = UiStrings.EmptyText Then
            ' An empty box falls back to 100. The fields below default to 10 and 241 in the same
            ' way.
            GetRecvTimeBox().Text = 100
        End If

        ' Val stops at the first non-numeric character, so "12ab" stores 12 and "abc" stores 0.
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

            GetUrlSerialLineBox().Text = 241

        End If
        AppState.UrlConfig.SerialLine = Val(GetUrlSerialLineBox().Text)

        If GetUrlDataModeCombo().SelectedIndex < 0 Then
            GetUrlDataModeCombo().SelectedIndex = 0
        End If
        AppState.UrlConfig.DataMode = GetUrlDataModeCombo().SelectedIndex


        ' The string mode is defaulted here but not stored in the header. ReadGridRowIntoEntry
        ' reads this index for type 6 items.
        If GetUrlStrModeComboBox().SelectedIndex < 0 Then
            GetUrlStrModeComboBox().SelectedIndex = 0
        End If

        UrlShowDB()

        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 and sets rItem only on success. On failure rItem is left untouched and a negative
    ''' code is returned. Without a grid argument, the URL grid is used and any pending edit is
    ''' committed first.
    ''' </summary>
    Private Function ReadGridRowIntoEntry(ByVal rNum As Integer, ByRef rItem As AppState.GridRecord, Optional ByVal tDG1 As DataGridView = Nothing, Optional ByVal SerIn As Integer = 0) As Integer
        Dim item As AppState.GridRecord = New AppState.GridRecord
        Dim cellNo As Integer
        Dim strname As String = UiStrings.EmptyText
        Dim str As String

        Dim tDG11 As DataGridView
        Dim rIsSer As Boolean = False

        If IsNothing(tDG1) Then
            tDG11 = New DataGridView
            tDG11 = GetUrlGrid()
            tDG11.EndEdit()

        Else
            tDG11 = tDG1
            rIsSer = True

        End If

        ' Column 0 is always overwritten with the 1-based row number.
        tDG11.Rows(rNum).Cells(0).Value = Format(rNum + 1, UiStrings.RowNumberFormat)

        'form item type
        If IsNothing(tDG11.Rows(rNum).Cells(1).Value) Then
            AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.TypeMissingMessage)
            Return -1
        Else
            str = Trim(tDG11.Rows(rNum).Cells(1).Value.ToString)
            ' Each type string maps to a fixed ValueType and GBDisType pair. Any other text
            ' rejects the row.
            If str = AppState.UrlTypeNames(4) Then
                item.Direction = 0
                item.Kind = 0

            ElseIf str = AppState.UrlTypeNames(10) Then
                item.Direction = 1
                item.Kind = 1

            ElseIf str = AppState.UrlTypeNames(8) Then
                item.Direction = 1
                item.Kind = 2

            ElseIf str = AppState.UrlTypeNames(2) Then
                item.Direction = 0
                item.Kind = 4

            ElseIf str = AppState.UrlTypeNames(7) Then
                item.Direction = 1
                item.Kind = 6

            ElseIf str = AppState.UrlTypeNames(1) Then
                item.Direction = 0
                item.Kind = 3

            ElseIf str = AppState.UrlTypeNames(5) Then
                item.Direction = 0
                item.Kind = 5

            ElseIf str = AppState.UrlTypeNames(0) Then
                item.Direction = 1
                item.Kind = 7

            ElseIf str = AppState.UrlTypeNames(11) Then
                item.Direction = 0
                item.Kind = 8

            ElseIf str = AppState.UrlTypeNames(12) Then
                item.Direction = 1
                item.Kind = 9

            ElseIf str = AppState.UrlTypeNames(13) Then
                item.Direction = 0
                item.Kind = 10

            ElseIf str = AppState.UrlTypeNames(6) Then
                item.Direction = 0
                item.Kind = 11

            ElseIf str = AppState.UrlTypeNames(3) Then
                item.Direction = 1
                item.Kind = 12

            ElseIf str = AppState.UrlTypeNames(9) Then
                item.Direction = 1
                item.Kind = 13
            Else
                AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.TypeInvalidMessage)
                Return -1

            End If

        End If

        'PName
        If IsNothing(tDG11.Rows(rNum).Cells(2).Value) Then
            AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.NameMissingMessage)
            Return -1
        Else
            ' A blank name is replaced by the prefix plus the row number. That generated name must
            ' still pass the ID check below.
            If Trim(tDG11.Rows(rNum).Cells(2).Value.ToString) = UiStrings.EmptyText Then
                tDG11.Rows(rNum).Cells(2).Value = UiStrings.DefaultParamNamePrefix & (rNum + 1).ToString
            End If

            If Not AppState.IsValidIdentifier(Trim(tDG11.Rows(rNum).Cells(2).Value.ToString)) Then
                AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.NameInvalidMessage)
                Return -5
            End If
            ' The trimmed name is written back so the grid matches the stored record.
            item.Name = Trim(tDG11.Rows(rNum).Cells(2).Value)
            tDG11.Rows(rNum).Cells(2).Value = item.Name

            If Len(item.Name.ToString) > 64 Then
                AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.NameTooLongMessage)
                Return -3
            End If

        End If


        'get bItemID
        cellNo = ValidateAndParseRow(tDG11, 4, rNum, 3, rIsSer, item)
        ' A negative result from the row parser is passed through unchanged as this method's code.
        If cellNo < 0 Then
            Return cellNo
        End If

        'set ItemHexid
        If item.AddrType = 6 And GetUrlStrModeComboBox().SelectedIndex >= 0 Then
            item.StrMode = GetUrlStrModeComboBox().SelectedIndex
        End If

        'get ULTId
        If IsNothing(tDG11.Rows(rNum).Cells(7).Value) Then
            AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.LengthTypeMissingMessage)
            Return -4
        Else
            item.Enable = AppState.ParseDataType(tDG11.Rows(rNum).Cells(7).Value.ToString)
        End If

        'get bit start and len
        If IsNothing(tDG11.Rows(rNum).Cells(8).Value) Then
            tDG11.Rows(rNum).Cells(8).Value = UiStrings.EmptyText
        End If
        ' Only the text after the last separator is kept in cell 8. For example, "x" + separator +
        ' "12" leaves "12".
        Dim tempstr() As String = Split(tDG11.Rows(rNum).Cells(8).Value.ToString, UiStrings.SeparatorChar)
        If UBound(tempstr) >= 0 Then
            tDG11.Rows(rNum).Cells(8).Value = tempstr(UBound(tempstr))
        End If

        ' The column layout depends on the cell count. With fewer than 12 cells, cell 8 holds the
        ' bit length, the start is that length plus 2048, and the flag is in cell 9. Otherwise
        ' cell 8 is the start, cell 9 the length, and the flag is in cell 10.
        If tDG11.Rows(rNum).Cells.Count < 12 Then
            ' Example: "300" gives 300 Mod 256 = 44 and a start of 2092. Non-numeric text gives 0
            ' and a start of 2048.
            item.LocalAddr = Val(tDG11.Rows(rNum).Cells(8).Value) Mod 256
            item.Addr = item.LocalAddr + 2048

            cellNo = 9
        Else
            item.Addr = Val(tDG11.Rows(rNum).Cells(8).Value) Mod 256 + 2048

            ' For SerIn between 101 and 199, cell 8 supplies both the start and the length.
            If SerIn > 100 And SerIn < 200 Then
                item.LocalAddr = Val(tDG11.Rows(rNum).Cells(8).Value) Mod 256

            Else
                item.LocalAddr = Val(tDG11.Rows(rNum).Cells(9).Value) Mod 256
            End If
            cellNo = 10

        End If


        'get Mult
        If CBool(tDG11.Rows(rNum).Cells(cellNo).Value) Then
            item.Enabled = 1
        Else
            item.Enabled = 0
        End If
        ' Display type 10 always sets the flag, whatever the cell holds.
        If item.Kind = 10 Then
            item.Enabled = 1
        End If

        tDG11.Rows(rNum).Cells(cellNo).Value = item.Enabled

        If item.Enabled <> 0 Then
            ' The count rises before the default value is checked, so a row that fails below still
            ' adds one. It is not reset in this method.
            _checkedRowCount += 1
        End If

        'get default values
        cellNo += 1
        If IsNothing(tDG11.Rows(rNum).Cells(cellNo).Value) Then
            tDG11.Rows(rNum).Cells(cellNo).Value = UiStrings.EmptyText

        End If

        ' Only display type 10 requires a default value. Other types pass an empty value on to
        ' ParseParameter.
        If item.Kind = 10 And Trim(tDG11.Rows(rNum).Cells(cellNo).Value) = UiStrings.EmptyText Then
            AddInfor(2, rNum, UiStrings.RowPrefix & (rNum + 1).ToString & UiStrings.DefaultValueMissingMessage)
            Return -11
        Else
            strname = Trim(tDG11.Rows(rNum).Cells(cellNo).Value.ToString)

            ' Any negative result from ParseParameter is reported as -12.
            If ParseParameter(rNum, strname, item) < 0 Then
                Return -12
            Else
                rItem = item
                Return 0
            End If
        End If
    End Function

    Private Sub OnGridCellClick2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim tmpDG1 As DataGridView = GetUrlGrid()
        Dim Rows As Integer
        Dim Cols As Integer
        Dim str As String

        If tmpDG1.Rows.Count < 1 Then Return


        Rows = tmpDG1.CurrentCell.RowIndex
        Cols = tmpDG1.CurrentCell.ColumnIndex

        If (Rows < 0 Or Cols < 0) = True Then
            Return
        End If

        ' Only clicks in column 5 act. The value tested is two columns to the left, in column 3.
        If Cols <> 5 Then Return

        If IsNothing(tmpDG1.Rows(Rows).Cells(Cols - 2).Value) Then Return


        str = tmpDG1.Rows(Rows).Cells(Cols - 2).Value.ToString
        If AppState.DeviceType = 12 And (InStr(str, UiStrings.EditorKeyA) > 0 Or InStr(str, UiStrings.EditorKeyB) > 0) Then

            My.Forms.frmCellEditor.ShowDialog()

        End If

        tmpDG1 = Nothing

    End Sub

    Private Sub OnGridEditingStarted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim tDG1 As DataGridView = GetUrlGrid()
        Dim Rows As Integer
        Dim Cols As Integer

        If tDG1.Rows.Count < 1 Then Return

        Rows = tDG1.CurrentCell.RowIndex
        Cols = tDG1.CurrentCell.ColumnIndex

        If (Rows < 0 Or Cols < 0) = False Then
            ' The edited cell gets size 10, and a content click sets it back to 9.
            tDG1.Rows(Rows).Cells(Cols).Style.Font = New Font(UiStrings.GridFontName, 10)
        End If


        tDG1 = Nothing
    End Sub

    Private Sub OnGridCellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim tDG1 As DataGridView = GetUrlGrid()
        Dim Rows As Integer
        Dim Cols As Integer


        If tDG1.Rows.Count < 1 Then Return

        If tDG1.Rows.Count >= 1 Then
            ' Cells are normalized before the current cell is read.
            NormalizeRowCells(tDG1, 3)
            SetUrlGrid(tDG1)
        End If

        Rows = tDG1.CurrentCell.RowIndex
        Cols = tDG1.CurrentCell.ColumnIndex

        If (Rows < 0 Or Cols < 0) = False Then
            tDG1.Rows(Rows).Cells(Cols).Style.Font = New Font(UiStrings.GridFontName, 9)
        End If


        tDG1 = Nothing

    End Sub

End Class
End Namespace
