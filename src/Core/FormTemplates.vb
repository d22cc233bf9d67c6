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
    Public BaseValues() As String = {Resources.UiStrings.cqa, Resources.UiStrings.fti, Resources.UiStrings.ftj, Resources.UiStrings.ftk, Resources.UiStrings.ftl, Resources.UiStrings.ftm}
    Public SecondaryValues() As String = {Resources.UiStrings.ftn, Resources.UiStrings.fto, Resources.UiStrings.ftp}
    ''' <summary>
    ''' Fills the option list for one formIndex. The mode only adds or swaps entries; it never
    ''' changes which case runs.
    ''' </summary>
    Public Function PopulateOptionLabels(ByVal mode As Integer, ByVal formIndex As Integer) As Integer
        ' A negative index leaves every list as it was.
        If formIndex < 0 Then Return 0
        ' The list is created on first use and reused afterwards.
        If IsNothing(OptionLabels(formIndex)) Then
            OptionLabels(formIndex) = New List(Of String)
        End If
        ' Cleared before refilling, so calling again with the same formIndex does not stack up
        ' duplicates.
        OptionLabels(formIndex).Clear()
        ' Every list starts with this entry, so each list has at least one item after this call.
        OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ftq, Resources.UiStrings.ftr))
        ' Cases 8, 10, 12, 13, 14 and 20 ignore mode. Most other cases append the fub/fuc pair
        ' last when mode is 1, which makes the list one item longer.
        Select Case formIndex
            Case 0
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fpp, Resources.UiStrings.fts))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.foo, Resources.UiStrings.ftt))
            Case 1
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ftu, Resources.UiStrings.ftv))
                OptionLabels(formIndex).Add(Resources.UiStrings.ftw)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ftx, Resources.UiStrings.fty))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ftz, Resources.UiStrings.fua))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 2
                OptionLabels(formIndex).Add(Resources.UiStrings.fud)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fue, Resources.UiStrings.fuf))
                OptionLabels(formIndex).Add(Resources.UiStrings.fug)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuh)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 3
                OptionLabels(formIndex).Add(Resources.UiStrings.fui)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fuj, Resources.UiStrings.fuk))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 4
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.ful, Resources.UiStrings.fum))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fun, Resources.UiStrings.fuo))
                OptionLabels(formIndex).Add(Resources.UiStrings.fup)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 5
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fuq, Resources.UiStrings.fur))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fus, Resources.UiStrings.fut))
                OptionLabels(formIndex).Add(Resources.UiStrings.fup)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 6
                OptionLabels(formIndex).Add(Resources.UiStrings.fuu)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuv)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuw)
                OptionLabels(formIndex).Add(Resources.UiStrings.fux)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 7
                OptionLabels(formIndex).Add(Resources.UiStrings.fuu)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuv)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 8
                OptionLabels(formIndex).Add(Resources.UiStrings.fqm)
            Case 9
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fuy, Resources.UiStrings.fuz))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fva, Resources.UiStrings.fvb))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 10
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvc, Resources.UiStrings.fqp))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvd, Resources.UiStrings.fve))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvf, Resources.UiStrings.fvg))
            Case 11
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvh, Resources.UiStrings.fvi))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvj, Resources.UiStrings.fvk))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 12
                OptionLabels(formIndex).Add(Resources.UiStrings.fuu)
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvl, Resources.UiStrings.fvm))
            Case 13
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvn, Resources.UiStrings.fvo))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvp, Resources.UiStrings.fvq))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvr, Resources.UiStrings.fvs))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvt, Resources.UiStrings.fvu))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fvv, Resources.UiStrings.fvw))
            Case 14
                OptionLabels(formIndex).Add(Resources.UiStrings.fvx)
                OptionLabels(formIndex).Add(Resources.UiStrings.fvy)
                OptionLabels(formIndex).Add(Resources.UiStrings.fvz)
                OptionLabels(formIndex).Add(Resources.UiStrings.fwa)
                OptionLabels(formIndex).Add(Resources.UiStrings.fwb)
                OptionLabels(formIndex).Add(Resources.UiStrings.fwc)
            Case 15
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fwd, Resources.UiStrings.fwe))
                OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fwf, Resources.UiStrings.fwg))
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 16
                OptionLabels(formIndex).Add(Resources.UiStrings.fwh)
                OptionLabels(formIndex).Add(Resources.UiStrings.fwi)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 17
                OptionLabels(formIndex).Add(Resources.UiStrings.fuu)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuv)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            Case 18
                OptionLabels(formIndex).Add(Resources.UiStrings.fuu)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuv)
                If mode = 1 Then
                    OptionLabels(formIndex).Add(TextHelper.Localize(Resources.UiStrings.fub, Resources.UiStrings.fuc))
                End If
            ' For this form, mode chooses between two different sets instead of adding one entry.
            Case 19
                If mode = 1 Then
                    OptionLabels(formIndex).Add(Resources.UiStrings.fuu)
                    OptionLabels(formIndex).Add(Resources.UiStrings.fuv)
                    OptionLabels(formIndex).Add(Resources.UiStrings.fwj)
                    OptionLabels(formIndex).Add(Resources.UiStrings.fwk)
                Else
                    OptionLabels(formIndex).Add(Resources.UiStrings.frl)
                    OptionLabels(formIndex).Add(Resources.UiStrings.fwl)
                End If
            Case 20
                OptionLabels(formIndex).Add(Resources.UiStrings.fwm)
                OptionLabels(formIndex).Add(Resources.UiStrings.fuv)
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
        Dim idx, fieldIndex As Integer
        ' ReDim without Preserve drops any earlier fields, so every field below must be set in
        ' full.
        For idx = 0 To UBound(Templates)
            ReDim Templates(idx).Entries(RowCount - 1)
        Next
        ' Sections 0 and 1 differ only in .Number, .Title and .Name. Their thirteen fields are set
        ' identically.
        With Templates(0)
            .Number = 11
            .Title = TextHelper.Localize(Resources.UiStrings.bmh, Resources.UiStrings.chw)
            .Name = Resources.UiStrings.fwn
            fieldIndex = 0
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.crn, Resources.UiStrings.cro)
                .Kind = Resources.UiStrings.cpv
                .Value = 1
                .Visible = True
                ReDim .Options(UBound(TextHelper.ExtendModes))
                ' An entry equal to big is skipped, but its slot keeps its place and stays
                ' Nothing. The array keeps the source length, and consumers must allow for empty
                ' slots.
                For idx = 0 To UBound(TextHelper.ExtendModes)
                    If TextHelper.ExtendModes(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.ExtendModes(idx)
                Next
            End With
            fieldIndex = 1
            With .Entries(fieldIndex)
                .Name = Resources.UiStrings.dai
                .Kind = Resources.UiStrings.dai
                .Value = 1
                ' Field 1 is the only field in either section with .Visible set to False.
                .Visible = False
                .Options = Nothing
            End With
            fieldIndex = 2
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fwo, Resources.UiStrings.fwp)
                .Kind = Resources.UiStrings.cpl
                .Value = 1
                .Visible = True
                ' The three extra values take slots 0 to 2, and BaseValues moves up by three. With
                ' six base values the array has nine slots.
                If mode = 1 And formIndex = 19 Then
                    ReDim .Options(UBound(BaseValues) + 3)
                    .Options(0) = Resources.UiStrings.fwq
                    .Options(1) = Resources.UiStrings.fwr
                    .Options(2) = Resources.UiStrings.fws
                    For idx = 0 To UBound(BaseValues)
                        .Options(idx + 3) = BaseValues(idx)
                    Next
                Else
                    ReDim .Options(UBound(BaseValues))
                    For idx = 0 To UBound(BaseValues)
                        If BaseValues(idx) <> Resources.UiStrings.big Then .Options(idx) = BaseValues(idx)
                    Next
                End If
            End With
            fieldIndex = 3
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fwt, Resources.UiStrings.fwu)
                .Kind = Resources.UiStrings.fwv
                .Value = 8
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 4
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fww, Resources.UiStrings.fwx)
                .Kind = Resources.UiStrings.fwy
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 5
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fwz, Resources.UiStrings.fxa)
                .Kind = Resources.UiStrings.fxb
                .Value = 1
                .Visible = True
                ' Same skip rule as above: a big entry leaves a Nothing slot at its index.
                ReDim .Options(UBound(SecondaryValues))
                For idx = 0 To UBound(SecondaryValues)
                    If SecondaryValues(idx) <> Resources.UiStrings.big Then .Options(idx) = SecondaryValues(idx)
                Next
            End With
            fieldIndex = 6
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fxc, Resources.UiStrings.cjd)
                .Kind = Resources.UiStrings.fxd
                .Value = 1
                .Visible = True
                ' The list always holds at least one item after PopulateOptionLabels, so this
                ' upper bound is never below 0.
                ReDim .Options(OptionLabels(formIndex).Count - 1)
                For idx = 0 To OptionLabels(formIndex).Count - 1
                    If OptionLabels(formIndex)(idx) <> Resources.UiStrings.big Then .Options(idx) = OptionLabels(formIndex)(idx)
                Next
            End With
            fieldIndex = 7
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.crv, Resources.UiStrings.fxe)
                .Kind = Resources.UiStrings.cpj
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.EnableNames))
                For idx = 0 To UBound(TextHelper.EnableNames)
                    If TextHelper.EnableNames(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.EnableNames(idx)
                Next
            End With
            fieldIndex = 8
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fxf, Resources.UiStrings.fxg)
                .Kind = Resources.UiStrings.fxh
                .Value = 0
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 9
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.cqb, Resources.UiStrings.fxi)
                .Kind = Resources.UiStrings.fxj
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 10
            With .Entries(fieldIndex)
                ' When mode is not 1, both field 10 and field 11 always get their default
                ' captions.
                If mode = 1 And formIndex = 0 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.fxk, Resources.UiStrings.fxl)
                ElseIf mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    .Name = TextHelper.Localize(Resources.UiStrings.ehy, Resources.UiStrings.fxm)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.fxn, Resources.UiStrings.fxo)
                End If
                .Kind = Resources.UiStrings.fxp
                .Value = 0
                .Visible = True
                ' Fields 10 and 11 share TextHelper.MailModeNames as their option source, so a change to
                ' that array affects both.
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 11
            With .Entries(fieldIndex)
                ' The two index sets do not overlap, so the order of these tests does not change
                ' the result.
                If mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    .Name = TextHelper.Localize(Resources.UiStrings.fxq, Resources.UiStrings.cnh)
                ElseIf mode = 1 And formIndex = 4 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.fxr, Resources.UiStrings.fxs)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.fxt, Resources.UiStrings.fxu)
                End If
                .Kind = Resources.UiStrings.fxv
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 12
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.frx, Resources.UiStrings.fry)
                .Kind = Resources.UiStrings.dah
                .Value = 500
                .Visible = True
                .Options = Nothing
            End With
        End With
        ' These fields mirror section 0 one for one. A change to any field must be repeated here,
        ' or the two sections will drift apart.
        With Templates(1)
            .Number = 12
            .Title = TextHelper.Localize(Resources.UiStrings.bmi, Resources.UiStrings.chx)
            .Name = Resources.UiStrings.fxw
            fieldIndex = 0
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.crn, Resources.UiStrings.cro)
                .Kind = Resources.UiStrings.cpv
                .Value = 1
                .Visible = True
                ReDim .Options(UBound(TextHelper.ExtendModes))
                For idx = 0 To UBound(TextHelper.ExtendModes)
                    If TextHelper.ExtendModes(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.ExtendModes(idx)
                Next
            End With
            fieldIndex = 1
            With .Entries(fieldIndex)
                .Name = Resources.UiStrings.dai
                .Kind = Resources.UiStrings.dai
                .Value = 1
                .Visible = False
                .Options = Nothing
            End With
            fieldIndex = 2
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fwo, Resources.UiStrings.fwp)
                .Kind = Resources.UiStrings.cpl
                .Value = 1
                .Visible = True
                If mode = 1 And formIndex = 19 Then
                    ReDim .Options(UBound(BaseValues) + 3)
                    .Options(0) = Resources.UiStrings.fwq
                    .Options(1) = Resources.UiStrings.fwr
                    .Options(2) = Resources.UiStrings.fws
                    For idx = 0 To UBound(BaseValues)
                        .Options(idx + 3) = BaseValues(idx)
                    Next
                Else
                    ReDim .Options(UBound(BaseValues))
                    For idx = 0 To UBound(BaseValues)
                        If BaseValues(idx) <> Resources.UiStrings.big Then .Options(idx) = BaseValues(idx)
                    Next
                End If
            End With
            fieldIndex = 3
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fwt, Resources.UiStrings.fwu)
                .Kind = Resources.UiStrings.fwv
                .Value = 8
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 4
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fww, Resources.UiStrings.fwx)
                .Kind = Resources.UiStrings.fwy
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 5
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fwz, Resources.UiStrings.fxa)
                .Kind = Resources.UiStrings.fxb
                .Value = 1
                .Visible = True
                ReDim .Options(UBound(SecondaryValues))
                For idx = 0 To UBound(SecondaryValues)
                    If SecondaryValues(idx) <> Resources.UiStrings.big Then .Options(idx) = SecondaryValues(idx)
                Next
            End With
            fieldIndex = 6
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fxc, Resources.UiStrings.cjd)
                .Kind = Resources.UiStrings.fxd
                .Value = 1
                .Visible = True
                ReDim .Options(OptionLabels(formIndex).Count - 1)
                For idx = 0 To OptionLabels(formIndex).Count - 1
                    If OptionLabels(formIndex)(idx) <> Resources.UiStrings.big Then .Options(idx) = OptionLabels(formIndex)(idx)
                Next
            End With
            fieldIndex = 7
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.crv, Resources.UiStrings.fxe)
                .Kind = Resources.UiStrings.cpj
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.EnableNames))
                For idx = 0 To UBound(TextHelper.EnableNames)
                    If TextHelper.EnableNames(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.EnableNames(idx)
                Next
            End With
            fieldIndex = 8
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.fxf, Resources.UiStrings.fxg)
                .Kind = Resources.UiStrings.fxh
                .Value = 0
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 9
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.cqb, Resources.UiStrings.fxi)
                .Kind = Resources.UiStrings.fxj
                .Value = 1
                .Visible = True
                .Options = Nothing
            End With
            fieldIndex = 10
            With .Entries(fieldIndex)
                If mode = 1 And formIndex = 0 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.fxk, Resources.UiStrings.fxl)
                ElseIf mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    .Name = TextHelper.Localize(Resources.UiStrings.ehy, Resources.UiStrings.fxm)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.fxn, Resources.UiStrings.fxo)
                End If
                .Kind = Resources.UiStrings.fxp
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 11
            With .Entries(fieldIndex)
                If mode = 1 And (formIndex = 6 Or formIndex = 17 Or formIndex = 18 Or formIndex = 19) Then
                    .Name = TextHelper.Localize(Resources.UiStrings.fxq, Resources.UiStrings.cnh)
                ElseIf mode = 1 And formIndex = 4 Then
                    .Name = TextHelper.Localize(Resources.UiStrings.fxr, Resources.UiStrings.fxs)
                Else
                    .Name = TextHelper.Localize(Resources.UiStrings.fxt, Resources.UiStrings.fxu)
                End If
                .Kind = Resources.UiStrings.fxv
                .Value = 0
                .Visible = True
                ReDim .Options(UBound(TextHelper.MailModeNames))
                For idx = 0 To UBound(TextHelper.MailModeNames)
                    If TextHelper.MailModeNames(idx) <> Resources.UiStrings.big Then .Options(idx) = TextHelper.MailModeNames(idx)
                Next
            End With
            fieldIndex = 12
            With .Entries(fieldIndex)
                .Name = TextHelper.Localize(Resources.UiStrings.frx, Resources.UiStrings.fry)
                .Kind = Resources.UiStrings.dah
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
