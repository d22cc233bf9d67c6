Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Reads the lines of a parameter file into AppState, the catalogue and the templates. The
    ''' first pass handles header keys, catalogue and template values, and four-line row
    ''' definitions. The second pass reads block records after the last header key. Both return
    ''' paths give 0, so the result carries no status.
    ''' </summary>
    Private Function ParseParameterLines(ByVal FF As List(Of String)) As Integer
        Dim TX As String = UiStrings.Blank()
        Dim LL As Integer
        Dim LN As Integer
        Dim TI As Integer
        Dim CL As Integer
        Dim WF(3) As Integer
        Dim ARR() As String
        Dim RN() As String
        Dim CMDACT As AppState.ParamRow
        Dim GSD As Integer
        Dim RC As Integer
        Dim GN As String
        Dim ID As Integer
        Dim VN As Integer
        Dim RW As Integer
        ' Stays -1 until a header key is seen. Otherwise it holds the index of the line after the
        ' most recent header key.
        Dim SKY As Integer = -1
        ' Resets the first 12 parameter rows before new rows are added from index 0.
        Array.Clear(AppState.ParamRows, 0, 12)
        For RW = 0 To FF.Count - 1
            TX = Trim(FF.Item(RW))
            If Not TX = UiStrings.Blank() Then
                LL = Len(TX)
                If LL > 0 Then
                    ARR = Split(TX, UiStrings.FieldSeparator())
                    ' A line without a field separator is passed to GetScanData. GSD advances only
                    ' when that call returns 0.
                    If UBound(ARR) < 1 Then
                        If GetScanData(GSD, TX) = 0 Then
                            GSD += 1
                        End If
                    Else
                        ' Count -1 removes every occurrence. The binary compare makes the match
                        ' case-sensitive.
                        ARR(1) = Replace(ARR(1), UiStrings.StripText1(), UiStrings.Blank(), 1, -1, CompareMethod.Binary)
                        ARR(1) = Replace(ARR(1), UiStrings.StripText2(), UiStrings.Blank(), 1, -1, CompareMethod.Binary)
                        ' in case 0 bytes returned, always reset data
                        If IsNothing(ARR(1)) Then ARR(1) = UiStrings.Blank()
                        ' The key is lower-cased and trimmed before comparison. Numeric headers
                        ' use Val, so non-numeric text gives 0 and "12abc" gives 12.
                        If LCase(ARR(0).Trim) = UiStrings.HeaderKey1() Then
                            AppState.TotalTime = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey2() Then
                            AppState.PacketLength = Trim(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey3() Then
                            AppState.SeqCount = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey4() Then
                            AppState.StepCount = Trim(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey5() Then
                            AppState.PreSeqCount = Trim(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey6() Then
                            AppState.LedGroupCount = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey7() Then
                            AppState.LedStateLength = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey8() Then
                            AppState.SequenceLength = Trim(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey9() Then
                            AppState.PwmValueMode = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey10() Then
                            AppState.LedCount = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey11() Then
                            AppState.RelayCount = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey12() Then
                            AppState.PwmChannelCount = Val(ARR(1))
                            SKY = RW + 1
                        ElseIf LCase(ARR(0).Trim) = UiStrings.HeaderKey13() Then
                            AppState.SwitchMode = Val(ARR(1))
                            SKY = RW + 1
                        Else
                            ' A key of the form prefix.name.sub gives the item name "name.sub".
                            ' Any parts after the third are ignored.
                            RN = Split(ARR(0), UiStrings.DotSeparator())
                            If UBound(RN) >= 1 Then
                                GN = RN(1)
                                If UBound(RN) >= 2 Then GN = RN(1) & UiStrings.DotSeparator() & RN(2)
                                TI = 0
                                ' TI stays 0 when the first part names no catalogue entry. A match
                                ' gives a one-based group number.
                                For LN = 1 To AppState.CatalogCount
                                    If LCase(RN(0)).Trim = UiStrings.CatalogPrefix() & LN Then TI = LN
                                Next
                                If Not TI = 0 Then
                                    ' save it in the catalog entry
                                    For CL = 0 To UBound(Catalog.Groups(TI - 1).Entries)
                                        ' The item name is compared with the lower-cased key, so
                                        ' only the first item with that name gets the value.
                                        If Catalog.Groups(TI - 1).Entries(CL).Name = LCase(GN).Trim Then
                                            Catalog.Groups(TI - 1).Entries(CL).Value = ARR(1).Trim
                                            ' Offset items above CatalogCount are shifted down.
                                            ' With CatalogCount 8, a value of 15 is stored as 15 -
                                            ' 11 + 8 = 12. Values at or below CatalogCount are
                                            ' kept as read.
                                            If InStr(Catalog.Groups(TI - 1).Entries(CL).Name, UiStrings.OffsetMarker()) <> 0 And Val(ARR(1)) > AppState.CatalogCount Then
                                                Catalog.Groups(TI - 1).Entries(CL).Value = Val(ARR(1)) - 11 + AppState.CatalogCount
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    TI = 0
                                    ' Only templates 1 to TemplateCount - 10 can be named here. If
                                    ' TemplateCount is 10 or less, no template matches.
                                    For ID = 1 To TextHelper.TemplateLimit - 10
                                        If LCase(RN(0)).Trim = UiStrings.TemplatePrefix() & ID Then
                                            TI = ID
                                            Exit For
                                        End If
                                    Next
                                    If Not TI = 0 Then
                                        ' save it in the template entry
                                        For CL = 0 To UBound(FormTemplates.Templates(TI - 1).Entries)
                                            If FormTemplates.Templates(TI - 1).Entries(CL).Name = LCase(GN).Trim Then
                                                FormTemplates.Templates(TI - 1).Entries(CL).Value = ARR(1).Trim
                                                If InStr(FormTemplates.Templates(TI - 1).Entries(CL).Name, UiStrings.TemplateMarker()) <> 0 Then FormTemplates.Templates(TI - 1).Entries(CL).Value = ARR(1).Trim
                                                If InStr(FormTemplates.Templates(TI - 1).Entries(CL).Name, UiStrings.OffsetMarker()) <> 0 And Val(ARR(1)) > AppState.CatalogCount Then
                                                    FormTemplates.Templates(TI - 1).Entries(CL).Value = Val(ARR(1)) - 11 + AppState.CatalogCount
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    ElseIf UBound(RN) >= 2 Then
                                        ' The type index is reset for each candidate line. It
                                        ' stays -1 when the prefix is not a known row type name.
                                        CMDACT.TypeIndex = -1
                                        ' Search the list to see if this is a row definition
                                        For ID = 0 To UBound(AppState.RowTypeNames)
                                            If LCase(RN(0)).Trim = AppState.RowTypeNames(ID) Then
                                                CMDACT.TypeIndex = ID
                                                Exit For
                                            End If
                                        Next

                                        ' A row definition spans four lines in a fixed order:
                                        ' label, target, code and text. This one must be the label
                                        ' line, and three more lines must exist after it. Each
                                        ' following line is checked only by its third dotted part
                                        ' and is rejected unless it carries the expected tag. The
                                        ' outer loop still visits those lines afterwards, but only
                                        ' a label line can start a row.
                                        If CMDACT.TypeIndex >= 0 And RW + 3 < FF.Count Then

                                            If LCase(RN(2)).Trim = UiStrings.LabelTag() Then
                                                ' One not zero based
                                                CMDACT.LabelIndex = Val(ARR(1)) - 1
                                            End If

                                            If LCase(RN(2)).Trim = UiStrings.LabelTag() And Not (CMDACT.LabelIndex < 0) Then

                                                ARR = Split(FF.Item(RW + 1), UiStrings.FieldSeparator())

                                                If UBound(ARR) >= 1 Then

                                                    RN = Split(ARR(0), UiStrings.DotSeparator())

                                                    If UBound(RN) >= 2 Then

                                                        If LCase(RN(2)).Trim = UiStrings.TargetTag() Then
                                                            ' Mod 65536 wraps large targets: 70000 becomes 4464.
                                                            ' A negative value stays negative, so the bound
                                                            ' check below drops it, as it does any target past
                                                            ' RowTargets.
                                                            CMDACT.TargetIndex = Val(ARR(1)) Mod 65536
                                                        End If

                                                        If LCase(RN(2)).Trim = UiStrings.TargetTag() And Not (CMDACT.TargetIndex < 0) And Not (CMDACT.TargetIndex > UBound(AppState.RowTargets)) Then

                                                            ARR = Split(FF.Item(RW + 2), UiStrings.FieldSeparator())

                                                            If UBound(ARR) >= 1 Then

                                                                RN = Split(ARR(0), UiStrings.DotSeparator())

                                                                If UBound(RN) >= 2 Then

                                                                    If LCase(RN(2)).Trim = UiStrings.CodeTag() Then
                                                                        CMDACT.Code = Val(ARR(1)) Mod 65536
                                                                    End If

                                                                    If LCase(RN(2)).Trim = UiStrings.CodeTag() And CMDACT.Code.ToString <> UiStrings.Blank() Then

                                                                        ARR = Split(FF.Item(RW + 3), UiStrings.FieldSeparator())

                                                                        If UBound(ARR) >= 1 Then

                                                                            RN = Split(ARR(0), UiStrings.DotSeparator())

                                                                            If UBound(RN) >= 2 Then

                                                                                If LCase(RN(2)).Trim = UiStrings.TextTag() Then
                                                                                    CMDACT.Text = ARR(1)
                                                                                End If

                                                                                If LCase(RN(2)).Trim = UiStrings.TextTag() And RC <= UBound(AppState.ParamRows) Then
                                                                                    ' A row is stored only when all four lines matched
                                                                                    ' in order. RC counts the stored rows from zero,
                                                                                    ' starting at the entry cleared above. Rows past
                                                                                    ' the list's end are not stored.
                                                                                    AppState.ParamRows(RC) = CMDACT
                                                                                    RC += 1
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

        ' This runs after every line is read, so items 5 to 12 of group 3 always end up equal to
        ' group 0. Any file values for them in group 3 are overwritten.
        For VN = 5 To 12
            Catalog.Groups(3).Entries(VN).Value = Catalog.Groups(0).Entries(VN).Value
        Next

        ' Check for zero or one settings which can not apply at the same time
        For VN = 0 To TextHelper.TemplateLimit - 11
            If Val(FormTemplates.Templates(VN).Entries(0).Value) = 0 And Val(FormTemplates.Templates(VN).Entries(1).Value) = 0 Then FormTemplates.Templates(VN).Entries(0).Value = 0
            If Val(FormTemplates.Templates(VN).Entries(0).Value) = 1 And Val(FormTemplates.Templates(VN).Entries(1).Value) = 0 Then FormTemplates.Templates(VN).Entries(0).Value = 1
            If Val(FormTemplates.Templates(VN).Entries(0).Value) = 1 And Val(FormTemplates.Templates(VN).Entries(1).Value) = 1 Then FormTemplates.Templates(VN).Entries(0).Value = 2
        Next

        ' Block records are read only after a header key was found. Without one, the block state
        ' from before this call stays unchanged.
        If SKY < 0 Then Return 0

        AppState.SequenceCount = 0
        ' The previous block list is cleared and the count restarted, so list records from an
        ' earlier load do not remain.
        Array.Clear(AppState.Sequences, 0, AppState.MaxBlockIndex + 1)

        ' Block records are taken only from the line after the last header key. Any earlier lines
        ' are not scanned for them.
        For RW = SKY To FF.Count - 1
            TX = FF(RW)
            RN = Split(TX, UiStrings.BlockSeparator())
            If UBound(RN) >= 1 Then
                ' The record key is trimmed and upper-cased. The fields after it are taken by
                ' position.
                If UCase(RN(0).Trim) = UiStrings.BlockKeyA() Then
                    ' Each field is set only if the record has it. A short record leaves the rest
                    ' of RowSet1 to D with whatever values they held before, since those are not
                    ' cleared here.
                    If UBound(RN) >= 1 Then AppState.RowSet1.Field1 = Trim(RN(1))
                    If UBound(RN) >= 2 Then AppState.RowSet1.Field2 = Val(RN(2))
                    If UBound(RN) >= 3 Then AppState.RowSet1.Field3 = Trim(RN(3))
                    If UBound(RN) >= 4 Then AppState.RowSet1.Field4 = Trim(RN(4))
                    If UBound(RN) >= 5 Then AppState.RowSet1.Field5 = Trim(RN(5))
                    If UBound(RN) >= 6 Then AppState.RowSet1.Field6 = Trim(RN(6))
                    If UBound(RN) >= 7 Then AppState.RowSet1.Field7 = Val(RN(7))
                    If UBound(RN) >= 8 Then AppState.RowSet1.Field8 = Val(RN(8))
                    If UBound(RN) >= 9 Then AppState.RowSet1.Field9 = Val(RN(9))
                    If UBound(RN) >= 10 Then AppState.RowSet1.Field10 = Val(RN(10))
                    If UBound(RN) >= 11 Then AppState.RowSet1.Field11 = Trim(RN(11))
                    If UBound(RN) >= 12 Then AppState.RowSet1.Field12 = Val(RN(12))
                    If UBound(RN) >= 13 Then AppState.RowSet1.Field13 = Trim(RN(13))
                    If UBound(RN) >= 14 Then AppState.RowSet1.Field14 = Trim(RN(14))
                    If UBound(RN) >= 15 Then AppState.RowSet1.Field15 = Val(RN(15))
                    If UBound(RN) >= 16 Then AppState.RowSet1.Field16 = Val(RN(16))
                ElseIf UCase(RN(0).Trim) = UiStrings.BlockKeyB() Then
                    If UBound(RN) >= 1 Then AppState.RowSet2.Field1 = Trim(RN(1))
                    If UBound(RN) >= 2 Then AppState.RowSet2.Field2 = Val(RN(2))
                    If UBound(RN) >= 3 Then AppState.RowSet2.Field3 = Trim(RN(3))
                    If UBound(RN) >= 4 Then AppState.RowSet2.Field4 = Trim(RN(4))
                    If UBound(RN) >= 5 Then AppState.RowSet2.Field5 = Val(RN(5))
                    If UBound(RN) >= 6 Then AppState.RowSet2.Field6 = Val(RN(6))
                    If UBound(RN) >= 7 Then AppState.RowSet2.Field7 = Trim(RN(7))
                    If UBound(RN) >= 8 Then AppState.RowSet2.Field8 = Val(RN(8))
                    If UBound(RN) >= 9 Then AppState.RowSet2.Field9 = Val(RN(9))
                    If UBound(RN) >= 10 Then AppState.RowSet2.Field10 = Trim(RN(10))
                    If UBound(RN) >= 11 Then AppState.RowSet2.Field11 = Trim(RN(11))
                    If UBound(RN) >= 12 Then AppState.RowSet2.Field12 = Val(RN(12))
                    If UBound(RN) >= 13 Then AppState.RowSet2.Field13 = Trim(RN(13))
                ElseIf UCase(RN(0).Trim) = UiStrings.BlockKeyC() Then
                    If UBound(RN) >= 1 Then AppState.RowSet3.Field1 = Trim(RN(1))
                    If UBound(RN) >= 2 Then AppState.RowSet3.Field2 = Val(RN(2))
                    If UBound(RN) >= 3 Then AppState.RowSet3.Field3 = Val(RN(3))
                    If UBound(RN) >= 4 Then AppState.RowSet3.Field4 = Val(RN(4))
                    If UBound(RN) >= 5 Then AppState.RowSet3.Field5 = Val(RN(5))
                    If UBound(RN) >= 6 Then AppState.RowSet3.Field6 = Val(RN(6))
                    If UBound(RN) >= 7 Then AppState.RowSet3.Field7 = Val(RN(7))
                    If UBound(RN) >= 8 Then AppState.RowSet3.Field8 = Val(RN(8))
                    If UBound(RN) >= 9 Then AppState.RowSet3.Field9 = Val(RN(9))
                ElseIf UCase(RN(0).Trim) = UiStrings.BlockKeyD() Then
                    If UBound(RN) >= 1 Then AppState.RowSet4.Field1 = Trim(RN(1))
                    If UBound(RN) >= 2 Then AppState.RowSet4.Field2 = Val(RN(2))
                    If UBound(RN) >= 3 Then AppState.RowSet4.Field3 = Val(RN(3))
                    If UBound(RN) >= 4 Then AppState.RowSet4.Field4 = Val(RN(4))
                    If UBound(RN) >= 5 Then AppState.RowSet4.Field5 = Trim(RN(5))
                    If UBound(RN) >= 6 Then AppState.RowSet4.Field6 = Trim(RN(6))
                    If UBound(RN) >= 7 Then AppState.RowSet4.Field7 = Val(RN(7))
                    If UBound(RN) >= 8 Then AppState.RowSet4.Field8 = Val(RN(8))
                    If UBound(RN) >= 9 Then AppState.RowSet4.Field9 = Trim(RN(9))
                    If UBound(RN) >= 10 Then AppState.RowSet4.Field10 = Trim(RN(10))
                    If UBound(RN) >= 11 Then AppState.RowSet4.Field11 = Val(RN(11))
                ElseIf UCase(RN(0).Trim) = UiStrings.BlockListKey() Then
                    ' At most MaxBlockIndex + 1 list records are kept. Later ones are read but
                    ' ignored.
                    If AppState.SequenceCount <= AppState.MaxBlockIndex Then
                        If UBound(RN) >= 1 Then AppState.Sequences(AppState.SequenceCount).Field1 = Val(RN(1))
                        If UBound(RN) >= 2 Then AppState.Sequences(AppState.SequenceCount).Field2 = Val(RN(2))
                        If UBound(RN) >= 3 Then AppState.Sequences(AppState.SequenceCount).Field3 = Trim(RN(3))
                        If UBound(RN) >= 4 Then AppState.Sequences(AppState.SequenceCount).Field4 = Val(RN(4))
                        If UBound(RN) >= 5 Then AppState.Sequences(AppState.SequenceCount).Field5 = Val(RN(5))
                        If UBound(RN) >= 6 Then AppState.Sequences(AppState.SequenceCount).Field6 = Trim(RN(6))
                        If UBound(RN) >= 7 Then AppState.Sequences(AppState.SequenceCount).Field7 = Trim(RN(7))
                        If UBound(RN) >= 8 Then AppState.Sequences(AppState.SequenceCount).Field8 = Val(RN(8))
                        If UBound(RN) >= 9 Then AppState.Sequences(AppState.SequenceCount).Field9 = Val(RN(9))
                        If UBound(RN) >= 10 Then AppState.Sequences(AppState.SequenceCount).Field10 = Val(RN(10))
                        If UBound(RN) >= 11 Then AppState.Sequences(AppState.SequenceCount).Field11 = Val(RN(11))
                        If UBound(RN) >= 12 Then AppState.Sequences(AppState.SequenceCount).Field12 = Val(RN(12))
                        If UBound(RN) >= 13 Then AppState.Sequences(AppState.SequenceCount).Field13 = Trim(RN(13))
                        If UBound(RN) >= 14 Then AppState.Sequences(AppState.SequenceCount).Field14 = Trim(RN(14))

                        ' The conversion uses this record's own Field5 and Field7 after all its
                        ' fields are assigned. A missing field keeps the value left by the clear
                        ' above.
                        If AppState.DeviceType = 19 And AppState.TestValue(AppState.Sequences(AppState.SequenceCount).Field7) = True And AppState.Sequences(AppState.SequenceCount).Field5 = 5 Then
                            AppState.Sequences(AppState.SequenceCount).Field7 = ValueConverter.CodeToText(Val(AppState.Sequences(AppState.SequenceCount).Field7))
                        End If
                        AppState.SequenceCount += 1
                    End If
                End If
            End If
        Next

        ' Always 0. Results are delivered only through AppState, Catalog and FormTemplates.
        Return 0
    End Function

End Class
End Namespace
