' Validates one row of the dtgSetAdd grid, turns it into an AppState.RowData and writes each
' cleaned value back into its cell, reading cells 0 to 15 in order. A failing check is reported
' once through AddInfor at level 2 with the 1-based row number, and the function then returns at
' once. Values decoded early steer later checks: TypeIndex, SubTypeIndex and ParamIndex choose
' which rules apply, and isPrimaryOption carries a decision from the option cell to the link and
' value cells. Cells 8 and 9 are shared by a pair, so an odd row reads and rewrites them on the
' even row above it. Names, limits and reserved values come from AppState, Catalog and the form's
' _visibleColumnIds and _smallRangeKinds arrays.
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks row i, writes cleaned values back into the grid and returns 0 with Result filled, or
    ''' a negative code for the first failing check. Result is set only on success, and cells
    ''' already rewritten stay rewritten when a later check fails. Rows go in pairs, and even rows
    ''' get OffsetFlag = 1.
    ''' </summary>
    Private Function ValidateRow(ByVal i As Integer, ByRef Result As AppState.RowData) As Integer
        ' tmpInt serves as loop counter, range limit and parsed number in turn. ID first holds a
        ' position in _visibleColumnIds and later a grid step.
        Dim tmpInt As Integer, ID As Integer
        ' Ret is filled field by field and copied to Result only at the end, so on any early
        ' return Result keeps whatever the caller passed in.
        Dim Ret As AppState.RowData = Nothing
        ' numericValue is reused across sections: remainder for rounding, the cell 6 number, the
        ' link number, the row index of the pair's value row, the GetLevel status and the decoded
        ' code value.
        Dim numericValue As Integer
        Dim codeValue As Double, TmpStr As String
        ' Holds the text of cells 1 and 3 for the primary marker search. An entry stays Nothing
        ' when its cell is empty, and InStr then returns 0 for it.
        Dim cellTexts(1) As String
        Dim isPrimaryOption As Boolean
        Dim parts() As String
        isPrimaryOption = False
        ' EndEdit commits a pending cell edit, so the Value reads below see what the user last
        ' typed.
        dtgSetAdd.EndEdit()
        ' The CheckHideState entry at i + 16 and the row colour are reset before any check, so a
        ' row that passes loses earlier markings.
        AppState.CheckHideState(i + 16) = 0
        dtgSetAdd.Rows(i).DefaultCellStyle.BackColor = Color.White
        ' Even rows start a pair and show its 1-based number, e.g. i = 4 gives 4 / 2 + 1 = 3. Odd
        ' rows show only the localized odd label.
        If (i Mod 2) = 0 Then
            dtgSetAdd.Rows(i).HeaderCell.Value = Format(i / 2 + 1, UiStrings.RowNumberFormat()) + TextHelper.Localize(UiStrings.EvenRowPrefix(), UiStrings.EvenRowSuffix())
            Ret.OffsetFlag = 1
        Else
            dtgSetAdd.Rows(i).HeaderCell.Value = TextHelper.Localize(UiStrings.OddRowPrefix(), UiStrings.OddRowSuffix())
            Ret.OffsetFlag = 0
        End If

        ' Val reads non-numeric text as 0, so text in cell 0 fails the 1 to 255 range check and
        ' also returns -1.
        If IsNothing(dtgSetAdd.Rows(i).Cells(0).Value) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrIndexMissing())
            ValidateRow = -1 : Exit Function
        End If
        If (Val(dtgSetAdd.Rows(i).Cells(0).Value) < 1) Or (Val(dtgSetAdd.Rows(i).Cells(0).Value) > 255) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrIndexRange())
            ValidateRow = -1 : Exit Function
        End If
        Ret.Number = Val(dtgSetAdd.Rows(i).Cells(0).Value) Mod 256

        If IsNothing(dtgSetAdd.Rows(i).Cells(1).Value) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrKindMissing())
            ValidateRow = -2 : Exit Function
        Else
            ' The first item with a matching name gives the kind. With no match, TypeIndex
            ' keeps its initial value.
            Dim lastIndex As Integer = AppState.gCfgChannel.Count - 1
            ' The match is a plain equality test of the cell value against each configured name.
            ' Later rules test TypeIndex against fixed kinds such as 2, 4, 12 and 16.
            For tmpInt = 0 To lastIndex
                If dtgSetAdd.Rows(i).Cells(1).Value = AppState.gCfgChannel(tmpInt).Name Then Ret.TypeIndex = tmpInt : Exit For
            Next
        End If

        ' Cell 2 goes through AppState.InterfaceIndex into NameIndex. Compared with
        ' MaxEntryNameIndex, that value chooses the default in cell 4 and whether cells 10 and 11
        ' are checked.
        If IsNothing(dtgSetAdd.Rows(i).Cells(2).Value) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrDurationMissing())
            ValidateRow = -6 : Exit Function
        End If
        Ret.NameIndex = AppState.InterfaceIndex(dtgSetAdd.Rows(i).Cells(2).Value)

        ' An empty count cell is filled with DefaultCount and accepted only when csCheckDefault is
        ' 0. Otherwise it fails with -4.
        If IsNothing(dtgSetAdd.Rows(i).Cells(3).Value) Then
            If (AppState.csCheckDefault = 0) Then
                dtgSetAdd.Rows(i).Cells(3).Value = UiStrings.DefaultCount()
            Else
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrCountMissing())
                ValidateRow = -4 : Exit Function
            End If
        End If
        ' Val turns non-numeric count text into 0. A count of 0 skips the option lookup, cell 6
        ' and the link cell below.
        Ret.SubTypeIndex = Val(dtgSetAdd.Rows(i).Cells(3).Value)

        ' An empty cell 4 becomes DefaultBlank. The three alternative separators are then replaced
        ' everywhere, from position 1 with count -1, using case-sensitive binary comparison.
        If IsNothing(dtgSetAdd.Rows(i).Cells(4).Value) Then dtgSetAdd.Rows(i).Cells(4).Value = UiStrings.DefaultBlank()
        TmpStr = Replace(dtgSetAdd.Rows(i).Cells(4).Value.ToString, UiStrings.AltSeparator1(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
        TmpStr = Replace(TmpStr, UiStrings.AltSeparator2(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
        Ret.Channel = Replace(TmpStr, UiStrings.AltSeparator3(), UiStrings.Separator(), 1, -1, vbBinaryCompare)

        ' A name value reading as zero or less, including non-numeric text, defaults to 40 for
        ' durations above MaxEntryNameIndex and to 100 otherwise.
        If Val(Ret.Channel) <= 0 Then
            If Ret.NameIndex > AppState.MaxEntryNameIndex Then Ret.Channel = 40 Else Ret.Channel = 100
        End If

        ' Values above 4 are rounded up to a multiple of 4, e.g. 41 Mod 4 = 1, so 3 is added to
        ' give 44, while 44 stays as it is. Values from 1 to 4 are not rounded, e.g. 3 stays 3.
        If Val(Ret.Channel) > 4 Then
            numericValue = Val(Ret.Channel) Mod 4
        Else
            numericValue = 0
        End If
        If numericValue > 0 Then
            Ret.Channel += (4 - numericValue)
        End If
        ' The rounded or defaulted value is written back, so the user sees what will be stored.
        dtgSetAdd.Rows(i).Cells(4).Value = Ret.Channel

        ' The option cell is required even when the count is 0, although its text is then ignored
        ' and ParamIndex is forced to 0.
        If IsNothing(dtgSetAdd.Rows(i).Cells(5).Value) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrOptionMissing())
            ValidateRow = -7 : Exit Function
        Else
            If Ret.SubTypeIndex > 0 Then
                ' The localized main-option marker is looked for as a substring of the kind text
                ' or the count text, not as an exact match.
                TmpStr = TextHelper.Localize(UiStrings.MainOptionPrefix(), UiStrings.MainOptionSuffix())
                If Not IsNothing(dtgSetAdd.Rows(i).Cells(1).Value) Then
                    cellTexts(0) = dtgSetAdd.Rows(i).Cells(1).Value.ToString
                End If
                If Not IsNothing(dtgSetAdd.Rows(i).Cells(3).Value) Then
                    cellTexts(1) = dtgSetAdd.Rows(i).Cells(3).Value.ToString
                End If

                ' isPrimaryOption set here decides later steps. When true, the link stays text and cell 8 must
                ' hold a pair. When false, the link text is decoded by its prefix letter.
                If (InStr(cellTexts(0), TmpStr) > 0) Or (InStr(cellTexts(1), TmpStr) > 0) Then
                    isPrimaryOption = True
                    ' ParamIndex is the 1-based position of the option in the chosen list, so 0
                    ' means no match.
                    For tmpInt = 0 To AppState.gCfgWrdFunc(Ret.TypeIndex).strWrdFunc.Count - 1
                        If dtgSetAdd.Rows(i).Cells(5).Value.ToString = AppState.gCfgWrdFunc(Ret.TypeIndex).strWrdFunc(tmpInt) Then
                            Ret.ParamIndex = tmpInt + 1
                            Exit For
                        End If
                    Next
                Else
                    isPrimaryOption = False
                    For tmpInt = 0 To AppState.gCfgWrdFunc(Ret.TypeIndex).strWrdNone.Count - 1
                        If dtgSetAdd.Rows(i).Cells(5).Value.ToString = AppState.gCfgWrdFunc(Ret.TypeIndex).strWrdNone(tmpInt) Then
                            Ret.ParamIndex = tmpInt + 1
                            Exit For
                        End If
                    Next
                End If
            Else
                Ret.ParamIndex = 0
            End If
        End If

        ' For kind 12, ParamIndex 7 is allowed only with count 2, and count 2 needs ParamIndex 7
        ' or more. Both mismatches return -8, the same code the modifier check below uses.
        If (Ret.TypeIndex = 12) And (Ret.SubTypeIndex < 2) And (Ret.ParamIndex = 7) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrGroupMismatch())
            ValidateRow = -8 : Exit Function
        ElseIf (Ret.TypeIndex = 12) And (Ret.SubTypeIndex = 2) And (Ret.ParamIndex < 7) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrGroupMismatch())
            ValidateRow = -8 : Exit Function
        End If

        ' IndexOf returns -1 when TypeIndex is not listed. Kind 17 is forced to a non-negative ID,
        ' so its cell 6 is always processed when kind and count are positive.
        ID = Array.IndexOf(_visibleColumnIds, Ret.TypeIndex)
        If Ret.TypeIndex = 17 Then ID = 17

        If Ret.TypeIndex > 0 And Ret.SubTypeIndex > 0 And ID >= 0 Then
            If IsNothing(dtgSetAdd.Rows(i).Cells(6).Value) Then dtgSetAdd.Rows(i).Cells(6).Value = UiStrings.DefaultBlank()
            ' The text is trimmed before separators are normalized. Text that IsNumeric rejects
            ' leaves numericValue at 0, so it counts as non-positive below.
            TmpStr = dtgSetAdd.Rows(i).Cells(6).Value.ToString.Trim
            TmpStr = Replace(TmpStr, UiStrings.AltSeparator1(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
            TmpStr = Replace(TmpStr, UiStrings.AltSeparator2(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
            TmpStr = Replace(TmpStr, UiStrings.AltSeparator3(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
            numericValue = 0
            If IsNumeric(TmpStr) Then numericValue = Val(TmpStr)
            ' The cell text is replaced here, but numericValue still holds the number typed, and the next
            ' check needs it to be positive.
            If (Ret.TypeIndex = 4) And (Ret.ParamIndex = 4) Then
                TmpStr = UiStrings.PathValueText()
            End If
            ' For kinds 4, 5 and 7, a non-positive or non-numeric cell 6 fails with -8 when
            ' ParamIndex is 4. For any other option the cell is cleared to DefaultBlank.
            If ((Ret.TypeIndex = 4) Or (Ret.TypeIndex = 5) Or (Ret.TypeIndex = 7)) And (numericValue <= 0) Then
                If Ret.ParamIndex = 4 Then
                    AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrModifierMissing())
                    ValidateRow = -8 : Exit Function
                Else
                    TmpStr = UiStrings.DefaultBlank()
                End If
            End If

            ' Kind 12 with count 2 and option 7 turns isPrimaryOption on here even when the option
            ' list said otherwise, so the link stays text and cell 8 must hold a pair. The value
            ' is rounded down to a multiple of 16, e.g. 37 to 32. Any other option stores 0.
            If (Ret.TypeIndex = 12) And (Ret.SubTypeIndex = 2) Then
                If Ret.ParamIndex = 7 Then
                    isPrimaryOption = True
                    numericValue = ValueConverter.ParseUInt(TmpStr)
                    numericValue = (numericValue \ 16) * 16
                Else : numericValue = 0
                End If
            End If
            ' Text containing a separator is stored as text, and anything else is stored as the
            ' number in numericValue.
            If InStr(TmpStr, UiStrings.Separator()) > 0 Then
                Ret.BlockStart = TmpStr
            Else : Ret.BlockStart = numericValue
            End If
            ' The cell gets TmpStr, not numericValue, so after 37 is rounded to 32 the cell still
            ' shows the typed text while BlockStart holds 32.
            dtgSetAdd.Rows(i).Cells(6).Value = TmpStr
        Else
            ' Rows whose kind or count is 0, or whose kind is not listed, clear cell 6 and store
            ' 0.
            Ret.BlockStart = 0
            dtgSetAdd.Rows(i).Cells(6).Value = UiStrings.DefaultBlank()
        End If

        ' The link in cell 7 is needed only when kind and count are both positive. Missing or
        ' NotDefined text fails with -9. Other rows get NotDefined in cell 7, and BlockEnd is left
        ' unset.
        If Ret.TypeIndex > 0 And Ret.SubTypeIndex > 0 Then
            If IsNothing(dtgSetAdd.Rows(i).Cells(7).Value) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLinkMissing())
                ValidateRow = -9 : Exit Function
            End If

            If (Trim(dtgSetAdd.Rows(i).Cells(7).Value.ToString) = UiStrings.NotDefined()) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLinkMissing())
                ValidateRow = -9 : Exit Function
            End If

            ' The text is trimmed between the first and second Replace, so spaces left around the
            ' first separator change are also removed.
            TmpStr = Replace(dtgSetAdd.Rows(i).Cells(7).Value.ToString, UiStrings.AltSeparator1(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
            TmpStr = Replace(TmpStr.Trim, UiStrings.AltSeparator2(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
            TmpStr = Replace(TmpStr, UiStrings.AltSeparator3(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
            ' Prefix decoding runs only for text that AppState.IsNumericValue(TmpStr, True, False)
            ' rejects. The first character is upper-cased and tested against the prefix letters,
            ' and the rest of the text carries the value.
            If Not isPrimaryOption Then
                If (Ret.TypeIndex = 2) And (Not AppState.IsNumericValue(TmpStr, True, False)) Then
                    ReDim parts(1)
                    parts(0) = UCase(Mid(TmpStr, 1, 1))
                    parts(1) = UiStrings.NotDefined()
                    ' For kind 2, prefixes A and B take the rest as a number, while C, D and E
                    ' parse it with ParseUInt. Other letters leave parts(1) at NotDefined and go
                    ' to the else branch.
                    If (parts(0) = UiStrings.PrefixA()) Or (parts(0) = UiStrings.PrefixB()) Then
                        parts(1) = Mid(TmpStr, 2, Len(TmpStr) - 1)
                    ElseIf (parts(0) = UiStrings.PrefixC()) Or (parts(0) = UiStrings.PrefixD()) Or (parts(0) = UiStrings.PrefixE()) Then
                        parts(1) = ValueConverter.ParseUInt(Mid(TmpStr, 2, Len(TmpStr) - 1))
                    End If
                    If parts(1) <> UiStrings.NotDefined() Then
                        numericValue = Val(parts(1))
                        ' The number is split into a value and a sub-value by 16, e.g. 37 gives 2
                        ' and 5, joined by Separator, while 32 gives just 2 because the sub-value
                        ' 0 is left off.
                        TmpStr = (numericValue \ 16).ToString : If (numericValue Mod 16) <> 0 Then TmpStr += UiStrings.Separator() + (numericValue Mod 16).ToString
                    Else
                        ' With no number from the prefixes above, prefix F is parsed with
                        ' ParseUInt. Any other first character is simply dropped.
                        If parts(0) = UiStrings.PrefixF() Then
                            TmpStr = ValueConverter.ParseUInt(Mid(TmpStr, 2, Len(TmpStr) - 1)).ToString
                        Else
                            TmpStr = Mid(TmpStr, 2, Len(TmpStr) - 1)
                        End If
                    End If
                ElseIf (Ret.TypeIndex = 9) And (Not AppState.IsNumericValue(TmpStr, True, False)) Then
                    ReDim parts(1)
                    parts(0) = UCase(Mid(TmpStr, 1, 1))
                    ' For kind 9, prefixes E and F are parsed with ParseUInt. Any other first
                    ' character is dropped and the rest kept as typed.
                    If (parts(0) = UiStrings.PrefixE()) Or (parts(0) = UiStrings.PrefixF()) Then
                        TmpStr = ValueConverter.ParseUInt(Mid(TmpStr, 2, Len(TmpStr) - 1)).ToString
                    Else
                        TmpStr = Mid(TmpStr, 2, Len(TmpStr) - 1)
                    End If
                ElseIf (Ret.TypeIndex = 11) And (Not AppState.IsNumericValue(TmpStr, True, False)) Then
                    ReDim parts(1)
                    parts(0) = UCase(Mid(TmpStr, 1, 1))
                    ' For kind 11, prefixes G and F turn the 1-based number into 0-based, e.g. 5
                    ' gives 4. Prefixes H, I, A, J, K and L subtract 1 and then split by 16, e.g.
                    ' 18 becomes 17, which gives 1 and 1. Other letters leave the text as it was.
                    If (parts(0) = UiStrings.PrefixG()) Or (parts(0) = UiStrings.PrefixF()) Then
                        parts(1) = Mid(TmpStr, 2, Len(TmpStr) - 1)
                        numericValue = CInt(Val(parts(1))) - 1
                        TmpStr = numericValue.ToString
                    ElseIf (parts(0) = UiStrings.PrefixH()) Or (parts(0) = UiStrings.PrefixI()) Or (parts(0) = UiStrings.PrefixA()) Or (parts(0) = UiStrings.PrefixJ()) Or (parts(0) = UiStrings.PrefixK()) Or (parts(0) = UiStrings.PrefixL()) Then
                        parts(1) = Mid(TmpStr, 2, Len(TmpStr) - 1)
                        numericValue = CInt(Val(parts(1))) - 1
                        TmpStr = (numericValue \ 16).ToString : If (numericValue Mod 16) <> 0 Then TmpStr += UiStrings.Separator() + (numericValue Mod 16).ToString
                    End If
                End If

                ' Exactly two parts mark a value and sub-value pair. The sub-value must lie in 0
                ' to 15, or 0 to 7 for _smallRangeKinds, and numericValue = -1 keeps the link as text.
                ' Anything else is read as one number.
                parts = Split(TmpStr, UiStrings.Separator())
                ' Text with no separator reads as one number. Text with three or more parts also
                ' takes this branch, and Val reads only its leading digits.
                If UBound(parts) <> 1 Then
                    numericValue = Val(TmpStr)
                Else
                    tmpInt = 15
                    ' With the default limit of 15, a sub-value of 9 is accepted. For a kind
                    ' listed in _smallRangeKinds the same 9 fails with -9.
                    If Array.IndexOf(_smallRangeKinds, Ret.TypeIndex) >= 0 Then tmpInt = 7
                    If (Val(parts(1)) < 0) Or (Val(parts(1)) > tmpInt) Then
                        AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrSubValueRange())
                        ValidateRow = -9 : Exit Function
                    Else
                        numericValue = -1
                    End If
                End If
            End If

            ' Overrides numericValue from above. The stripped text is parsed and rounded down to a
            ' multiple of 16, e.g. 37 to 32, so the link is stored as that number unless isPrimaryOption is
            ' set.
            If Ret.TypeIndex = 12 And Ret.SubTypeIndex = 1 And Ret.ParamIndex = 6 Then
                TmpStr = Replace(TmpStr, UiStrings.StripText1(), UiStrings.NotDefined(), 1, -1, vbBinaryCompare)
                TmpStr = Replace(TmpStr, UiStrings.StripText2(), UiStrings.NotDefined(), 1, -1, vbBinaryCompare)
                numericValue = ValueConverter.ParseUInt(TmpStr)
                numericValue = (numericValue \ 16) * 16
            End If
            ' When isPrimaryOption is set, the decoding above was skipped, so numericValue may
            ' still hold the cell 6 result. BlockEnd then takes the text and that number goes
            ' unused.
            If isPrimaryOption Or (numericValue < 0) Then
                Ret.BlockEnd = TmpStr
            Else : Ret.BlockEnd = numericValue
            End If
        Else
            TmpStr = UiStrings.NotDefined()
        End If
        ' Cell 7 is always rewritten, either with the normalized link text or with NotDefined when
        ' no link applies.
        dtgSetAdd.Rows(i).Cells(7).Value = TmpStr

        ' Chooses the row that holds the pair's value cells: an even row uses itself and an odd
        ' row uses the one above, e.g. i = 5 reads row 4. Messages below name that row as
        ' numericValue + 1.
        If Ret.OffsetFlag > 0 Then numericValue = i Else numericValue = i - 1

        If IsNothing(dtgSetAdd.Rows(numericValue).Cells(8).Value) Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(numericValue + 1) & UiStrings.ErrValueMissing())
            ValidateRow = -10 : Exit Function
        End If
        If Trim(dtgSetAdd.Rows(numericValue).Cells(8).Value.ToString) = UiStrings.NotDefined() Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(numericValue + 1) & UiStrings.ErrValueInvalid())
            ValidateRow = -10 : Exit Function
        End If
        ' The value text is normalized like the other cells. Only the first part is checked for a
        ' negative value, and Val reads a missing or non-numeric first part as 0.
        TmpStr = Replace(dtgSetAdd.Rows(numericValue).Cells(8).Value.ToString, UiStrings.AltSeparator1(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
        TmpStr = Replace(TmpStr.Trim, UiStrings.AltSeparator2(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
        Ret.Offset = Replace(TmpStr, UiStrings.AltSeparator3(), UiStrings.Separator(), 1, -1, vbBinaryCompare)
        parts = Split(Ret.Offset, UiStrings.Separator())
        If Val(parts(0)) < 0 Then
            AddInfor(2, i, UiStrings.RowPrefix() & CStr(numericValue + 1) & UiStrings.ErrValueInvalid())
            ValidateRow = -10 : Exit Function
        End If

        ' For primary options the value must be a pair. Its second part must be 0 to 8, or 10, 12
        ' or 14, so 9 fails with -10 and 12 passes.
        If isPrimaryOption Then
            If UBound(parts) <> 1 Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(numericValue + 1) & UiStrings.ErrValuePairRequired())
                ValidateRow = -10 : Exit Function
            Else
                tmpInt = Val(parts(1))
                If (tmpInt < 0) Or ((tmpInt > 8) And (tmpInt <> 10) And (tmpInt <> 12) And (tmpInt <> 14)) Then
                    AddInfor(2, i, UiStrings.RowPrefix() & CStr(numericValue + 1) & UiStrings.ErrValuePairRange())
                    ValidateRow = -10 : Exit Function
                End If
            End If
        End If

        ' The first part is made even unless the kind is in _smallRangeKinds: 7 becomes 6, and 1
        ' would become 0, so it is set to 2. An even 0 stays 0.
        tmpInt = Val(parts(0))
        If ((tmpInt Mod 2) > 0) And (Array.IndexOf(_smallRangeKinds, Ret.TypeIndex) < 0) Then
            tmpInt -= 1
            If tmpInt <= 0 Then tmpInt = 2
        End If
        ' For a primary pair whose second part is not 0, 6, 7 or 10, the first part is raised to
        ' at least the grid step and rounded down to a multiple of it. With a step of 4, 10
        ' becomes 8 and 2 becomes 4.
        If (isPrimaryOption) Then
            If (Val(parts(1)) <> 0) And (Val(parts(1)) <> 10) And (Val(parts(1)) <> 6) And (Val(parts(1)) <> 7) Then
                ID = AppState.GetGridStep(parts(1))
                If (tmpInt < ID) Then tmpInt = ID
                If (tmpInt Mod ID) > 0 Then tmpInt -= (tmpInt Mod ID)
            End If
        End If
        parts(0) = tmpInt.ToString

        ' Only the first two parts are kept, so any third part typed into cell 8 is dropped from
        ' Ret.Offset and from the cell.
        If UBound(parts) >= 1 Then
            Ret.Offset = parts(0) + UiStrings.Separator() + parts(1)
        Else : Ret.Offset = parts(0)
        End If
        ' The cleaned value goes back to the pair's value row, so checking an odd row also
        ' rewrites cell 8 of the even row above it.
        dtgSetAdd.Rows(numericValue).Cells(8).Value = Ret.Offset

        ' For kind 16 with ParamIndex up to 2, the whole-number part of the value sets a lower
        ' bound on Ret.Channel, e.g. an offset of 48 raises a name value of 44 to 48, and cell 4
        ' shows the change.
        If (Ret.TypeIndex = 16) And (Ret.ParamIndex <= 2) AndAlso Fix(Val(Ret.Offset)) > Ret.Channel Then
            Ret.Channel = Fix(Val(Ret.Offset))
            dtgSetAdd.Rows(i).Cells(4).Value = Ret.Channel
        End If

        ' The length also comes from the pair's even row. An empty cell is filled with 0, and Val
        ' reads non-numeric text as 0.
        If Ret.OffsetFlag > 0 Then
            If IsNothing(dtgSetAdd.Rows(i).Cells(9).Value) Then dtgSetAdd.Rows(i).Cells(9).Value = 0
            TmpStr = dtgSetAdd.Rows(i).Cells(9).Value.ToString
        Else
            If IsNothing(dtgSetAdd.Rows(i - 1).Cells(9).Value) Then dtgSetAdd.Rows(i - 1).Cells(9).Value = 0
            TmpStr = dtgSetAdd.Rows(i - 1).Cells(9).Value.ToString
        End If
        Ret.OffsetLength = Val(TmpStr.Trim)

        ' The level list and minutes apply only up to MaxEntryNameIndex. Longer durations store
        ' NotDefined in both cells.
        If Ret.NameIndex <= AppState.MaxEntryNameIndex Then
            If IsNothing(dtgSetAdd.Rows(i).Cells(10).Value) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelInvalid())
                ValidateRow = -17 : Exit Function
            End If
            ' GetLevel returns 0 on success. Status -1 and -2 give different messages, and any
            ' other non-zero status is let through.
            numericValue = AppState.GetLevel(dtgSetAdd.Rows(i).Cells(10).Value.ToString, Ret.EntryAddress)
            If numericValue <> 0 Then
                If numericValue = -1 Then
                    AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelInvalid())
                    ValidateRow = -17 : Exit Function
                ElseIf numericValue = -2 Then
                    AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelSeparator())
                    ValidateRow = -17 : Exit Function
                End If
            End If
            ' The address is written before the reserved-value checks, so a rejected address stays
            ' visible in the cell.
            dtgSetAdd.Rows(i).Cells(10).Value = Ret.EntryAddress
            ' Entries 2 and 4 of catalog group 0 are always refused. The matching entries of
            ' groups 1 and 2 are refused only while entry 0 of that group reads as a positive
            ' number. Every refusal returns -17.
            If Ret.EntryAddress = Catalog.Groups(0).Entries(2).Value.ToString Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelConflict1())
                ValidateRow = -17 : Exit Function
            End If
            If Ret.EntryAddress = Catalog.Groups(0).Entries(4).Value.ToString Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelConflict2())
                ValidateRow = -17 : Exit Function
            End If
            If (Ret.EntryAddress = Catalog.Groups(1).Entries(2).Value.ToString) And (Val(Catalog.Groups(1).Entries(0).Value) > 0) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelConflict3())
                ValidateRow = -17 : Exit Function
            End If
            If (Ret.EntryAddress = Catalog.Groups(1).Entries(4).Value.ToString) And (Val(Catalog.Groups(1).Entries(0).Value) > 0) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelConflict4())
                ValidateRow = -17 : Exit Function
            End If
            If (Ret.EntryAddress = Catalog.Groups(2).Entries(2).Value.ToString) And (Val(Catalog.Groups(2).Entries(0).Value) > 0) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelConflict5())
                ValidateRow = -17 : Exit Function
            End If
            If (Ret.EntryAddress = Catalog.Groups(2).Entries(4).Value.ToString) And (Val(Catalog.Groups(2).Entries(0).Value) > 0) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLevelConflict6())
                ValidateRow = -17 : Exit Function
            End If
            dtgSetAdd.Rows(i).Cells(10).Value = Ret.EntryAddress

            ' An empty minutes cell takes DefaultMinutes. A value reading as zero or less,
            ' including text, fails with -18.
            If IsNothing(dtgSetAdd.Rows(i).Cells(11).Value) Then
                dtgSetAdd.Rows(i).Cells(11).Value = UiStrings.DefaultMinutes()
            End If
            If Val(dtgSetAdd.Rows(i).Cells(11).Value) <= 0 Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrMinutesInvalid())
                ValidateRow = -18 : Exit Function
            End If
        Else
            ' These NotDefined values feed the two lines below, so EntryAddress becomes trimmed
            ' NotDefined and EntryType is Val of that text.
            dtgSetAdd.Rows(i).Cells(10).Value = UiStrings.NotDefined()
            dtgSetAdd.Rows(i).Cells(11).Value = UiStrings.NotDefined()
        End If

        Ret.EntryAddress = Trim(dtgSetAdd.Rows(i).Cells(10).Value.ToString)

        Ret.EntryType = Val(dtgSetAdd.Rows(i).Cells(11).Value.ToString.Trim)

        If IsNothing(dtgSetAdd.Rows(i).Cells(12).Value) Then
            dtgSetAdd.Rows(i).Cells(12).Value = UiStrings.DefaultBlank()
        End If
        ' NotDefined in cell 12 resets the cell to 0 and returns -19 without calling AddInfor,
        ' unlike the other failures.
        If (Trim(CStr(dtgSetAdd.Rows(i).Cells(12).Value)) = UiStrings.NotDefined()) Then
            dtgSetAdd.Rows(i).Cells(12).Value = 0
            ValidateRow = -19 : Exit Function
        End If
        Ret.DisplayFlag = Val(dtgSetAdd.Rows(i).Cells(12).Value)

        If IsNothing(dtgSetAdd.Rows(i).Cells(13).Value) Then
            dtgSetAdd.Rows(i).Cells(13).Value = UiStrings.DefaultBlank()
        End If

        ' For kinds 4, 5 and 7 cell 13 must not be NotDefined. Kind 4 with count 1 gets the
        ' code-specific message, and every case returns -20.
        If (Ret.TypeIndex = 4 Or Ret.TypeIndex = 5 Or Ret.TypeIndex = 7) AndAlso _
           (Trim(CStr(dtgSetAdd.Rows(i).Cells(13).Value)) = UiStrings.NotDefined()) Then
            If Not (Ret.TypeIndex = 4) Or Not (Ret.SubTypeIndex = 1) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLeftMissing())
            Else : AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrLeftCodeMissing())
            End If
            ValidateRow = -20 : Exit Function
        End If
        If Not (Ret.TypeIndex = 4) Or Not (Ret.SubTypeIndex = 1) Then
            Ret.HighValue = Val(dtgSetAdd.Rows(i).Cells(13).Value)
        Else
            ' In code form, values below 9999 are multiplied by 100, e.g. 12 becomes 1200. The
            ' text is then padded with PadText and cut to four characters, and its two halves are
            ' parsed separately and combined as first * 100 + second. When the first half equals
            ' RawCodePrefix, all four characters are read with Val.
            codeValue = Val(dtgSetAdd.Rows(i).Cells(13).Value)
            If codeValue < 9999 Then codeValue *= 100
            TmpStr = Mid(codeValue.ToString + UiStrings.PadText(), 1, 4)
            If (Mid(TmpStr, 1, 2)) <> UiStrings.RawCodePrefix() Then numericValue = ValueConverter.ParseUInt(Mid(TmpStr, 1, 2)) * 100 + ValueConverter.ParseUInt(CDbl(Mid(TmpStr, 3, 2))) Else numericValue = Val(TmpStr)
            Ret.HighValue = numericValue
        End If
        dtgSetAdd.Rows(i).Cells(13).Value = Ret.HighValue.ToString

        If IsNothing(dtgSetAdd.Rows(i).Cells(14).Value) Then
            dtgSetAdd.Rows(i).Cells(14).Value = UiStrings.DefaultBlank()
        End If

        ' The double negation is true exactly for kinds 4, 5 and 7. Cell 14 then follows the same
        ' rules as cell 13 and returns -21.
        If Not (Not (Ret.TypeIndex = 4) And Not (Ret.TypeIndex = 5) And Not (Ret.TypeIndex = 7)) AndAlso _
           (Trim(CStr(dtgSetAdd.Rows(i).Cells(14).Value)) = UiStrings.NotDefined()) Then
            If Not (Ret.TypeIndex = 4) Or Not (Ret.SubTypeIndex = 1) Then
                AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrRightMissing())
            Else : AddInfor(2, i, UiStrings.RowPrefix() & CStr(i + 1) & UiStrings.ErrRightCodeMissing())
            End If
            ValidateRow = -21 : Exit Function
        End If
        If Not (Ret.TypeIndex = 4) Or Not (Ret.SubTypeIndex = 1) Then
            Ret.LowValue = Val(dtgSetAdd.Rows(i).Cells(14).Value)
        Else
            codeValue = Val(dtgSetAdd.Rows(i).Cells(14).Value)
            If codeValue < 9999 Then codeValue *= 100
            TmpStr = Mid(codeValue.ToString + UiStrings.PadText(), 1, 4)
            If (Mid(TmpStr, 1, 2)) <> UiStrings.RawCodePrefix() Then numericValue = ValueConverter.ParseUInt(Mid(TmpStr, 1, 2)) * 100 + ValueConverter.ParseUInt(Mid(TmpStr, 3, 2)) Else numericValue = Val(TmpStr)
            Ret.LowValue = numericValue
        End If
        dtgSetAdd.Rows(i).Cells(14).Value = Ret.LowValue.ToString

        ' The comment is stored trimmed and shown with two leading spaces. Checking the row again
        ' trims it first, so the spaces do not pile up.
        Ret.Comment = Trim(dtgSetAdd.Rows(i).Cells(15).Value)
        If Trim(Ret.Comment).Length > 0 Then
            dtgSetAdd.Rows(i).Cells(15).Value = Space(2) + Ret.Comment
        End If

        ' Result is assigned only here, after every check has passed.
        Result = Ret
        ValidateRow = 0
    End Function

End Class
End Namespace
