Imports System.IO

Namespace Core
''' <summary>
''' The program's shared state: the settings of the upload targets, the data-point and channel
''' arrays, the name tables of the grids and the helpers that turn grid texts into stored values
''' and back.
''' </summary>
Partial Module AppState

    Private Const DeviceTypeCount As Integer = 21
    Private Const UnitRowCapacity As Integer = 128
    Private Const IoRowCapacity As Integer = 64
    Private Const SettingsFileName As String = "App.ini"

#Region "Program and file state"
    Public UserAccessLevel As Integer
    Public CurrentGroup As Integer
    Public CurrentDevice As Integer
    ''' <summary>Saved entry selections; the first one is selected at start.</summary>
    Public Selections As New List(Of Integer) From {0}
    Public InfoList As New List(Of String)
    Public SearchHits As New List(Of Integer)
    Public TagList As New List(Of TagEntry)

    Public FilePath As String = ""
    Public SourcePath As String = ""
    Public GateName As String = ""
    Public DeviceId As String = ""
    Public SaveAsRequested As Boolean
    ''' <summary>0 plain, 1 with relations and sequences, 2 with a scan list.</summary>
    Public FileType As Integer = 2
    Public UploadStatus As Integer
    Public RepIdentifer As String = ""

    Public DefaultFolder As String = ""
    Public LastFilePath As String = ""
    Public StartDirectory As String = ""
    Public UploadFilePath As String = ""
    Public PRGR_Path As String = ""
    Public PRJ_Path As String = ""

    ''' <summary>View of the overview panel: 0 general, 1 device, 2 MQTT, 3 SQL, 4 URL.</summary>
    Public ViewMode As Integer
    ''' <summary>Selects which keywords mark a group row of the parameter grid (0 or 1).</summary>
    Public GroupMode As Integer
    Public ModelRow2Value As String = ""
    Public ModelRow19Value As String = ""
#End Region

#Region "Device type"
    ''' <summary>The box's device (driver) type, 0 to 20.</summary>
    Public DeviceType As Integer
    ''' <summary>Unit type; 2 is the reduced model that hides some entries.</summary>
    Public ProtocolVersion As Integer = 1
    Public UnitType As Integer
    Public DeviceConfig As New DeviceSetup
    Public ServerOs As Integer = 1
    Public ModbusType As Integer = 1
    Public CompactMode As Integer
#End Region

#Region "Catalog counts"
    ''' <summary>
    ''' Number of catalog groups. Option values are stored with the groups first, so this is also
    ''' the base of the offset options that a file writes as 11 and up.
    ''' </summary>
    Public ReadOnly Property GroupCount As Integer
        Get
            If Catalog.Groups Is Nothing Then Return 0
            Return UBound(Catalog.Groups) + 1
        End Get
    End Property
    Public ReadOnly Property OffsetBase As Integer
        Get
            Return GroupCount : End Get
    End Property
#End Region

#Region "Upload targets and data points"
    Public SqlConfig As New SqlSettings
    Public MqttConfig As New MqttSettings
    Public SmbConfig As New SmbSettings
    Public UrlConfig As New UrlSettings

    ''' <summary>Capacity of the data-point array.</summary>
    Public MaxItem As Integer = 256
    Public PLCAddr(255) As GridRecord
    ''' <summary>Number of data points held in PLCAddr.</summary>
    Public AnalogEntryCount As Integer
    ''' <summary>1 selects the SQL, 2 the MQTT, 3 the SMB and 4 the URL grid for checking.</summary>
    Public AnalogParameterType As Integer = 1
    Public UnitCount As Integer = 1
    Public GeneralParameterCount As Integer = 1
    Public AnalogCount As Integer
    Public AnalogPointTotal As Integer
    Public IdentifyCount As Integer
    Public PrintPortCount As Integer

    ''' <summary>Rows of the IO grid.</summary>
    Public IoInRows(IoRowCapacity - 1) As ParamRow
    ''' <summary>Row definitions read from a parameter file.</summary>
    Public ParamRows(IoRowCapacity - 1) As ParamRow
