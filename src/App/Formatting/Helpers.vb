' Holds standalone helpers for checking and cleaning IPv4 address text, resolving host names,
' pinging a device, validating numeric text and reshaping command and name strings.
' ValidateAndNormalizeAddress cleans its input with three replacements and then hands the result
' to IsValidIPv4Address, which first runs IsNumericString; the other functions do not call each
' other. The only module-level state is the PingDisabled flag, which NetPing reads on every call.
' Separators, markers and payload text all come from ResourceStrings lookups rather than literals.
Namespace App.Formatting
Partial Module Helpers
''' <summary>
''' When set True, NetPing makes no network call and reports success after a 1 ms sleep, so every
''' address looks reachable.
''' </summary>
Public PingDisabled As Boolean
    ''' <summary>
    ''' Accepts s only when IsNumericString passes, its length is 7 to 15 characters inclusive,
    ''' splitting on the resource separator yields exactly four parts (UBound 3), and each part is
    ''' non-empty with a Val between 0 and 255. The first failed check exits at once with False.
    ''' </summary>
    Public Function IsValidIPv4Address(ByVal s As String) As Boolean
    ' ====================================================================================================
    ' 功能:    ' 檢查 IP Address 健檢, 格式是否正常
    ' ----------------------------------------------------------------------------------------------------
        ' 回傳值:  True / False
    ' ====================================================================================================
    Dim sAryStr
        If Not IsNumericString(s) Then
            IsValidIPv4Address = False
            Exit Function
        End If
    sAryStr = Split(s, ResourceStrings.ResourceStrings.PN8nYqgsNT(-896587451 Xor -896586315), , vbBinaryCompare)
    If Len(s) > 15 Or Len(s) < 7 Then
        IsValidIPv4Address = False
        Exit Function
    End If
    If UBound(sAryStr) <> 3 Then
        IsValidIPv4Address = False
        Exit Function
    End If
    Dim x As Integer
    For x = 0 To 3
        ' An empty part is refused; any other is judged by Val, which reads only its leading digits.
        If sAryStr(x) = "" Or Val(sAryStr(x)) < 0 Or Val(sAryStr(x)) > 255 Then
            IsValidIPv4Address = False
            Exit Function
        End If
        Next x
    IsValidIPv4Address = True
End Function
    ''' <summary>
    ''' Returns -1 when s is blank after trimming, and then r is left untouched. Otherwise r always
    ''' receives the cleaned text, even for -2 (cleaning left nothing) or -3 (the cleaned text fails
    ''' IsValidIPv4Address). A result of 0 means r holds an accepted address.
    ''' </summary>
    Public Function ValidateAndNormalizeAddress(ByVal s As String, ByRef r As String) As Integer
    ' ====================================================================================================
    ' 功能:    ' check ip format.
    ' ----------------------------------------------------------------------------------------------------
        ' 回傳值:  -1 IP Address 為空白
        ' 回傳值:  -2 IP address string after trime. = 0  will exit.
        ' 回傳值:  -3 IP Address format error.
    ' ====================================================================================================
    Dim sTmp
        If s.Trim() = "" Then
            ValidateAndNormalizeAddress = -1
        Else
        ' Three passes of resource-defined replacements run here. Each is case-sensitive
        ' (vbBinaryCompare) and replaces every occurrence (count -1). The second pass works on
        ' trimmed text, so outer whitespace is gone before the last two replacements.
        sTmp = Replace(s, ResourceStrings.ResourceStrings.PN8nYqgsNT(574040130 Xor -737557993 Xor -163650085), ResourceStrings.ResourceStrings.PN8nYqgsNT(-774273297 Xor -774274529), 1, -1, vbBinaryCompare)
        sTmp = Replace(sTmp.Trim(), ResourceStrings.ResourceStrings.PN8nYqgsNT(1240113883 Xor 1240115791), ResourceStrings.ResourceStrings.PN8nYqgsNT(-1201234237 << 4 Xor -2039879488), 1, -1, vbBinaryCompare)
        sTmp = Replace(sTmp, ResourceStrings.ResourceStrings.PN8nYqgsNT(-31768234 + 678693552 Xor 646924834), ResourceStrings.ResourceStrings.PN8nYqgsNT(Not 1004860781 Xor -1004859806), 1, -1, vbBinaryCompare)
    r = sTmp
        If Len(sTmp) = 0 Then
            ValidateAndNormalizeAddress = -2
        ElseIf IsValidIPv4Address(sTmp) = False Then
            ValidateAndNormalizeAddress = -3
        Else
            ValidateAndNormalizeAddress = 0
        End If
        End If
End Function
    ''' <summary>
    ''' Mirrors My.Computer.Network.IsAvailable, which reports whether any network connection
    ''' exists, not whether a given host answers.
    ''' </summary>
    Public Function IsNetworkAvailable() As Boolean
    ' ====================================================================================================
    ' 功能:    ' 檢查網路是否可用.
    ' ----------------------------------------------------------------------------------------------------
        ' 回傳值:  True / False
    ' ====================================================================================================
    If My.Computer.Network.IsAvailable Then IsNetworkAvailable = True Else IsNetworkAvailable = False
End Function
    Public Function ResolveHostToIp(ByVal s As String) As String
    ' ====================================================================================================
    ' 功能:    ' 由 Host / DNS 名稱至 IP Address
    ' ----------------------------------------------------------------------------------------------------
    ' 參數:    ' DNS : IP 或是 Host Name.
    '
        ' 回傳值:  IP Address, 空白表示失敗.
    ' ====================================================================================================
    Try
            ' Two resource-defined substrings are removed from the name before the lookup.
            s = s.Replace(ResourceStrings.ResourceStrings.PN8nYqgsNT(-1899942196 Xor -1900018950), "").Replace(ResourceStrings.ResourceStrings.PN8nYqgsNT(-(-842611336) Xor 842536640), "")
        Dim ae As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(s)
            ' Only the first entry of AddressList is used. A failed lookup or an empty list raises
            ' inside the Try and yields the empty string. The endpoint's port 0 plays no part; its
            ' Address is the value returned.
            Dim ep As System.Net.IPEndPoint = New System.Net.IPEndPoint(ae.AddressList(0), 0)

        ResolveHostToIp = ep.Address.ToString()
        Catch ex As Exception
    ResolveHostToIp = ""
        End Try
End Function
    Public Function NetPing(ByVal IP As String, Optional ByVal OverTime As Integer = 1000) As Boolean
    ' ====================================================================================================
    ' 功能:    ' 檢查 EIP module 連線狀態.
    ' ----------------------------------------------------------------------------------------------------
    ' 參數:    ' IP  => IP address.
    ' 參數:    ' OverTime => Over time :單位為 Milliseconds.
    '
        ' 回傳值:  True => 連線正常, False 連線異常, 建議進行連線狀態恢復或是斷電重新開機, 人員進行復歸.
    ' ====================================================================================================
    If PingDisabled = True Then
        Call Threading.Thread.Sleep(1)
        Return True
    End If
    ' From here on any runtime error continues at the next statement. If Send fails, reply stays
    ' Nothing, the Return expression fails as well, and the function ends with its default value
    ' False.
    On Error Resume Next
    ' The echo payload is the ASCII bytes of a resource string.
    Dim ASCIIs() As Byte = System.Text.Encoding.ASCII.GetBytes(ResourceStrings.ResourceStrings.PN8nYqgsNT(2019036403 Xor 2019106991))
    If IP = "" Then Return False
    Dim PingSender As New System.Net.NetworkInformation.Ping
    Dim options As New System.Net.NetworkInformation.PingOptions
    Dim reply As System.Net.NetworkInformation.PingReply
    ' OverTime is the reply timeout in milliseconds, 1000 by default.
    reply = PingSender.Send(IP, OverTime, ASCIIs)
    PingSender.Dispose()
    Return (reply.Status = System.Net.NetworkInformation.IPStatus.Success)
End Function
    ''' <summary>
    ''' The text is trimmed and upper-cased before the scan, so lower-case hex letters pass and
    ''' empty or all-blank input returns True. Each character is tested by its ASCII code. Digits
    ''' 0x30-0x39 always pass; aFloat also allows 0x2E at any position and any number of times; aHex
    ''' also allows 0x41-0x46. No sign character passes in any mode. Example: 'ff' with aHex becomes
    ''' 'FF', code 0x46, and is accepted.
    ''' </summary>
    Public Function IsValidNumericText(ByVal v As Object, Optional ByVal aFloat As Boolean = False, Optional ByVal aHex As Boolean = False) As Boolean
    ' ====================================================================================================
    ' 功能:    ' 檢查某字串是否為數字或是某進位制數字.
    ' ----------------------------------------------------------------------------------------------------
    ' 參數:    ' aFloat = True => Floating number (10 進位)
    ' 參數:    ' aHex  = True => Hexadecimal (16 進位)
    '
        ' 回傳值:  True => OK, False 多含非數字或進位制數字.
    ' ====================================================================================================
    Dim chk As String = UCase(v.ToString().Trim())
    Dim srA As Integer
        If chk.Length = 0 Then
            IsValidNumericText = True
            Exit Function
        End If
        For srA = 1 To chk.Length
            Dim srB As Integer
            srB = Asc(Mid(chk, srA, 1))
            If aFloat = False And aHex = False Then
                ' integer
                If srB < &H30 Then Return False
                If srB > &H39 Then Return False
            ElseIf aFloat = True And aHex = False Then
                ' float
                If srB < &H30 And srB <> &H2E Then Return False
                If srB > &H39 Then Return False
            ElseIf aFloat = False And aHex = True Then
                ' Hex
                If srB < &H30 Then Return False
                If srB > &H39 And srB < &H41 Then Return False
                If srB > &H46 Then Return False
            Else
                ' float & Hex
                If srB < &H30 And srB <> &H2E Then Return False
                If srB > &H39 And srB < &H41 Then Return False
                If srB > &H46 Then Return False
            End If
        Next
        IsValidNumericText = True
End Function
    ''' <summary>
    ''' Returns False as soon as any of the eight resource strings occurs anywhere in sProgramName,
    ''' and True when none does. The list is rebuilt on every call.
    ''' </summary>
    Public Function ContainsNoForbiddenTokens(ByVal sProgramName As String) As Boolean
    Dim SelectText As New List(Of String)
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(-1354911133 Xor -1354910649))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(-(-842611336) Xor 842602450))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(60251140 Xor 60182776))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(628674182 - 1199014059 Xor -570400337))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(Not 1735789294 Xor -1735796623))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(291699690 << 4 Xor 372224302))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(-1441548034 Xor -1441550230))
        SelectText.Add(ResourceStrings.ResourceStrings.PN8nYqgsNT(-1899942196 Xor -1900019018))
        Dim srA As Integer
        For srA = 0 To SelectText.Count - 1
            If InStr(sProgramName, SelectText(srA)) > 0 Then Return False
        Next
        Return True
End Function
    ''' <summary>
    ''' Failures return negative codes: -1 when S has four characters or fewer, -2 when neither of
    ''' two resource substrings appears, -3 when no opening marker is followed by a closing one, -4
    ''' when the markers are more than six positions apart, and -5 when the enclosed text splits
    ''' into fewer than two parts. On success it returns Val of the second part and shortens S.
    ''' </summary>
    Public Function ParseBracketedNumber(ByRef S As String) As Integer
    ' Keyword 後面的第一個字串.用來搜尋的底下程式的使用的關鍵字串.
    ' 但是最後可以為 0 ~ 9 之間的數字.回傳值如底.
    ' S => 所給的 command string 可以包含 ""｛｝....需要在 ()前面加上空白
    ' Used in interlock DI no index
    Dim sMyLen As Integer

        Dim i As Integer
        sMyLen = Len(S)
    If sMyLen <= 4 Then Return -1
    If InStr(S, ResourceStrings.ResourceStrings.PN8nYqgsNT(-1622452109 Xor -1622510349)) <= 0 And InStr(S, ResourceStrings.ResourceStrings.PN8nYqgsNT(-1316162395 + -45625198 Xor -1361798949)) <= 0 Then Return -2
        Dim iRtn As Integer
    Dim s0 As Integer, e1 As Integer
    s0 = 0
    e1 = 0
    ' Keyword check & position find
        For i = 1 To sMyLen
            If Mid(S, i, 1) = ResourceStrings.ResourceStrings.PN8nYqgsNT(1883713187 Xor 1883716161) Then
                s0 = i
            End If ' 內容開始
            If Mid(S, i, 1) = ResourceStrings.ResourceStrings.PN8nYqgsNT(-399606253 - 509729816 Xor -909331181) Then
                e1 = i
            End If ' 內容終止
            ' Each match overwrites s0 or e1, so the scan stops at the first closing marker that
            ' lies after the latest opening marker; later occurrences are never examined.
            If s0 > 0 And (e1 > 0 And e1 > s0) Then Exit For
            Next i
    If s0 = 0 Or e1 <= s0 Then Return -3
    ' Example: an opener at 5 and a closer at 11 give a gap of 6 and five enclosed characters, the
    ' most allowed; a closer at 12 returns -4.
    If e1 - s0 > 6 Then Return -4
        Dim sTmp() As String
    ' The enclosed text excludes both markers, and split limit -1 keeps every part; index 1 below
    ' is the second part.
    sTmp = Split(Mid(S, s0 + 1, e1 - s0 - 1), ResourceStrings.ResourceStrings.PN8nYqgsNT(Not 828061582 Xor -828048873), -1, vbBinaryCompare)
    If UBound(sTmp) < 1 Then Return -5
    ' S 變短.
        If s0 = 1 Then S = Mid(S, e1 + 1, sMyLen - e1) Else S = Mid(S, 1, s0 - 1)
    ' S has now been cut. When the opener is its first character, S keeps only the text after the
    ' closer; otherwise it keeps only the text before the opener, and anything after the closer is
    ' dropped. Val reads only leading digits, so a second part without any gives 0.
    iRtn = Val(sTmp(1))
    Return iRtn
End Function
    ''' <summary>
    ''' Adds 1 to the run of digits at the end of the trimmed text and tries to keep the run's
    ''' width. Text with no trailing digits gets '1' appended; for example, 'Rack' becomes 'Rack1'
    ''' when no suffix is split off.
    ''' </summary>
    Public Function IncrementTrailingNumber(ByVal S As String) As String
    ' ====================================================================================================
    ' 功能:    ' 將  Input string 字串後方數字加 1
    '
        '
        ' 例:
        ' S = "Rack_No01"
        ' s2 = IncrementTrailingNumber(S)  ==> S2 = "Rack_No02"
        ' ====================================================================================================
    Dim StmpB As String
        Dim StmpA As String
        Dim i0 As Integer
        Dim iNum As Integer
        Dim i1 As Integer, i2 As Integer
    Dim iLen As Integer
    StmpB = Trim(S)
        iLen = Len(StmpB)
    i1 = 0
    i2 = 0
    iNum = 0
    StmpA = StmpB
    Dim ss As String, sa As String
    ss = ""
    sa = ""
    ss = StmpB
    i1 = InStr(ss, ResourceStrings.ResourceStrings.PN8nYqgsNT(1984137750 Xor 1984143092)) ' 比較位置
    ' A suffix is split off only when the resource marker occurs before the last character and the
    ' last character matches another resource string. Everything from the marker on goes into sa
    ' and is appended unchanged; only the text before it is incremented.
    If i1 > 0 And i1 < iLen Then
            If Mid(ss, iLen, 1) = ResourceStrings.ResourceStrings.PN8nYqgsNT(-1316162395 + -45625198 Xor -1361784353) Then
            StmpB = Mid(ss, 1, i1 - 1)
            sa = Mid(ss, i1, iLen - i1 + 1)
            iLen = Len(StmpB)
            StmpA = StmpB
        End If
    End If
    ' Walks backward from the last character. On exit i1 is the position of the last non-digit,
    ' which is the prefix length. Example: 'Rack_No01' stops at 'o', so i1 = 7 and the run is two
    ' digits.
    For i0 = 1 To iLen
            i1 = iLen - i0 + 1
            i2 = Asc(Mid(StmpB, iLen - i0 + 1, 1))
            If i2 < &H30 Or i2 > &H39 Then Exit For
        Next i0
    ' All digits: there is no prefix, so the whole text is the number.
    If i0 > iLen Then i1 = 0
    If i1 < iLen Then
            ' Continuing the example, Val('01') + 1 = 2 and StmpA = 'Rack_No'. The new number is
            ' appended to a resource string, and the window below keeps its rightmost characters,
            ' as many as the old run (2 here).
            iNum = Val(Mid(StmpB, i1 + 1, iLen - i1)) + 1
            StmpA = Mid(StmpB, 1, i1)
            StmpB = ResourceStrings.ResourceStrings.PN8nYqgsNT(-1354911133 Xor -1354981655) & iNum.ToString()
            i0 = Len(StmpB) - (iLen - i1) + 1
            ss = Mid(StmpB, i0, Len(StmpB) - i0 + 1)
            ' The window is widened by one character to the left when its last character matches
            ' one resource string and the character just before it does not match another.
            If Mid(ss, Len(ss), 1) = ResourceStrings.ResourceStrings.PN8nYqgsNT(-256858541 Xor -256859103) And Mid(StmpB, i0 - 1, 1) <> ResourceStrings.ResourceStrings.PN8nYqgsNT(-1899942196 Xor -1899942722) Then
                ss = Mid(StmpB, i0 - 1, Len(StmpB) - i0 + 2)
            End If
            IncrementTrailingNumber = StmpA & ss & sa
        Else
            ' Reached when there are no trailing digits or the text is empty. iNum is still 0, so
            ' '1' is appended before the suffix.
            IncrementTrailingNumber = StmpA & (iNum + 1).ToString() & sa
        End If
End Function
    ''' <summary>
    ''' Takes the last four characters of a resource prefix followed by v and weights them 512, 64,
    ''' 8 and 1, the powers of eight, so four digits are read as an octal number. Example: v = 1234
    ''' gives 1*512 + 2*64 + 3*8 + 4 = 668. Digits 8 and 9 are weighted the same way rather than
    ''' rejected, and a non-digit character counts as 0 through Val.
    ''' </summary>
    Public Function ComputeWeightedDigits(ByVal v As Integer) As Integer
    Dim Mstr(5) As String
        Mstr(0) = ResourceStrings.ResourceStrings.PN8nYqgsNT(628674182 - 1199014059 Xor -570336903) & v.ToString()
        Mstr(1) = Mid(Mstr(0), Len(Mstr(0)) - 3, 4)
    Mstr(2) = Mid(Mstr(1), 1, 1)
    Mstr(3) = Mid(Mstr(1), 2, 1)
    Mstr(4) = Mid(Mstr(1), 3, 1)
    Mstr(5) = Mid(Mstr(1), 4, 1)
    Return Val(Mstr(2)) * 512 + Val(Mstr(3)) * 64 + Val(Mstr(4)) * 8 + Val(Mstr(5))
End Function
End Module
End Namespace
