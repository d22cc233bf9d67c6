' Builds the text of a parameter file and writes it to disk. OnExportClick and OnSaveClick share
' one sequence: check that a file is selected, clear InfoGrid, run ValidateAndCollect, call
' AssignOffsets when FileType is 2, then pass the output of BuildExportLines to WriteExportFile.
' BuildExportLines reads shared state in Catalog, FormTemplates, AppState and the dtgsvparam grid.
' It can also write defaults back into that state. WriteExportFile puts a header line before those
' lines and scan lines from AppState.ScanRows after them, so AssignOffsets must fill ScanRows
' before the write when it runs.
Imports System.IO
Imports System.Text
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

#Region "methods"
    ''' <summary>
    ''' Output order is fixed: Catalog lines, FormTemplates lines, then either relation lines
    ''' (FileType 1) or three entry-8 lines followed by step-marker filtering, then summary lines,
    ''' and for FileType 1 the sequence and row-set lines. isEncrypted only affects sequence Param6
    ''' when DeviceType is 19 and Param4 is 5.
    ''' </summary>
    Private Function BuildExportLines(isEncrypted As Boolean) As List(Of String)
        Dim i As Integer
        Dim j As Integer
        Dim s As String
        ' Four counters, indexes 0 to 3, one per relation Kind. A Kind outside 0..3 would throw
        ' IndexOutOfRangeException.
        Dim kindCounters(3) As Integer
        Dim param10Text As Object
        Dim valueFields() As String
        Dim outBuf As New List(Of String)
        outBuf.Clear()
        For i = 0 To UBound(Catalog.Groups)
            For j = 0 To UBound(Catalog.Groups(i).Entries)
                ' Groups 0 to 2 skip entries 5 through 12, group 3 keeps only entries 5 through
                ' 12, and any group after 3 exports every entry. For example, group 1 entry 8 is
                ' skipped here and re-added later when FileType is not 1.
                If (i < 3) And (j >= &H5) And (j <= &HC) Then Continue For
                If (i = 3) And ((j < &H5) Or (j > &HC)) Then Continue For
                ' Only group 0 drops entries whose name contains the recoil mode text. The compare
                ' is case-sensitive.
                If (i = 0) And InStr(Catalog.Groups(i).Entries(j).Name, UiStrings.clsRecoilMode_Name, CompareMethod.Binary) <> 0 Then Continue For

                ' The key is group name, dot separator, entry name. The one exception is the
                ' clsNamer1 group, which uses its fixed prefix in place of the group name and dot.
                If (Catalog.Groups(i).Name <> UiStrings.clsNamer1_Name) Then
                    s = Catalog.Groups(i).Name & UiStrings.DotSeparator & Catalog.Groups(i).Entries(j).Name
                Else
                    s = UiStrings.clsNamer1_Prefix & Catalog.Groups(i).Entries(j).Name
                End If

                ' A high-offset entry whose numeric value is at least OffsetBase is rebased to &HB
                ' (11) plus its distance above OffsetBase. For example, with OffsetBase 100 and
                ' value 103 it writes 14. A value below OffsetBase falls through to the ordinary
                ' branches.
                If (InStr(Catalog.Groups(i).Entries(j).Name, UiStrings.clsHighSpOffset_Name, CompareMethod.Binary) <> 0 And Val(Catalog.Groups(i).Entries(j).Value) >= AppState.OffsetBase) Then
                    s = s & UiStrings.FieldSeparator & (&HB + Val(Catalog.Groups(i).Entries(j).Value) - AppState.OffsetBase).ToString
                ElseIf s = UiStrings.clsNamer2_Name Then
                    s = s & UiStrings.clsNamer2_Prefix
                ElseIf (Catalog.Groups(i).Name <> UiStrings.clsNamer3_Name) Then
                    ' A missing value is replaced by EmptyText and stored back into the catalog,
                    ' so the ToString and Split that follow never see Nothing.
                    If IsNothing(Catalog.Groups(i).Entries(j).Value) Then Catalog.Groups(i).Entries(j).Value = UiStrings.EmptyText

                    valueFields = Split(Catalog.Groups(i).Entries(j).Value.ToString, UiStrings.ValueSeparator)
                    ' For DeviceType 4 with at least six value fields, fields 0 and 1 are copied
                    ' as they are and fields 2 to 5 go through GetHEXFromDEC. Any field after the
                    ' sixth is dropped.
                    If AppState.DeviceType = 4 And UBound(valueFields) >= &H5 Then
                        s = s & UiStrings.FieldSeparator & valueFields(0) & UiStrings.ValueSeparator &
                        valueFields(1) & UiStrings.ValueSeparator &
                        ValueConverter.GetHEXFromDEC(valueFields(2)) & UiStrings.ValueSeparator &
                        ValueConverter.GetHEXFromDEC(valueFields(3)) & UiStrings.ValueSeparator &
                        ValueConverter.GetHEXFromDEC(valueFields(4)) & UiStrings.ValueSeparator &
                        ValueConverter.GetHEXFromDEC(valueFields(5))
                    Else
                        s = s & UiStrings.FieldSeparator & Catalog.Groups(i).Entries(j).Value
                    End If
                Else
                    ' Values in the clsNamer3 group are written raw, with no Nothing default and
                    ' no hex conversion.
                    s = s & UiStrings.FieldSeparator & Catalog.Groups(i).Entries(j).Value
                End If
                outBuf.Add(s)
            Next
        Next

        ' Template entries get the same high-offset rebasing but no skipping. Value must not be
        ' Nothing, because ToString is called on it directly.
        For i = 0 To UBound(FormTemplates.Templates)
            For j = 0 To UBound(FormTemplates.Templates(i).Entries)
                s = FormTemplates.Templates(i).Name & UiStrings.DotSeparator & FormTemplates.Templates(i).Entries(j).Name
                If (InStr(FormTemplates.Templates(i).Entries(j).Name, UiStrings.clsHighSpOffset_Name, CompareMethod.Binary) <> 0 And Val(FormTemplates.Templates(i).Entries(j).Value) >= AppState.OffsetBase) Then
                    s = s & UiStrings.FieldSeparator & (&HB + Val(FormTemplates.Templates(i).Entries(j).Value) - AppState.OffsetBase).ToString
                Else
                    s = s & UiStrings.FieldSeparator & FormTemplates.Templates(i).Entries(j).Value.ToString
                End If
                outBuf.Add(s)
            Next
        Next

        ' For FileType 1, relation i pairs with dtgsvparam row i. Each relation emits four lines:
        ' index, option, param and value. All four are keyed by KindNames(Kind), a dot and that
        ' kind's running counter.
        If AppState.FileType = 1 Then
            For i = 0 To dtgsvparam.Rows.Count - 1
                j = AppState.Relations(i).Kind
                ' The index is written one-based: an OptionIndex of 0 is written as 1.
                s = AppState.KindNames(j) & UiStrings.DotSeparator & kindCounters(j).ToString & UiStrings.clsRelIndex & (AppState.Relations(i).OptionIndex + 1)
                outBuf.Add(s)
                ' TextMode 0 looks up the option text in OptionTables for the current DeviceType
                ' by OptionIndex. Any other mode uses the relation's own OptionText, trimmed.
                If AppState.Models(AppState.DeviceType).TextMode = 0 Then
                    s = AppState.KindNames(j) & UiStrings.DotSeparator & kindCounters(j).ToString & UiStrings.clsRelOption & AppState.OptionTables(AppState.DeviceType).Options(AppState.Relations(i).OptionIndex)
                Else
                    s = AppState.KindNames(j) & UiStrings.DotSeparator & kindCounters(j).ToString & UiStrings.clsRelOption & Trim(AppState.Relations(i).OptionText.ToString)
                End If
                outBuf.Add(s)
                s = AppState.KindNames(j) & UiStrings.DotSeparator & kindCounters(j).ToString & UiStrings.clsRelParam & Trim(AppState.Relations(i).Param.ToString)
                outBuf.Add(s)
                ' A missing relation value defaults to clsZero and is stored back, so Trim and
                ' ToString below succeed.
                If IsNothing(AppState.Relations(i).Value) Then AppState.Relations(i).Value = UiStrings.clsZero
                If AppState.DeviceType <> 19 Then
                    s = AppState.KindNames(j) & UiStrings.DotSeparator & kindCounters(j).ToString & UiStrings.clsRelValue & Trim(AppState.Relations(i).Value.ToString)
                Else
                    ' DeviceType 19 writes the relation value through GetHEXFromDEC. Every other
                    ' device writes it as trimmed decimal text.
                    s = AppState.KindNames(j) & UiStrings.DotSeparator & kindCounters(j).ToString & UiStrings.clsRelValue & ValueConverter.GetHEXFromDEC(Trim(AppState.Relations(i).Value.ToString))
                End If
                outBuf.Add(s)
                ' The counter increases after all four lines, so the first relation of each kind
                ' is numbered 0, the next 1, and so on.
                kindCounters(j) += 1
            Next
        Else
            ' Entry 8 of groups 0 to 2 was skipped by the first loop's 5-to-12 rule. It is
            ' appended here only for file types other than 1.
            s = Catalog.Groups(0).Name & UiStrings.DotSeparator & Catalog.Groups(0).Entries(8).Name & UiStrings.FieldSeparator & Catalog.Groups(0).Entries(8).Value.ToString
            outBuf.Add(s)
            s = Catalog.Groups(1).Name & UiStrings.DotSeparator & Catalog.Groups(1).Entries(8).Name & UiStrings.FieldSeparator & Catalog.Groups(1).Entries(8).Value.ToString
            outBuf.Add(s)
            s = Catalog.Groups(2).Name & UiStrings.DotSeparator & Catalog.Groups(2).Entries(8).Name & UiStrings.FieldSeparator & Catalog.Groups(2).Entries(8).Value.ToString
            outBuf.Add(s)

            ' The scan runs backward so that RemoveAt never shifts an index still to be visited.
            ' It drops every line that contains any of the eight left/right step markers,
            ' including catalog, template and entry-8 lines.
            For i = (outBuf.Count - 1) To 0 Step -1
                If InStr(outBuf(i), UiStrings.clsL_TStep, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsR_TStep, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsL_StpLen, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsR_StpLen, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsL_StpLenNextStp, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsR_StpLenNextStp, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsL_StpConLen, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                ElseIf InStr(outBuf(i), UiStrings.clsR_StpConLen, CompareMethod.Binary) > 0 Then
                    outBuf.RemoveAt(i)
                End If
            Next
        End If

        ' The total time and packet length lines are written for every file type. FileType 2 adds
        ' three count lines and FileType 1 adds eight.
        s = UiStrings.clsTotTime_Cmt & AppState.TotalTime
        outBuf.Add(s)
        s = UiStrings.clsPktLen_Cmt & AppState.PacketLength
        outBuf.Add(s)
        If (AppState.FileType = 2) Then
            s = UiStrings.clsSw_SqKNum_Cmt & AppState.SeqCount
            outBuf.Add(s)
            s = UiStrings.clsSw_TStpNum_Cmt & AppState.StepCount
            outBuf.Add(s)
            s = UiStrings.clsSw_PrSeqNum_Cmt & AppState.PreSeqCount
            outBuf.Add(s)
        End If
        If AppState.FileType = 1 Then
            s = UiStrings.clsLedGrpNum_Cmt & AppState.LedGroupCount
            outBuf.Add(s)
            s = UiStrings.clsSingleGrp_LedSt_Cmt & AppState.LedStateLength
            outBuf.Add(s)
            s = UiStrings.clsSingleGrp_Sequence_Cmt & AppState.SequenceLength
            outBuf.Add(s)
            s = UiStrings.clsGrp_PWMVAL_18b_Cmt & CStr(AppState.PwmValueMode)
            outBuf.Add(s)
            s = UiStrings.clsSingleGrp_S_LED_Cmt & AppState.LedCount
            outBuf.Add(s)
            s = UiStrings.clsSingleGrp_S_RELAY_Cmt & AppState.RelayCount
            outBuf.Add(s)
            s = UiStrings.clsSingleGrp_S_PWMCH_Cmt & AppState.PwmChannelCount
            outBuf.Add(s)
            s = UiStrings.clsSW_Num_Cmt & AppState.SwitchMode
            outBuf.Add(s)
        End If

        If AppState.FileType = 1 Then
            Dim seqVal As Object = 0
            ' One line per sequence is written, and only when SwitchMode is above 0. A
            ' SequenceCount of 0 writes none.
            If AppState.SwitchMode > 0 Then
                For i = 0 To AppState.SequenceCount - 1
                    ' Both callers in this file pass False, so from here Param6 is always written
                    ' unconverted.
                    If isEncrypted Then
                        If (AppState.DeviceType = 19 And AppState.Sequences(i).Param4 = 5) Then
                            seqVal = ValueConverter.GetHEXStringFromDEC(AppState.Sequences(i).Param6.ToString)
                        Else
                            seqVal = AppState.Sequences(i).Param6
                        End If
                    Else
                        seqVal = AppState.Sequences(i).Param6
                    End If
                    ' Occurrences of ValueSeparator inside Param10 are swapped for
                    ' clsCommaSignReplace, so that free text cannot add fields to this
                    ' separator-joined line. Param10 is placed last.
                    param10Text = Replace(AppState.Sequences(i).Param10, UiStrings.ValueSeparator, UiStrings.clsCommaSignReplace)
                    ' Field order does not follow the Param numbering: Param14 is third and Param6
                    ' (or its hex form) is seventh. Any edit must keep this order.
                    s = UiStrings.clsSequence_Cmt & AppState.Sequences(i).Param1 & UiStrings.ValueSeparator & AppState.Sequences(i).Param2 & UiStrings.ValueSeparator &
                    AppState.Sequences(i).Param14 & UiStrings.ValueSeparator & AppState.Sequences(i).Param3 & UiStrings.ValueSeparator &
                    AppState.Sequences(i).Param4 & UiStrings.ValueSeparator & AppState.Sequences(i).Param5 & UiStrings.ValueSeparator &
                    seqVal & UiStrings.ValueSeparator & AppState.Sequences(i).Param7 & UiStrings.ValueSeparator &
                    AppState.Sequences(i).Param8 & UiStrings.ValueSeparator & AppState.Sequences(i).Param9 & UiStrings.ValueSeparator &
                    AppState.Sequences(i).Param11 & UiStrings.ValueSeparator & AppState.Sequences(i).Param12 & UiStrings.ValueSeparator &
                    AppState.Sequences(i).Param13 & UiStrings.ValueSeparator & param10Text
                    outBuf.Add(s)
                Next
            End If

            ' Each SwitchMode from 1 to 4 writes exactly one matching RowSet line. Any other value
            ' writes none. Each set has its own fixed field order that differs from its Param
            ' numbering.
            If AppState.SwitchMode = 1 Then
                s = UiStrings.clsRowSet1_Cmt & AppState.RowSet1.Param1 & UiStrings.ValueSeparator & AppState.RowSet1.Param6 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param3 & UiStrings.ValueSeparator & AppState.RowSet1.Param5 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param2 & UiStrings.ValueSeparator & AppState.RowSet1.Param4 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param16 & UiStrings.ValueSeparator & AppState.RowSet1.Param8 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param7 & UiStrings.ValueSeparator & AppState.RowSet1.Param9 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param12 & UiStrings.ValueSeparator & AppState.RowSet1.Param11 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param13 & UiStrings.ValueSeparator & AppState.RowSet1.Param14 & UiStrings.ValueSeparator &
                AppState.RowSet1.Param15 & UiStrings.ValueSeparator & AppState.RowSet1.Param10
                outBuf.Add(s)
            End If
            If AppState.SwitchMode = 2 Then
                s = UiStrings.clsRowSet2_Cmt & AppState.RowSet2.Param1 & UiStrings.ValueSeparator & AppState.RowSet2.Param2 & UiStrings.ValueSeparator &
                AppState.RowSet2.Param4 & UiStrings.ValueSeparator & AppState.RowSet2.Param5 & UiStrings.ValueSeparator &
                AppState.RowSet2.Param7.ToString & UiStrings.ValueSeparator & AppState.RowSet2.Param6.ToString & UiStrings.ValueSeparator &
                AppState.RowSet2.Param3 & UiStrings.ValueSeparator & AppState.RowSet2.Param8 & UiStrings.ValueSeparator &
                AppState.RowSet2.Param13 & UiStrings.ValueSeparator & AppState.RowSet2.Param10 & UiStrings.ValueSeparator &
                AppState.RowSet2.Param11 & UiStrings.ValueSeparator & AppState.RowSet2.Param9.ToString & UiStrings.ValueSeparator &
                AppState.RowSet2.Param12
                outBuf.Add(s)
            End If
            If AppState.SwitchMode = 3 Then
                s = UiStrings.clsRowSet3_Cmt & AppState.RowSet3.Param1 & UiStrings.ValueSeparator & AppState.RowSet3.Param2 & UiStrings.ValueSeparator &
                AppState.RowSet3.Param4 & UiStrings.ValueSeparator & AppState.RowSet3.Param5 & UiStrings.ValueSeparator &
                AppState.RowSet3.Param3 & UiStrings.ValueSeparator & AppState.RowSet3.Param7 & UiStrings.ValueSeparator &
                AppState.RowSet3.Param6 & UiStrings.ValueSeparator & AppState.RowSet3.Param9 & UiStrings.ValueSeparator &
                AppState.RowSet3.Param8
                outBuf.Add(s)
            End If
            If AppState.SwitchMode = 4 Then
                s = UiStrings.clsRowSet4_Cmt & AppState.RowSet4.Param1 & UiStrings.ValueSeparator & AppState.RowSet4.Param2 & UiStrings.ValueSeparator &
                AppState.RowSet4.Param3 & UiStrings.ValueSeparator & AppState.RowSet4.Param4.ToString & UiStrings.ValueSeparator &
                AppState.RowSet4.Param5 & UiStrings.ValueSeparator & AppState.RowSet4.Param6 & UiStrings.ValueSeparator &
                AppState.RowSet4.Param7.ToString & UiStrings.ValueSeparator & AppState.RowSet4.Param8.ToString & UiStrings.ValueSeparator &
                AppState.RowSet4.Param9 & UiStrings.ValueSeparator & AppState.RowSet4.Param10 & UiStrings.ValueSeparator &
                AppState.RowSet4.Param11
                outBuf.Add(s)
            End If
        End If

        Return outBuf
    End Function

    ''' <summary>
    ''' Runs in three passes over AppState.ScanRows. The first stores validated dtgSetAdd rows, the
    ''' second gives each row pair a 4-aligned BufferOffset, and the third groups rows under shared
    ''' BufferNumber values. It always returns 0; the results live in ScanRows.
    ''' </summary>
    Private Function AssignOffsets(isEncrypted As Boolean) As Object
        Dim i As Integer
        Dim j As Integer
        Dim storedCount As Integer = 0
        Dim bufferNumber As Integer = 0
        Dim rowData As AppState.RowData
        Dim blockEndText As String
        rowData = New AppState.RowData()

        ' Every ScanRows slot is reset to its default first, so rows from an earlier run do not
        ' remain past the rows stored now.
        Array.Clear(AppState.ScanRows, 0, AppState.ScanRows.Count)
        For i = 0 To dtgSetAdd.Rows.Count() - 1
            ' Filling stops at the first row ValidateRow rejects. storedCount counts only the rows stored
            ' before it.
            If (ValidateRow(i, rowData) < 0) Then Exit For

            ' BlockEnd is passed through CStr and stored back, so it holds its string form.
            If isEncrypted Then
                blockEndText = CStr(rowData.BlockEnd)
                rowData.BlockEnd = blockEndText
            End If
            ' PairState = 0 marks the row as not yet paired.
            rowData.PairState = 0
            AppState.ScanRows(i) = rowData
            storedCount += 1
        Next
        If (storedCount < 1) Then Return 0

        ' Rows are taken in pairs (i, i + 1), and both rows of a pair share one BufferOffset. The bound
        ' is the grid row count, not storedCount, so ScanRows must hold index i + 1 for every even i
        ' below that count.
        For i = 0 To dtgSetAdd.Rows.Count - 1 Step 2
            If AppState.ScanRows(i).PairState = 1 Then Continue For
            If i = 0 Then
                AppState.ScanRows(i).BufferOffset = 0
                AppState.ScanRows(i + 1).BufferOffset = 0
            Else
                ' The offset follows the previous pair's offset plus the whole-number Channel of
                ' that pair's first row, rounded up to a multiple of 4. For example, previous
                ' offset 8 and Channel "6.7" give 8 + 6 = 14, then 14 Mod 4 = 2, so 2 is added for
                ' 16.
                AppState.ScanRows(i).BufferOffset = AppState.ScanRows(i - 2).BufferOffset + Fix(Val(AppState.ScanRows(i - 2).Channel))
                Dim d = AppState.ScanRows(i).BufferOffset Mod 4
                If d <> 0 Then AppState.ScanRows(i).BufferOffset += (4 - d)
                AppState.ScanRows(i + 1).BufferOffset = AppState.ScanRows(i).BufferOffset
            End If
            ' Both rows of the pair are marked 1, the state the check at the top of this loop
            ' tests for.
            AppState.ScanRows(i).PairState = 1
            AppState.ScanRows(i + 1).PairState = 1
        Next
        ' This pass gives buffer numbers starting from 1. Rows with the same TypeIndex share a number
        ' when TypeIndex is 10 or more, or when Number, EntryAddress and EntryType all match. For example, two
        ' label-12 rows with different Number still share one number. PairState = 2 marks a row as
        ' grouped, and the inner loop also marks row i itself.
        For i = 0 To storedCount - 1
            If AppState.ScanRows(i).PairState = 2 Then Continue For
            bufferNumber += 1
            AppState.ScanRows(i).BufferNumber = bufferNumber
            ' The inner scan starts at 0. Rows before i that are still unmarked can also join i's
            ' group when they match.
            For j = 0 To storedCount - 1
                If AppState.ScanRows(j).PairState = 2 Then Continue For
                If (AppState.ScanRows(j).TypeIndex <> AppState.ScanRows(i).TypeIndex) Then Continue For
                If (AppState.ScanRows(i).TypeIndex >= 10 OrElse
                    (AppState.ScanRows(j).Number = AppState.ScanRows(i).Number AndAlso
                    AppState.ScanRows(j).EntryAddress = AppState.ScanRows(i).EntryAddress AndAlso
                    AppState.ScanRows(j).EntryType = AppState.ScanRows(i).EntryType)) Then
                    AppState.ScanRows(j).BufferNumber = AppState.ScanRows(i).BufferNumber
                    AppState.ScanRows(j).PairState = 2
                End If
            Next
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Compares every ordered pair of dtgSetAdd rows. It returns -1 or -2 at the first conflict
    ''' found, with the two row indexes and their column-0 numbers returned through the ByRef
    ''' arguments. An empty grid returns 0. When nothing conflicts it returns rowIndex, which after
    ''' the loop equals the row count.
    ''' </summary>
    Private Function FindConflict(ByRef i As Integer, ByRef otherRowIndex As Integer, ByRef rowValue As Integer, ByRef otherValue As Integer) As Integer
        Dim rowIndex As Integer
        Dim otherIndex As Integer
        Dim rowVal As Integer
        Dim otherVal As Integer
        If dtgSetAdd.Rows.Count() <= 0 Then Return 0

        For rowIndex = 0 To dtgSetAdd.Rows.Count() - 1
            ' Val reads the leading number of the cell text and gives 0 when there is none, so
            ' "12abc" becomes 12 and "abc" becomes 0.
            rowVal = CInt(Val(dtgSetAdd.Rows(rowIndex).Cells(0).Value))
            For otherIndex = 0 To dtgSetAdd.Rows.Count() - 1
                If (otherIndex = rowIndex) Then Continue For
                otherVal = CInt(Val(dtgSetAdd.Rows(otherIndex).Cells(0).Value))
                ' Conflict -1: both rows have the same column-2 text, that text contains
                ' clsAppend, and their column-0 numbers differ. And does not short-circuit, so
                ' column 2 must be non-empty in every row to avoid a null reference from ToString.
                If ((InStr(dtgSetAdd.Rows(otherIndex).Cells(2).Value.ToString, UiStrings.clsAppend, CompareMethod.Binary) > 0) And
                    (dtgSetAdd.Rows(otherIndex).Cells(2).Value = dtgSetAdd.Rows(rowIndex).Cells(2).Value) And
                    (otherVal <> rowVal)) Then
                    i = rowIndex
                    otherRowIndex = otherIndex
                    rowValue = rowVal
                    otherValue = otherVal
                    '无论如何，i的值恒比otherRowIndex的值小
                    Return -1
                ElseIf ((otherVal = rowVal) And (dtgSetAdd.Rows(otherIndex).Cells(1).Value <> dtgSetAdd.Rows(rowIndex).Cells(1).Value)) Then
                    i = rowIndex
                    otherRowIndex = otherIndex
                    rowValue = rowVal
                    otherValue = otherVal
                    Return -2
                End If
            Next
        Next
        Return rowIndex
    End Function

#End Region

    Private Sub OnExportClick(sender As Object, e As EventArgs)
        ' A disabled ToolStripTextBox is taken as no file selected. The user is warned and nothing
        ' is written.
        If (ToolStripTextBox.Enabled = False) Then
            MsgBox(UiStrings.clsNeed2DFileSelect, MsgBoxStyle.Exclamation, UiStrings.AppTitle)
            Exit Sub
        End If

        Dim exportLines As New List(Of String) '导出的文本

        With InfoGrid
            .Rows.Clear()
        End With
        ' Both the grid and InfoList are cleared, so only messages from this run remain.
        ' OnSaveClick clears only the grid.
        AppState.InfoList.Clear()

        If ValidateAndCollect(0) <> 0 Then Exit Sub

        If (AppState.FileType = &H2) Then AssignOffsets(False)

        exportLines = BuildExportLines(False)
        If IsNothing(exportLines) Then Exit Sub

        ' Export always passes True, so the save dialog opens every time.
        WriteExportFile(exportLines, True)
    End Sub

    Private Sub OnSaveClick(sender As Object, e As EventArgs)
        If (ToolStripTextBox.Enabled = False) Then
            MsgBox(UiStrings.clsNeed2DFileSelect, MsgBoxStyle.Exclamation, UiStrings.AppTitle)
            Exit Sub
        End If

        Dim exportLines As New List(Of String) '导出的文本

        With InfoGrid
            .Rows.Clear()
        End With

        If ValidateAndCollect(0) <> 0 Then Exit Sub

        If (AppState.FileType = &H2) Then AssignOffsets(False)

        exportLines = BuildExportLines(False)
        If IsNothing(exportLines) Then Exit Sub

        ' The dialog opens only when a Save As was requested or the current path has no file. The
        ' flag is reset afterwards even when the dialog was cancelled, because the return value is
        ' ignored.
        WriteExportFile(exportLines, AppState.SaveAsRequested)
        AppState.SaveAsRequested = False
    End Sub


#Region "export file"
    ''' <summary>
    ''' Returns -1 when the dialog is cancelled, -2 when the chosen name is empty, and 0 after
    ''' writing. The file holds one header line, the body lines, then scan lines.
    ''' </summary>
    Private Function WriteExportFile(lines As List(Of String), saveAs As Boolean) As Integer
        ' File.Exists returns False for an empty path, so a first save always shows the dialog.
        If (saveAs) Or Not File.Exists(AppState.FilePath) Then
            SaveFileDialog.FileName = UiStrings.EmptyText
            With SaveFileDialog
                .Title = UiStrings.clsBrowse1_Content
                .Filter = UiStrings.clsBrowse1_Filter
                .FileName = UiStrings.clsBrowse1_FileName + ToolStripTextBox.Text
                ' 修改初始目录
                If (AppState.FilePath = UiStrings.EmptyText) Then AppState.FilePath = Application.StartupPath()
                .InitialDirectory = AppState.FilePath
            End With
            '弹出对话框
            If (SaveFileDialog.ShowDialog() <> DialogResult.OK) Then Return -1
            AppState.FilePath = SaveFileDialog.FileName
            If (AppState.FilePath = UiStrings.EmptyText) Then Return -2 '结束子过程
        End If

        ' GateName is derived from SourcePath only when it is still empty and a source path is
        ' known, so an existing name is never overwritten.
        If (AppState.GateName = UiStrings.EmptyText) And (AppState.SourcePath <> UiStrings.EmptyText) Then
            AppState.GateName = GetGateName(AppState.SourcePath)
        End If

        Text = _baseTitle + Space(2) + AppState.FilePath
        ' A VB array bound of lines.Count gives Count + 1 slots: slot 0 for the header and slots 1
        ' to Count for the body.
        Dim copyList(lines.Count) As String
        copyList(0) = UiStrings.clsVer & AppState.FileType & UiStrings.ValueSeparator & AppState.DeviceType & UiStrings.clsHeader & ToolStripTextBox.Text & UiStrings.clsHeader &
            AppState.DeviceId & UiStrings.clsHeader & AppState.GateName & UiStrings.clsVer1 & Mid(My.Application.Info.Version.ToString(), 1, 3)
        '写数据
        Dim Expfile As New StreamWriter(AppState.FilePath, False, Encoding.UTF8)
        ' Each pass fills the next slot before writing the current one. With two lines: pass 0
        ' fills slot 1 and writes the header, pass 1 fills slot 2 and writes slot 1, and pass 2
        ' writes slot 2.
        For i As Integer = 0 To lines.Count
            If (i < lines.Count) Then copyList(i + 1) = lines(i)
            Expfile.WriteLine(copyList(i))
            ' Flushing after each line pushes every line to disk as soon as it is written.
            Expfile.Flush()
        Next
        ' Scan lines follow the body and stop at the first row whose Number is zero or less. Slot 0
        ' is reused as scratch because the header has already been written.
        For i As Integer = 0 To AppState.ScanRows.Count() - 1
            If AppState.ScanRows(i).Number <= 0 Then Exit For
            copyList(0) = GetScanLine(i)
            Expfile.WriteLine(copyList(0))
            Expfile.Flush()
        Next
        Expfile.Close()
        Expfile.Dispose()
        ' The completion message names only the file, not its full path.
        AddInfor(0, 0, UiStrings.clsExpFinl + AppState.GetFileName(AppState.FilePath))
        Return 0
    End Function

#End Region

End Class
End Namespace
