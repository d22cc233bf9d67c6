' Converts one operand's text into a value and a 0–65535 sub-value, choosing the parsing rule by
' format code and version. The most common rule splits the text at the dot and takes the numeric
' part of each side. Other branches read the text as one number and split it into a quotient and a
' remainder by 16, or keep the text as a string with commas rewritten. Entries 2, 3 and 17 of the
' shared Channels array decide between parsing and keeping the text for those formats, so the
' array must be filled before those formats are parsed.
Namespace App.Formatting
Partial Module Helpers

	''' <summary>
	''' Indexed by format code; a Major of zero means the operand is parsed as dotted numbers, any
	''' other value means the text is kept as a string.
	''' </summary>
	Public Channels As Channel()

	''' <summary>
	''' Results come back only through value and subValue. Every branch returns False, which
	''' converts to 0.
	''' </summary>
	Public Function ParseOperand(ByVal format As Integer, ByVal version As Integer, ByVal text As String, ByRef value As Object, ByRef subValue As UShort, Optional ByVal reserved As Object = 3) As Integer
		Dim packed As Long = 0L
		Dim rest As String
		Dim parts As String()
		Dim number As Long
		' number is set only for numeric text, so the divide-by-16 branches give value 0 and
		' subValue 0 for anything else. For example, "37" gives 37 \ 16 = 2 and 37 Mod 16 = 5.
		If IsNumeric(text) Then
			number = Val(text)
		End If
		Select Case format
			Case 1
				If version >= 4 Then
					' Dotted form: "3.7" gives 3 and 7, and "3" gives 3 and 0. Val ignores leading
					' zeros, so "3.07" also gives 3 and 7. subValue is a UShort, so the part after
					' the dot must lie between 0 and 65535 to convert.
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				Else
					If version < 2 Then
						' Versions below 2 pass the number through ComputeWeightedDigits before
						' the divide-by-16 split.
						packed = ComputeWeightedDigits(CInt(number))
						value = (packed \ 16)
						subValue = (packed Mod 16)
					Else
						value = (number \ 16)
						subValue = (number Mod 16)
					End If
				End If
				Return False
			Case 2
				If Channels(2).Major = 0 Then
					If version = 2 Or version = 3 Or version = 6 Then
						value = (number \ 16)
						subValue = (number Mod 16)
					Else
						parts = Split(text, ".")
						value = Val(parts(0))
						If UBound(parts) >= 1 Then
							subValue = Val(parts(1))
						Else
							subValue = 0
						End If
					End If
				Else
					' Replace with start 1 keeps the whole string and changes every comma to a
					' period, so "1,5" becomes the string "1.5".
					value = Replace(text, ",", ".", 1)
					subValue = 0
				End If
				Return False
			Case 3
				If Channels(3).Major = 0 Then
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				Else
					value = Replace(text, ",", ".", 1)
					subValue = 0
				End If
				Return False
			Case 4
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 5
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 6
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 7
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 8
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 9
				If IsValidNumericText(text, True, False) Then
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				Else
					' A non-numeric operand is read as a one-letter prefix plus the rest. "d"
					' splits the converted number by 16, "D" keeps it whole, and any other prefix
					' is dropped before dotted parsing.
					ReDim parts(1)
					parts(0) = Mid(text, 1, 1)
					rest = Mid(text, 2, Len(text) - 1)
					If parts(0) = "d" Or parts(0) = "D" Then
						packed = NumberUtil.NumericConverter.TextToNumber(rest)
						If parts(0) = "d" Then
							value = packed \ 16
							subValue = packed Mod 16
						Else
							value = packed
							subValue = 0
						End If
					Else
						parts = Split(rest, ".")
						value = Val(parts(0))
						If UBound(parts) >= 1 Then
							subValue = Val(parts(1))
						Else
							subValue = 0
						End If
					End If
				End If
				Return False
			Case 10
				If version >= 4 Then
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = CUShort(Val(parts(1)))
					Else
						subValue = 0
					End If
				Else
					value = number \ 16
					subValue = number Mod 16
				End If
				Return False
			Case 11
				If version >= 6 Then
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				Else
					value = number \ 16
					subValue = number Mod 16
				End If
				' Negative results are clamped to 0 for this format only.
				If value < 0 Then value = 0
				Return False
			Case 12
				If version < 5 Then
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				Else
					' Dashes and colons are removed before conversion. The value keeps its low
					' bits cleared instead of being shifted, so 37 gives value 32 and subValue 5.
					rest = Replace(text, "-", "")
					rest = Replace(rest, ":", "")
					number = NumberUtil.NumericConverter.TextToNumber(rest)
					value = CLng((number \ 16) * 16)
					subValue = number Mod 16
				End If
				Return False
			Case 13
				' Only version 2 uses the divide-by-16 split here; every other version parses
				' dotted text.
				If version = 2 Then
					value = number \ 16
					subValue = number Mod 16
				Else
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				End If
				Return False
			Case 14
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 15
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
			Case 16
				value = Replace(text, ",", ".", 1)
				subValue = 0
				Return False
			Case 17
				If Channels(17).Major = 0 Then
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				Else
					' Commas become slashes here, so "1,2" is kept as the string "1/2".
					value = Replace(text, ",", "/", 1)
					subValue = 0
				End If
				Return False
			Case 18
				If version <= 0 Then
					value = Replace(text, ",", "/", 1)
					subValue = 0
				Else
					parts = Split(text, ".")
					value = Val(parts(0))
					If UBound(parts) >= 1 Then
						subValue = Val(parts(1))
					Else
						subValue = 0
					End If
				End If
				Return False
			Case 19
				If version <= 0 Then
					' Version 0 or below converts the whole text, and version 5 keeps the text
					' with each ":00." removed and the ends trimmed. Other versions use number,
					' which is 0 for non-numeric text.
					value = NumberUtil.NumericConverter.TextToNumber(text)
					subValue = 0
				Else
					If version = 5 Then
						value = Replace(text, ":00.", "", 1).Trim()
						subValue = 0
					Else
						value = number
						subValue = 0
					End If
				End If
				Return False
			Case Else
				' Format codes not listed above, including 0 and negatives, use the plain dotted
				' parsing.
				parts = Split(text, ".")
				value = Val(parts(0))
				If UBound(parts) >= 1 Then
					subValue = Val(parts(1))
				Else
					subValue = 0
				End If
				Return False
		End Select
	End Function
End Module
End Namespace
