Namespace Core
''' <summary>
''' Holds the two entry-form sections and the option lists their fields draw on. All state is shared
''' and public, so a new build replaces what every caller sees.
''' </summary>
Module FormTemplates
    ''' <summary>
    ''' Reallocated by every BuildTemplates call that gets past its formIndex check. Entries 0 and 1
    ''' are the ones filled here.
    ''' </summary>
    Public Templates() As TextHelper.Section
    ''' <summary>
    ''' BuildTemplates always writes fields 0 through 12 by explicit index, so a value below 13
    ''' makes those writes go out of range.
    ''' </summary>
    Public RowCount As Integer = 13
    ''' <summary>
    ''' Upper bound 20 gives 21 lists, one per formIndex from 0 to 20. A higher formIndex throws
    ''' IndexOutOfRangeException when a list is first touched.
    ''' </summary>
    Public OptionLabels(20) As List(Of String)
    ''' <summary>
    ''' These arrays are filled once, when the module is first used. Later reads of
    ''' Resources.UiStrings do not refresh them.
    ''' </summary>
    Public BaseValues() As String = {Resources.UiStrings.ModeNoneOption, Resources.UiStrings.TcpClientOption, Resources.UiStrings.TcpServerOption, Resources.UiStrings.UdpOption, Resources.UiStrings.BridgeToExtension1Option, Resources.UiStrings.BridgeToExtension2Option}
    ''' <summary>
    ''' SecondaryValues feeds only field 5 of each section here. Its three entries give field 5
    ''' exactly three option slots, in this order, whatever the formIndex or mode.
    ''' </summary>
    Public SecondaryValues() As String = {Resources.UiStrings.NotifyNoneOption, Resources.UiStrings.NotifyMailOption, Resources.UiStrings.NotifyLogOption}
    ''' <summary>
    ''' Fills the option list for one formIndex. The mode only adds or swaps entries; it never
    ''' changes which case runs.
    ''' </summary>
    Public Function PopulateOptionLabels(ByVal mode As Integer, ByVal formIndex As Integer) As Integer
        ' A negative index leaves every list as it was.
        If formIndex < 0 Then Return 0
        ' The list is created on first use and reused afterwards.
        If IsNothing(OptionLabels(formIndex)) Then
            ' A list is created only here. BuildTemplates calls PopulateOptionLabels before it
            ' reads OptionLabels(formIndex), so the list it reads for field 6 is never Nothing. An
            ' existing list object is kept, so a caller holding a reference to it sees the new
            ' contents after the Clear and refill below.
            OptionLabels(formIndex) = New List(Of String)
        End If
        ' Cleared before refilling, so calling again with the same formIndex does not stack up
        ' duplicates.
        OptionLabels(formIndex).Clear()
        ' Every list starts with this entry, so each list has at least one item after this call.
        OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.NoChangeOption, Resources.UiStrings.NoChangeOptionAlt))
        ' Cases 8, 10, 12, 13, 14 and 20 ignore mode. Most other cases append the ExtendedInputOption/ExtendedInputOptionAlt pair
        ' last when mode is 1, which makes the list one item longer.
        Select Case formIndex
            ' Case 0 has no mode test either, so it ignores mode as well. It always ends with
            ' three items: the no-change entry first, then these two in this order.
            Case 0
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.DigitalInputOption, Resources.UiStrings.DigitalInputOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.DigitalOutputOption, Resources.UiStrings.DigitalOutputOptionAlt))
            Case 1
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.AnalogInputOption, Resources.UiStrings.AnalogInputOptionAlt))
                ' FourTo20MaOption is added as it stands, without the Localize pair that the other
                ' entries of this case go through.
                OptionLabels(formIndex).Add(Resources.UiStrings.FourTo20MaOption)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.VoltageOption, Resources.UiStrings.VoltageOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.CurrentOption, Resources.UiStrings.CurrentOptionAlt))
                ' Only mode 1 adds the entry. Mode 0, 2 or a negative mode all leave case 1 with
                ' five items, and mode 1 gives six.
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Rs232Option, Rs422Option and TtlOption skip Localize, so only the second entry here
            ' has an Alt text. The count is 1 + 4 = 5, or 6 when mode is 1.
            Case 2
                OptionLabels(formIndex).Add(Resources.UiStrings.Rs232Option)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.Rs485TwoWireOption, Resources.UiStrings.Rs485TwoWireOptionAlt))
                OptionLabels(formIndex).Add(Resources.UiStrings.Rs422Option)
                OptionLabels(formIndex).Add(Resources.UiStrings.TtlOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Three items, or four when mode is 1.
            Case 3
                OptionLabels(formIndex).Add(Resources.UiStrings.PulseOption)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.CounterOption, Resources.UiStrings.CounterOptionAlt))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Four items, or five with mode 1. In BuildTemplates, formIndex 4 with mode 1 is also
            ' the only case that gives field 11 SlavePortCaption, but that caption test uses the
            ' mode argument, not the mode passed here.
            Case 4
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.TemperatureOption, Resources.UiStrings.TemperatureOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.HumidityOption, Resources.UiStrings.HumidityOptionAlt))
                OptionLabels(formIndex).Add(Resources.UiStrings.ModbusSensorOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Same shape as case 4, with ModbusSensorOption again as the last fixed entry: four
            ' items, or five with mode 1.
            Case 5
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.PressureOption, Resources.UiStrings.PressureOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.FlowOption, Resources.UiStrings.FlowOptionAlt))
                OptionLabels(formIndex).Add(Resources.UiStrings.ModbusSensorOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Five items, or six with mode 1. Form indexes 6, 17, 18 and 19 are the ones that get
            ' the upload and download port captions in BuildTemplates.
            Case 6
                OptionLabels(formIndex).Add(Resources.UiStrings.KeyInputOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.ContactInputOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.DoorSensorOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.MotionSensorOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Cases 7, 17 and 18 add the same two entries under the same mode rule, so their lists
            ' are identical: three items, or four when mode is 1.
            Case 7
                OptionLabels(formIndex).Add(Resources.UiStrings.KeyInputOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.ContactInputOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Two items in all, the smallest list any case builds, so field 6 gets two slots for
            ' this form.
            Case 8
                OptionLabels(formIndex).Add(Resources.UiStrings.FixedOption)
            ' Three items, or four when mode is 1.
            Case 9
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.RelayOption, Resources.UiStrings.RelayOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.LampOption, Resources.UiStrings.LampOptionAlt))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Always four items, whatever the mode. Every entry here goes through Localize.
            Case 10
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.EthernetOption, Resources.UiStrings.EthernetOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.WiFiOption, Resources.UiStrings.WiFiOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.LteModemOption, Resources.UiStrings.LteModemOptionAlt))
            ' Three items, or four when mode is 1.
            Case 11
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.CameraOption, Resources.UiStrings.CameraOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.RecorderOption, Resources.UiStrings.RecorderOptionAlt))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Always three items, whatever the mode.
            Case 12
                OptionLabels(formIndex).Add(Resources.UiStrings.KeyInputOption)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.CardReaderOption, Resources.UiStrings.CardReaderOptionAlt))
            ' Always six items: the no-change entry plus five Localize pairs.
            Case 13
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.MainMeterOption, Resources.UiStrings.MainMeterOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.SubMeterOption, Resources.UiStrings.SubMeterOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.PowerOption, Resources.UiStrings.PowerOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.EnergyOption, Resources.UiStrings.EnergyOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.DemandOption, Resources.UiStrings.DemandOptionAlt))
            ' The largest fixed list has seven items in all, added in this order without Localize,
            ' so field 6 of both sections gets seven slots.
            Case 14
                OptionLabels(formIndex).Add(Resources.UiStrings.Value1200Option)
                OptionLabels(formIndex).Add(Resources.UiStrings.Value2400Option)
                OptionLabels(formIndex).Add(Resources.UiStrings.Value4800Option)
                OptionLabels(formIndex).Add(Resources.UiStrings.Value9600Option)
                OptionLabels(formIndex).Add(Resources.UiStrings.Value19200Option)
                OptionLabels(formIndex).Add(Resources.UiStrings.Value38400Option)
            ' Three items, or four when mode is 1.
            Case 15
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.AlarmOption, Resources.UiStrings.AlarmOptionAlt))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.EventOption, Resources.UiStrings.EventOptionAlt))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Both fixed entries are added as they stand. The count is three, or four when mode is
            ' 1.
            Case 16
                OptionLabels(formIndex).Add(Resources.UiStrings.BacnetOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.ModbusOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' Same list as case 7. In BuildTemplates, formIndex 17 also switches the captions of
            ' fields 10 and 11 when the mode argument is 1.
            Case 17
                OptionLabels(formIndex).Add(Resources.UiStrings.KeyInputOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.ContactInputOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            Case 18
                OptionLabels(formIndex).Add(Resources.UiStrings.KeyInputOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.ContactInputOption)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ExtendedInputOption, Resources.UiStrings.ExtendedInputOptionAlt))
                End If
            ' For this form, mode chooses between two different sets instead of adding one entry.
            Case 19
                ' With mode 1 the list holds five items, and any other mode gives three. No entry
                ' in either branch goes through Localize.
                If mode = 1 Then
                    OptionLabels(formIndex).Add(Resources.UiStrings.KeyInputOption)
                    OptionLabels(formIndex).Add(Resources.UiStrings.ContactInputOption)
                    OptionLabels(formIndex).Add(Resources.UiStrings.Wiegand26Option)
                    OptionLabels(formIndex).Add(Resources.UiStrings.Wiegand34Option)
                Else
                    OptionLabels(formIndex).Add(Resources.UiStrings.WiegandOption)
                    OptionLabels(formIndex).Add(Resources.UiStrings.OsdpOption)
                End If
            ' Always three items. FormIndex 20 is the highest index that has a list slot in
            ' OptionLabels.
            Case 20
                OptionLabels(formIndex).Add(Resources.UiStrings.FixedOutputOption)
                OptionLabels(formIndex).Add(Resources.UiStrings.ContactInputOption)
        End Select
        ' The result is always 0, whether or not a list was filled.
        Return 0
    End Function
    ''' <summary>
    ''' Rebuilds both sections from scratch. Captions for fields 10 and 11 depend on mode and
    ''' formIndex, and field 6 takes its options from OptionLabels(formIndex).
    ''' </summary>
    Public Function BuildTemplates(ByVal mode As Integer, ByVal formIndex As Integer) As Integer
        ' A negative index returns before anything is rebuilt, so the previous Templates stay in
        ' place.
        If formIndex < 0 Then Return 0
        ' This runs before Templates is reallocated, so a formIndex above 20 throws while the
        ' previous Templates are still intact. The option list is built with TextHelper.OptionListMode as its
        ' mode, while captions below use the mode argument.
        PopulateOptionLabels(TextHelper.OptionListMode, formIndex)
        ' The upper bound is TextHelper.TemplateLimit minus 11, and it must be at least 1 because sections 0
        ' and 1 are written below. For example, TemplateLimit = 12 gives exactly two sections.
        ReDim Templates((TextHelper.TemplateLimit - 11))
        ' idx is the counter for the section loop and for every option loop below. The loops run
        ' one after another, so the reuse never overlaps. fieldIndex only selects which entry each
        ' With block writes.
        Dim idx, fieldIndex As Integer
        ' ReDim without Preserve drops any earlier fields, so every field below must be set in
        ' full.
        For idx = 0 To UBound(Templates)
            ' Each section gets RowCount entries, indexed 0 to RowCount - 1. Sections above index
            ' 1, which exist when TemplateLimit is above 12, get their Entries array here but no
            ' field values from this function.
            ReDim Templates(idx).Entries(RowCount - 1)
        Next
        ' Sections 0 and 1 differ only in .Number, .Title and .Name. Their thirteen fields are set
        ' identically.
        With Templates(0)
            .Number = 11
            .Title = TextHelper.Localize(Resources.UiStrings.Extension1Title, Resources.UiStrings.Extension1TitleAlt)
            ' The section Name is taken from the resource as it stands, while the Title goes
            ' through Localize.
            .Name = Resources.UiStrings.Extension1SectionName
            fieldIndex = 0
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.ExtensionCaption, Resources.UiStrings.ExtensionCaptionAlt)
                ' Kind holds a key string from the resources and Name holds the localized caption.
                ' Every field pairs them this way except field 1.
                .Kind = Resources.UiStrings.StateFieldKey
                .Value = 1
                .Visible = True
                ' The length of the options array follows TextHelper.ExtendModes, so an entry
                ' added there adds a slot to field 0 of both sections on the next build.
                ReDim .Options(UBound(TextHelper.ExtendModes))
                ' An entry equal to SkippedOptionText is skipped, but its slot keeps its place and stays
                ' Nothing. The array keeps the source length, and consumers must allow for empty
                ' slots.
                For idx = 0 To UBound(TextHelper.ExtendModes)
                    If TextHelper.ExtendModes(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.ExtendModes(idx)
                Next
            End With
            fieldIndex = 1
            With .Entries(fieldIndex)
                ' Name and Kind both take RepeatFieldKey, so this field's caption is the key
                ' string itself, not a localized caption.
                .Name = Resources.UiStrings.RepeatFieldKey
                .Kind = Resources.UiStrings.RepeatFieldKey
                .Value = 1
                ' Field 1 is the only field in either section with .Visible set to False.
                .Visible = False
                ' Fields 1, 3, 4, 8, 9 and 12 set Options to Nothing, so code that reads Options
                ' must test for Nothing before it takes a length. The other seven fields always
                ' get an array.
                .Options = Nothing
            End With
            fieldIndex = 2
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.ModeCaption, Resources.UiStrings.ModeCaptionAlt)
                .Kind = Resources.UiStrings.ModeFieldKey
                .Value = 1
                .Visible = True
                ' The three extra values take slots 0 to 2, and BaseValues moves up by three. With
                ' six base values the array has nine slots.
                If mode = 1 And formIndex = 19 Then
                    ' The test uses the mode argument, not TextHelper.OptionListMode. So with
                    ' formIndex 19, field 2 can show the nine-slot layout while field 6 holds the
                    ' three-item list of the non-1 branch of case 19, or the other way round.
                    ReDim .Options(UBound(BaseValues) + 3)
                    .Options(0) = Resources.UiStrings.AutoModeOption
                    .Options(1) = Resources.UiStrings.MasterModeOption
                    .Options(2) = Resources.UiStrings.SlaveModeOption
                    ' Unlike the Else branch, this copy has no SkippedOptionText test, so a base
                    ' value equal to it is stored in its shifted slot instead of leaving Nothing.
                    For idx = 0 To UBound(BaseValues)
                        .Options(idx + 3) = BaseValues(idx)
                    Next
                Else
                    ' For every other mode and formIndex, field 2 gets six slots that match
                    ' BaseValues index for index.
                    ReDim .Options(UBound(BaseValues))
                    For idx = 0 To UBound(BaseValues)
                        If BaseValues(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = BaseValues(idx)
                    Next
                End If
            End With
            fieldIndex = 3
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.RetryCountCaption, Resources.UiStrings.RetryCountCaptionAlt)
                .Kind = Resources.UiStrings.RetryFieldKey
                .Value = 8
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 4
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.StationNumberCaption, Resources.UiStrings.StationNumberCaptionAlt)
                .Kind = Resources.UiStrings.StationFieldKey
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 5
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.NotifyCaption, Resources.UiStrings.NotifyCaptionAlt)
                .Kind = Resources.UiStrings.NotifyFieldKey
                .Value = 1
                .Visible = True
                ' Same skip rule as above: a SkippedOptionText entry leaves a Nothing slot at its index.
                ReDim .Options(UBound(SecondaryValues))
                For idx = 0 To UBound(SecondaryValues)
                    If SecondaryValues(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = SecondaryValues(idx)
                Next
            End With
            ' Field 6 is the only field whose options depend on formIndex through OptionLabels.
            ' Its slot count follows the list: formIndex 14 gives seven slots, formIndex 8 gives
            ' two, and formIndex 1 gives five or six depending on TextHelper.OptionListMode.
            fieldIndex = 6
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.InputCaption, Resources.UiStrings.InputCaptionAlt)
                .Kind = Resources.UiStrings.CommonInputFieldKey
                .Value = 1
                .Visible = True
                ' The list always holds at least one item after PopulateOptionLabels, so this
                ' upper bound is never below 0.
                ReDim .Options(OptionLabels(formIndex).Count - 1)
                For idx = 0 To OptionLabels(formIndex).Count - 1
                    If OptionLabels(formIndex)(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = OptionLabels(formIndex)(idx)
                Next
            End With
            fieldIndex = 7
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.ExtendedModeCaption, Resources.UiStrings.ExtendedModeCaptionAlt)
                .Kind = Resources.UiStrings.ExtModeFieldKey
                .Value = 0
                .Visible = True
                ' Field 7 starts with Value 0, while the option fields 0, 2, 5 and 6 start at 1.
                ReDim .Options(UBound(TextHelper.EnableNames))
                For idx = 0 To UBound(TextHelper.EnableNames)
                    If TextHelper.EnableNames(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.EnableNames(idx)
                Next
            End With
            fieldIndex = 8
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.StartAddressCaption, Resources.UiStrings.StartAddressCaptionAlt)
                .Kind = Resources.UiStrings.AddressFieldKey
                .Value = 0
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 9
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.UnitIdCaption, Resources.UiStrings.UnitIdCaptionAlt)
                .Kind = Resources.UiStrings.UnitIdFieldKey
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 10
            With .Entries(fieldIndex)
                ' When mode is not 1, both field 10 and field 11 always get their default
                ' captions.
                If mode = 1 And formIndex = 0 Then
                    ' Worked cases: mode 1 with formIndex 0 gives MasterPortCaption, and mode 1
                    ' with 17 gives UploadPortCaption. Mode 1 with 4 falls through to
                    ' SenderPortCaption here, while field 11 gets SlavePortCaption.
                    .Name = TextHelper.Localize(Resources.UiStrings.MasterPortCaption, Resources.UiStrings.MasterPortCaptionAlt)
                ElseIf mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    ' This is the same set of form indexes that field 11 tests first, so with mode
                    ' 1 these forms get the upload caption here and the download caption in field
                    ' 11.
                    .Name = TextHelper.Localize(Resources.UiStrings.UploadPortCaption, Resources.UiStrings.UploadPortCaptionAlt)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.SenderPortCaption, Resources.UiStrings.SenderPortCaptionAlt)
                End If
                ' Kind stays SenderPortFieldKey whichever of the three captions was chosen above,
                ' so only the visible text changes with mode and formIndex.
                .Kind = Resources.UiStrings.SenderPortFieldKey
                .Value = 0
                .Visible = True
                ' Fields 10 and 11 share TextHelper.MailModeNames as their option source, so a change to
                ' that array affects both.
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 11
            With .Entries(fieldIndex)
                ' The two index sets do not overlap, so the order of these tests does not change
                ' the result.
                If mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    ' Worked cases: mode 1 with formIndex 18 gives DownloadPortCaption, and mode 1
                    ' with 4 gives SlavePortCaption. Mode 1 with 0 gives ReceiverPortCaption, even
                    ' though field 10 got MasterPortCaption for that form.
                    .Name = TextHelper.Localize(Resources.UiStrings.DownloadPortCaption, Resources.UiStrings.DownloadPortCaptionAlt)
                ElseIf mode = 1 And formIndex = 4 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.SlavePortCaption, Resources.UiStrings.SlavePortCaptionAlt)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.ReceiverPortCaption, Resources.UiStrings.ReceiverPortCaptionAlt)
                End If
                ' Kind is ReceiverPortFieldKey for all three captions, in the same way as field
                ' 10.
                .Kind = Resources.UiStrings.ReceiverPortFieldKey
                .Value = 0
                .Visible = True
                ' Each field gets its own array from ReDim, so a later write to one field's
                ' Options does not show up in the other field, even though both were copied from
                ' TextHelper.MailModeNames.
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 12
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.IntervalCaption, Resources.UiStrings.IntervalCaptionAlt)
                .Kind = Resources.UiStrings.IntervalFieldKey
                .Value = 500
                .Visible = True
                .Options = Nothing
            End With
        End With
        ' These fields mirror section 0 one for one. A change to any field must be repeated here,
        ' or the two sections will drift apart.
        With Templates(1)
            ' Section 1 is built from the same mode and formIndex, so both sections end with
            ' identical captions for fields 10 and 11 and the same field 6 options.
            .Number = 12
            .Title = TextHelper.Localize(Resources.UiStrings.Extension2Title, Resources.UiStrings.Extension2TitleAlt)
            .Name = Resources.UiStrings.Extension2SectionName
            fieldIndex = 0
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.ExtensionCaption, Resources.UiStrings.ExtensionCaptionAlt)
                .Kind = Resources.UiStrings.StateFieldKey
                .Value = 1
                .Visible = True
                ReDim .Options(UBound(TextHelper.ExtendModes))
                For idx = 0 To UBound(TextHelper.ExtendModes)
                    If TextHelper.ExtendModes(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.ExtendModes(idx)
                Next
            End With
            fieldIndex = 1
            With .Entries(fieldIndex)
                .Name = Resources.UiStrings.RepeatFieldKey
                .Kind = Resources.UiStrings.RepeatFieldKey
                .Value = 1
                .Visible = False
                .Options = Nothing
            End With
            fieldIndex = 2
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.ModeCaption, Resources.UiStrings.ModeCaptionAlt)
                .Kind = Resources.UiStrings.ModeFieldKey
                .Value = 1
                .Visible = True
                ' This is the same nine-slot branch as in section 0, again without the
                ' SkippedOptionText test on the copied base values.
                If mode = 1 And formIndex = 19 Then
                    ReDim .Options(UBound(BaseValues) + 3)
                    .Options(0) = Resources.UiStrings.AutoModeOption
                    .Options(1) = Resources.UiStrings.MasterModeOption
                    .Options(2) = Resources.UiStrings.SlaveModeOption
                    For idx = 0 To UBound(BaseValues)
                        .Options(idx + 3) = BaseValues(idx)
                    Next
                Else
                    ReDim .Options(UBound(BaseValues))
                    For idx = 0 To UBound(BaseValues)
                        If BaseValues(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = BaseValues(idx)
                    Next
                End If
            End With
            fieldIndex = 3
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.RetryCountCaption, Resources.UiStrings.RetryCountCaptionAlt)
                .Kind = Resources.UiStrings.RetryFieldKey
                .Value = 8
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 4
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.StationNumberCaption, Resources.UiStrings.StationNumberCaptionAlt)
                .Kind = Resources.UiStrings.StationFieldKey
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 5
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.NotifyCaption, Resources.UiStrings.NotifyCaptionAlt)
                .Kind = Resources.UiStrings.NotifyFieldKey
                .Value = 1
                .Visible = True
                ReDim .Options(UBound(SecondaryValues))
                For idx = 0 To UBound(SecondaryValues)
                    If SecondaryValues(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = SecondaryValues(idx)
                Next
            End With
            fieldIndex = 6
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.InputCaption, Resources.UiStrings.InputCaptionAlt)
                .Kind = Resources.UiStrings.CommonInputFieldKey
                .Value = 1
                .Visible = True
                ' This reads the same OptionLabels(formIndex) list as section 0, filled once at
                ' the top of this call, so both sections get the same number of slots for field 6.
                ReDim .Options(OptionLabels(formIndex).Count - 1)
                For idx = 0 To OptionLabels(formIndex).Count - 1
                    If OptionLabels(formIndex)(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = OptionLabels(formIndex)(idx)
                Next
            End With
            fieldIndex = 7
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.ExtendedModeCaption, Resources.UiStrings.ExtendedModeCaptionAlt)
                .Kind = Resources.UiStrings.ExtModeFieldKey
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.EnableNames))
                For idx = 0 To UBound(TextHelper.EnableNames)
                    If TextHelper.EnableNames(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.EnableNames(idx)
                Next
            End With
            fieldIndex = 8
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.StartAddressCaption, Resources.UiStrings.StartAddressCaptionAlt)
                .Kind = Resources.UiStrings.AddressFieldKey
                .Value = 0
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 9
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.UnitIdCaption, Resources.UiStrings.UnitIdCaptionAlt)
                .Kind = Resources.UiStrings.UnitIdFieldKey
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 10
            With .Entries(fieldIndex)
                ' The caption is chosen as in section 0. For example, mode 0 with formIndex 0
                ' takes the Else branch and gives SenderPortCaption.
                If mode = 1 And formIndex = 0 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.MasterPortCaption, Resources.UiStrings.MasterPortCaptionAlt)
                ElseIf mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    .Name = TextHelper.Localize(Resources.UiStrings.UploadPortCaption, Resources.UiStrings.UploadPortCaptionAlt)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.SenderPortCaption, Resources.UiStrings.SenderPortCaptionAlt)
                End If
                .Kind = Resources.UiStrings.SenderPortFieldKey
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 11
            With .Entries(fieldIndex)
                ' The caption is chosen as in field 11 of section 0. For example, mode 1 with
                ' formIndex 19 gives DownloadPortCaption, and mode 2 with formIndex 19 gives
                ' ReceiverPortCaption.
                If mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    .Name = TextHelper.Localize(Resources.UiStrings.DownloadPortCaption, Resources.UiStrings.DownloadPortCaptionAlt)
                ElseIf mode = 1 And formIndex = 4 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.SlavePortCaption, Resources.UiStrings.SlavePortCaptionAlt)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.ReceiverPortCaption, Resources.UiStrings.ReceiverPortCaptionAlt)
                End If
                .Kind = Resources.UiStrings.ReceiverPortFieldKey
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.SkippedOptionText Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            ' Field 12 ends section 1 as it ends section 0. If RowCount is raised above 13,
            ' entries from index 13 up to RowCount - 1 are left unwritten in both sections.
            fieldIndex = 12
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.IntervalCaption, Resources.UiStrings.IntervalCaptionAlt)
                .Kind = Resources.UiStrings.IntervalFieldKey
                .Value = 500
                .Visible = True
                .Options = Nothing
            End With
        End With
        ' The result is always 0, including the early return for a negative formIndex.
        Return 0
    End Function
End Module
End Namespace