#End Region

#Region "Channel grid"
    Public MaxUnitRows As Integer = UnitRowCapacity
    ''' <summary>Checked channel rows; the export adds the scan-list offsets to them.</summary>
    Public ScanRows(UnitRowCapacity) As RowData
    ''' <summary>Per row: channel index in the low byte, 256 when the row is not enabled.</summary>
    Public gChanConfig(UnitRowCapacity) As Integer
    ''' <summary>Per-row hide flags, kept from index 16 on.</summary>
    Public CheckHideState(UnitRowCapacity + 16) As Integer
    ''' <summary>0 fills a missing count with the default instead of failing.</summary>
    Public csCheckDefault As Integer
    ''' <summary>Highest network interface in NameOptions; later entries are serial ports.</summary>
    Public MaxEntryNameIndex As Integer = 9
    Public gViewInforNotice As Integer
    Public gInfoViewPart As String = "The view part sets which values the box shows on its display."

    Public gCfgChannel() As ChannelDef = MakeChannels()
    Public gCfgWrdFunc() As ChannelFunctions = MakeChannelFunctions()

    ''' <summary>Interfaces of the box: 1 to 9 network, from 10 serial; entry 0 is unused.</summary>
    Public NameOptions() As String = {"None", "LAN1", "LAN2", "LAN3", "LAN4", "WAN1", "WAN2", "WLAN", "LTE", "VPN", "COM1", "COM2", "COM3", "COM4"}
#End Region

#Region "Parameter file records"
    Public RowSet1 As New RowSetA
    Public RowSet2 As New RowSetB
    Public RowSet3 As New RowSetC
    Public RowSet4 As New RowSetD
    Public MaxBlockIndex As Integer = 99
    Public Sequences(99) As SequenceRec
    Public SequenceCount As Integer
    Public Relations(UnitRowCapacity) As RelationRec

    ' The trailer values of a parameter file, in the order the export writes them.
    Public TotalTime As Integer
    Public PacketLength As String = ""
    Public SeqCount As Integer
    Public StepCount As String = ""
    Public PreSeqCount As String = ""
    Public LedGroupCount As Integer
    Public LedStateLength As Integer
    Public SequenceLength As String = ""
    Public PwmValueMode As Integer
    Public LedCount As Integer
    Public RelayCount As Integer
    Public PwmChannelCount As Integer
    ''' <summary>1 to 4 selects the row set written; above 0 the sequences are written too.</summary>
    Public SwitchMode As Integer

    ''' <summary>File prefixes of the four relation kinds.</summary>
    Public KindNames() As String = {"led", "relay", "pwm", "switch"}
    Public Models(DeviceTypeCount - 1) As ModelInfo
    Public OptionTables() As OptionTable = MakeOptionTables()
    ''' <summary>Targets a row definition of a parameter file may name.</summary>
    Public RowTargets() As String = {"SQL", "MQTT", "SMB", "URL"}
#End Region

#Region "Communication settings"
    Public PcAddress As Integer
    ''' <summary>Bit 0 is the checksum option.</summary>
    Public CommPortOptions As Integer
    Public DaylightSaving As Integer
    Public RetryTime As Integer
    Public MasterAddress As Integer
    Public BaudRate As Integer
    ''' <summary>Demand-time choice times 256 plus the minutes.</summary>
    Public DemandTime As Integer
    Public PulseWidth As Integer
    Public RingSelectCoil As Integer
    Public CriticalAlarm As Integer
    Public DelayPort As Integer
    ''' <summary>This box's own host number; a host tag equal to it is not shown.</summary>
    Public LocalLinkCode As Integer = 1
#End Region

