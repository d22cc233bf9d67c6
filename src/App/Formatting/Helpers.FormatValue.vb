' Turns a value and a separate minor part into display text, with the layout chosen by a type code
' and a level. One Select Case picks among a few shapes: major alone, major and minor joined by a
' separator resource string, both packed into one number as major*16+minor, a plain sum, or the
' raw text of value. Every format pattern and separator comes from ResourceStrings.GetString.
' Types 2, 3 and 17 also read Channels(n).Major to choose between numeric formatting and passing
' the text through.
Namespace App.Formatting
Partial Module Helpers

#Region "Declarations"
#End Region

    ''' <summary>
    ''' majorOnly is read through Val, so any argument Val turns into a nonzero number means major
    ''' only; the default 3 does that, so callers must pass 0 to get the minor part. value must not
    ''' be Nothing, since value.ToString is reached for every type.
    ''' </summary>
    Public Function FormatValue(ByVal valueType As Integer, ByVal level As Integer, ByVal value As Object, ByVal minor As UInt16, Optional ByVal majorOnly As Object = 3) As String

        Dim result As String
        Dim minorValue As Integer = minor
        ' Zeroing minorValue here means branches that ignore majorOnly still see a zero minor
        ' part; for example, type 8 with the default majorOnly prints major, the separator and a
        ' formatted 0.
        If Val(majorOnly) Then minorValue = 0

        Dim major As UInt32
        ' For every type but 16, major is value's text run through Val and then ConvertNumber;
        ' type 16 leaves major at 0 because that branch returns only the text.
        If valueType <> 16 Then major = NumberUtil.NumericConverter.ConvertNumber((Val(value.ToString())))

        Select Case valueType
            Case 1
                If level >= 4 Then
                    If Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                Else
                    If level >= 2 Then
                        ' Packs both parts into one number: major 3 and minor 5 give 3*16+5 = 53,
                        ' while the default majorOnly gives 48 because minorValue was zeroed.
                        result = Format(major * 16 + minorValue, ResourceStrings.ResourceStrings.GetString(77046))
                    Else
                        ' Below level 2 the packed value is written in octal digits and read back
                        ' as decimal: 53 becomes "65" through Oct, Val gives 65, and that number
                        ' is formatted.
                        result = Format(Val(Oct(major * 16 + minorValue)), ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                End If
            Case 2
                ' A zero Channels(2).Major means format numerically by level; any other value
                ' returns value's text unchanged.
                If Channels(2).Major = 0 Then
                    If level < 2 Then
                        If Val(majorOnly) = 0 Then
                            result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                        Else
                            result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                        End If
                    Else
                        ' Levels 2, 3 and 6 use the packed form; levels 4, 5 and 7 or higher fall
                        ' to the branch that uses pattern 77060 instead of 77046.
                        If (level = 2) Or (level = 3) Or (level = 6) Then
                            result = Format(major * 16 + minorValue, ResourceStrings.ResourceStrings.GetString(77046))
                        Else
                            If Val(majorOnly) = 0 Then
                                result = Format(major, ResourceStrings.ResourceStrings.GetString(77060)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                            Else
                                result = Format(major, ResourceStrings.ResourceStrings.GetString(77060))
                            End If
                        End If
                    End If
                Else
                    result = value.ToString
                End If
            Case 3
                If Channels(3).Major = 0 Then
                    If Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                Else
                    result = value.ToString
                End If
            Case 4
                If Val(majorOnly) = 0 Then
                    ' Types 4, 5 and 7 join major, the separator and minorValue into text and
                    ' re-parse it with Val, so the result is whatever leading number Val reads
                    ' from that text, formatted with pattern 77076.
                    result = Format(Val(major & ResourceStrings.ResourceStrings.GetString(1264) & minorValue), ResourceStrings.ResourceStrings.GetString(77076))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 5
                If Val(majorOnly) = 0 Then
                    result = Format(Val(major & ResourceStrings.ResourceStrings.GetString(1264) & minorValue), ResourceStrings.ResourceStrings.GetString(77076))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 6
                ' Levels 1 and below show only major, even when majorOnly is 0.
                If level > 1 And Val(majorOnly) = 0 Then
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 7
                If Val(majorOnly) = 0 Then
                    result = Format(Val(major & ResourceStrings.ResourceStrings.GetString(1264) & minorValue), ResourceStrings.ResourceStrings.GetString(77076))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 8
                ' Type 8 ignores level, and majorOnly affects it only through the zeroing of
                ' minorValue above.
                result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
            Case 10
                ' Type 10 shows major, with minor, from level 4 up and the packed form below; type
                ' 11 is the same with its cutoff at level 6.
                If level >= 4 Then
                    If Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                Else
                    result = Format(major * 16 + minorValue, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 11
                If level >= 6 Then
                    If Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                Else
                    result = Format(major * 16 + minorValue, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 12
                If level < 5 Then
                    ' Below level 5, only levels 3 and 4 show the minor part; levels 2 and under
                    ' show major alone.
                    If (level > 2) And Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                Else
                    ' From level 5 up the parts are added, not packed: major 3 and minor 5 give 8,
                    ' formatted through ToString with pattern 24154.
                    result = (major + minorValue).ToString(ResourceStrings.ResourceStrings.GetString(24154))
                End If
            Case 13
                ' Only level 2 packs for type 13; every other level, including 0 and negatives,
                ' takes the standard major/minor layout.
                If level = 2 Then
                    result = Format(major * 16 + minorValue, ResourceStrings.ResourceStrings.GetString(77046))
                Else
                    If Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                End If
            Case 14
                If Val(majorOnly) = 0 Then
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                End If
            Case 15
                If Val(majorOnly) = 0 Then
                    ' Type 15 is the standard layout with pattern 5282 for the major part.
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(5282)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(5282))
                End If
            Case 16
                ' Type 16 returns value's text directly, since major was never computed for it.
                result = value.ToString
            Case 17
                ' As with types 2 and 3, a nonzero Channels(17).Major skips numeric formatting,
                ' but here one resource string in value's text is replaced by another.
                If Channels(17).Major = 0 Then
                    If Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77060)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77060))
                    End If
                Else
                    result = Replace(value.ToString, ResourceStrings.ResourceStrings.GetString(23612), ResourceStrings.ResourceStrings.GetString(1572))
                End If
            Case 18
                ' At level 0 or below, type 18 does the same text replacement as type 17. Levels 3
                ' and 4 with majorOnly 0 give major and minor. Above level 4 it returns a fixed
                ' resource string whatever the value. Levels 1 and 2, or 3 and 4 with a nonzero
                ' majorOnly, give major alone.
                If level <= 0 Then
                    result = Replace(value.ToString, ResourceStrings.ResourceStrings.GetString(23612), ResourceStrings.ResourceStrings.GetString(1572))
                Else
                    If (level >= 3) And (level <= 4) And Val(majorOnly) = 0 Then
                        result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                    Else
                        If level > 4 Then
                            result = ResourceStrings.ResourceStrings.GetString(626)
                        Else
                            result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                        End If
                    End If
                End If
            Case 19
                If level <= 0 Then
                    ' Type 19 uses major only at level 0 or below; other levels work from
                    ' Val(value) directly, bypassing ConvertNumber.
                    result = major.ToString(ResourceStrings.ResourceStrings.GetString(23578))
                Else
                    If level = 5 Then
                        ' IsNumeric keeps non-numeric text away from FormatShort; such text is
                        ' returned as it is.
                        If IsNumeric(value) Then
                            result = NumberUtil.NumericConverter.FormatShort(Val(value))
                        Else
                            result = value.ToString
                        End If
                    Else
                        result = Format(Val(value), ResourceStrings.ResourceStrings.GetString(77046))
                    End If
                End If
            Case Else
                ' Any type code without its own Case, such as 0, 9 or anything above 19, gets the
                ' standard layout: major, or major, separator and minor when majorOnly is 0.
                If Val(majorOnly) = 0 Then
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046)) & ResourceStrings.ResourceStrings.GetString(1264) & Format(minorValue, ResourceStrings.ResourceStrings.GetString(5420))
                Else
                    result = Format(major, ResourceStrings.ResourceStrings.GetString(77046))
                End If
        End Select

        Return result
    End Function

End Module
End Namespace
