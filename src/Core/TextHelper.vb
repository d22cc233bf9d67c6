Namespace Core
''' <summary>
''' The record shapes shared by the catalog groups and the entry-form sections, the option lists
''' the sections draw on, and the two-language text picker.
''' </summary>
Module TextHelper
    ''' <summary>0 picks the first (default language) text in ays, any other value the second.</summary>
    Public Language As Integer = 0
    ''' <summary>Option-list mode passed to FormTemplates.PopulateOptionLabels.</summary>
    Public avj As Integer = 0
    ''' <summary>Section count plus 10: 12 gives sections 0 and 1.</summary>
    Public avb As Integer = 12
    Public ExtendModes() As String = {"Off", "On", "On, alarm"}
    Public awm() As String = {"Disabled", "Enabled"}
    Public aww() As String = {"None", "SMTP", "SMTP SSL", "SMTP TLS"}

    ''' <summary>Returns a for the default language and b otherwise.</summary>
    Public Function ays(ByVal a As String, ByVal b As String) As String
        If Language = 0 Then Return a
        Return b
    End Function

    ''' <summary>One entry: caption, code, value (an option index or a text), shown flag, options.</summary>
    Structure Field
        Dim azv As String
        Dim azw As String
        Dim azx As Object
        Dim azy As Boolean
        Dim azz() As String
        Property Name As String
            Get
                Return azv
            End Get
            Set(value As String)
                azv = value
            End Set
        End Property
        ReadOnly Property Caption As String
            Get
                Return azv
            End Get
        End Property
        ''' <summary>The code: a kind such as the state kind, or a parameter's selection name.</summary>
        Property Kind As String
            Get
                Return azw
            End Get
            Set(value As String)
                azw = value
            End Set
        End Property
        Property Sel_Name As String
            Get
                Return azw
            End Get
            Set(value As String)
                azw = value
            End Set
        End Property
        Property Value As Object
            Get
                Return azx
            End Get
            Set(value As Object)
                azx = value
            End Set
        End Property
        Property uData As Object
            Get
                Return azx
            End Get
            Set(value As Object)
                azx = value
            End Set
        End Property
        Property Visible As Boolean
            Get
                Return azy
            End Get
            Set(value As Boolean)
                azy = value
            End Set
        End Property
        Property Options As String()
            Get
                Return azz
            End Get
            Set(value As String())
                azz = value
            End Set
        End Property
        Property cData As String()
            Get
                Return azz
            End Get
            Set(value As String())
                azz = value
            End Set
        End Property
    End Structure

    ''' <summary>A group of entries: number, key (the name saved and shown before each entry), caption and entries.</summary>
    Structure Section
        Dim baa As Integer
        Dim bab As String
        Dim bac As String
        Dim bad() As Field
        Property Name As String
            Get
                Return bab
            End Get
            Set(value As String)
                bab = value
            End Set
        End Property
        ReadOnly Property Prefix As String
            Get
                Return bab
            End Get
        End Property
        ReadOnly Property Title As String
            Get
                Return bac
            End Get
        End Property
        ReadOnly Property Entries As Field()
            Get
                Return bad
            End Get
        End Property
        ReadOnly Property Items As Field()
            Get
                Return bad
            End Get
        End Property
        ReadOnly Property Details As Field()
            Get
                Return bad
            End Get
        End Property
        ReadOnly Property Levels As Field()
            Get
                Return bad
            End Get
        End Property
        ReadOnly Property Param As Field()
            Get
                Return bad
            End Get
        End Property
    End Structure
End Module
End Namespace
