Namespace Core
Partial Module AppState

    ''' <summary>
    ''' One data point of an upload grid (SQL, MQTT, SMB/custom or URL).
    ''' </summary>
    Public Structure GridRecord
        ''' <summary>Row kind 0 to 13; each grid's mode list maps its entries onto it.</summary>
        Public Kind As Integer
        ''' <summary>0 for a value read from the device, 1 for a value written to it.</summary>
        Public Direction As Integer
        ''' <summary>Address area: an output-name index of the device library, or 101 to 106 for commands.</summary>
        Public AddrType As Integer
        ''' <summary>Integer when the address text is numeric, otherwise the text.</summary>
        Public AddrValue As Object
        Public DataValue As Object
        ''' <summary>Sub-value of a value such as "12.3"; kept only for state 0.</summary>
        Public BitIndex As Integer
        ''' <summary>Index in FormatNames.</summary>
        Public StateIndex As Integer
        Public StrMode As Integer
        Public Src_Addr As String
        Public Name As String
        ''' <summary>Status, an index in statusstr.</summary>
        Public Enable As Integer
        ''' <summary>The enabled check box, 1 or 0.</summary>
        Public Enabled As Integer
        Public Addr As Integer
        Public LocalAddr As Integer
        ''' <summary>Parameter text left after the prefixes were read into Code.</summary>
        Public Text As String
        Public Code As Integer
        ''' <summary>Power of ten shown for device 19.</summary>
        Public Level As Integer
    End Structure

    ''' <summary>
    ''' One row of the IO parameter grid (type, flags, frame, value, state), and the row
    ''' definitions read from a parameter file (label, target, code, text).
    ''' </summary>
    Public Structure ParamRow
        Public TypeIndex As Integer
        Public Address As Integer
        Public ModeIndex As Integer
        Public DataValue As Object
        Public FormatIndex As Integer
        Public LabelIndex As Integer
        Public TargetIndex As Integer
        Public Code As Integer
        Public Text As String
    End Structure

    ''' <summary>
    ''' One checked row of the channel grid (16 columns, rows in pairs), with the scan-list fields
    ''' the export adds (offset, pairing mark and buffer number).
    ''' </summary>
    Public Structure RowData
        ''' <summary>1 on the first (even) row of a pair.</summary>
        Public OffsetFlag As Integer
        ''' <summary>Device number 1 to 255.</summary>
        Public Number As Integer
        ''' <summary>Channel type, an index in gCfgChannel.</summary>
        Public TypeIndex As Integer
        ''' <summary>Interface, an index in NameOptions.</summary>
        Public NameIndex As Integer
        Public SubTypeIndex As Integer
        ''' <summary>Data length, a multiple of 4 above 4.</summary>
        Public Channel As String
        Public ParamIndex As Integer
        Public BlockStart As Object
        Public BlockEnd As Object
        Public Offset As String
        Public OffsetLength As Integer
        ''' <summary>Network address of the device.</summary>
        Public EntryAddress As String
        ''' <summary>Port or baud rate.</summary>
        Public EntryType As Integer
        Public DisplayFlag As Integer
        Public HighValue As Integer
        Public LowValue As Integer
        Public Comment As String
        ''' <summary>Start offset of the pair in the scan buffer.</summary>
        Public BufferOffset As Integer
        ''' <summary>0 not paired, 1 paired, 2 grouped into a buffer.</summary>
        Public PairState As Integer
        Public BufferNumber As Integer
    End Structure

    ''' <summary>A channel (device driver) type of the box.</summary>
    Public Structure ChannelDef
        Public Name As String
        ''' <summary>1 when the channel reads meters.</summary>
        Public isAmr As Integer
    End Structure

    ''' <summary>Function lists of a channel type: with the key setting, and without it.</summary>
    Public Structure ChannelFunctions
        Public strWrdFunc() As String
        Public strWrdNone() As String
    End Structure

    ''' <summary>Per device type: the protocol (address) mode and which output-name list it uses.</summary>
    Public Structure DeviceInfoRec
        Public ProtocolMode As Integer
        Public LibType As Integer
    End Structure

    ''' <summary>Per device type: the mode (frame) lists of the IO grid for protocol mode 0 and 1.</summary>
    Public Structure DeviceModeLists
        Public BasicModes() As String
        Public ExtendedModes() As String
    End Structure

    ''' <summary>Per device type: the address-area names offered in the grids' type combos.</summary>
    Public Structure DeviceLib
        Public OutputNames() As String
        Public AltOutputNames() As String
    End Structure

    Public Structure ModelInfo
        ''' <summary>0 writes a relation's option from OptionTables, otherwise its own text.</summary>
        Public TextMode As Integer
    End Structure

    Public Structure OptionTable
        Public Options() As String
    End Structure

    ''' <summary>One relation of a type-1 file: kind (0 to 3, an index in KindNames), option, parameter and value.</summary>
    Public Structure RelationRec
        Public Kind As Integer
        Public OptionIndex As Integer
        Public OptionText As Object
        Public Param As Object
        Public Value As Object
    End Structure

    ''' <summary>One tag of a tag file.</summary>
    Public Structure TagEntry
        Public TagName As String
        Public TagModule As Integer
        Public TagLen As Byte
        Public TagComment As String
    End Structure

    ''' <summary>
    ''' One sequence record of a type-1 file. FieldN is the Nth value of the file line; ParamN is
    ''' the name the export uses for the same value.
    ''' </summary>
    Public Structure SequenceRec
        Public Field1 As Double
        Public Field2 As Double
        Public Field3 As String
        Public Field4 As Double
        Public Field5 As Double
        Public Field6 As String
        Public Field7 As String
        Public Field8 As Double
        Public Field9 As Double
        Public Field10 As Double
        Public Field11 As Double
        Public Field12 As Double
        Public Field13 As String
        Public Field14 As String

        Public ReadOnly Property Param1 As Double
            Get
                Return Field1 : End Get
        End Property
        Public ReadOnly Property Param2 As Double
            Get
                Return Field2 : End Get
        End Property
        Public ReadOnly Property Param3 As Double
            Get
                Return Field4 : End Get
        End Property
        Public ReadOnly Property Param4 As Double
            Get
                Return Field5 : End Get
        End Property
        Public ReadOnly Property Param5 As String
            Get
                Return Field6 : End Get
        End Property
        Public ReadOnly Property Param6 As String
            Get
                Return Field7 : End Get
        End Property
        Public ReadOnly Property Param7 As Double
            Get
                Return Field8 : End Get
        End Property
        Public ReadOnly Property Param8 As Double
            Get
                Return Field9 : End Get
        End Property
        Public ReadOnly Property Param9 As Double
            Get
                Return Field10 : End Get
        End Property
        Public ReadOnly Property Param10 As String
            Get
                Return Field14 : End Get
        End Property
        Public ReadOnly Property Param11 As Double
            Get
                Return Field11 : End Get
        End Property
        Public ReadOnly Property Param12 As Double
            Get
                Return Field12 : End Get
        End Property
        Public ReadOnly Property Param13 As String
            Get
                Return Field13 : End Get
        End Property
        Public ReadOnly Property Param14 As String
            Get
                Return Field3 : End Get
        End Property
    End Structure

    ''' <summary>Row set of switch mode 1. FieldN is the Nth value of its file line.</summary>
    Public Class RowSetA
        Public Field1 As String = ""
        Public Field2 As Double
        Public Field3 As String = ""
        Public Field4 As String = ""
        Public Field5 As String = ""
        Public Field6 As String = ""
        Public Field7 As Double
        Public Field8 As Double
        Public Field9 As Double
        Public Field10 As Double
        Public Field11 As String = ""
        Public Field12 As Double
        Public Field13 As String = ""
        Public Field14 As String = ""
        Public Field15 As Double
        Public Field16 As Double

        Public ReadOnly Property Param1 As String
            Get
                Return Field1 : End Get
        End Property
        Public ReadOnly Property Param2 As String
            Get
                Return Field5 : End Get
        End Property
        Public ReadOnly Property Param3 As String
            Get
                Return Field3 : End Get
        End Property
        Public ReadOnly Property Param4 As String
            Get
                Return Field6 : End Get
        End Property
        Public ReadOnly Property Param5 As String
            Get
                Return Field4 : End Get
        End Property
        Public ReadOnly Property Param6 As Double
            Get
                Return Field2 : End Get
        End Property
        Public ReadOnly Property Param7 As Double
            Get
                Return Field9 : End Get
        End Property
        Public ReadOnly Property Param8 As Double
            Get
                Return Field8 : End Get
        End Property
        Public ReadOnly Property Param9 As Double
            Get
                Return Field10 : End Get
        End Property
        Public ReadOnly Property Param10 As Double
            Get
                Return Field16 : End Get
        End Property
        Public ReadOnly Property Param11 As Double
            Get
                Return Field12 : End Get
        End Property
        Public ReadOnly Property Param12 As String
            Get
                Return Field11 : End Get
        End Property
        Public ReadOnly Property Param13 As String
            Get
                Return Field13 : End Get
        End Property
        Public ReadOnly Property Param14 As String
            Get
                Return Field14 : End Get
        End Property
        Public ReadOnly Property Param15 As Double
            Get
                Return Field15 : End Get
        End Property
        Public ReadOnly Property Param16 As Double
            Get
                Return Field7 : End Get
        End Property
    End Class

    ''' <summary>Row set of switch mode 2.</summary>
    Public Class RowSetB
        Public Field1 As String = ""
        Public Field2 As Double
        Public Field3 As String = ""
        Public Field4 As String = ""
        Public Field5 As Double
        Public Field6 As Double
        Public Field7 As String = ""
        Public Field8 As Double
        Public Field9 As Double
        Public Field10 As String = ""
        Public Field11 As String = ""
        Public Field12 As Double
        Public Field13 As String = ""

        Public ReadOnly Property Param1 As String
            Get
                Return Field1 : End Get
        End Property
        Public ReadOnly Property Param2 As Double
            Get
                Return Field2 : End Get
        End Property
        Public ReadOnly Property Param3 As String
            Get
                Return Field7 : End Get
        End Property
        Public ReadOnly Property Param4 As String
            Get
                Return Field3 : End Get
        End Property
        Public ReadOnly Property Param5 As String
            Get
                Return Field4 : End Get
        End Property
        Public ReadOnly Property Param6 As Double
            Get
                Return Field6 : End Get
        End Property
        Public ReadOnly Property Param7 As Double
            Get
                Return Field5 : End Get
        End Property
        Public ReadOnly Property Param8 As Double
            Get
                Return Field8 : End Get
        End Property
        Public ReadOnly Property Param9 As Double
            Get
                Return Field12 : End Get
        End Property
        Public ReadOnly Property Param10 As String
            Get
                Return Field10 : End Get
        End Property
        Public ReadOnly Property Param11 As String
            Get
                Return Field11 : End Get
        End Property
        Public ReadOnly Property Param12 As String
            Get
                Return Field13 : End Get
        End Property
        Public ReadOnly Property Param13 As Double
            Get
                Return Field9 : End Get
        End Property
    End Class

    ''' <summary>Row set of switch mode 3.</summary>
    Public Class RowSetC
        Public Field1 As String = ""
        Public Field2 As Double
        Public Field3 As Double
        Public Field4 As Double
        Public Field5 As Double
        Public Field6 As Double
        Public Field7 As Double
        Public Field8 As Double
        Public Field9 As Double

        Public ReadOnly Property Param1 As String
            Get
                Return Field1 : End Get
        End Property
        Public ReadOnly Property Param2 As Double
            Get
                Return Field2 : End Get
        End Property
        Public ReadOnly Property Param3 As Double
            Get
                Return Field5 : End Get
        End Property
        Public ReadOnly Property Param4 As Double
            Get
                Return Field3 : End Get
        End Property
        Public ReadOnly Property Param5 As Double
            Get
                Return Field4 : End Get
        End Property
        Public ReadOnly Property Param6 As Double
            Get
                Return Field7 : End Get
        End Property
        Public ReadOnly Property Param7 As Double
            Get
                Return Field6 : End Get
        End Property
        Public ReadOnly Property Param8 As Double
            Get
                Return Field9 : End Get
        End Property
        Public ReadOnly Property Param9 As Double
            Get
                Return Field8 : End Get
        End Property
    End Class

    ''' <summary>Row set of switch mode 4; its file order is the parameter order.</summary>
    Public Class RowSetD
        Public Field1 As String = ""
        Public Field2 As Double
        Public Field3 As Double
        Public Field4 As Double
        Public Field5 As String = ""
        Public Field6 As String = ""
        Public Field7 As Double
        Public Field8 As Double
        Public Field9 As String = ""
        Public Field10 As String = ""
        Public Field11 As Double

        Public ReadOnly Property Param1 As String
            Get
                Return Field1 : End Get
        End Property
        Public ReadOnly Property Param2 As Double
            Get
                Return Field2 : End Get
        End Property
        Public ReadOnly Property Param3 As Double
            Get
                Return Field3 : End Get
        End Property
        Public ReadOnly Property Param4 As Double
            Get
                Return Field4 : End Get
        End Property
        Public ReadOnly Property Param5 As String
            Get
                Return Field5 : End Get
        End Property
        Public ReadOnly Property Param6 As String
            Get
                Return Field6 : End Get
        End Property
        Public ReadOnly Property Param7 As Double
            Get
                Return Field7 : End Get
        End Property
        Public ReadOnly Property Param8 As Double
            Get
                Return Field8 : End Get
        End Property
        Public ReadOnly Property Param9 As String
            Get
                Return Field9 : End Get
        End Property
        Public ReadOnly Property Param10 As String
            Get
                Return Field10 : End Get
        End Property
        Public ReadOnly Property Param11 As Double
            Get
                Return Field11 : End Get
        End Property
    End Class

    ''' <summary>SQL upload settings.</summary>
    Public Class SqlSettings
        Public Server As String = ""
        Public Port As Integer = 3306
        Public Database As String = ""
        Public User As String = ""
        Public Password As String = ""
        ''' <summary>0 MySQL, 1 SQL Server, 2 and 3 other servers.</summary>
        Public DbType As Integer
        Public Period As Integer
        ''' <summary>Bit 0 is the auto-by-key flag.</summary>
        Public Options As Integer
        Public AutoColumn As Integer
        ''' <summary>1 or 2 once rows of the first or second row-type group are present.</summary>
        Public GroupALevel As Integer
        Public GroupBLevel As Integer
        Public Server2 As String = ""
        Public User2 As String = ""
        Public Key2 As String = ""
        Public Port2 As Integer
        ''' <summary>Above 0, rows may be saved without any enabled row.</summary>
        Public SetpointRequired As Integer
    End Class

    ''' <summary>MQTT upload settings.</summary>
    Public Class MqttSettings
        Public Broker As String = ""
        Public Port As Integer = 1883
        Public UserName As String = ""
        Public Password As String = ""
        Public ClientId As String = ""
        Public Qos As Integer
        Public Retain As Integer
        Public KeepAlive As Integer = 60
        Public PingBroker As Integer
        Public ClearSession As Integer
        ''' <summary>Above 0, rows may be saved without any enabled row.</summary>
        Public GroupRequired As Integer
    End Class

    ''' <summary>SMB/custom upload settings.</summary>
    Public Class SmbSettings
        ''' <summary>2, 5, 7, 8 or 9, the five entries of the mode combo in that order.</summary>
        Public ModeCode As Integer = 2
        Public ListText As String = ""
        Public DefaultValue As Integer
        Public UnitText As String = ""
        Public Period As Integer
        Public SendExWord As Integer
        Public SendExByte As Integer
        Public ReadExWord As Integer
        Public ReadExByte As Integer
        ''' <summary>The enabled-row check applies only for kinds 1 and 3.</summary>
        Public InputKind As Integer
        Public InputRequired As Integer
    End Class

    ''' <summary>URL/HTTP upload settings.</summary>
    Public Class UrlSettings
        Public Address As String = ""
        Public RecvTime As Integer = 100
        Public PostPut As Integer
        Public Ssl As Integer
        Public Period As Integer = 10
        ''' <summary>Serial line; 0 lets the address name stay empty and allows 128 characters.</summary>
        Public SerialLine As Integer
        Public DataMode As Integer
        Public SoftInputRequired As Integer
    End Class

    ''' <summary>The configured device's protocol (model type).</summary>
    Public Class DeviceSetup
        Public Protocol As Integer
    End Class

End Module
End Namespace
