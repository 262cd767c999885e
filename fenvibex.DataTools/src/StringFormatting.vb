' Collects stand-alone text helpers used for display: ordinal day numbers, time zone
' abbreviations, word wrapping, joining non-blank parts, phone numbers, person names, initials,
' and sentence or title casing. PhoneNumber strips input down to digits with MakeNumeric before
' formatting it. Each other function works only on its own arguments, and the time zone helpers
' also read the current system time zone. No state is shared, so the functions can be called in
' any order.
Option Strict On
Option Explicit On
Imports System.Text.RegularExpressions

Public Module StringFormatting

#Region " Local Methods "
    Public Function FormatDayWithSuffix(ByVal d As Date, Optional ByVal twoDigitDay As Boolean = False) As String
        Dim suffix As String = "th"
        Dim dayFormat As String = CStr(IIf(twoDigitDay, "{0:00}{1}", "{0:0}{1}"))

        ' Only days 1, 21, 31, 2, 22, 3 and 23 get a special suffix, so 11, 12 and 13 stay "th".
        ' Day 2 with twoDigitDay gives "02nd".
        If d.Day = 1 OrElse d.Day = 21 OrElse d.Day = 31 Then
            suffix = "st"
        ElseIf d.Day = 2 OrElse d.Day = 22 Then
            suffix = "nd"
        ElseIf d.Day = 3 OrElse d.Day = 23 Then
            suffix = "rd"
        End If
        Return String.Format(dayFormat, d.Day, suffix)
    End Function

    Public Function GetTimeZone() As String
        Return GetTimeZone(Date.Now)
    End Function
    Public Function GetTimeZone(ByVal dt As Date) As String
        ' Takes the daylight or standard name in effect at dt, splits it on spaces, and keeps each
        ' word's first letter, so "Eastern Standard Time" gives "EST".
        Dim timeZoneName() As String = CStr(IIf(TimeZone.CurrentTimeZone.IsDaylightSavingTime(dt), _
            TimeZone.CurrentTimeZone.DaylightName, _
            TimeZone.CurrentTimeZone.StandardName)).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

        Dim abbrTimeZone As String = String.Empty
        For Each wrd In timeZoneName
            abbrTimeZone += wrd(0)
        Next
        Return abbrTimeZone

    End Function

    Public Function WrapString(ByVal text As String, ByVal numberOfWords As Integer) As String
        Dim sb As String = String.Empty
        Dim subs As String = text
        Dim lastPos As Integer = subs.IndexOf(" ", 0)
        Dim wrdCt As Integer = 0
        ' Each space-terminated word is copied with its space. After numberOfWords words a line
        ' break is added, so "a b c d e" with 2 gives "a b " + newline + "c d " + newline + "e".
        Do While lastPos > -1

            sb = sb + subs.Substring(0, lastPos + 1)
            subs = subs.Substring(lastPos + 1)
            wrdCt = wrdCt + 1
            If wrdCt >= numberOfWords Then
                sb = sb + Environment.NewLine
                ' Trimming drops any extra spaces so the next line does not begin with blanks.
                subs = subs.Trim
                'reset accumulated number of words
                wrdCt = 0
            End If

            lastPos = subs.IndexOf(" ")
        Loop
        Return sb + subs

    End Function

    Public Function ConcatNonEmpty(ByVal separator As String, ByVal parts() As String) As String
        Dim retVal As String = ""
        For Each part As String In parts
            ' Null, empty and all-blank parts are skipped, and the kept parts are trimmed, so ", "
            ' with {" A ", "", Nothing, "B"} gives "A, B".
            If part <> Nothing AndAlso part <> String.Empty AndAlso part.Trim.Length > 0 Then
                If retVal.Length > 0 Then retVal += separator
                retVal += part.Trim
            End If
        Next
        Return retVal.Trim
    End Function

    Public Function PhoneNumber(ByVal phone As String) As String

        'remove any prexisting formatting
        Dim rawNumber As String = MakeNumeric(phone)

        If rawNumber <> String.Empty Then
            'format number
            If rawNumber.Length >= 10 Then
                rawNumber = rawNumber.Substring(0, rawNumber.Length - 10) & String.Format(" {0:(###) ###-####}", Long.Parse(rawNumber.Substring(rawNumber.Length - 10)))
            ElseIf rawNumber.Length >= 7 Then
                rawNumber = rawNumber.Substring(0, rawNumber.Length - 7) & String.Format(" {0:###-####}", Long.Parse(rawNumber.Substring(rawNumber.Length - 7)))
            End If
            ' Removes the leading space left by the format string when no digits precede the
            ' formatted part.
            rawNumber = rawNumber.Trim

        End If

        Return rawNumber
    End Function

    ''' <summary>
    ''' Return a nicely formatted name (first and last)
    ''' </summary>
    Public Function FormatName(ByVal firstName As Object, ByVal lastName As Object, Optional ByVal lastNameFirst As Boolean = False) As String
        Dim sFirst As String = String.Empty
        Dim sLast As String = String.Empty
        Dim retVal As String = String.Empty

        ' DBNull values count as empty names.
        If Not IsDBNull(firstName) Then
            sFirst = Convert.ToString(firstName).Trim
        End If
        If Not IsDBNull(lastName) Then
            sLast = Convert.ToString(lastName).Trim
        End If

        If lastNameFirst Then
            retVal = sLast
        Else
            retVal = sFirst
        End If

        ' A separator is added only when both names are present, so ("Ann", "Lee", True) gives
        ' "Lee, Ann", and an empty first name gives just "Lee".
        If retVal.Length > 0 Then
            If lastNameFirst AndAlso sFirst.Length > 0 Then
                retVal += ", "
            ElseIf Not lastNameFirst AndAlso sLast.Length > 0 Then
                retVal += " "
            End If
        End If

        If lastNameFirst Then
            retVal += sFirst
        Else
            retVal += sLast
        End If

        Return retVal

    End Function

    Public Function ParseInitials(ByVal Name As String) As String
        If String.IsNullOrWhiteSpace(Name) Then Return String.Empty

        Dim retVal As String = Name.Trim
        Dim parts() As String = retVal.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' A single word is returned whole (trimmed), not reduced to one letter. "mary ann lee"
        ' gives "MAL".
        If parts.Length > 1 Then
            retVal = ""
            For Each p In parts
                If Not String.IsNullOrWhiteSpace(p) Then
                    retVal += p.Trim.Substring(0, 1).ToUpper
                End If
            Next
        End If
        Return retVal
    End Function

    Public Function FormatSentence(_sSentence As String) As String

        Dim i As Integer
        Dim _iLen As Integer

        'check for empty sentence
        If Not IsDBNull(_sSentence) AndAlso LTrim(_sSentence) <> "" AndAlso _sSentence.Length > 2 Then

            'trim sentence
            _sSentence = Trim(_sSentence)

            'get length
            _iLen = _sSentence.Length

            'convert rest of sentence to lower
            _sSentence = LCase(_sSentence)

            'convert first letter to upper
            _sSentence = UCase(Left(_sSentence, 1)) & Right(_sSentence, _iLen - 1)

            ' Each letter that follows a period and a space is capitalized, so "HELLO. WORLD"
            ' gives "Hello. World".
            For i = 2 To _iLen

                'this addresses a period and space in the sentence
                If Mid(_sSentence, i, 2) = ". " And (i + 2) <= _iLen Then
                    Mid(_sSentence, (i + 2), 1) = UCase(Mid(_sSentence, i + 2, 1))
                End If

            Next
        End If

        Return _sSentence

    End Function

    ''' <summary>
    ''' Function to format the specified string
    ''' </summary>
    Public Function FormatString(_sText As String) As String

        Dim _sFormattedString As String = ""
        Dim _bHasNumber As Boolean = False

        _sText = _sText.Trim()

        'check for empty string
        If Not IsDBNull(_sText) AndAlso _sText <> "" AndAlso _sText.Length > 2 Then

            'get length
            Dim _iLen As Integer = _sText.Length

            'convert all letters to lower
            _sText = _sText.ToLower()

            'check for numbers in the string
            For i As Integer = 0 To _iLen - 1

                ' Only the presence of a digit decides whether the PO prefixes below are
                ' recognized.
                If IsNumeric(_sText.Substring(i, 1)) Then
                    _bHasNumber = True
                    Exit For
                End If

            Next

            'Always capitalize the first letter, unless starts with "mc", "o'", "po", "p.o." or "p. o."
            If _sText.Length >= 2 Then
                ' The third letter is capitalized as well, so "mcdonald" gives "McDonald" and
                ' "o'neil" gives "O'Neil".
                If _sText.Substring(0, 2) = "mc" Or _sText.Substring(0, 2) = "o'" Then

                    _sFormattedString = _sText.Substring(0, 1).ToUpper() & _sText.Substring(1, 1) & _sText.Substring(2, 1).ToUpper() & _sText.Substring(3, _iLen - 3).ToLower()

                ElseIf _bHasNumber AndAlso _sText.Substring(0, 3) = "po " Then
                    _sFormattedString = "PO " & _sText.Substring(3, _sText.Length - 3)

                ElseIf _bHasNumber AndAlso _sText.Length >= 4 AndAlso (_sText.Substring(0, 4) = "p.o.") Then
                    ' "p.o. box 12" gives "PO box 12" here, and the loop below then makes it "PO
                    ' Box 12".
                    _sFormattedString = "PO " & _sText.Substring(5, _sText.Length - 5)

                ElseIf _bHasNumber AndAlso _sText.Length >= 6 AndAlso (_sText.Substring(0, 5) = "p. o.") Then
                    _sFormattedString = "PO " & _sText.Substring(6, _sText.Length - 6)

                Else
                    _sFormattedString = _sText.Substring(0, 1).ToUpper() & _sText.Substring(1, _iLen - 1).ToLower()
                End If
            Else
                _sFormattedString = _sText
            End If

            'update length
            _iLen = _sFormattedString.Length

            'check each character within the string for punctuation
            For i As Integer = 0 To _iLen - 2

                'capitalize letters after a space
                If _sFormattedString.Substring(i, 1) = " " Then
                    _sFormattedString = _sFormattedString.Substring(0, i + 1) & _sFormattedString.Substring(i + 1, 1).ToUpper() & _sFormattedString.Substring((i + 2), _iLen - i - 2)
                End If

                'capitalize letters after a comma
                If _sFormattedString.Substring(i, 1) = "," Then
                    _sFormattedString = _sFormattedString.Substring(0, i + 1) & _sFormattedString.Substring(i + 1, 1).ToUpper() & _sFormattedString.Substring((i + 2), _iLen - i - 2)
                End If

                'capitalize letters after a number
                If IsNumeric(_sFormattedString.Substring(i, 1)) And Not IsNumeric(_sFormattedString.Substring(i + 1, 1)) Then
                    _sFormattedString = _sFormattedString.Substring(0, i + 1) & _sFormattedString.Substring(i + 1, 1).ToUpper() & _sFormattedString.Substring((i + 2), _iLen - i - 2)
                End If

            Next

        End If

        ' Trimmed input of two characters or fewer is returned as-is, without any case change.
        If _sText.Length <= 2 Then
            _sFormattedString = _sText
        End If

        Return _sFormattedString

    End Function

    ''' <summary>
    ''' Returns the fully numeric form of the input string (none-numeric characters removed)
    ''' </summary>
    Public Function MakeNumeric(ByVal s As String) As String
        ' Removes everything but digits, so "(555) 123-4567" gives "5551234567". Empty input is
        ' returned unchanged.
        If s = String.Empty Then Return s Else Return Regex.Replace(s, "[^\d]", "")
    End Function

    ''' <summary>
    ''' Returns the full alpha-numeric form of the input string (all non-alphanumeric characters removed)
    ''' </summary>
    Public Function MakeAlphaNumeric(ByVal s As String) As String
        ' Keeps only digits and ASCII letters, so "A-1 b!" gives "A1b".
        If s = String.Empty Then Return s Else Return Regex.Replace(s, "[^\da-zA-Z]", "")
    End Function
#End Region

End Module
