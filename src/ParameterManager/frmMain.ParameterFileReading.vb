' Reads a parameter file, already split into lines, into the shared AppState, Catalog and
' FormTemplates data in two passes. The first pass handles each non-blank, trimmed line. Lines
' without a field separator go to GetScanData, and header keys set AppState values. Dotted keys
' fill catalog or template entries by number and name. A row-type key that starts a run of label,
' target, code and text lines adds one AppState.ParamRows entry. After that pass, some catalog
' values are copied from the first group to the fourth, and each template's first two entries are
' folded into one. The second pass starts on the line after the last header key and reads records
' into the four RowSet structures and the Sequences list; it runs only when a header key was
' found.
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Returns 0 on every path; results are left in shared state. ParamRows, Sequences and
    ''' SequenceCount are reset here, while catalog, template and RowSet values not present in the
    ''' file keep whatever they held before the call.
    ''' </summary>
    Private Function ParseParameterLines(ByVal lines As List(Of String)) As Integer
        Dim lineText As String = UiStrings.EmptyText()
        Dim lineLength As Integer
        Dim catalogNumber As Integer
        Dim groupNumber As Integer
        Dim entryIndex As Integer
        Dim fields() As String
        Dim parts() As String
        ' Reused for every candidate row; only TypeIndex is reset before each one, and the other
        ' fields are overwritten as the following lines match.
        Dim rowDefinition As AppState.ParamRow
        Dim scanIndex As Integer
        Dim storedRowCount As Integer
        Dim itemName As String
        Dim searchIndex As Integer
        Dim i As Integer
        Dim lineIndex As Integer
        ' Stays -1 until a header key is seen; if it is still -1 after the first pass, the second
        ' pass is skipped.
        Dim blockStart As Integer = -1
        ' Only entries 0 to 11 are cleared, while rows are written from index 0 up to
        ' UBound(ParamRows).
        Array.Clear(AppState.ParamRows, 0, 12)
        For lineIndex = 0 To lines.Count - 1
            ' Spaces are trimmed before the empty check, so whitespace-only lines are skipped. The
            ' row lookahead further down reads the raw lines instead.
            lineText = Trim(lines.Item(lineIndex))
            If Not lineText = UiStrings.EmptyText() Then
                lineLength = Len(lineText)
                If lineLength > 0 Then
                    ' Split cuts at every separator, but only the first two pieces are used, so a
                    ' value that itself contains the separator keeps only the text before it.
                    fields = Split(lineText, UiStrings.FieldSeparator())
                    ' A line without a field separator is passed to GetScanData. scanIndex advances only
                    ' when that call returns 0.
                    If UBound(fields) < 1 Then
                        If GetScanData(scanIndex, lineText) = 0 Then
                            scanIndex += 1
                        End If
                    Else
                        ' Every occurrence (start 1, count -1) of the two strip strings is removed
                        ' from the value, comparing case-sensitively. This applies only to the
                        ' current line, not to the lines read ahead for row definitions.
                        fields(1) = Replace(fields(1), UiStrings.StripText1(), UiStrings.EmptyText(), 1, -1, CompareMethod.Binary)
                        fields(1) = Replace(fields(1), UiStrings.StripText2(), UiStrings.EmptyText(), 1, -1, CompareMethod.Binary)
                        ' in case 0 bytes returned, always reset data
                        If IsNothing(fields(1)) Then fields(1) = UiStrings.EmptyText()
                        ' Keys are trimmed and lowercased before comparison, so a header key
                        ' matches only if the UiStrings value is itself lowercase; the first equal
                        ' key in this chain wins.
                        If LCase(fields(0).Trim) = UiStrings.HeaderKey1() Then
                            ' Val takes the leading number and gives 0 for text with none, so
                            ' "12ab" gives 12 and "ab" gives 0.
                            AppState.TotalTime = Val(fields(1))
                            ' Each header key moves blockStart, so the second pass begins just
                            ' after the last header line in the file, whichever key it was.
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey2() Then
                            ' Stored as trimmed text rather than through Val, like the other Trim
                            ' assignments in this chain.
                            AppState.PacketLength = Trim(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey3() Then
                            AppState.SeqCount = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey4() Then
                            AppState.StepCount = Trim(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey5() Then
                            AppState.PreSeqCount = Trim(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey6() Then
                            AppState.LedGroupCount = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey7() Then
                            AppState.LedStateLength = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey8() Then
                            AppState.SequenceLength = Trim(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey9() Then
                            AppState.PwmValueMode = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey10() Then
                            AppState.LedCount = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey11() Then
                            AppState.RelayCount = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey12() Then
                            AppState.PwmChannelCount = Val(fields(1))
                            blockStart = lineIndex + 1
                        ElseIf LCase(fields(0).Trim) = UiStrings.HeaderKey13() Then
                            AppState.SwitchMode = Val(fields(1))
                            blockStart = lineIndex + 1
                        Else
                            ' Any other key is split on dots: a key a.b gives item name b, and
                            ' a.b.c gives b.c. Parts past the third are ignored, and a key with no
                            ' dot is not used.
                            parts = Split(fields(0), UiStrings.DotSeparator())
                            If UBound(parts) >= 1 Then
                                itemName = parts(1)
                                If UBound(parts) >= 2 Then itemName = parts(1) & UiStrings.DotSeparator() & parts(2)
                                groupNumber = 0
                                ' groupNumber stays 0 when the first part names no catalogue entry. A match
                                ' gives a one-based group number.
                                For catalogNumber = 1 To AppState.GroupCount
                                    ' The comparison is exact, so at most one number can match
                                    ' even though the loop does not stop early.
                                    If LCase(parts(0)).Trim = UiStrings.CatalogPrefix() & catalogNumber Then groupNumber = catalogNumber
                                Next
                                If Not groupNumber = 0 Then
                                    ' save it in the catalog entry
                                    For entryIndex = 0 To UBound(Catalog.Groups(groupNumber - 1).Entries)
                                        ' Entry names must be stored lowercase and trimmed to
                                        ' match. A name with no matching entry is ignored, and
                                        ' only the first matching entry is written.
                                        If Catalog.Groups(groupNumber - 1).Entries(entryIndex).Name = LCase(itemName).Trim Then
                                            ' Stored as trimmed text; for offset entries the test
                                            ' below may replace it with a number.
                                            Catalog.Groups(groupNumber - 1).Entries(entryIndex).Value = fields(1).Trim
                                            ' Offset items above GroupCount are shifted down.
                                            ' With GroupCount 8, a value of 15 is stored as 15 -
                                            ' 11 + 8 = 12. Values at or below GroupCount are
                                            ' kept as read.
                                            If InStr(Catalog.Groups(groupNumber - 1).Entries(entryIndex).Name, UiStrings.OffsetMarker()) <> 0 And Val(fields(1)) > AppState.GroupCount Then
                                                Catalog.Groups(groupNumber - 1).Entries(entryIndex).Value = Val(fields(1)) - 11 + AppState.GroupCount
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    groupNumber = 0
                                    ' Template numbers run from 1 to TemplateLimit - 10, the same
                                    ' span that the adjustment after the main loop walks with
                                    ' zero-based indexes.
                                    For searchIndex = 1 To TextHelper.TemplateLimit - 10
                                        If LCase(parts(0)).Trim = UiStrings.TemplatePrefix() & searchIndex Then
                                            groupNumber = searchIndex
                                            Exit For
                                        End If
                                    Next
                                    ' As with catalog entries, a template entry is found by
                                    ' lowercase name, and the first match takes the value.
                                    If Not groupNumber = 0 Then
                                        ' save it in the template entry
                                        For entryIndex = 0 To UBound(FormTemplates.Templates(groupNumber - 1).Entries)
                                            If FormTemplates.Templates(groupNumber - 1).Entries(entryIndex).Name = LCase(itemName).Trim Then
                                                FormTemplates.Templates(groupNumber - 1).Entries(entryIndex).Value = fields(1).Trim
                                                If InStr(FormTemplates.Templates(groupNumber - 1).Entries(entryIndex).Name, UiStrings.TemplateMarker()) <> 0 Then FormTemplates.Templates(groupNumber - 1).Entries(entryIndex).Value = fields(1).Trim
                                                If InStr(FormTemplates.Templates(groupNumber - 1).Entries(entryIndex).Name, UiStrings.OffsetMarker()) <> 0 And Val(fields(1)) > AppState.GroupCount Then
                                                    FormTemplates.Templates(groupNumber - 1).Entries(entryIndex).Value = Val(fields(1)) - 11 + AppState.GroupCount
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    ElseIf UBound(parts) >= 2 Then
                                        ' Reached only for a key with three or more dotted parts
                                        ' whose first part names neither a catalog group nor a
                                        ' template. -1 marks that no row type was found yet.
                                        rowDefinition.TypeIndex = -1
                                        ' Search the list to see if this is a row definition
                                        For searchIndex = 0 To UBound(AppState.RowTypeNames)
                                            If LCase(parts(0)).Trim = AppState.RowTypeNames(searchIndex) Then
                                                rowDefinition.TypeIndex = searchIndex
                                                Exit For
                                            End If
                                        Next

                                        ' The target, code and text lines are read at fixed
                                        ' offsets 1, 2 and 3, so all three must exist. They are
                                        ' read untrimmed and unstripped, and any other line in
                                        ' between stops the row. Those lines still get their own
                                        ' turn in the outer loop, but a row is only started from a
                                        ' label line.
                                        If rowDefinition.TypeIndex >= 0 And lineIndex + 3 < lines.Count Then

                                            If LCase(parts(2)).Trim = UiStrings.LabelTag() Then
                                                ' One not zero based
                                                rowDefinition.LabelIndex = Val(fields(1)) - 1
                                            End If

                                            ' A label value of 0 or less gives a negative index
                                            ' and ends the row here.
                                            If LCase(parts(2)).Trim = UiStrings.LabelTag() And Not (rowDefinition.LabelIndex < 0) Then

                                                fields = Split(lines.Item(lineIndex + 1), UiStrings.FieldSeparator())

                                                If UBound(fields) >= 1 Then

                                                    parts = Split(fields(0), UiStrings.DotSeparator())

                                                    If UBound(parts) >= 2 Then

                                                        If LCase(parts(2)).Trim = UiStrings.TargetTag() Then
                                                            ' Mod keeps the size of the value below 65536; for
                                                            ' example, 65540 gives 4. A negative value stays
                                                            ' negative and fails the test below, as does a value
                                                            ' past the end of RowTargets.
                                                            rowDefinition.TargetIndex = Val(fields(1)) Mod 65536
                                                        End If

                                                        If LCase(parts(2)).Trim = UiStrings.TargetTag() And Not (rowDefinition.TargetIndex < 0) And Not (rowDefinition.TargetIndex > UBound(AppState.RowTargets)) Then

                                                            fields = Split(lines.Item(lineIndex + 2), UiStrings.FieldSeparator())

                                                            If UBound(fields) >= 1 Then

                                                                parts = Split(fields(0), UiStrings.DotSeparator())

                                                                If UBound(parts) >= 2 Then

                                                                    If LCase(parts(2)).Trim = UiStrings.CodeTag() Then
                                                                        ' Reduced the same way as the target, but the code
                                                                        ' is not range-checked against any list.
                                                                        rowDefinition.Code = Val(fields(1)) Mod 65536
                                                                    End If

                                                                    If LCase(parts(2)).Trim = UiStrings.CodeTag() And rowDefinition.Code.ToString <> UiStrings.EmptyText() Then

                                                                        fields = Split(lines.Item(lineIndex + 3), UiStrings.FieldSeparator())

                                                                        If UBound(fields) >= 1 Then

                                                                            parts = Split(fields(0), UiStrings.DotSeparator())

                                                                            If UBound(parts) >= 2 Then

                                                                                If LCase(parts(2)).Trim = UiStrings.TextTag() Then
                                                                                    ' The text is taken from the raw line as written,
                                                                                    ' without trimming or stripping.
                                                                                    rowDefinition.Text = fields(1)
                                                                                End If

                                                                                If LCase(parts(2)).Trim = UiStrings.TextTag() And storedRowCount <= UBound(AppState.ParamRows) Then
                                                                                    ' A row is stored only when all four lines matched
                                                                                    ' in order. storedRowCount counts the stored rows from zero,
                                                                                    ' starting at the entry cleared above. Rows past
                                                                                    ' the list's end are not stored.
                                                                                    AppState.ParamRows(storedRowCount) = rowDefinition
                                                                                    storedRowCount += 1
                                                                                End If

                                                                            End If

                                                                        End If

                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' After all lines are read, entries 5 to 12 of the fourth catalog group are overwritten
        ' from the first group, replacing anything the file gave the fourth group. This needs at
        ' least four groups with thirteen entries each.
        For i = 5 To 12
            Catalog.Groups(3).Entries(i).Value = Catalog.Groups(0).Entries(i).Value
        Next

        ' Check for zero or one settings which can not apply at the same time
        For i = 0 To TextHelper.TemplateLimit - 11
            ' Entries 0 and 1 are folded into entry 0: (0,0) gives 0, (1,0) gives 1 and (1,1)
            ' gives 2. Any other pair, such as (0,1), is left unchanged. For example, values 1 and
            ' 1 make entry 0 equal to 2, and entry 1 keeps its 1.
            If Val(FormTemplates.Templates(i).Entries(0).Value) = 0 And Val(FormTemplates.Templates(i).Entries(1).Value) = 0 Then FormTemplates.Templates(i).Entries(0).Value = 0
            If Val(FormTemplates.Templates(i).Entries(0).Value) = 1 And Val(FormTemplates.Templates(i).Entries(1).Value) = 0 Then FormTemplates.Templates(i).Entries(0).Value = 1
            If Val(FormTemplates.Templates(i).Entries(0).Value) = 1 And Val(FormTemplates.Templates(i).Entries(1).Value) = 1 Then FormTemplates.Templates(i).Entries(0).Value = 2
        Next

        ' Without any header key the second pass is skipped, leaving Sequences, SequenceCount and
        ' the RowSets as they were before the call.
        If blockStart < 0 Then Return 0

        AppState.SequenceCount = 0
        ' Clears entries 0 to MaxBlockIndex, so a short list record leaves its missing fields at
        ' their cleared values.
        Array.Clear(AppState.Sequences, 0, AppState.MaxBlockIndex + 1)

        ' Lines here are neither trimmed nor skipped when blank, and they are split on
        ' ValueSeparator rather than FieldSeparator. A line already handled in the first pass can
        ' also match here.
        For lineIndex = blockStart To lines.Count - 1
            lineText = lines(lineIndex)
            parts = Split(lineText, UiStrings.ValueSeparator())
            If UBound(parts) >= 1 Then
                ' Record keys are uppercased before comparison, so the UiStrings keys must be
                ' uppercase to match. A later record with the same key overwrites only the fields
                ' it has.
                If UCase(parts(0).Trim) = UiStrings.BlockKeyA() Then
                    ' Each field is set only if the record has it. A short record leaves the rest
                    ' of RowSet1 to D with whatever values they held before, since those are not
                    ' cleared here.
                    If UBound(parts) >= 1 Then AppState.RowSet1.Field1 = Trim(parts(1))
                    If UBound(parts) >= 2 Then AppState.RowSet1.Field2 = Val(parts(2))
                    If UBound(parts) >= 3 Then AppState.RowSet1.Field3 = Trim(parts(3))
                    If UBound(parts) >= 4 Then AppState.RowSet1.Field4 = Trim(parts(4))
                    If UBound(parts) >= 5 Then AppState.RowSet1.Field5 = Trim(parts(5))
                    If UBound(parts) >= 6 Then AppState.RowSet1.Field6 = Trim(parts(6))
                    If UBound(parts) >= 7 Then AppState.RowSet1.Field7 = Val(parts(7))
                    If UBound(parts) >= 8 Then AppState.RowSet1.Field8 = Val(parts(8))
                    If UBound(parts) >= 9 Then AppState.RowSet1.Field9 = Val(parts(9))
                    If UBound(parts) >= 10 Then AppState.RowSet1.Field10 = Val(parts(10))
                    If UBound(parts) >= 11 Then AppState.RowSet1.Field11 = Trim(parts(11))
                    If UBound(parts) >= 12 Then AppState.RowSet1.Field12 = Val(parts(12))
                    If UBound(parts) >= 13 Then AppState.RowSet1.Field13 = Trim(parts(13))
                    If UBound(parts) >= 14 Then AppState.RowSet1.Field14 = Trim(parts(14))
                    If UBound(parts) >= 15 Then AppState.RowSet1.Field15 = Val(parts(15))
                    If UBound(parts) >= 16 Then AppState.RowSet1.Field16 = Val(parts(16))
                ElseIf UCase(parts(0).Trim) = UiStrings.BlockKeyB() Then
                    If UBound(parts) >= 1 Then AppState.RowSet2.Field1 = Trim(parts(1))
                    If UBound(parts) >= 2 Then AppState.RowSet2.Field2 = Val(parts(2))
                    If UBound(parts) >= 3 Then AppState.RowSet2.Field3 = Trim(parts(3))
                    If UBound(parts) >= 4 Then AppState.RowSet2.Field4 = Trim(parts(4))
                    If UBound(parts) >= 5 Then AppState.RowSet2.Field5 = Val(parts(5))
                    If UBound(parts) >= 6 Then AppState.RowSet2.Field6 = Val(parts(6))
                    If UBound(parts) >= 7 Then AppState.RowSet2.Field7 = Trim(parts(7))
                    If UBound(parts) >= 8 Then AppState.RowSet2.Field8 = Val(parts(8))
                    If UBound(parts) >= 9 Then AppState.RowSet2.Field9 = Val(parts(9))
                    If UBound(parts) >= 10 Then AppState.RowSet2.Field10 = Trim(parts(10))
                    If UBound(parts) >= 11 Then AppState.RowSet2.Field11 = Trim(parts(11))
                    If UBound(parts) >= 12 Then AppState.RowSet2.Field12 = Val(parts(12))
                    If UBound(parts) >= 13 Then AppState.RowSet2.Field13 = Trim(parts(13))
                ElseIf UCase(parts(0).Trim) = UiStrings.BlockKeyC() Then
                    If UBound(parts) >= 1 Then AppState.RowSet3.Field1 = Trim(parts(1))
                    If UBound(parts) >= 2 Then AppState.RowSet3.Field2 = Val(parts(2))
                    If UBound(parts) >= 3 Then AppState.RowSet3.Field3 = Val(parts(3))
                    If UBound(parts) >= 4 Then AppState.RowSet3.Field4 = Val(parts(4))
                    If UBound(parts) >= 5 Then AppState.RowSet3.Field5 = Val(parts(5))
                    If UBound(parts) >= 6 Then AppState.RowSet3.Field6 = Val(parts(6))
                    If UBound(parts) >= 7 Then AppState.RowSet3.Field7 = Val(parts(7))
                    If UBound(parts) >= 8 Then AppState.RowSet3.Field8 = Val(parts(8))
                    If UBound(parts) >= 9 Then AppState.RowSet3.Field9 = Val(parts(9))
                ElseIf UCase(parts(0).Trim) = UiStrings.BlockKeyD() Then
                    If UBound(parts) >= 1 Then AppState.RowSet4.Field1 = Trim(parts(1))
                    If UBound(parts) >= 2 Then AppState.RowSet4.Field2 = Val(parts(2))
                    If UBound(parts) >= 3 Then AppState.RowSet4.Field3 = Val(parts(3))
                    If UBound(parts) >= 4 Then AppState.RowSet4.Field4 = Val(parts(4))
                    If UBound(parts) >= 5 Then AppState.RowSet4.Field5 = Trim(parts(5))
                    If UBound(parts) >= 6 Then AppState.RowSet4.Field6 = Trim(parts(6))
                    If UBound(parts) >= 7 Then AppState.RowSet4.Field7 = Val(parts(7))
                    If UBound(parts) >= 8 Then AppState.RowSet4.Field8 = Val(parts(8))
                    If UBound(parts) >= 9 Then AppState.RowSet4.Field9 = Trim(parts(9))
                    If UBound(parts) >= 10 Then AppState.RowSet4.Field10 = Trim(parts(10))
                    If UBound(parts) >= 11 Then AppState.RowSet4.Field11 = Val(parts(11))
                ElseIf UCase(parts(0).Trim) = UiStrings.BlockListKey() Then
                    ' Each list record fills the next Sequences slot. Records after slot
                    ' MaxBlockIndex is filled are not stored, and no error is raised.
                    If AppState.SequenceCount <= AppState.MaxBlockIndex Then
                        If UBound(parts) >= 1 Then AppState.Sequences(AppState.SequenceCount).Field1 = Val(parts(1))
                        If UBound(parts) >= 2 Then AppState.Sequences(AppState.SequenceCount).Field2 = Val(parts(2))
                        If UBound(parts) >= 3 Then AppState.Sequences(AppState.SequenceCount).Field3 = Trim(parts(3))
                        If UBound(parts) >= 4 Then AppState.Sequences(AppState.SequenceCount).Field4 = Val(parts(4))
                        If UBound(parts) >= 5 Then AppState.Sequences(AppState.SequenceCount).Field5 = Val(parts(5))
                        If UBound(parts) >= 6 Then AppState.Sequences(AppState.SequenceCount).Field6 = Trim(parts(6))
                        If UBound(parts) >= 7 Then AppState.Sequences(AppState.SequenceCount).Field7 = Trim(parts(7))
                        If UBound(parts) >= 8 Then AppState.Sequences(AppState.SequenceCount).Field8 = Val(parts(8))
                        If UBound(parts) >= 9 Then AppState.Sequences(AppState.SequenceCount).Field9 = Val(parts(9))
                        If UBound(parts) >= 10 Then AppState.Sequences(AppState.SequenceCount).Field10 = Val(parts(10))
                        If UBound(parts) >= 11 Then AppState.Sequences(AppState.SequenceCount).Field11 = Val(parts(11))
                        If UBound(parts) >= 12 Then AppState.Sequences(AppState.SequenceCount).Field12 = Val(parts(12))
                        If UBound(parts) >= 13 Then AppState.Sequences(AppState.SequenceCount).Field13 = Trim(parts(13))
                        If UBound(parts) >= 14 Then AppState.Sequences(AppState.SequenceCount).Field14 = Trim(parts(14))

                        ' Checked after all fields of the record are read, so Field5 and Field7
                        ' come from this record or from the cleared slot. When all three
                        ' conditions hold, Field7 is replaced by CodeToText of its numeric value.
                        If AppState.DeviceType = 19 And AppState.TestValue(AppState.Sequences(AppState.SequenceCount).Field7) = True And AppState.Sequences(AppState.SequenceCount).Field5 = 5 Then
                            AppState.Sequences(AppState.SequenceCount).Field7 = ValueConverter.CodeToText(Val(AppState.Sequences(AppState.SequenceCount).Field7))
                        End If
                        AppState.SequenceCount += 1
                    End If
                End If
            End If
        Next

        ' The number of sequences read is available only through AppState.SequenceCount, and
        ' storedRowCount is not kept after the call.
        Return 0
    End Function

End Class
End Namespace