#Region "Name tables"
    ' Row kinds 0 to 13 of the upload grids. Each grid lists some of them in its own order; the
    ' Fill functions and the row parsers map between list position and kind.
    Private ReadOnly KindTexts() As String = {"Read cyclic", "Write", "Read on change", "Write on change", "Read on trigger",
        "Alarm", "Remote read", "Slave read", "Status", "Command", "Calculated", "Read block", "Write block", "Write on trigger"}

    ''' <summary>SQL row types, by position: kinds 0, 3, 7, 6, 1, 5, 2, 8, 9, 10.</summary>
    Public RowTypes() As String = KindList(0, 3, 7, 6, 1, 5, 2, 8, 9, 10)
    ''' <summary>MQTT row types, by position: kinds 4, 12, 0, 11, 6, 2, 13, 1, 8, 9, 10.</summary>
    Public ItemTypeNames() As String = KindList(4, 12, 0, 11, 6, 2, 13, 1, 8, 9, 10)
    ''' <summary>SMB row types, by position: kinds 0, 1, 6, 8, 9, 10.</summary>
    Public DetailTypeNames() As String = KindList(0, 1, 6, 8, 9, 10)
    ''' <summary>URL row types, by position: kinds 7, 3, 4, 12, 0, 5, 11, 6, 2, 13, 1, 8, 9, 10.</summary>
    Public UrlTypeNames() As String = KindList(7, 3, 4, 12, 0, 5, 11, 6, 2, 13, 1, 8, 9, 10)

    ''' <summary>Status of a data point; StatusTostr and ParseDataType convert it.</summary>
    Public statusstr() As String = {"Disabled", "Enabled", "On change"}
    ''' <summary>Value types of the SMB grid; a row stores the index.</summary>
    Public OptionNames() As String = {"Integer", "Unsigned", "Float", "Hex", "String", "Boolean"}
    ''' <summary>
    ''' Data types (states). State 0 keeps a sub-value (bit); 9 stands for no match, so the
    ''' list has nine entries.
    ''' </summary>
    Public FormatNames() As String = {"Bit", "Word", Resources.UiStrings.genType_Double_Word, "Float", "Byte", "Signed word", "String", "Double", "Signed double word"}
    Private ReadOnly FormatSizes() As Integer = {1, 2, 4, 4, 1, 2, 0, 8, 4}
    ''' <summary>Commands, codes 101 to 105; 101 is the item ValidateAndParseRow gives kind-10 rows.</summary>
    Public CommandNames() As String = {Resources.UiStrings.FixedTypeName, "Expression", "Time stamp", "Counter", "Device status"}
    ''' <summary>Types of the IO grid, with their descriptions.</summary>
    Public TypeNames() As String = {"Input", "Output", "Memory", "Counter", "Timer", "Register"}
    Public TypeDescriptions() As String = {"Digital input", "Digital output", "Internal memory", "Counter value", "Timer value", "Data register"}
    ''' <summary>Lower-case type names, the prefixes of row definitions in a parameter file.</summary>
    Public RowTypeNames() As String = Array.ConvertAll(TypeNames, Function(s) LCase(s))
    ''' <summary>States of a catalog group row: off, on, on with extras, name only.</summary>

    ''' <summary>The choices of a template's first entry (off, on, on extended).</summary>

    Public NoteToolTip As String = "This parameter has a note; see the manual of the box."
    Public WarningToolTip As String = "Changing this parameter can cut the connection to the box."
    Public ConfigNoteToolTip As String = "This setting has a note; see the manual of the box."
#End Region

#Region "Device tables"
    Public DeviceInfo(DeviceTypeCount - 1) As DeviceInfoRec
    Public DeviceModes() As DeviceModeLists = MakeModeLists()
    Public DeviceLibs() As DeviceLib = MakeLibs()

    Private Function KindList(ByVal ParamArray kinds() As Integer) As String()
        Return Array.ConvertAll(kinds, Function(k) KindTexts(k))
    End Function

    Private Function MakeChannels() As ChannelDef()
        Dim names() As String = {"None", "MC protocol (Q/L)", "MC protocol (FX)", "FINS", "S7-300/400", "S7-1200/1500",
            "Modbus TCP", "S7-200", "Modbus RTU", "KV upper link", "Serial ASCII", "SRTP", "Remote I/O", "FX serial",
            "Host Link", "EtherNet/IP", "EtherNet/IP (CIP)", "DVP", "BACnet/IP", "DL/T 645 meter", "FOCAS"}
        Dim channels(DeviceTypeCount - 1) As ChannelDef
        For i As Integer = 0 To UBound(channels)
            channels(i).Name = names(i)
        Next
        Return channels
    End Function

    ''' <summary>
    ''' Function lists per channel. Modbus TCP lists its functions in area order (coil, discrete
    ''' input, input register, holding register), the order ExtractAddressType reports.
    ''' </summary>
    Private Function MakeChannelFunctions() As ChannelFunctions()
        Dim plain() As String = {"Read", "Write", "Read/Write", "Read block", "Write block", "Read string", "Read/Write block", "Mapped block"}
        Dim modbus() As String = {"01 Read coils", "02 Read discrete inputs", "04 Read input registers", "03 Read holding registers",
            "05 Write coil", "06 Write register", "15 Write coils", "16 Write registers"}
        ' Remote I/O (12) names its bit-block functions 6 and 7 by the data I/O label (the IO setup dialog).
        Dim remoteIo() As String = {"Read", "Write", "Read/Write", "Read block", "Write block",
            Resources.UiStrings.DataInputLabel & " in", Resources.UiStrings.DataInputLabel & " out", "Mapped block"}
        Dim funcs(DeviceTypeCount - 1) As ChannelFunctions
        For i As Integer = 0 To UBound(funcs)
            funcs(i).strWrdNone = If(i = 6, modbus, If(i = 12, remoteIo, plain))
            funcs(i).strWrdFunc = Array.ConvertAll(funcs(i).strWrdNone, Function(s) "Key " & s)
        Next
        Return funcs
    End Function

    ''' <summary>
    ''' Frame lists of the IO grid. Modbus TCP lists the four areas; the other types put an
    ''' automatic entry first, so an area index from ExtractAddressType is shifted by one.
    ''' </summary>
    Private Function MakeModeLists() As DeviceModeLists()
        Dim areas() As String = {"Coil", "Discrete input", "Input register", "Holding register"}
        Dim lists(DeviceTypeCount - 1) As DeviceModeLists
        For i As Integer = 0 To UBound(lists)
            If i = 6 Then
                lists(i).BasicModes = areas
            Else
                lists(i).BasicModes = {"Auto", areas(0), areas(1), areas(2), areas(3)}
            End If
            lists(i).ExtendedModes = {"Auto", "Bit", "Byte", "Word", "Double word"}
        Next
        Return lists
    End Function

    ''' <summary>Address areas per device type; the low indexes are the bit areas where a device allows bits.</summary>
    Private Function MakeLibs() As DeviceLib()
        Dim libs(DeviceTypeCount - 1) As DeviceLib
        For i As Integer = 0 To UBound(libs)
            Select Case i
                Case 1, 2, 13
                    libs(i).OutputNames = {"X", "Y", "M", "L", "D", "R", "B", "W", "ZR"}
                Case 3, 14
                    libs(i).OutputNames = {"CIO", "WR", "HR", "AR", "DM", "EM"}
                Case 4, 5, 7
                    libs(i).OutputNames = {"I", "Q", "M", "V", "DB", "T", "C"}
                Case 6, 8
                    libs(i).OutputNames = {"0x Coil", "1x Discrete input", "3x Input register", "4x Holding register"}
                Case 12
                    libs(i).OutputNames = {"DI", "DO", "AI", "AO", "Coil", "Register", "Mapped"}
                Case 18
                    libs(i).OutputNames = {"Analog input", "Analog output", "Analog value", "Binary input", "Binary output", "Binary value", "Multi-state value"}
                Case 19
                    libs(i).OutputNames = {"Energy", "Power", "Voltage", "Current", "Demand", "Time", "Status"}
                Case Else
                    ' String at 6, the address type whose byte order the upload rows keep (frmMain.UploadGridFilling, SqlAndMqttSettings, MqttAndSmbRows, UrlSettings).
                    libs(i).OutputNames = {"Bit", "Byte", "Word", "Double word", "Float", "Double", "String"}
            End Select
            libs(i).AltOutputNames = libs(i).OutputNames
        Next
        Return libs
    End Function

    Private Function MakeOptionTables() As OptionTable()
        Dim tables(DeviceTypeCount - 1) As OptionTable
        For i As Integer = 0 To UBound(tables)
            tables(i).Options = {"Off", "On", "Blink", "Fade"}
        Next
        Return tables
    End Function
