' Handles the main form's commands for tag files, uploads, single-point reads and row moves.
' OpenTagFile_Click stores the chosen path in AppState.PRJ_Path and then calls LoadTagFile, which
' rebuilds AppState.TagList from that path; the tag names are then copied into the Ethernet form's
' send list. The four LinkXxxGridRow_Click handlers follow one sequence for the grid on the
' visible panel: read the point number from column 0 of the selected row, call TryLink, read the
' point with SerLineValue_Load, report through AddInfor, then call ClsLink.
' MoveSelectedRowUp_Click swaps the selected row of the visible grid with the row above it, but
' only while cboMoveWriteList is enabled.
Imports System.IO
Imports System.Text
Imports System.Resources
Imports System.Math
Imports System.Runtime
Imports System.Drawing
Imports Core
Imports Resources
Namespace ParameterManager
Partial Public Class frmMain
   Inherits Form

   ''' <summary>
   ''' Lets the user pick a tag file and then loads it. The dialog opens in the last project path if
   ''' one is set, otherwise in PRGR_Path, which falls back to Global_Path when it is empty. Each
   ''' negative code from LoadTagFile produces one message and stops before the Ethernet send list
   ''' is touched.
   ''' </summary>
   Private Sub OpenTagFile_Click(sender As Object, e As EventArgs)
      ' Cleared so the dialog does not open with the previous file name filled in.
      LoadFileDialog.FileName = UiStrings.EmptyText
      Try
         With LoadFileDialog
            .Title = UiStrings.TagFileDialogTitle
            .Filter = UiStrings.TagFileFilter
            If (AppState.PRGR_Path = UiStrings.EmptyText) Then AppState.PRGR_Path = UiStrings.Global_Path
            If (AppState.PRJ_Path <> UiStrings.EmptyText) Then _
                                                  .InitialDirectory = AppState.PRJ_Path Else _
                                                  .InitialDirectory = AppState.PRGR_Path
         End With
         ' Cancelling returns here, so PRJ_Path, the info grid and TagList keep their earlier
         ' state.
         If (LoadFileDialog.ShowDialog() <> DialogResult.OK) Then Return
      Catch ex As Exception
         Console.WriteLine(UiStrings.TagFileDialogErrorFormat, ex.Message)
         ' Errors from setting up or showing the dialog clear the info grid and report with first
         ' argument 2, the same value every failure path in this file uses, while success messages
         ' use 0.
         InfoGrid.Rows.Clear()
         AddInfor(2, 0, UiStrings.TagFileOpenErrorPrefix & ex.Message)
         Return
      End Try
      ' LoadTagFile reads its file from AppState.PRJ_Path, so the path must be stored before that
      ' call.
      AppState.PRJ_Path = LoadFileDialog.FileName
      InfoGrid.Rows.Clear()
      Dim r As Integer = LoadTagFile()
      If (r = -1) Then
         AddInfor(2, 0, UiStrings.TagFileReadErrorMessage)
         Return
      End If
      If (r = -2) Then
         AddInfor(2, 0, UiStrings.TagFileEmptyMessage)
         Return
      End If
      If (r = -3) Then
         AddInfor(2, 0, UiStrings.NotTagFileMessage)
         Return
      End If
      If (r = -4) Then
         AddInfor(2, 0, UiStrings.NoTagsFoundMessage)
         Return
      End If
      ' Runs only after a positive tag count. The combo box is refilled in TagList order, so item
      ' i matches TagList(i). Referring to My.Forms.frmEthernet creates its default instance if
      ' none exists yet.
      My.Forms.frmEthernet.cboSendData.Items.Clear()
      For i As Integer = 0 To AppState.TagList.Count - 1
         My.Forms.frmEthernet.cboSendData.Items.Add(AppState.TagList(i).TagName)
      Next
      AddInfor(0, 0, UiStrings.TagsLoadedPrefix & CStr(AppState.TagList.Count) & UiStrings.TagsLoadedSuffix)
   End Sub
   ''' <summary>
   ''' Return codes: the number of tags loaded on success, -1 if the file could not be read, -2 if
   ''' it has no lines, -3 if no line contains TagNameMarker or TagNameSpacedMarker, and -4 if no line gave a tag.
   ''' OpenTagFile_Click maps each code to its own message.
   ''' </summary>
   Public Function LoadTagFile() As Integer
      '-----------------------------------
      '       Load Tag from File tag file
      '       Return value: >0 number of tag load
      '-------------------------------------
      Dim lineCount, n As Integer
      Dim fields() As String
      Dim tagRecord As AppState.TagEntry
      Dim lineText As String
      Dim filter As Integer
      Dim fileLines As New List(Of String)
      ' filter starts at -1 and becomes 12 only when some line contains a tag-name marker. Any
      ' other value ends the load with -3, and 12 is the only value the parse branch accepts.
      filter = -1
      fileLines.Clear()
      Try
         ' Any exception while opening or reading the file is caught below and turned into -1,
         ' before TagList is touched.
         Dim reader As New StreamReader(AppState.PRJ_Path, System.Text.Encoding.UTF8)
         ' Peek returns -1 at end of stream, which ends the loop. Every line is kept in fileLines so
         ' the parse below works from memory after the reader is closed.
         Do While reader.Peek() > 0
            lineText = reader.ReadLine()
            fileLines.Add(lineText)
            If InStr(lineText, UiStrings.TagNameMarker) > 0 Then
               filter = 12
            End If
            If InStr(lineText, UiStrings.TagNameSpacedMarker) > 0 Then
               filter = 12
            End If
            n = n + 1
         Loop
         reader.Close()
         reader.Dispose()
         ' n starts at 0 by default, so a file with no readable lines leaves lineCount at 0.
         lineCount = n
      Catch ex As Exception
         Return -1
      End Try
      ' The empty-file check comes before the marker check, so an empty file reports -2 and not
      ' -3.
      If (lineCount <= 0) Then
         Console.WriteLine(UiStrings.TagFileLineCountFormat, lineCount)
         Return -2
      End If
      If (filter <= 0) Then
         Console.WriteLine(UiStrings.TagFileTypeFormat, filter)
         Return -3
      End If
      ' TagList is cleared only after the read, line-count and marker checks pass. The results -1,
      ' -2 and -3 therefore leave the previously loaded tags in place, while -4 leaves the list
      ' empty.
      AppState.TagList.Clear()
      If (filter = 12) Then
         For i As Integer = 0 To lineCount - 1
            ' Quote characters are removed from the whole line before splitting, so quoted fields
            ' compare and store as bare text.
            lineText = Replace(fileLines(i), UiStrings.TagLineQuote, UiStrings.EmptyText)
            fields = Split(lineText, UiStrings.FieldSeparator)
            ' The lowercased, trimmed copy is used only for the comment and ignored-name tests.
            ' TagName at the next step keeps the field's original case.
            lineText = LCase(fields(0).Trim())
            ' Lines whose first field starts with TagFileCommentMarker are skipped.
            If (Mid(lineText, 1, 1) <> UiStrings.TagFileCommentMarker) Then
               If (lineText = UiStrings.IgnoredName1 Or lineText = UiStrings.IgnoredName2) Then GoTo nexti
               ' Field 5 is read below, so a line needs at least six fields. For example,
               ' "a,b,c,d,e" gives UBound 4 and is skipped.
               If (UBound(fields) < 5) Then GoTo nexti
               'Symple line form file
               tagRecord = Nothing
               tagRecord.TagName = Trim(fields(0))
               lineText = LCase(fields(2).Trim)
               ' The type field is trimmed and lowercased before matching. Several keys map to one
               ' module number: 04 and 05 give 3, 07 and 08 give 5, 09 and 10 give 6, and 11 and
               ' 12 give 7.
               Select Case lineText
                  Case UiStrings.TypeKey01
                     tagRecord.TagModule = 0
                  Case UiStrings.TypeKey02
                     tagRecord.TagModule = 1
                  Case UiStrings.TypeKey03
                     tagRecord.TagModule = 2
                  Case UiStrings.TypeKey04
                     tagRecord.TagModule = 3
                  Case UiStrings.TypeKey05
                     tagRecord.TagModule = 3
                  Case UiStrings.TypeKey06
                     tagRecord.TagModule = 4
                  Case UiStrings.TypeKey07
                     tagRecord.TagModule = 5
                  Case UiStrings.TypeKey08
                     tagRecord.TagModule = 5
                  Case UiStrings.TypeKey09
                     tagRecord.TagModule = 6
                  Case UiStrings.TypeKey10
                     tagRecord.TagModule = 6
                  Case UiStrings.TypeKey11
                     tagRecord.TagModule = 7
                  Case UiStrings.TypeKey12
                     tagRecord.TagModule = 7
                  Case UiStrings.TypeKey13
                     tagRecord.TagModule = 8
               End Select
               ' Val gives 0 for non-numeric text, and CByte rounds, so "12.6" becomes 13. A value
               ' below zero is taken as 0 and one above 255 as 255.
               tagRecord.TagLen = CByte(Math.Min(Math.Max(Val(fields(3)), 0), 255))
               ' After the clamp to 0..255, lengths are capped again at 128. For example, "200"
               ' gives 200 and then 128, "-5" gives 0, and "64" stays 64.
               If tagRecord.TagLen > 128 Then tagRecord.TagLen = 128
               lineText = fields(5).Trim
               ' Mid from position 4 drops the first three characters of field 5. A field shorter
               ' than four characters gives an empty comment.
               tagRecord.TagComment = Mid(lineText, 4)
               AppState.TagList.Add(tagRecord)
            End If
nexti:
         Next i
      End If
      ' The info grid is cleared here as well, so messages added between the clear in
      ' OpenTagFile_Click and this point do not stay on screen.
      InfoGrid.Rows.Clear()
      ' Every line may have been skipped as a comment, an ignored name or a short line. In that
      ' case the marker was found but no tag was produced, and -4 is returned.
      If (AppState.TagList.Count <= 0) Then
         Return -4
      Else
         Return AppState.TagList.Count
      End If
   End Function
   Private Sub ShowUpload_Click(sender As Object, e As EventArgs)
      ' icoUpload_Click runs first. The upload form opens only if UploadStatus is 0 afterwards, and
      ' an already visible form is brought to the front instead.
      icoUpload_Click(Nothing, Nothing)
      If (AppState.UploadStatus = 0) Then
         If Not My.Forms.frmUpload.Visible Then
            My.Forms.frmUpload.Show()
         Else
            My.Forms.frmUpload.Activate()
         End If
      End If
   End Sub
   ''' <summary>
   ''' Reads one point for the selected SqlGrid row while the SQL panel is visible. It only acts
   ''' when the current cell is in column 0 and that cell holds a point number above 0. Column 7
   ''' gives the name shown in the message. A failed TryLink returns before ClsLink is called, while
   ''' a read that fails still reaches ClsLink.
   ''' </summary>
   Private Sub LinkFirstGridRow_Click(sender As Object, e As EventArgs)
      Dim result As Integer
      Dim s As String = UiStrings.EmptyText
      Dim linkMessage As String = UiStrings.EmptyText
      Dim row As Integer = -1
      Dim c As Integer = -1
      Dim pointNumber As Integer = -1
      Dim infoText As String = UiStrings.EmptyText

      'Check Connection
      If SqlPanel.Visible Then
         If SqlGrid.SelectedRows.Count >= 1 Then
            row = SqlGrid.SelectedRows.Item(0).Index
            c = SqlGrid.CurrentCell.ColumnIndex
            ' c is the column of the current cell, which is checked separately from the selected
            ' row. The read happens only when the cursor sits in the point-number column.
            If (row >= 0) And _
               (row < SqlGrid.RowCount) _
               And (c = 0) Then
               pointNumber = CInt(Val(SqlGrid.Rows(row).Cells(c).Value))
               ' The result of LinkTagSize is not used here, whereas LinkThirdGridRow_Click passes
               ' it to the read as the size.
               AppState.LinkTagSize(SqlGrid.Rows(row).Cells(5).Value)
               ' Makes sure a mode entry is selected before the read if the combo box has none.
               If ((GetSqlStrModeComboBox.SelectedIndex < 0)) Then GetSqlStrModeComboBox.SelectedIndex = 0
               If (pointNumber > 0) Then
                  'Check Connection
                  result = TryLink(linkMessage)
                  If (result <> 0) Then
                     MsgBox(UiStrings.ConnectionFailedPrefix & CStr(result), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.ConnectionTitle)
                     Return
                  End If
                  ' The grid value is one-based and SerLineValue_Load takes pointNumber - 1, so row value 5
                  ' reads index 4. A non-numeric cell gives pointNumber 0, and then nothing is read.
                  result = SerLineValue_Load(pointNumber - 1, 0, s, 0)
                  If (result <> 0) Then
                     AddInfor(2, 0, UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointReadFailedMiddle & result.ToString)
                  Else
                     infoText = UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointNameSeparator & SqlGrid.Rows(row).Cells(7).Value & UiStrings.NamedPointValueSeparator & s
                     ' When column 5 holds the Double Word type text, the message also gives the
                     ' character count of the value read.
                     If (Trim(CStr(SqlGrid.Rows(row).Cells(5).Value)) = UiStrings.genType_Double_Word) Then infoText = infoText + UiStrings.ReadLengthPrefix & CStr(Len(s)) + UiStrings.ReadLengthSuffix
                     AddInfor(0, 0, infoText)
                  End If
                  ClsLink()
               End If
            End If
         End If
      End If
   End Sub
   ''' <summary>
   ''' Follows the same sequence as LinkFirstGridRow_Click but works on GetMqttGrid. This grid uses
   ''' column 3 for the name and column 7 for the Double Word test, while LinkTagSize still takes
   ''' column 5.
   ''' </summary>
   Private Sub LinkSecondGridRow_Click(sender As Object, e As EventArgs)
      Dim result As Integer
      Dim s As String = UiStrings.EmptyText
      Dim linkMessage As String = UiStrings.EmptyText
      Dim row As Integer = -1
      Dim c As Integer = -1
      Dim pointNumber As Integer = -1
      Dim infoText As String = UiStrings.EmptyText
      If MqttPanel.Visible Then
         If GetMqttGrid.SelectedRows.Count >= 1 Then
            row = GetMqttGrid.SelectedRows.Item(0).Index
            If (row >= 0) And (row < GetMqttGrid.RowCount) Then
               c = GetMqttGrid.CurrentCell.ColumnIndex
               If (c = 0) Then
                  pointNumber = CInt(Val(GetMqttGrid.Rows(row).Cells(c).Value))
                  AppState.LinkTagSize(GetMqttGrid.Rows(row).Cells(5).Value)
                  If ((GetMqttStrModeComboBox.SelectedIndex < 0)) Then GetMqttStrModeComboBox.SelectedIndex = 0
                  If (pointNumber > 0) Then
                     'Check Connection
                     result = TryLink(linkMessage)
                     If (result <> 0) Then
                        MsgBox(UiStrings.ConnectionFailedPrefix & CStr(result), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.ConnectionTitle)
                        Return
                     End If
                     result = SerLineValue_Load(pointNumber - 1, 0, s, 0)
                     If (result <> 0) Then
                        AddInfor(2, 0, UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointReadFailedMiddle & result.ToString)
                     Else
                        infoText = UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointNameSeparator & GetMqttGrid.Rows(row).Cells(3).Value & UiStrings.NamedPointValueSeparator & s
                        If (Trim(CStr(GetMqttGrid.Rows(row).Cells(7).Value)) = UiStrings.genType_Double_Word) Then infoText = infoText + UiStrings.ReadLengthPrefix & CStr(Len(s)) + UiStrings.ReadLengthSuffix
                        AddInfor(0, 0, infoText)
                     End If
                     ClsLink()
                  End If
               End If
            End If
         End If
      End If
   End Sub
   ''' <summary>
   ''' Follows the read sequence for CustomGrid and, unlike the other read handlers, passes a size
   ''' and a channel to SerLineValue_Load. The size comes from LinkTagSize on column 5 unless
   ''' GetSmbModeComboBox is on index 4, in which case it is 0.
   ''' </summary>
   Private Sub LinkThirdGridRow_Click(sender As Object, e As EventArgs)
      Dim result As Integer
      Dim s As String = UiStrings.EmptyText
      Dim linkMessage As String = UiStrings.EmptyText
      Dim row As Integer = -1
      Dim c As Integer = -1
      Dim pointNumber As Integer = -1
      Dim size As Integer = 0
      Dim infoText As String = UiStrings.EmptyText
      Dim channel As Integer = 0
      If CustomPanel.Visible Then
         If CustomGrid.SelectedRows.Count >= 1 Then
            row = CustomGrid.SelectedRows.Item(0).Index
            If (row >= 0) And (row < CustomGrid.RowCount) Then
               c = CustomGrid.CurrentCell.ColumnIndex
               If (c = 0) Then
                  pointNumber = CInt(Val(CustomGrid.Rows(row).Cells(c).Value))
                  If (GetSmbModeComboBox.SelectedIndex <> 4) Then
                     size = AppState.LinkTagSize(CustomGrid.Rows(row).Cells(5).Value)
                  Else
                     size = 0
                  End If
                  If (pointNumber > 0) Then
                     'Check Connection
                     result = TryLink(linkMessage)
                     If (result <> 0) Then
                        MsgBox(UiStrings.ConnectionFailedPrefix & CStr(result), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.ConnectionTitle)
                        Return
                     End If
                     'CheckByte
                     If (size > 8) Then size = 0
                     ' channel becomes 1 only when column 5 contains ReadStringTypeMarker and column 2 or 6 contains
                     ' ReadSwapMarker. Otherwise the read uses 0.
                     If InStr(CStr(CustomGrid.Rows(row).Cells(5).Value), UiStrings.ReadStringTypeMarker) > 0 Then
                        If (InStr(CStr(CustomGrid.Rows(row).Cells(2).Value), UiStrings.ReadSwapMarker) > 0) Or (InStr(CStr(CustomGrid.Rows(row).Cells(6).Value), UiStrings.ReadSwapMarker) > 0) Then
                           channel = 1
                        End If
                     End If
                     result = SerLineValue_Load(pointNumber - 1, channel, s, size)
                     If (result <> 0) Then
                        AddInfor(2, 0, UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointReadFailedMiddle & result.ToString)
                     Else
                        ' A nonzero size is reported as a byte length. With size 0 the Double Word
                        ' test on column 5 may add the character count of the value instead.
                        If (size <> 0) Then
                           infoText = UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) + UiStrings.PointValueSeparator & s & UiStrings.ReadLengthPrefix & size.ToString & UiStrings.ReadByteLengthSuffix
                        Else
                           infoText = UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) + UiStrings.PointValueSeparator & s
                           If (Trim(CStr(CustomGrid.Rows(row).Cells(5).Value)) = UiStrings.genType_Double_Word) Then infoText = infoText + UiStrings.ReadLengthPrefix & CStr(Len(s)) + UiStrings.ReadLengthSuffix
                        End If
                        AddInfor(0, 0, infoText)
                     End If
                     ClsLink()
                  End If
               End If
            End If
         End If
      End If
   End Sub
   ''' <summary>
   ''' Follows the same read sequence for GetUrlGrid. This grid uses column 2 for the name and
   ''' column 6 for the Double Word test, and LinkTagSize takes column 5.
   ''' </summary>
   Private Sub LinkFourthGridRow_Click(sender As Object, e As EventArgs)
      Dim result As Integer
      Dim s As String = UiStrings.EmptyText
      Dim linkMessage As String = UiStrings.EmptyText
      Dim row As Integer = -1
      Dim c As Integer = -1
      Dim pointNumber As Integer = -1
      Dim infoText As String = UiStrings.EmptyText
      'Check Connection
      If GetUrlPanel.Visible Then
         If GetUrlGrid.SelectedRows.Count >= 1 Then
            row = GetUrlGrid.SelectedRows.Item(0).Index
            If (row >= 0) And (row < GetUrlGrid.RowCount) Then
               c = GetUrlGrid.CurrentCell.ColumnIndex
               If (c = 0) Then
                  pointNumber = CInt(Val(GetUrlGrid.Rows(row).Cells(c).Value))
                  AppState.LinkTagSize(GetUrlGrid.Rows(row).Cells(5).Value)
                  If ((GetUrlStrModeComboBox.SelectedIndex < 0)) Then GetUrlStrModeComboBox.SelectedIndex = 0
                  If (pointNumber > 0) Then
                     'Check Connection
                     result = TryLink(linkMessage)
                     If (result <> 0) Then
                        MsgBox(UiStrings.ConnectionFailedPrefix & CStr(result), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.ConnectionTitle)
                        Return
                     End If
                     result = SerLineValue_Load(pointNumber - 1, 0, s, 0)
                     If (result <> 0) Then
                        AddInfor(2, 0, UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointReadFailedMiddle & result.ToString)
                     Else
                        infoText = UiStrings.PointReadPrefix & Format(pointNumber, UiStrings.PointNumberFormat) & UiStrings.PointNameSeparator & GetUrlGrid.Rows(row).Cells(2).Value & UiStrings.NamedPointValueSeparator & s
                        If (Trim(CStr(GetUrlGrid.Rows(row).Cells(6).Value)) = UiStrings.genType_Double_Word) Then infoText = infoText + UiStrings.ReadLengthPrefix & CStr(Len(s)) + UiStrings.ReadLengthSuffix
                        AddInfor(0, 0, infoText)
                     End If
                     ClsLink()
                  End If
               End If
            End If
         End If
      End If
   End Sub
   ''' <summary>
   ''' Moves the selected row up one place in each visible grid, but only while the write-list combo
   ''' is enabled. Column 0 stays with each row position, so point numbers keep their order while
   ''' the rest of the row moves.
   ''' </summary>
   Private Sub MoveSelectedRowUp_Click(sender As Object, e As EventArgs)
      If Not cboMoveWriteList.Enabled Then
         MsgBox(UiStrings.SelectWriteListMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.MoveRowTitle)
         Return
      End If
      Dim selectedRow As Integer = 0
      Dim srcData As New List(Of Object)
      Dim dstData As New List(Of Object)
      If SqlPanel.Visible Then
         ' At least two rows are needed, and the check below stops row 0 from moving because there
         ' is no row above it.
         If SqlGrid.RowCount <= 1 Then Return
         If (SqlGrid.SelectedRows.Count < 1) Then
            MsgBox(UiStrings.NoRowSelectedMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.MoveRowSelectionTitle)
            Return
         End If
         selectedRow = SqlGrid.SelectedRows.Item(0).Index
         If (selectedRow = 0) Then Return
         ' Both rows are copied cell by cell before either one is overwritten, so no values are
         ' lost in the swap.
         For i As Integer = 0 To SqlGrid.ColumnCount - 1
            dstData.Add(SqlGrid.Rows(selectedRow - 1).Cells(i).Value)
            srcData.Add(SqlGrid.Rows(selectedRow).Cells(i).Value)
         Next
         ' SetValues swaps every column. Column 0 is then written back with each position's
         ' original value. For example, rows numbered 3 and 4 keep 3 and 4 while their other cells
         ' trade places.
         SqlGrid.Rows(selectedRow - 1).SetValues(srcData.ToArray())
         SqlGrid.Rows(selectedRow).SetValues(dstData.ToArray())
         SqlGrid.Rows(selectedRow - 1).Cells(0).Value = dstData(0)
         SqlGrid.Rows(selectedRow).Cells(0).Value = srcData(0)
         ' Selecting the moved row lets a repeated click move the same row up again.
         SqlGrid.Rows(selectedRow - 1).Selected = True
      End If
      If MqttPanel.Visible Then
         If GetMqttGrid.RowCount <= 1 Then Return
         If (GetMqttGrid.SelectedRows.Count < 1) Then
            MsgBox(UiStrings.NoRowSelectedMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.MoveRowSelectionTitle)
            Return
         End If
         selectedRow = GetMqttGrid.SelectedRows.Item(0).Index
         If (selectedRow = 0) Then Return
         For i As Integer = 0 To GetMqttGrid.ColumnCount - 1
            dstData.Add(GetMqttGrid.Rows(selectedRow - 1).Cells(i).Value)
            srcData.Add(GetMqttGrid.Rows(selectedRow).Cells(i).Value)
         Next
         GetMqttGrid.Rows(selectedRow - 1).SetValues(srcData.ToArray())
         GetMqttGrid.Rows(selectedRow).SetValues(dstData.ToArray())
         GetMqttGrid.Rows(selectedRow - 1).Cells(0).Value = dstData(0)
         GetMqttGrid.Rows(selectedRow).Cells(0).Value = srcData(0)
         GetMqttGrid.Rows(selectedRow - 1).Selected = True
      End If
      If CustomPanel.Visible Then
         If CustomGrid.RowCount <= 1 Then Return
         If (CustomGrid.SelectedRows.Count < 1) Then
            MsgBox(UiStrings.NoRowSelectedMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.MoveRowSelectionTitle)
            Return
         End If
         selectedRow = CustomGrid.SelectedRows.Item(0).Index
         If (selectedRow = 0) Then Return
         For i As Integer = 0 To CustomGrid.ColumnCount - 1
            dstData.Add(CustomGrid.Rows(selectedRow - 1).Cells(i).Value)
            srcData.Add(CustomGrid.Rows(selectedRow).Cells(i).Value)
         Next
         CustomGrid.Rows(selectedRow - 1).SetValues(srcData.ToArray())
         CustomGrid.Rows(selectedRow).SetValues(dstData.ToArray())
         CustomGrid.Rows(selectedRow - 1).Cells(0).Value = dstData(0)
         CustomGrid.Rows(selectedRow).Cells(0).Value = srcData(0)
         CustomGrid.Rows(selectedRow - 1).Selected = True
      End If
      If GetUrlPanel.Visible Then
         If GetUrlGrid.RowCount <= 1 Then Return
         If (GetUrlGrid.SelectedRows.Count < 1) Then
            MsgBox(UiStrings.NoRowSelectedMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, UiStrings.MoveRowSelectionTitle)
            Return
         End If
         selectedRow = GetUrlGrid.SelectedRows.Item(0).Index
         If (selectedRow = 0) Then Return
         For i As Integer = 0 To GetUrlGrid.ColumnCount - 1
            dstData.Add(GetUrlGrid.Rows(selectedRow - 1).Cells(i).Value)
            srcData.Add(GetUrlGrid.Rows(selectedRow).Cells(i).Value)
         Next
         GetUrlGrid.Rows(selectedRow - 1).SetValues(srcData.ToArray())
         GetUrlGrid.Rows(selectedRow).SetValues(dstData.ToArray())
         GetUrlGrid.Rows(selectedRow - 1).Cells(0).Value = dstData(0)
         GetUrlGrid.Rows(selectedRow).Cells(0).Value = srcData(0)
         GetUrlGrid.Rows(selectedRow - 1).Selected = True
      End If
   End Sub
End Class
End Namespace
