Imports Core
Imports Resources

Namespace ParameterManager
    Partial Public Class frmMain
        Inherits Form

        Private Function ParseParameter(ByVal lineIndex As Integer,
       ByVal p_strCurrenGunCommand As String,
       ByRef record As AppState.GridRecord) As Integer

            Dim CurrenGunCommand As String = p_strCurrenGunCommand
            Dim GunCmdText As Integer = 0
            Dim GunCmdLength As Integer = 0

            ' Only the first character is compared case-insensitively. The replacements below are
            ' binary, so they are case-sensitive, and each one sees the output of the one before
            ' it.
            If UCase(Mid(CurrenGunCommand, 1, 1)) = UiStrings.cwq() Or
                UCase(Mid(CurrenGunCommand, 1, 1)) = UiStrings.brq() Then

                CurrenGunCommand = Replace(CurrenGunCommand, UiStrings.cwr(), UiStrings.cws(), Start:=1, Compare:=CompareMethod.Binary)
                CurrenGunCommand = Replace(CurrenGunCommand, UiStrings.cwt(), UiStrings.cwu(), Start:=1, Compare:=CompareMethod.Binary)
                CurrenGunCommand = Replace(CurrenGunCommand, UiStrings.cwv(), UiStrings.cww(), Start:=1, Compare:=CompareMethod.Binary)
                CurrenGunCommand = Replace(CurrenGunCommand, UiStrings.cwx(), UiStrings.cqt(), Start:=1, Compare:=CompareMethod.Binary)
            End If
            ' The rewritten text is stored even when no prefix below matches. The mode 6 branch
            ' reads it from here.
            record.Text = CurrenGunCommand

            If (record.Kind <> 0) And (record.Kind <> 6) Then
                If UCase(Mid(CurrenGunCommand, 1, 7)) = UiStrings.cqq() Then
                    record.Code = 51200
                    If Len(CurrenGunCommand) > 7 Then
                        record.Text = Mid(CurrenGunCommand, 8, Len(CurrenGunCommand) - 7).Trim
                    Else
                        record.Text = UiStrings.big()
                    End If
                End If
                If UCase(Mid(CurrenGunCommand, 1, 7)) = UiStrings.cqr() Then
                    record.Code = 51456
                    If Len(CurrenGunCommand) > 7 Then
                        record.Text = Mid(CurrenGunCommand, 8, Len(CurrenGunCommand) - 7).Trim
                    Else
                        record.Text = UiStrings.big()
                    End If
                End If
            End If

            If (record.Kind <> 0) And (record.Kind <> 6) And (record.Kind <> 7) Then
                If UCase(Mid(CurrenGunCommand, 1, 6)) = UiStrings.cqs() _
                    And Mid(CurrenGunCommand, 9, 1) = UiStrings.cqt() Then

                    ' Two single digits at positions 7 and 8 give 0 to 99. For example, "4" and
                    ' "2" give 42, and 42 * 256 is 10752.
                    GunCmdText = Val(Mid(CurrenGunCommand, 7, 1)) * 10 + Val(Mid(CurrenGunCommand, 8, 1))
                    record.Code = GunCmdText * 256
                    If Len(CurrenGunCommand) > 9 Then
                        record.Text = Mid(CurrenGunCommand, 10, Len(CurrenGunCommand) - 9).Trim
                    Else
                        record.Text = UiStrings.big()
                    End If
                End If
            End If

            If record.Kind = 6 Then
                GunCmdText = 0
                GunCmdLength = 0

                record.Code = 0
                CurrenGunCommand = record.Text
                ' The low byte is built from two optional prefixes that must appear in this order.
                ' The first gives the units digit and the second, read from what the first left,
                ' gives the tens.
                If UCase(Mid(CurrenGunCommand, 1, 6)) = UiStrings.cqu() And
                    Mid(CurrenGunCommand, 8, 1) = UiStrings.cqt() Then
                    GunCmdText = Val(Mid(CurrenGunCommand, 7, 1))
                    If GunCmdText < 0 Or GunCmdText > 9 Then GunCmdText = 0
                    GunCmdLength = 8
                    record.Code += GunCmdText
                    If Len(CurrenGunCommand) > GunCmdLength Then
                        record.Text = Mid$(CurrenGunCommand, GunCmdLength + 1, Len(CurrenGunCommand) - GunCmdLength).Trim
                    Else
                        record.Text = UiStrings.big()
                    End If
                End If
                CurrenGunCommand = record.Text
                If UCase(Mid(CurrenGunCommand, 1, 6)) = UiStrings.cqw() _
                    And Mid(CurrenGunCommand, 8, 1) = UiStrings.cqt() Then
                    GunCmdText = Val(Mid(CurrenGunCommand, 7, 1)) * 10
                    ' A tens digit of 0 or a non-digit also yields 0.
                    If GunCmdText < 10 Or GunCmdText > 90 Then GunCmdText = 0
                    GunCmdLength = 8
                    record.Code += GunCmdText
                    If Len(CurrenGunCommand) > GunCmdLength Then
                        record.Text = Mid$(CurrenGunCommand, GunCmdLength + 1, Len(CurrenGunCommand) - GunCmdLength).Trim
                    Else
                        record.Text = UiStrings.big()
                    End If
                End If
                ' The remaining text fills the high byte, capped at 255. If it is not positive,
                ' the low byte of LocalLinkCode is used. For example, 3 + 40 + 12 * 256 gives 3115.
                GunCmdText = AppState.HostNumber(record.Text)
                If GunCmdText > 255 Then GunCmdText = 255
                If GunCmdText > 0 Then
                    record.Code += GunCmdText * 256
                Else
                    record.Code += (AppState.LocalLinkCode Mod 256) * 256
                End If
            End If

            If record.Kind = 7 Then
                If UCase(Mid(CurrenGunCommand, 1, 6)) = UiStrings.cqy() And
                    Mid(CurrenGunCommand, 8, 1) = UiStrings.cqt() Then
                    GunCmdText = Val(Mid(CurrenGunCommand, 7, 1))
                    record.Code = GunCmdText
                    If Len(CurrenGunCommand) > 8 Then
                        record.Text = Mid(CurrenGunCommand, 9, Len(CurrenGunCommand) - 8).Trim
                    Else
                        record.Text = UiStrings.big()
                    End If
                End If
                GunCmdText = AppState.HostNumber(record.Text)
                ' The high byte is clamped to 1..64, so an empty or unparsable remainder becomes
                ' 1.
                If GunCmdText < 1 Then GunCmdText = 1
                If GunCmdText > 64 Then GunCmdText = 64
                record.Code += GunCmdText * 256
            End If

            ' Texts of two characters or fewer skip every check below and return 0.
            If Len(record.Text.ToString) > 2 Then
                CurrenGunCommand = Mid(record.Text.ToString, 1, 2)
                If CurrenGunCommand = UiStrings.cwy() _
                    And InStr(record.Text.ToString, UiStrings.cwu()) <= 0 Then
                    ' The message shows the 1-based row number. The negative return identifies
                    ' which check failed.
                    AddInfor(2, lineIndex, UiStrings.csy() & (lineIndex + 1) & UiStrings.cwz())
                    Return -1
                End If

                If (CurrenGunCommand = UiStrings.cxa() _
                    Or CurrenGunCommand = UiStrings.cxb() _
                    Or CurrenGunCommand = UiStrings.cxc() _
                    Or CurrenGunCommand = UiStrings.cqz() _
                    Or CurrenGunCommand = UiStrings.cxd() _
                    Or CurrenGunCommand = UiStrings.cxe() _
                    Or CurrenGunCommand = UiStrings.cxf()) Then
                    ' The cxf prefix is accepted in any mode. The others are rejected when Kind is
                    ' below 1 or equal to 6.
                    If (CurrenGunCommand <> UiStrings.cxf()) And (record.Kind < 1 Or record.Kind = 6) Then
                        AddInfor(2, lineIndex, UiStrings.csy() & (lineIndex + 1) & UiStrings.cxg())
                        Return -2
                    End If
                    If InStr(record.Text.ToString, UiStrings.brr()) <= 0 Then
                        AddInfor(2, lineIndex, UiStrings.csy() & (lineIndex + 1) & UiStrings.cxh())
                        Return -3
                    End If
                End If
            End If
            Return 0
        End Function
    End Class
End Namespace