#End Region

#Region "Text pickers"
    ''' <summary>Picks the first text for the default language, the second otherwise.</summary>
    ''' <summary>The interface name for an index in NameOptions, or empty text.</summary>
    Public Function Localize(ByVal index As Integer) As String
        If index < 0 Or index > UBound(NameOptions) Then Return ""
        Return NameOptions(index)
    End Function
#End Region

#Region "Conversions"
    ''' <summary>The status text of a status code; an unknown code shows the first status.</summary>
    Public Function StatusTostr(ByVal code As Integer) As String
        If code < 0 Or code > UBound(statusstr) Then Return statusstr(0)
        Return statusstr(code)
    End Function

    ''' <summary>The status code of a status text; unknown text gives 0.</summary>
    Public Function ParseDataType(ByVal text As String) As Integer
        Return Math.Max(0, Array.IndexOf(statusstr, Trim(text)))
    End Function

    ''' <summary>
    ''' True when text is a whole number. allowDot also accepts one dot between digits, as in a
    ''' value and sub-value "12.3"; allowSign accepts a leading minus.
    ''' </summary>
    Public Function IsNumericValue(ByVal text As String, Optional ByVal allowDot As Boolean = False, Optional ByVal allowSign As Boolean = False) As Boolean
        Dim digits As Integer = 0, dots As Integer = 0
        text = Trim(text)
        For i As Integer = 0 To Len(text) - 1
            If Char.IsDigit(text(i)) Then
                digits += 1
            ElseIf text(i) = "."c And allowDot And digits > 0 And dots = 0 Then
                dots += 1
            ElseIf Not (text(i) = "-"c And allowSign And i = 0) Then
                Return False
            End If
        Next
        Return digits > 0 And Not text.EndsWith(".")
    End Function

    ''' <summary>True when the value is a numeric code (a block field holding a code, not its text).</summary>
    Public Function TestValue(ByVal value As Object) As Boolean
        Return IsNumericValue(CStr(value))
    End Function

    ''' <summary>
    ''' Reads a value text into value and sub-value. In state 0 (bit) "12.3" gives 12 and 3;
    ''' otherwise the sub-value is 0 and a whole number is kept as Integer, any other text as
    ''' it is. The rule is the same for every device type and area.
    ''' </summary>
    Public Sub ParseAddressValue(ByVal deviceType As Integer, ByVal addrType As Integer, ByVal text As String, ByRef value As Object, ByRef subValue As Integer, ByRef state As Integer)
        Dim parts() As String = Split(Trim(text), ".")
        subValue = 0
        If state = 0 And UBound(parts) = 1 AndAlso IsNumericValue(parts(0)) AndAlso IsNumericValue(parts(1)) Then
            value = CInt(parts(0))
            subValue = CInt(parts(1))
        ElseIf IsNumericValue(text, False, True) Then
            value = CInt(Val(text))
        Else
            value = Trim(text)
        End If
    End Sub

    ''' <summary>Inverse of ParseAddressValue: a numeric value in state 0 shows as "value.sub".</summary>
    Public Function FormatAddressValue(ByVal deviceType As Integer, ByVal addrType As Integer, ByVal value As Object, ByVal subValue As Integer, ByVal state As Integer) As String
        If state = 0 AndAlso IsNumericValue(CStr(value), False, True) Then Return CStr(value) & "." & subValue
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Splits a Modbus reference such as "40001" into its area (0 coil, 1 discrete input,
    ''' 2 input register, 3 holding register, returned in index) and the address, which is made
    ''' zero-based when asked. Other text is returned unchanged and index is not touched.
    ''' </summary>
    Public Function ExtractAddressType(ByVal text As String, ByRef index As Integer, ByVal zeroBased As Boolean) As String
        text = Trim(text)
        If Len(text) < 5 Or Not IsNumericValue(text) Then Return text
        Dim area As Integer = Array.IndexOf({"0"c, "1"c, "3"c, "4"c}, text(0))
        If area < 0 Then Return text
        Dim address As Integer = CInt(Mid(text, 2))
        If zeroBased And address > 0 Then address -= 1
        index = area
        Return address.ToString
    End Function

    ''' <summary>Byte size of a data type named in FormatNames; 0 for a string or an unknown name.</summary>
    Public Function LinkTagSize(ByVal typeName As Object) As Integer
        Dim i As Integer = Array.IndexOf(FormatNames, Trim(CStr(typeName)))
        If i < 0 Then Return 0
        Return FormatSizes(i)
    End Function

    ''' <summary>Alignment step of a value-pair type code: 2 for words, 4 for double words, 8 for wide types.</summary>
    Public Function GetGridStep(ByVal typeCode As Object) As Integer
        Select Case CInt(Val(typeCode))
            Case 3, 4, 5
                Return 4
            Case 8, 12, 14
                Return 8
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Checks a network address "a.b.c.d" and returns it cleaned in result: 0 when valid, -2 when
    ''' another separator was used, -1 otherwise.
    ''' </summary>
    Public Function GetLevel(ByVal text As String, ByRef result As String) As Integer
        text = Trim(text)
        For Each c As Char In text
            If Not Char.IsDigit(c) And c <> "."c Then Return If(Char.IsPunctuation(c) Or Char.IsWhiteSpace(c), -2, -1)
        Next
        Dim parts() As String = Split(text, ".")
        If UBound(parts) <> 3 Then Return -1
        For i As Integer = 0 To 3
            If parts(i) = "" OrElse Val(parts(i)) > 255 Then Return -1
            parts(i) = CInt(Val(parts(i))).ToString
        Next
        result = Join(parts, ".")
        Return 0
    End Function

    ''' <summary>The index of an interface name in NameOptions, or -1.</summary>
    Public Function InterfaceIndex(ByVal text As String) As Integer
        Return Array.IndexOf(NameOptions, Trim(text))
    End Function

    ''' <summary>True for a set value, that is neither empty nor the not-defined text.</summary>
    Public Function IsSetValue(ByVal text As String) As Boolean
        Return Trim(text) <> "" AndAlso Trim(text) <> Resources.UiStrings.NotDefined()
    End Function

    ''' <summary>
    ''' The host number of a host tag in the text (HostPrefix, number, HostSuffix), or 0 when the
    ''' text has none.
    ''' </summary>
    Public Function HostNumber(ByVal text As String) As Integer
        Dim p As Integer = InStr(text, Resources.UiStrings.HostPrefix())
        If p = 0 Then Return 0
        p += Len(Resources.UiStrings.HostPrefix())
        Dim q As Integer = InStr(p, text, Resources.UiStrings.HostSuffix())
        If q = 0 Then Return 0
        Return CInt(Val(Mid(text, p, q - p)))
    End Function
