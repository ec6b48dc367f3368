' Two text helpers: one changes letter case with a fixed table that keeps the Turkish dotted and
' dotless i apart, and the other turns a flat JSON array of objects into delimited text. UpperText
' walks the string one character at a time and maps each letter through hand-written tables.
' JSonToCSV makes two passes over the same list of object pieces. The first pass collects a header
' of distinct key names in order of first appearance. The second pass pulls each object's value
' for every header key, so each row has as many columns as the header. The two methods share no
' state and neither calls the other.
Partial Module MainModule

    ''' <summary>
    ''' With OnlyFirstChar False, every letter in the table is uppercased. With True, a letter is
    ''' uppercased at the start of the text or after a space, a line break or one of . ! ? : / \ | (
    ''' ) { } [ ], and every other letter is lowercased. Characters outside the table, such as
    ''' digits or letters of other alphabets, pass through unchanged. Example with True: "elma ve
    ''' armut" gives "Elma ve Armut".
    ''' </summary>
    Function UpperText(ByVal UText As String, Optional ByVal OnlyFirstChar As Boolean = False) As String
        ' Runtime errors are not raised to the caller; execution continues with the following
        ' statement.
        On Error Resume Next
        Dim TextChar As Object
        Dim ConvertText As Object
        Dim FText As String = ""
        Dim i As Integer
        Dim j As Object

        j = 1
        ' Positions are 1-based, as Mid expects, and an empty UText skips the loop and returns an
        ' empty string.
        For i = 1 To Len(UText)
            If OnlyFirstChar = True Then
                ' Character i counts as a word start when the character before it is a line break,
                ' a space or one of the listed punctuation marks.
                If i = 1 Or Mid(UText, i - 1, 2) = vbCrLf Or Mid(UText, i - 1, 1) = vbCr Or Mid(UText, i - 1, 1) = vbLf Or (Mid(UText, i - 1, 1) = Chr(32)) _
                Or (Mid(UText, i - 1, 1) = ".") Or (Mid(UText, i - 1, 1) = "!") Or (Mid(UText, i - 1, 1) = "?") Or (Mid(UText, i - 1, 1) = ":") Or (Mid(UText, i - 1, 1) = "/") Or (Mid(UText, i - 1, 1) = "\") _
                Or (Mid(UText, i - 1, 1) = "|") Or (Mid(UText, i - 1, 1) = "(") Or (Mid(UText, i - 1, 1) = ")") Or (Mid(UText, i - 1, 1) = "{") Or (Mid(UText, i - 1, 1) = "}") Or (Mid(UText, i - 1, 1) = "[") Or (Mid(UText, i - 1, 1) = "]") Then
                    ' Takes the word's first two letters in uppercase plus the third with
                    ' whitespace trimmed away. The result is "VE" only for the word "ve" followed
                    ' by whitespace or the end of the text; "very" gives "VER" and "ve," gives
                    ' "VE,".
                    ConvertText = UCase(Mid(UText, i, 1)) & UCase(Mid(UText, i + 1, 1)) & (UCase(Mid(UText, i + 2, 1)).Trim)
                    ' The standalone word "ve" keeps a lowercase first letter, while every other
                    ' word start is uppercased.
                    If ConvertText <> "VE" Then
                        TextChar = Mid(UText, i, 1)
                        Select Case TextChar
                            Case "a"
                                TextChar = "A"
                            Case "b"
                                TextChar = "B"
                            Case "c"
                                TextChar = "C"
                            Case "ç"
                                TextChar = "Ç"
                            Case "d"
                                TextChar = "D"
                            Case "e"
                                TextChar = "E"
                            Case "f"
                                TextChar = "F"
                            Case "g"
                                TextChar = "G"
                            Case "ğ"
                                TextChar = "Ğ"
                            Case "h"
                                TextChar = "H"
                            Case "ı"
                                TextChar = "I"
                            Case "i"
                                TextChar = "İ"
                            Case "j"
                                TextChar = "J"
                            Case "k"
                                TextChar = "K"
                            Case "l"
                                TextChar = "L"
                            Case "m"
                                TextChar = "M"
                            Case "n"
                                TextChar = "N"
                            Case "o"
                                TextChar = "O"
                            Case "ö"
                                TextChar = "Ö"
                            Case "p"
                                TextChar = "P"
                            Case "r"
                                TextChar = "R"
                            Case "s"
                                TextChar = "S"
                            Case "ş"
                                TextChar = "Ş"
                            Case "t"
                                TextChar = "T"
                            Case "u"
                                TextChar = "U"
                            Case "ü"
                                TextChar = "Ü"
                            Case "v"
                                TextChar = "V"
                            Case "y"
                                TextChar = "Y"
                            Case "z"
                                TextChar = "Z"
                            Case "w"
                                TextChar = "W"
                            Case "x"
                                TextChar = "X"
                            Case "q"
                                TextChar = "Q"
                        End Select
                        FText = FText + TextChar
                    Else
                        ' The v of a standalone "ve" is forced to lowercase, even if it was
                        ' uppercase in the input.
                        TextChar = LCase(Mid(UText, i, 1))
                        FText = FText + TextChar
                    End If
                Else
                    TextChar = Mid(UText, i, 1)
                    Select Case TextChar
                        Case "A"
                            TextChar = "a"
                        Case "B"
                            TextChar = "b"
                        Case "C"
                            TextChar = "c"
                        Case "Ç"
                            TextChar = "ç"
                        Case "D"
                            TextChar = "d"
                        Case "E"
                            TextChar = "e"
                        Case "F"
                            TextChar = "f"
                        Case "G"
                            TextChar = "g"
                        Case "Ğ"
                            TextChar = "ğ"
                        Case "H"
                            TextChar = "h"
                        Case "I"
                            TextChar = "ı"
                        Case "İ"
                            TextChar = "i"
                        Case "J"
                            TextChar = "j"
                        Case "K"
                            TextChar = "k"
                        Case "L"
                            TextChar = "l"
                        Case "M"
                            TextChar = "m"
                        Case "N"
                            TextChar = "n"
                        Case "O"
                            TextChar = "o"
                        Case "Ö"
                            TextChar = "ö"
                        Case "P"
                            TextChar = "p"
                        Case "R"
                            TextChar = "r"
                        Case "S"
                            TextChar = "s"
                        Case "Ş"
                            TextChar = "ş"
                        Case "T"
                            TextChar = "t"
                        Case "U"
                            TextChar = "u"
                        Case "Ü"
                            TextChar = "ü"
                        Case "V"
                            TextChar = "v"
                        Case "Y"
                            TextChar = "y"
                        Case "Z"
                            TextChar = "z"
                        Case "W"
                            TextChar = "w"
                        Case "X"
                            TextChar = "x"
                        Case "Q"
                            TextChar = "q"
                    End Select
                    FText = FText + TextChar
                End If
            Else
                ' Whole-text mode sends each character through the same uppercase table, with no
                ' exception for "ve".
                If OnlyFirstChar = False Then
                    TextChar = Mid(UText, i, 1)
                    Select Case TextChar
                        Case "a"
                            TextChar = "A"
                        Case "b"
                            TextChar = "B"
                        Case "c"
                            TextChar = "C"
                        Case "ç"
                            TextChar = "Ç"
                        Case "d"
                            TextChar = "D"
                        Case "e"
                            TextChar = "E"
                        Case "f"
                            TextChar = "F"
                        Case "g"
                            TextChar = "G"
                        Case "ğ"
                            TextChar = "Ğ"
                        Case "h"
                            TextChar = "H"
                        Case "ı"
                            TextChar = "I"
                        Case "i"
                            TextChar = "İ"
                        Case "j"
                            TextChar = "J"
                        Case "k"
                            TextChar = "K"
                        Case "l"
                            TextChar = "L"
                        Case "m"
                            TextChar = "M"
                        Case "n"
                            TextChar = "N"
                        Case "o"
                            TextChar = "O"
                        Case "ö"
                            TextChar = "Ö"
                        Case "p"
                            TextChar = "P"
                        Case "r"
                            TextChar = "R"
                        Case "s"
                            TextChar = "S"
                        Case "ş"
                            TextChar = "Ş"
                        Case "t"
                            TextChar = "T"
                        Case "u"
                            TextChar = "U"
                        Case "ü"
                            TextChar = "Ü"
                        Case "v"
                            TextChar = "V"
                        Case "y"
                            TextChar = "Y"
                        Case "z"
                            TextChar = "Z"
                        Case "w"
                            TextChar = "W"
                        Case "x"
                            TextChar = "X"
                        Case "q"
                            TextChar = "Q"
                    End Select
                    FText = FText + TextChar
                End If
            End If
        Next

        Return FText
    End Function

    ''' <summary>
    ''' Turns text such as [{"a":1,"b":"x"},{"a":2}] into a header line "a~b" followed by one line
    ''' per object, here "1~x" and "2~". Columns are joined by delimiter and lines by CRLF. The text
    ''' is cut into objects at "}," and values are found by plain string searches, so only flat
    ''' objects with no nesting fit this scheme.
    ''' </summary>
    Function JSonToCSV(ByVal JSonString As String, Optional ByVal delimiter As String = "~") As String
        ' Removes every square bracket, including any inside values. The appended comma makes the
        ' last object also end in "}," so it splits like the others; the empty trailing piece this
        ' leaves is skipped later by the empty check.
        JSonString = Trim(Replace(Replace(JSonString, "[", ""), "]", "")) + ","

        Dim jSons() As String = Split(JSonString, "},")
        Dim jSon As String = ""
        Dim jSonCSV As String = ""
        Dim res As String = ""
        Dim field As String = ""
        For Each jSon In jSons
            ' With the braces gone, each piece holds only "key":value pairs separated by commas.
            jSon = Trim(Replace(Replace(jSon, "{", ""), "}", ""))
            If jSon <> "" Then
                For i = 1 To Len(jSon)
                    ' Each quote-colon pair marks the end of a key name, so position i is the
                    ' key's closing quote.
                    If Mid(jSon, i, 2) = """:" Then
                        field = ""
                        ' Walks back to the key's opening quote. For "a":1 the test matches at i =
                        ' 3 and the quote is found at j = 1, so the key is Mid(jSon, 2, 1) = "a".
                        For j = i - 1 To 1 Step -1
                            If Mid(jSon, j, 1) = """" Then
                                field = Mid(jSon, j + 1, i - j - 1)
                                ' Wrapping both the header and the key in delimiters matches whole
                                ' names only, so "id" is not found inside "~idx~". The Text
                                ' comparison treats "Name" and "name" as one key and keeps the
                                ' spelling seen first; empty keys are ignored.
                                If field <> "" And InStr(1, delimiter & jSonCSV & delimiter, delimiter & field & delimiter, CompareMethod.Text) <= 0 Then
                                    jSonCSV = jSonCSV & IIf(jSonCSV <> "", delimiter, "") & field
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' With no keys found the result is an empty string rather than a header-only line.
        If jSonCSV.Trim <> "" Then
            res = jSonCSV
            jSon = ""
            field = ""
            Dim value As Object = ""
            Dim fields() As String = Split(jSonCSV, delimiter)
            ' The second pass runs over the same pieces and skips the same empty ones, so rows
            ' follow the object order.
            For Each jSon In jSons
                jSon = Trim(Replace(Replace(jSon, "{", ""), "}", ""))
                If jSon <> "" Then
                    value = ""
                    ' n counts columns so that a delimiter goes before every column except the
                    ' first.
                    Dim n As Integer = 0
                    For Each field In fields
                        Dim i As Object = 0
                        Dim l As Object = Len("""" & field & """:")
                        Dim k As Object = 0
                        ' Finds the first case-insensitive occurrence of "key": in the piece. k is
                        ' where it starts and l is its length, so k + l is the first character of
                        ' the value.
                        k = InStr(1, jSon, """" & field & """:", CompareMethod.Text)
                        If k > 0 Then
                            ' A quoted value is taken up to the next quote, with both quotes
                            ' dropped. For "b":"x" at k = 7 and l = 4, the value starts at 12 and
                            ' the closing quote is at 13, so the length 13 - 7 - 4 - 1 = 1 gives
                            ' "x".
                            If Mid(jSon, k + l, 1) = """" Then
                                Dim m As Object = 0
                                m = InStr(k + l + 1, jSon, """")
                                If m > 0 Then
                                    Dim v As Object = ""
                                    v = Mid(jSon, k + l + 1, m - k - l - 1)
                                    value = value & IIf(n > 0, delimiter, "") & v
                                End If
                            Else
                                Dim m As Object = 0
                                ' An unquoted value, such as a number, true or null, runs up to
                                ' the next comma, which ends this pair.
                                m = InStr(k + l + 1, jSon, ",")
                                If m > 0 Then
                                    Dim v As Object = ""
                                    v = Mid(jSon, k + l, m - k - l)

                                    value = value & IIf(n > 0, delimiter, "") & v
                                Else
                                    Dim v As Object = ""
                                    ' With no comma after the value, the pair is the last one in
                                    ' the object, so the rest of the piece is the value; for "a":2
                                    ' this gives "2".
                                    v = Mid(jSon, k + l)

                                    value = value & IIf(n > 0, delimiter, "") & v
                                End If
                            End If
                        Else
                            ' An absent field adds only a delimiter, except in the first column.
                            value = value & IIf(n > 0, delimiter, "") & ""
                        End If
                        n += 1
                    Next
                    ' Rows are joined with CRLF; res always starts with the header, so every row
                    ' begins on a new line.
                    res = res & IIf(res <> "", vbCrLf, "") & value
                End If
            Next
        Else
            res = ""
        End If

        ' Returns the header and the rows, or an empty string when no key was found.
        Return res
    End Function

End Module
