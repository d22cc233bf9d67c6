' Turns one parameter row's text into its grid record, changing record in place through ByRef.
' Leading bracket tags are normalized, recognized by record.Kind, stripped from record.Text and
' folded into record.Code. Tag values go in the low byte and a second value times 256 goes in the
' high byte. The remaining text is then checked for text-list and formula prefixes. A negative
' result means a row message was posted through AddInfor, and record has already been changed by
' then.
Imports Core
Imports Resources

Namespace ParameterManager
    Partial Public Class frmMain
        Inherits Form

        Private Function ParseParameter(ByVal lineIndex As Integer,
       ByVal paramText As String,
       ByRef record As AppState.GridRecord) As Integer

            Dim number As Integer = 0
            Dim prefixLength As Integer = 0

            ' Normalization runs only when the text starts with one of the two opening-bracket
            ' forms. This lets the fixed-position close-bracket checks below work on full-width
            ' input, while untagged text is left unchanged.
            If UCase(Mid(paramText, 1, 1)) = UiStrings.TagOpenBracket() Or
                UCase(Mid(paramText, 1, 1)) = UiStrings.TagOpenBracketFullWidth() Then

                paramText = Replace(paramText, UiStrings.FullWidthOpenBracket(), UiStrings.OpenBracketText(), Start:=1, Compare:=CompareMethod.Binary)
                paramText = Replace(paramText, UiStrings.FullWidthColon(), UiStrings.ColonText(), Start:=1, Compare:=CompareMethod.Binary)
                paramText = Replace(paramText, UiStrings.FullWidthComma(), UiStrings.CommaText(), Start:=1, Compare:=CompareMethod.Binary)
                paramText = Replace(paramText, UiStrings.FullWidthCloseBracket(), UiStrings.TagCloseBracket(), Start:=1, Compare:=CompareMethod.Binary)
            End If
            record.Text = paramText

            ' Kinds 0 and 6 never take these tags. Both tests read paramText rather than
            ' record.Text, so they match the normalized input. The codes 51200 and 51456 are
            ' 200*256 and 201*256, so the value lands in the high byte.
            If (record.Kind <> 0) And (record.Kind <> 6) Then
                If UCase(Mid(paramText, 1, 7)) = UiStrings.EventTagPrefix() Then
                    record.Code = 51200
                    If Len(paramText) > 7 Then
                        record.Text = Mid(paramText, 8, Len(paramText) - 7).Trim
                    Else
                        record.Text = UiStrings.SkippedOptionText()
                    End If
                End If
                If UCase(Mid(paramText, 1, 7)) = UiStrings.AlarmTagPrefix() Then
                    record.Code = 51456
                    If Len(paramText) > 7 Then
                        record.Text = Mid(paramText, 8, Len(paramText) - 7).Trim
                    Else
                        record.Text = UiStrings.SkippedOptionText()
                    End If
                End If
            End If

            ' The mode tag's two digits are at positions 7 and 8, with the close bracket at 9. Val
            ' gives 0 for a non-digit, so digits 1 and 2 give 12 and Code 3072. A match overwrites
            ' any Code set above instead of adding to it.
            If (record.Kind <> 0) And (record.Kind <> 6) And (record.Kind <> 7) Then
                If UCase(Mid(paramText, 1, 6)) = UiStrings.ModeTagPrefix() _
                    And Mid(paramText, 9, 1) = UiStrings.TagCloseBracket() Then

                    number = Val(Mid(paramText, 7, 1)) * 10 + Val(Mid(paramText, 8, 1))
                    record.Code = number * 256
                    If Len(paramText) > 9 Then
                        record.Text = Mid(paramText, 10, Len(paramText) - 9).Trim
                    Else
                        record.Text = UiStrings.SkippedOptionText()
                    End If
                End If
            End If

            ' Kind 6 rebuilds Code from zero, so the caller's value is dropped. Each tag test
            ' reads the text the previous step left, so both tags are taken only in
            ' address-then-zone order.
            If record.Kind = 6 Then
                number = 0
                prefixLength = 0

                record.Code = 0
                paramText = record.Text
                If UCase(Mid(paramText, 1, 6)) = UiStrings.AddrTagPrefix() And
                    Mid(paramText, 8, 1) = UiStrings.TagCloseBracket() Then
                    number = Val(Mid(paramText, 7, 1))
                    If number < 0 Or number > 9 Then number = 0
                    prefixLength = 8
                    record.Code += number
                    If Len(paramText) > prefixLength Then
                        record.Text = Mid$(paramText, prefixLength + 1, Len(paramText) - prefixLength).Trim
                    Else
                        record.Text = UiStrings.SkippedOptionText()
                    End If
                End If
                paramText = record.Text
                If UCase(Mid(paramText, 1, 6)) = UiStrings.ZoneTagPrefix() _
                    And Mid(paramText, 8, 1) = UiStrings.TagCloseBracket() Then
                    number = Val(Mid(paramText, 7, 1)) * 10
                    ' A zone digit of 0 or a non-digit adds nothing, so only 10 to 90 reach the
                    ' low byte, above the address range of 0 to 9.
                    If number < 10 Or number > 90 Then number = 0
                    prefixLength = 8
                    record.Code += number
                    If Len(paramText) > prefixLength Then
                        record.Text = Mid$(paramText, prefixLength + 1, Len(paramText) - prefixLength).Trim
                    Else
                        record.Text = UiStrings.SkippedOptionText()
                    End If
                End If
                ' The remaining text fills the high byte, capped at 255. If it is not positive,
                ' the low byte of LocalLinkCode is used. For example, 3 + 40 + 12 * 256 gives 3115.
                number = AppState.HostNumber(record.Text)
                If number > 255 Then number = 255
                If number > 0 Then
                    record.Code += number * 256
                Else
                    record.Code += (AppState.LocalLinkCode Mod 256) * 256
                End If
            End If

            ' The unit tag is tested on the normalized input and replaces Code with the unit
            ' digit. Without the tag, Code keeps its earlier value and the host number is added on
            ' top.
            If record.Kind = 7 Then
                If UCase(Mid(paramText, 1, 6)) = UiStrings.UnitTagPrefix() And
                    Mid(paramText, 8, 1) = UiStrings.TagCloseBracket() Then
                    number = Val(Mid(paramText, 7, 1))
                    record.Code = number
                    If Len(paramText) > 8 Then
                        record.Text = Mid(paramText, 9, Len(paramText) - 8).Trim
                    Else
                        record.Text = UiStrings.SkippedOptionText()
                    End If
                End If
                number = AppState.HostNumber(record.Text)
                ' The host number is clamped to 1..64 before going into the high byte, so unit
                ' digit 3 with host number 70 gives 3 + 64*256 = 16387.
                If number < 1 Then number = 1
                If number > 64 Then number = 64
                record.Code += number * 256
            End If

            ' Texts of two characters or fewer skip these checks. Messages use the 1-based row
            ' number lineIndex + 1.
            If Len(record.Text.ToString) > 2 Then
                paramText = Mid(record.Text.ToString, 1, 2)
                If paramText = UiStrings.TextListPrefix() _
                    And InStr(record.Text.ToString, UiStrings.ColonText()) <= 0 Then
                    AddInfor(2, lineIndex, UiStrings.RowPrefix() & (lineIndex + 1) & UiStrings.TextListNeedsPairsMessage())
                    Return -1
                End If

                If (paramText = UiStrings.RFormulaPrefix() _
                    Or paramText = UiStrings.WFormulaPrefix() _
                    Or paramText = UiStrings.AFormulaPrefix() _
                    Or paramText = UiStrings.LFormulaPrefix() _
                    Or paramText = UiStrings.HFormulaPrefix() _
                    Or paramText = UiStrings.DFormulaPrefix() _
                    Or paramText = UiStrings.YFormulaPrefix()) Then
                    ' YFormulaPrefix is accepted in any mode. The others are rejected when Kind is
                    ' below 1 or equal to 6.
                    If (paramText <> UiStrings.YFormulaPrefix()) And (record.Kind < 1 Or record.Kind = 6) Then
                        AddInfor(2, lineIndex, UiStrings.RowPrefix() & (lineIndex + 1) & UiStrings.FormulaNotAllowedMessage())
                        Return -2
                    End If
                    If InStr(record.Text.ToString, UiStrings.FormulaVariableName()) <= 0 Then
                        AddInfor(2, lineIndex, UiStrings.RowPrefix() & (lineIndex + 1) & UiStrings.FormulaVariableMissingMessage())
                        Return -3
                    End If
                End If
            End If
            ' A row with no recognized tag still succeeds, because only the prefix checks above
            ' return errors.
            Return 0
        End Function
    End Class
End Namespace