#End Region

#Region "Name checks"
    ''' <summary>A SQL or data-point name: not empty, no control characters, quotes only escaped as ''.</summary>
    Public Function IsValidName(ByVal text As String) As Boolean
        If Trim(text) = "" Then Return False
        For Each c As Char In text
            If Char.IsControl(c) Or InStr("""\`;", c) > 0 Then Return False
        Next
        Return InStr(Replace(text, "''", ""), "'") = 0
    End Function

    ''' <summary>An identifier: a letter or underscore, then letters, digits, '_', '-' or '.'.</summary>
    Public Function IsValidIdentifier(ByVal text As String) As Boolean
        If Len(text) = 0 OrElse Not (Char.IsLetter(text(0)) Or text(0) = "_"c) Then Return False
        For Each c As Char In text
            If Not (Char.IsLetterOrDigit(c) Or InStr("_-.", c) > 0) Then Return False
        Next
        Return True
    End Function

    ''' <summary>True when the text is written as a numeric address (digits and dots only).</summary>
    Public Function IsServerList(ByVal text As String) As Boolean
        If Not text.Any(Function(c) Char.IsDigit(c)) Then Return False
        Return text.All(Function(c) Char.IsDigit(c) Or c = "."c)
    End Function

    ''' <summary>The file name part of a path.</summary>
    Public Function GetFileName(ByVal path As String) As String
        Return IO.Path.GetFileName(path)
    End Function
