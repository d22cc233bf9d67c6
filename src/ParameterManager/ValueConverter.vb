Namespace ParameterManager
''' <summary>Number and text conversions for grid values and export lines.</summary>
Module ValueConverter
    ''' <summary>Whole, unsigned number of a text; text that is no number gives 0.</summary>
    Public Function ParseUInt(ByVal text As String) As Integer
        Return CInt(Fix(Math.Abs(Val(text))))
    End Function

    ''' <summary>Decimal text as hex text, e.g. "255" gives "FF".</summary>
    Public Function GetHEXFromDEC(ByVal text As String) As String
        Return Hex(CLng(Fix(Val(text))))
    End Function

    ''' <summary>Decimal text as an eight-digit hex text, e.g. "255" gives "000000FF".</summary>
    Public Function GetHEXStringFromDEC(ByVal text As String) As String
        Return Hex(CLng(Fix(Val(text)))).PadLeft(8, "0"c)
    End Function

    ''' <summary>Seconds of a "h:mm" or "h:mm:ss" time of day, or -1 when the text is no such time.</summary>
    Public Function ParseTimeText(ByVal text As String) As Integer
        Dim parts() As String = Split(Trim(text), ":")
        If UBound(parts) < 1 Or UBound(parts) > 2 Then Return -1
        Dim seconds As Integer = 0
        For i As Integer = 0 To UBound(parts)
            If Not IsNumeric(parts(i)) Then Return -1
            Dim n As Integer = CInt(Val(parts(i)))
            If n < 0 Or n > If(i = 0, 23, 59) Then Return -1
            seconds = seconds * 60 + n
        Next
        If UBound(parts) = 1 Then seconds *= 60
        Return seconds
    End Function

    ''' <summary>Time-of-day text "hh:mm:ss" of a count of seconds, the reverse of ParseTimeText.</summary>
    Public Function CodeToText(ByVal code As Double) As String
        Return TimeSpan.FromSeconds(Fix(code) Mod 86400).ToString("hh\:mm\:ss")
    End Function
End Module
End Namespace
