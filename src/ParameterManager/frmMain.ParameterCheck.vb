' Copies the values edited in two grids back into the in-memory parameter catalog and template
' set, then validates them and reports each problem through AddInfor with a numeric level.
' ValidateParameterGrid and ValidateTemplateGrid both work the same way. First they sync each grid
' row into the matching catalog entry by group name and parameter name, which also normalizes or
' defaults some values. Then they run cross-entry checks, such as port ranges, IP formats,
' duplicate subnets or host names, and mode pairs, and return 0, or -1 when a blocking problem was
' found. RunValidation reloads every grid, resets the failure counter and clears all selections
' before calling ValidateAndCollect. It posts a final status message and enables the add controls
' only when that call returns 0 and the counter is still zero.
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' RunValidation sets this to zero before validating and enables the add controls only if it is
    ''' still zero afterwards.
    ''' </summary>
    Private _validationFailures As Integer

#Region " PRIVATE "

    ''' <summary>
    ''' Returns 0 or -1. Pass one copies each dtgparmodel row into Catalog.Groups and checks ports.
    ''' Pass two checks IP, host and DNS entries in groups 0 to 2. Both passes return early on -1,
    ''' so the later duplicate and device-mode checks never run after such an error.
    ''' </summary>
    Private Function ValidateParameterGrid() As Integer

        Dim m As Integer
        Dim n As Integer
        Dim parts() As String
        Dim Index As Integer
        Dim result As Integer = 0
        Dim portNumbers(1) As Integer
        Dim ipPrefixes(2) As String
        Dim paramName As String
        Dim GroupIndex As Integer

        ' Commits any cell still being edited, so the Value read below holds what the user typed.
        dtgparmodel.EndEdit()
        For m = 0 To dtgparmodel.RowCount - 1

            ' Stays -1 when the row's group label matches no catalog group, so that row is
            ' skipped.
            GroupIndex = -1

            ' Cells(1) holds the label as group, name and optional suffix joined by Separator.
            ' With three parts, parts 1 and 2 are rejoined to form the catalog name.
            parts = Split(dtgparmodel.Rows(m).Cells(1).Value, UiStrings.Separator())
            'parts(0) -> Groups에서 검색
            For n = 0 To AppState.GroupCount - 1
                ' There is no Exit For, so when two groups share a name the later index wins.
                If parts(0).Trim = Catalog.Groups(n).Name Then GroupIndex = n 'Index Save
            Next

            If GroupIndex >= 0 Then
                'parts(1) -> 파라메타 이름 parts(2) -> 값 분리
                If UBound(parts) = 2 Then paramName = parts(1).Trim & UiStrings.Separator() & parts(2).Trim Else paramName = parts(1).Trim

                ' The alias name is stored under the target name, so it matches the target's
                ' catalog entry.
                If paramName = UiStrings.ParamAlias() Then paramName = UiStrings.ParamAliasTarget()

                ' The normalization below runs on every pass, before the name test. The cell is
                ' therefore rewritten even when no entry in the group matches.
                For n = 0 To UBound(Catalog.Groups(GroupIndex).Entries)
                    dtgparmodel.Rows(m).Cells(2).Value = Replace(dtgparmodel.Rows(m).Cells(2).Value, UiStrings.AltSeparator(), UiStrings.Separator(), 1, -1, CompareMethod.Binary)
                    dtgparmodel.Rows(m).Cells(2).Value = Replace(dtgparmodel.Rows(m).Cells(2).Value, UiStrings.AltSubSeparator(), UiStrings.ValueSeparator(), 1, -1, CompareMethod.Binary)

                    ' For computer-name rows, an empty cell becomes the default text before the
                    ' value is trimmed.
                    If InStr(dtgparmodel.Rows(m).Cells(1).Value.ToString, UiStrings.ComputerNameKey(), CompareMethod.Binary) > 0 Then
                        If IsNothing(dtgparmodel.Rows(m).Cells(2).Value) Then dtgparmodel.Rows(m).Cells(2).Value = UiStrings.DefaultText()

                        ' Except for DeviceType 18, only the text after the last separator is kept as
                        ' the computer name.
                        If AppState.DeviceType <> 18 Then
                            ' For example, fields a, b and PC01 reduce to PC01. Later passes find
                            ' a single field and keep it.
                            parts = Split(dtgparmodel.Rows(m).Cells(2).Value.ToString, UiStrings.Separator())
                            If UBound(parts) >= 0 Then dtgparmodel.Rows(m).Cells(2).Value = parts(UBound(parts))

                        End If
                    End If

                    ' Only the first entry with this name is processed; the Exit For statements
                    ' below end the entry loop.
                    If paramName = Catalog.Groups(GroupIndex).Entries(n).Name Then

                        ' A parameter without a choice list stores the raw cell text. With a list
                        ' it stores the index of the matching entry, and if nothing matches, Value
                        ' keeps its previous value.
                        If IsNothing(Catalog.Groups(GroupIndex).Entries(n).Options) Then 'Options

                            ' Channel values under 50 are raised to 50. Val gives 0 for
                            ' non-numeric text, so such text also becomes 50.
                            If InStr(paramName, UiStrings.ChannelKey(), CompareMethod.Binary) > 0 Then
                                If Val(dtgparmodel.Rows(m).Cells(2).Value) < 50 Then dtgparmodel.Rows(m).Cells(2).Value = 50
                            End If
                            Catalog.Groups(GroupIndex).Entries(n).Value = dtgparmodel.Rows(m).Cells(2).Value
                        Else
                            For Index = 0 To UBound(Catalog.Groups(GroupIndex).Entries(n).Options)
                                ' The match is exact and case-sensitive against the trimmed cell.
                                ' With options Off and On, a cell of " On " stores 1.
                                If Trim(dtgparmodel.Rows(m).Cells(2).Value) = Catalog.Groups(GroupIndex).Entries(n).Options(Index) Then
                                    Catalog.Groups(GroupIndex).Entries(n).Value = Index : Exit For
                                End If
                            Next
                        End If

                        ' A zero, empty or non-numeric printer port defaults to 102 first. The
                        ' check that follows can therefore fail only above 65535 or at 7001; for
                        ' example, 70000 is an error.
                        If paramName = UiStrings.PrinterPortName() Then
                            If Val(Catalog.Groups(GroupIndex).Entries(n).Value) <= 0 Then Catalog.Groups(GroupIndex).Entries(n).Value = 102
                            ' Kept for the later comparison with the scan port. It stays 0 when no
                            ' printer-port row exists.
                            portNumbers(0) = Val(Catalog.Groups(GroupIndex).Entries(n).Value)
                            If portNumbers(0) <= 0 Or portNumbers(0) > 65535 Or portNumbers(0) = 7001 Then
                                AddInfor(2, m * Catalog.RowCount + n, UiStrings.PrinterPortError())
                                result = -1
                            End If
                        End If

                        ' The scan port follows the same rules, with a default of 502.
                        If paramName = UiStrings.ScanPortName() Then
                            If Val(Catalog.Groups(GroupIndex).Entries(n).Value) <= 0 Then Catalog.Groups(GroupIndex).Entries(n).Value = 502
                            portNumbers(1) = Val(Catalog.Groups(GroupIndex).Entries(n).Value)
                            If portNumbers(1) <= 0 Or portNumbers(1) > 65535 Or portNumbers(1) = 7001 Then
                                AddInfor(2, m * Catalog.RowCount + n, UiStrings.ScanPortError())
                                result = -1
                            End If
                        End If

                        If InStr(paramName, UiStrings.HostNameKey()) > 0 Then
                            ' Host-name warnings apply only when the value is 1, the alarm grid is
                            ' empty and DeviceType is neither 0 nor 6.
                            If Val(Catalog.Groups(GroupIndex).Entries(n).Value) = 1 And GetAlarmGrid().Rows.Count < 1 And AppState.DeviceType <> 6 _
                                        And AppState.DeviceType <> 0 Then
                                If paramName = UiStrings.PcNameParam() Then AddInfor(1, m * Catalog.RowCount + n, UiStrings.PcNameWarn())
                                If paramName = UiStrings.DeviceNameParam() Then AddInfor(1, m * Catalog.RowCount + n, UiStrings.DeviceNameWarn())
                            End If
                        End If

                        ' Depends on the entry just before this one in the group. That entry being
                        ' 1 in SMB mode index 3 with the error log unchecked, or being 3 or more,
                        ' forces this value to 0 and skips the ID warnings.
                        If InStr(paramName, UiStrings.CsvDateKey()) > 0 Then

                            If Val(Catalog.Groups(GroupIndex).Entries(n - 1).Value) = 1 And GetSmbModeComboBox().SelectedIndex = 3 And GetErrLogCheckBox().Checked = False Then
                                Catalog.Groups(GroupIndex).Entries(n).Value = 0
                                Exit For
                            ElseIf Val(Catalog.Groups(GroupIndex).Entries(n - 1).Value) >= 3 Then
                                Catalog.Groups(GroupIndex).Entries(n).Value = 0
                                Exit For
                            End If

                            ' Customer and group ID warnings appear only when the value is still 0
                            ' after the forcing step above.
                            If Catalog.Groups(GroupIndex).Entries(n).Value = 0 Then
                                If paramName = UiStrings.CustomerIdParam() Then AddInfor(1, m * Catalog.RowCount + n, UiStrings.CustomerIdWarn())
                                If paramName = UiStrings.GroupIdParam() Then AddInfor(1, m * Catalog.RowCount + n, UiStrings.GroupIdWarn())
                            End If
                            Exit For
                        End If
                        Exit For

                    End If
                Next
                ' A port error stops the row scan; the function then returns at the next check.
                If result < 0 Then Exit For
            End If

        Next m

        If result < 0 Then ValidateParameterGrid = result : Exit Function

        ' Zero means a port row was never seen, so the check applies only when both ports are set.
        ' For example, both at 9100 on ServerOs 1 gives an error that ends with 9100.
        If portNumbers(0) = portNumbers(1) And portNumbers(0) <> 0 And AppState.ServerOs = 1 Then
            AddInfor(2, m * Catalog.RowCount + n, UiStrings.RealPortError() & portNumbers(0).ToString)
            result = -1
        End If

        If result < 0 Then ValidateParameterGrid = result : Exit Function

        ' Second pass, over the catalog itself. Groups after 0 whose first entry is 0 are skipped,
        ' so their ipPrefixes slot stays Nothing.
        For m = 0 To UBound(Catalog.Groups)
            If m > 0 And Val(Catalog.Groups(m).Entries(0).Value) = 0 Then Continue For '0->아무것도 선택 X
            If m <= 2 Then
                For n = 0 To Catalog.RowCount - 1
                    ' An empty value becomes the default text so that Split and ToString below get
                    ' a string.
                    If IsNothing(Catalog.Groups(m).Entries(n).Value) Then Catalog.Groups(m).Entries(n).Value = UiStrings.DefaultText()

                    ' Address-like entries need exactly four fields, each with Val from 0 to 255.
                    ' For example, 10, 0, 0 and 300 fails the range check.
                    If Catalog.Groups(m).Entries(n).Kind = UiStrings.ScanParamIp() Or
                       Catalog.Groups(m).Entries(n).Kind = UiStrings.ScanParamHost() Or _
                       Catalog.Groups(m).Entries(n).Kind = UiStrings.ScanParamDns() Then

                        parts = Split(Catalog.Groups(m).Entries(n).Value, UiStrings.Separator())

                        If m < 3 And UBound(parts) <> 3 Then
                            AddInfor(2, m * Catalog.RowCount + n, Catalog.Groups(m).Name + UiStrings.EthernetWarnPrefix() + Catalog.Groups(m).Entries(n).Name + UiStrings.EthernetWarnFormat())
                            ' This Exit For leaves the entry loop. The GoTo after the loop then
                            ' skips every remaining check.
                            result = -1 : Exit For
                        End If

                        For Index = 0 To UBound(parts)
                            If Val(parts(Index)) < 0 Or Val(parts(Index)) > 255 Then
                                AddInfor(2, m * Catalog.RowCount + n, Catalog.Groups(m).Name + UiStrings.EthernetWarnPrefix() + Catalog.Groups(m).Entries(n).Name + UiStrings.EthernetWarnRange())
                                ' This Exit For leaves only the field loop; the next line carries
                                ' the error out of the entry loop.
                                result = -1 : Exit For
                            End If
                        Next

                        If result < 0 Then Exit For

                        If m < 3 Then
                            If Catalog.Groups(m).Entries(n).Kind = UiStrings.ScanParamIp() Then
                                ' Keeps the first three fields of the IP entry as a subnet prefix
                                ' for the duplicate checks below.
                                ipPrefixes(m) = parts(0) & UiStrings.Separator() & parts(1) & UiStrings.Separator() & parts(2)
                            End If

                        End If
                    End If

                    If AppState.ServerOs <> 2 Then
                        If Catalog.Groups(m).Entries(n).Kind = UiStrings.EthernetName() And AppState.DeviceType = 4 Then
                            parts = Split(Catalog.Groups(m).Entries(n).Value.ToString, UiStrings.ValueSeparator())
                            ' For DeviceType 4 outside ServerOs 2, an Ethernet value whose second
                            ' field is 1 needs at least six fields.
                            If UBound(parts) >= 1 AndAlso Val(parts(1)) = 1 And UBound(parts) < 5 Then
                                AddInfor(2, m * Catalog.RowCount + Index, Catalog.Groups(m).Name + UiStrings.EthernetWarnPrefix() + Catalog.Groups(m).Entries(n).Name + UiStrings.EthernetWarnMac())
                                result = -1 : Exit For
                            End If
                        End If
                    End If

                Next n
                ' Jumps over the duplicate and device-mode checks, keeping result at -1.
                If result < 0 Then GoTo Exit_Func
            End If
        Next m

        If ipPrefixes(0) = ipPrefixes(1) And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
            If AppState.ServerOs = 2 Then
                AddInfor(1, 0, Catalog.Groups(0).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(1).Name & UiStrings.DuplicateIpWarn())
            Else
                AddInfor(2, 0, Catalog.Groups(0).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(1).Name & UiStrings.DuplicateIpError())
                result = -1
            End If
        End If
        If ipPrefixes(0) = ipPrefixes(2) And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
            If AppState.ServerOs = 2 Then
                AddInfor(1, 0, Catalog.Groups(0).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(2).Name & UiStrings.DuplicateIpWarn())
            Else
                AddInfor(2, 0, Catalog.Groups(0).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(2).Name & UiStrings.DuplicateIpError())
                result = -1
            End If
        End If
        ' The comparison between groups 1 and 2 needs both groups enabled and ignores the default
        ' prefix.
        If ipPrefixes(1) = ipPrefixes(2) And Val(Catalog.Groups(1).Entries(0).Value) > 0 And Val(Catalog.Groups(2).Entries(0).Value) > 0 And
           ipPrefixes(1) <> UiStrings.DefaultIp() Then
            If AppState.ServerOs = 2 Then
                AddInfor(1, 0, Catalog.Groups(1).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(2).Name & UiStrings.DuplicateIpWarn())
            Else
                AddInfor(2, 0, Catalog.Groups(1).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(2).Name & UiStrings.DuplicateIpError())
                result = -1
            End If
        End If

        ' On ServerOs 2, host names are compared with the same pairing. GetNetDisp fills both
        ' arrays, and index 0 to 2 is read per group.
        If AppState.ServerOs = 2 Then
            Dim Device_IP() As String = Nothing
            Dim Device_name() As String = Nothing

            GetNetDisp(Device_IP, Device_name)
            If Device_name(0) = Device_name(1) And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                AddInfor(2, 0, Catalog.Groups(0).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(1).Name & UiStrings.DuplicateHostError())
                result = -1
            End If
            If Device_name(0) = Device_name(2) And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                AddInfor(2, 0, Catalog.Groups(0).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(2).Name & UiStrings.DuplicateHostError())
                result = -1
            End If
            If Device_name(1) = Device_name(2) And Val(Catalog.Groups(1).Entries(0).Value) > 0 And Val(Catalog.Groups(2).Entries(0).Value) > 0 And
                ipPrefixes(1) <> UiStrings.DefaultIp() Then
                AddInfor(2, 0, Catalog.Groups(1).Name & UiStrings.DuplicateWarnJoin() & Catalog.Groups(2).Name & UiStrings.DuplicateHostError())
                result = -1
            End If
        End If

        ' Replaces Nothing with the default text so Len and Mid below get a string.
        If IsNothing(AppState.RepIdentifer) Then AppState.RepIdentifer = UiStrings.DefaultText()

        ' Takes the last two characters; for example, ABCDE gives DE. Identifiers of two
        ' characters or fewer are not checked.
        If Len(AppState.RepIdentifer) > 2 Then
            paramName = Mid(AppState.RepIdentifer, Len(AppState.RepIdentifer) - 1, 2)

            ' Warns when group 1's first entry is not 1 and the identifier ends in either
            ' no-host-name suffix.
            If Val(Catalog.Groups(1).Entries(0).Value) <> 1 And (paramName = UiStrings.LinuxNoHostName() Or paramName = UiStrings.MacNoHostName()) Then
                AddInfor(1, 0, UiStrings.RepIdWarn())
            End If
        End If

        ' Entries 6 and 10 of group 3 must not both be 3. Both being 4 gives a different error
        ' below.
        If Val(Catalog.Groups(3).Entries(6).Value) = 3 And
           Val(Catalog.Groups(3).Entries(6).Value) = Val(Catalog.Groups(3).Entries(10).Value) Then
            AddInfor(2, 0, UiStrings.DeviceModeError()) : result = -1
        End If

        If Val(Catalog.Groups(3).Entries(6).Value) = 4 And
           Val(Catalog.Groups(3).Entries(6).Value) = Val(Catalog.Groups(3).Entries(10).Value) Then
            AddInfor(2, 0, UiStrings.DeviceNoneError()) : result = -1
        End If

' Reached both by falling through and by the GoTo above. Either way it returns the accumulated
' result.
Exit_Func:
        ValidateParameterGrid = result
    End Function

    ''' <summary>
    ''' Returns 0 or -1. It first copies each dtgpartamodel row into FormTemplates.Templates, then
    ''' normalizes the first two entries of each template and checks the mail and mode settings.
    ''' </summary>
    Private Function ValidateTemplateGrid() As Integer

        Dim k, m, n As Integer
        Dim parts() As String
        Dim paramName As String
        Dim Index As Integer
        ' Marks, per template, whether a mail option is turned on; only indexes 0 and 1 exist.
        Dim MailSet(1) As Boolean
        Dim result As Integer = 0
        Dim GroupIndex As Integer

        MailSet(0) = False : MailSet(1) = False

        dtgpartamodel.EndEdit()
        For m = 0 To dtgpartamodel.RowCount - 1
            GroupIndex = -1
            parts = Split(dtgpartamodel.Rows(m).Cells(1).Value, UiStrings.Separator())
            'parts(0) -> Templates에서 검색
            For n = 0 To TextHelper.TemplateLimit - 11
                ' There is no Exit For, so when template names repeat the later index wins.
                If parts(0).Trim = FormTemplates.Templates(n).Name Then GroupIndex = n 'Index Save
            Next
            If GroupIndex >= 0 Then
                'parts(1) -> 파라메타 이름 parts(2) -> 값 분리
                If UBound(parts) = 2 Then paramName = parts(1).Trim & UiStrings.Separator() & parts(2).Trim Else paramName = parts(1).Trim

                For k = 0 To UBound(FormTemplates.Templates(GroupIndex).Entries)
                    If paramName = FormTemplates.Templates(GroupIndex).Entries(k).Name Then
                        ' Entries without options take the raw cell value, and the search stops.
                        If IsNothing(FormTemplates.Templates(GroupIndex).Entries(k).Options) Then
                            FormTemplates.Templates(GroupIndex).Entries(k).Value = dtgpartamodel.Rows(m).Cells(2).Value
                            Exit For
                        End If

                        ' All options are scanned without an exit, so a repeated option text
                        ' stores its last index. AlarmIpUse entries store the option text instead
                        ' of its index; with options A and B, a cell of B stores 1, or B for that
                        ' kind.
                        For Index = 0 To UBound(FormTemplates.Templates(GroupIndex).Entries(k).Options)
                            If Trim(dtgpartamodel.Rows(m).Cells(2).Value) = FormTemplates.Templates(GroupIndex).Entries(k).Options(Index) Then

                                FormTemplates.Templates(GroupIndex).Entries(k).Value = Index
                                If FormTemplates.Templates(GroupIndex).Entries(k).Kind = UiStrings.AlarmIpUse() Then
                                    FormTemplates.Templates(GroupIndex).Entries(k).Value = FormTemplates.Templates(GroupIndex).Entries(k).Options(Index)
                                End If
                            End If
                        Next
                        ' Only the first entry with a matching name is updated.
                        Exit For

                    End If
                Next
            End If
        Next

        ' Entry 0 acts as a three-way choice that is split into two flags: 0 gives 0 and 0, 1
        ' gives 1 and 0, and 2 gives 1 and 1. Values of 3 or more leave both entries unchanged.
        For m = 0 To UBound(FormTemplates.Templates)
            If Val(FormTemplates.Templates(m).Entries(0).Value) = 0 Then
                FormTemplates.Templates(m).Entries(0).Value = 0
                FormTemplates.Templates(m).Entries(1).Value = 0
            Else

                If Val(FormTemplates.Templates(m).Entries(0).Value) = 1 Then
                    FormTemplates.Templates(m).Entries(0).Value = 1
                    FormTemplates.Templates(m).Entries(1).Value = 0
                End If

                If Val(FormTemplates.Templates(m).Entries(0).Value) = 2 Then
                    FormTemplates.Templates(m).Entries(0).Value = 1
                    FormTemplates.Templates(m).Entries(1).Value = 1
                End If

                ' Per-entry checks run only for templates whose first entry was nonzero.
                For n = 0 To FormTemplates.RowCount - 1
                    If FormTemplates.Templates(m).Entries(n).Kind = UiStrings.IpUse() Then
                        ' IpUse values under 50, including non-numeric text, are raised to 50.
                        If Val(FormTemplates.Templates(m).Entries(n).Value) < 50 Then
                            FormTemplates.Templates(m).Entries(n).Value = 50
                        End If
                    End If

                    If AppState.ServerOs <> 2 Then
                        If FormTemplates.Templates(m).Entries(n).Kind = UiStrings.IpGetInfo() And Val(FormTemplates.Templates(m).Entries(n).Value) = 1 Then
                            MailSet(m) = True

                            ' When mail is on but the entries five and six places later are both
                            ' 0, a level 0 notice is added; result is unchanged.
                            If Val(FormTemplates.Templates(m).Entries(n + 5).Value) = 0 And
                               Val(FormTemplates.Templates(m).Entries(n + 6).Value) = 0 Then

                                If m = 0 Then AddInfor(0, m * FormTemplates.RowCount + Index, FormTemplates.Templates(m).Name + UiStrings.SenderMailWarn())
                                If m = 1 Then AddInfor(0, m * FormTemplates.RowCount + Index, FormTemplates.Templates(m).Name + UiStrings.SenderMailWarn2())

                            End If

                        End If

                        ' On ServerOs 1 a mode value of m + 4 is rejected, so template 0 rejects 4
                        ' and template 1 rejects 5.
                        If FormTemplates.Templates(m).Entries(n).Kind = UiStrings.ModeParam() AndAlso AppState.ServerOs = 1 AndAlso
                           Val(FormTemplates.Templates(m).Entries(n).Value) = m + 4 Then
                            AddInfor(2, m * FormTemplates.RowCount + Index, FormTemplates.Templates(m).Name + UiStrings.ModeWarnPrefix() + FormTemplates.Templates(m).Entries(n).Name + UiStrings.ModeWarnSuffix())
                            result = -1
                        End If

                    End If
                Next
            End If
        Next

        ' Mail turned on in both templates adds a level 1 message and still returns -1.
        If MailSet(0) = MailSet(1) And MailSet(0) <> 0 Then
            AddInfor(1, 0, UiStrings.MailBothWarn())
            result = -1
        End If

        Return result

    End Function

#End Region

#Region " SYSTEM "

    ''' <summary>
    ''' Forwards the refresh event to the full validation run.
    ''' </summary>
    Private Sub HandleRefreshRequest(ByVal o As System.Object, ByVal e As System.EventArgs)
        RunValidation(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reloads first so the checks read fresh grid and catalog data. The failure counter and
    ''' selections are reset before the checks begin.
    ''' </summary>
    Private Sub RunValidation(ByVal o As System.Object, ByVal e As System.EventArgs)
        ReloadAllGrids(Nothing, Nothing)
        _validationFailures = 0
        GetSystemGrid().ClearSelection() : dtgparmodel.ClearSelection() : dtgpartamodel.ClearSelection() : GetAlarmGrid().ClearSelection()
        SqlGrid.ClearSelection() : CustomGrid.ClearSelection() : GetMqttGrid().ClearSelection() : dtgSetAdd.ClearSelection() : GetUrlGrid().ClearSelection()
        ' The final status is chosen by priority. First, a warning for no identification on
        ' ServerOs 1 with the error log unchecked; then a warning for no print port on ServerOs 2;
        ' otherwise the OK message.
        If ValidateAndCollect(0) = 0 Then
            If _validationFailures = 0 Then
                If (AppState.ServerOs = 1 And GetErrLogCheckBox().Checked = False And AppState.IdentifyCount <= 0) Then
                    AddInfor(1, 0, UiStrings.IdentifyWarn())
                ElseIf AppState.ServerOs = 2 And AppState.PrintPortCount <= 0 Then
                    AddInfor(1, 0, UiStrings.SwPrintWarn())
                Else
                    AddInfor(0, 0, UiStrings.BoardOk())
                End If


                ' Runs after any of the three messages, including the warnings, but only when the
                ' checks passed.
                GetPlusButton().Enabled = True
                AddMenuItem.Enabled = True
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