#End Region

#Region "Settings file"
    ' App.ini beside the program: "[section]" lines followed by "key=value" lines. Section and
    ' key names are matched without regard to case.
    Private ReadOnly Property SettingsPath As String
        Get
            Return IO.Path.Combine(My.Application.Info.DirectoryPath, SettingsFileName) : End Get
    End Property

    Private Function ReadSettingLines() As List(Of String)
        If Not File.Exists(SettingsPath) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(SettingsPath))
    End Function

    ''' <summary>The line index of key in section, or -1; header receives the section's header line.</summary>
    Private Function FindSetting(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByRef header As Integer) As Integer
        Dim inSection As Boolean = False
        header = -1
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = Trim(lines(i))
            If t.StartsWith("[") And t.EndsWith("]") Then
                inSection = LCase(Trim(Mid(t, 2, Len(t) - 2))) = LCase(section)
                If inSection Then header = i
            ElseIf inSection And InStr(t, "=") > 0 AndAlso LCase(Trim(Left(t, InStr(t, "=") - 1))) = LCase(key) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>True when the settings file has key in section.</summary>
    Public Function HasAccessSetting(ByVal section As String, ByVal key As String) As Boolean
        Return FindSetting(ReadSettingLines(), section, key, Nothing) >= 0
    End Function

    ''' <summary>Reads key of section into value; False, with value unchanged, when it is missing.</summary>
    Public Function ReadAccessSetting(ByVal section As String, ByVal key As String, ByRef value As String) As Boolean
        Dim lines As List(Of String) = ReadSettingLines()
        Dim at As Integer = FindSetting(lines, section, key, Nothing)
        If at < 0 Then Return False
        value = Trim(Mid(lines(at), InStr(lines(at), "=") + 1))
        Return True
    End Function

    Private Sub WriteSetting(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByVal value As String)
        Dim header As Integer
        Dim at As Integer = FindSetting(lines, section, key, header)
        If at >= 0 Then
            lines(at) = key & "=" & value
        ElseIf header >= 0 Then
            ' A new key goes after the section's last line.
            at = header + 1
            While at < lines.Count AndAlso Not Trim(lines(at)).StartsWith("[")
                at += 1
            End While
            lines.Insert(at, key & "=" & value)
        Else
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        End If
    End Sub

    ''' <summary>Writes the current access level back into the settings file, keeping its other lines.</summary>
    Public Sub SaveSettings()
        Dim lines As List(Of String) = ReadSettingLines()
        WriteSetting(lines, Resources.UiStrings.AccessSection, Resources.UiStrings.AccessKey, CStr(UserAccessLevel))
        File.WriteAllLines(SettingsPath, lines)
    End Sub
#End Region

End Module
End Namespace
