Namespace ParameterManager
''' <summary>IO setup of a data input/output channel: edits the clicked cell of the channel grid.</summary>
Public Class IOSetup
    Inherits frmCellEditor
End Class
End Namespace
