Namespace Core
''' <summary>
''' The record shapes shared by the catalog groups and the entry-form sections, the option lists
''' the sections draw on, and the two-language text picker.
''' </summary>
Module TextHelper
    ''' <summary>0 picks the first (default language) text in Localize, any other value the second.</summary>
    Public Language As Integer = 0
    ''' <summary>Option-list mode passed to FormTemplates.PopulateOptionLabels.</summary>
    Public OptionListMode As Integer = 0
    ''' <summary>Section count plus 10: 12 gives sections 0 and 1.</summary>
    Public TemplateLimit As Integer = 12
    Public ExtendModes() As String = {"Off", "On", "On, alarm"}
    Public EnableNames() As String = {"Disabled", "Enabled"}
    Public MailModeNames() As String = {"None", "SMTP", "SMTP SSL", "SMTP TLS"}

    ''' <summary>Returns a for the default language and b otherwise.</summary>
    Public Function Localize(ByVal a As String, ByVal b As String) As String
        If Language = 0 Then Return a
        Return b
    End Function

    ''' <summary>One entry: caption, code, value (an option index or a text), shown flag, options.</summary>
    Structure Field
        Dim Name As String
        ''' <summary>The code: a kind such as the state kind, or a parameter's selection name.</summary>
        Dim Kind As String
        Dim Value As Object
        Dim Visible As Boolean
        Dim Options() As String
    End Structure

    ''' <summary>A group of entries: number, key (the name saved and shown before each entry), caption and entries.</summary>
    Structure Section
        Dim Number As Integer
        Dim Name As String
        Dim Title As String
        Dim Entries() As Field
    End Structure
End Module
End Namespace
