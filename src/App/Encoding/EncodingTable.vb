' Guesses which text encoding a byte array uses by running one scoring pass per candidate (JIS,
' UTF-16 little-endian under the name "UNICODE", UTF-8, UTF-7, Shift-JIS, EUC and, on request,
' binary) and picking a winner in DetectEncoding. Each private scorer walks at most the first
' MaxBytes bytes, adds weighted points for byte patterns typical of its encoding, and returns
' score * 100 / (2 * bytes scanned), so two points per byte map to 100. DetectEncoding first
' accepts any score that reaches CertainScore, which a scorer can return directly from a BOM check
' when its flag is set. Otherwise it compares all the scores. The scorers share only the constants
' and keep no state between calls.
Namespace App.Encoding
''' <summary> Determine text encode.</summary>
Public Class EncodingTable
    ''' <summary>
    ''' States of the JIS scanner, chosen by the escape sequence last seen; Ascii is zero, so a
    ''' freshly declared variable of this type starts in the Ascii state.
    ''' </summary>
    Private Enum JisCharset
        Ascii = 0
        Roman = 1
        Hiragana = 2
        Katakana = 3
        Kanji = 4
        Gaiji = 5
        Extended = 6
    End Enum

    ''' <summary>
    ''' Score a scorer returns outright once it is sure, as the BOM checks do; DetectEncoding stops
    ''' at the first scorer that reaches it.
    ''' </summary>
    Private Const CertainScore As Integer = 9999
    ''' <summary>
    ''' Cap on how many leading bytes each scorer walks; longer input is judged on its first 100,000
    ''' bytes only.
    ''' </summary>
    Private Const MaxBytes As Integer = 100000
    ''' <summary>
    ''' Points for a control byte other than tab, CR or LF: half of what a printable byte earns.
    ''' </summary>
    Private Const ControlCharScore As Double = 0.5
    Private Const SingleWeight As Integer = 1
    Private Const DoubleWeight As Integer = 2

    ''' <summary> Determine the name of the text encode.</summary>
    ''' <param name="bytes">The data.</param>
    ''' <param name="checkBinary">Also check for binary data?</param>
    ''' <returns>Name of the text encode.</returns>
    Public Function DetectEncoding(ByRef bytes As Byte(), Optional ByVal checkBinary As Boolean = False) As String
        ' Stays the answer when nothing below assigns one. For a zero-length array every scorer
        ' divides 0 by 0 and gets NaN, every comparison in the final chain is False, and "SJIS" is
        ' returned.
        Dim result As String = "SJIS"
        ' Scorers run in this fixed order and later ones are skipped once one reaches
        ' CertainScore, so the order decides which encoding wins when more than one could be
        ' certain.
        Dim jisScore As Double = ScoreJis(bytes)

        If jisScore >= CertainScore Then
            result = "JIS"
        Else
            Dim unicodeScore As Double = ScoreUnicode(bytes)

            If unicodeScore >= CertainScore Then
                result = "UNICODE"
            Else
                Dim utf8Score As Double = ScoreUtf8(bytes)

                If utf8Score >= CertainScore Then
                    result = "UTF8"
                Else
                    Dim utf7Score As Double = ScoreUtf7(bytes)

                    If utf7Score >= CertainScore Then
                        result = "UTF7"
                    Else
                        Dim sjisScore As Double = ScoreShiftJis(bytes)

                        If sjisScore >= CertainScore Then
                            result = "SJIS"
                        Else
                            Dim eucScore As Double = ScoreEuc(bytes)

                            If eucScore >= CertainScore Then
                                result = "EUC"
                            Else
                                ' Binary is only scored on request; otherwise its score is 0 and
                                ' it can only take part in the final comparison through a tie.
                                Dim binaryScore As Double

                                If checkBinary Then
                                    binaryScore = ScoreBinary(bytes)

                                    ' A certain binary result returns at once without going
                                    ' through the comparison chain.
                                    If binaryScore >= CertainScore Then
                                        result = "BIN"
                                        Return result
                                    End If
                                Else
                                    binaryScore = 0
                                End If

                                ' Picks the highest score. Ties go to the earliest branch in the
                                ' order SJIS, UNICODE, JIS, UTF7, UTF8, EUC, BIN. Example with
                                ' checkBinary True and 100 zero bytes: binary gets 2 per byte =
                                ' 100, Shift-JIS gets 0.5 per byte = 25 and UTF-16 gets 1 per pair
                                ' = 25, so "BIN" wins.
                                If sjisScore >= sjisScore And sjisScore >= unicodeScore And sjisScore >= jisScore And sjisScore >= utf7Score And sjisScore >= utf8Score And sjisScore >= eucScore And sjisScore >= binaryScore Then
                                    result = "SJIS"
                                ElseIf unicodeScore >= sjisScore And unicodeScore >= unicodeScore And unicodeScore >= jisScore And unicodeScore >= utf7Score And unicodeScore >= utf8Score And unicodeScore >= eucScore And unicodeScore >= binaryScore Then
                                    result = "UNICODE"
                                ElseIf jisScore >= sjisScore And jisScore >= unicodeScore And jisScore >= jisScore And jisScore >= utf7Score And jisScore >= utf8Score And jisScore >= eucScore And jisScore >= binaryScore Then
                                    result = "JIS"
                                ElseIf utf7Score >= sjisScore And utf7Score >= unicodeScore And utf7Score >= jisScore And utf7Score >= utf7Score And utf7Score >= utf8Score And utf7Score >= eucScore And utf7Score >= binaryScore Then
                                    result = "UTF7"
                                ElseIf utf8Score >= sjisScore And utf8Score >= unicodeScore And utf8Score >= jisScore And utf8Score >= utf7Score And utf8Score >= utf8Score And utf8Score >= eucScore And utf8Score >= binaryScore Then
                                    result = "UTF8"
                                ElseIf eucScore >= sjisScore And eucScore >= unicodeScore And eucScore >= jisScore And eucScore >= utf7Score And eucScore >= utf8Score And eucScore >= eucScore And eucScore >= binaryScore Then
                                    result = "EUC"
                                ElseIf binaryScore >= sjisScore And binaryScore >= unicodeScore And binaryScore >= jisScore And binaryScore >= utf7Score And binaryScore >= utf8Score And binaryScore >= eucScore And binaryScore >= binaryScore Then
                                    result = "BIN"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return result
    End Function

    Private Function ScoreShiftJis(ByRef bytes As Byte(), Optional ByVal reserved As Boolean = False) As Double
        Dim score As Double
        ' Limits the scan to MaxBytes or to the array, whichever is shorter; for a zero-length
        ' array UBound is -1, so the loop body never runs.
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = (maxIndex > UBound(bytes))
        If test Then maxIndex = UBound(bytes)
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex

        Do While i <= lastIndex
            ' Shift-JIS lead bytes: 0x81-0x9F and 0xE0-0xEF.
            test = (bytes(i) >= &H81 And bytes(i) <= &H9F) Or (bytes(i) >= &HE0 And bytes(i) <= &HEF)
            If test Then

                ' Look-ahead is bounded by the array, not by lastIndex, so a pair starting at the
                ' last scanned position still reads its trail byte from beyond the MaxBytes limit.
                Dim hasNext As Boolean = (i <= UBound(bytes) - 1)

                If hasNext Then
                    ' A trail byte in 0x40-0x7E or 0x80-0xFC earns 4 for the pair; anything else
                    ' costs 4, so Shift-JIS drops fast on data whose high bytes do not pair up.
                    Dim isTrail As Boolean = (bytes(i + 1) >= &H40 And bytes(i + 1) <= &H7E) Or ((bytes(i + 1) >= &H80 And bytes(i + 1) <= &HFC))
                    If isTrail Then
                        score += 2 * 2
                    Else
                        score -= 2 * 2
                    End If
                    ' Skips the trail byte whether or not it was valid; a lead byte in the last
                    ' position earns nothing and is passed over alone.
                    i += 1
                End If
            Else
                ' 0xA1-0xDF stand alone as single-byte characters and earn one point like
                ' printable ASCII; 0x80, 0xA0 and 0xF0-0xFF fall through every test and earn
                ' nothing.
                Dim matched As Boolean = (bytes(i) >= &HA1 And bytes(i) <= &HDF)
                If matched Then
                    score += 1
                Else
                    matched = (bytes(i) >= &H20 And bytes(i) <= &H7E)
                    If matched Then
                        score += 1
                    Else
                        matched = (bytes(i) >= &H0 And bytes(i) <= &H1F) Or (bytes(i) = &H7F)

                        If matched Then
                            Dim isWhitespace As Boolean = (bytes(i) = 9 Or bytes(i) = 13 Or bytes(i) = 10)
                            If isWhitespace Then
                                score += 1
                            Else
                                score += ControlCharScore
                            End If
                        End If
                    End If
                End If
            End If
            i += 1
        Loop

        ' Example: 10 printable ASCII bytes score 10, giving 10 * 100 / (10 * 2) = 50; text made
        ' only of valid two-byte pairs reaches 100.
        Return score * 100 / ((maxIndex + 1) * 2)
    End Function

    Private Function ScoreJis(ByRef bytes As Byte(), Optional ByVal reserved As Boolean = False) As Double
        ' Carries across iterations, so every byte after an escape sequence is judged by the
        ' character set that sequence selected.
        Dim charset As JisCharset
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = (maxIndex > UBound(bytes))
        If test Then maxIndex = UBound(bytes)
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex
        Dim score As Double

        ' 0x1B is ESC, which opens a three-byte JIS mode switch.
        Do While i <= lastIndex
            test = bytes(i) = &H1B

            If test Then
                Dim hasRoom As Boolean = (i <= UBound(bytes) - 2)

                If hasRoom Then
                    ' Recognised switches are ESC ( B, ESC ( J, ESC ( I, ESC $ @, ESC $ B and ESC
                    ' $ D; each earns 6 and the two following bytes are skipped. An ESC not
                    ' followed by one of them, or too close to the end, earns nothing and leaves
                    ' the state unchanged.
                    Dim matched As Boolean = (bytes(i + 1) = &H28 And bytes(i + 2) = &H42)
                    If matched Then
                        charset = JisCharset.Roman
                        score += 2 * 3
                        i += 2
                    Else
                        matched = (bytes(i + 1) = &H28 And bytes(i + 2) = &H4A)

                        If matched Then
                            charset = JisCharset.Hiragana
                            score += 2 * 3
                            i += 2
                        Else
                            matched = (bytes(i + 1) = &H28 And bytes(i + 2) = &H49)

                            If matched Then
                                charset = JisCharset.Katakana
                                score += 2 * 3
                                i += 2
                            Else
                                matched = (bytes(i + 1) = &H24 And bytes(i + 2) = &H40)

                                If matched Then
                                    charset = JisCharset.Kanji
                                    score += 2 * 3
                                    i += 2
                                Else
                                    matched = (bytes(i + 1) = &H24 And bytes(i + 2) = &H42)

                                    If matched Then
                                        charset = JisCharset.Gaiji
                                        score += 2 * 3
                                        i += 2
                                    Else
                                        matched = (bytes(i + 1) = &H24 And bytes(i + 2) = &H44)

                                        If matched Then
                                            charset = JisCharset.Extended
                                            score += 2 * 3
                                            i += 2
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                Select Case charset
                    ' In the single-byte states printable ASCII and tab, CR and LF earn 1 and
                    ' other controls 0.5; bytes of 0x80 and above earn nothing, which keeps 8-bit
                    ' data low.
                    Case JisCharset.Ascii, JisCharset.Roman, JisCharset.Hiragana
                        Dim matched As Boolean = (bytes(i) >= &H0 And bytes(i) <= &H1F) Or (bytes(i) = &H7F)
                        If matched Then
                            Dim isWhitespace As Boolean = (bytes(i) = 9 Or bytes(i) = 13 Or bytes(i) = 10)
                            If isWhitespace Then
                                score += 1
                            Else
                                score += ControlCharScore
                            End If
                        Else
                            matched = (bytes(i) >= &H20 And bytes(i) <= &H7E)
                            If matched Then
                                score += 1
                            End If
                        End If
                    Case JisCharset.Katakana
                        ' In this state only 0x21-0x5F count, one point each.
                        Dim matched As Boolean = (bytes(i) >= &H21 And bytes(i) <= &H5F)
                        If matched Then
                            score += 1
                        End If
                    ' In the double-byte states both bytes must lie in 0x21-0x7E to earn 4 and be
                    ' consumed as a pair; otherwise the first byte earns nothing and only it is
                    ' skipped.
                    Case JisCharset.Kanji, JisCharset.Gaiji, JisCharset.Extended
                        Dim hasNext As Boolean = i <= UBound(bytes) - 1
                        If hasNext Then
                            Dim matched As Boolean = (bytes(i) >= &H21 And bytes(i) <= &H7E And (bytes(i + 1) >= &H21 And bytes(i + 1) <= &H7E))
                            If matched Then
                                score += 2 * 2
                                i += 1
                            End If
                        End If
                End Select
            End If
            i += 1
        Loop

        Return score * 100 / ((maxIndex + 1) * 2)
    End Function

    Private Function ScoreEuc(ByRef bytes As Byte(), Optional ByVal reserved As Boolean = False) As Double
        Dim score As Double
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = (maxIndex > UBound(bytes))
        If test Then maxIndex = UBound(bytes)
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex

        Do While i <= lastIndex
            ' 0x8E introduces a two-byte sequence whose second byte must lie in 0xA1-0xDF: 4
            ' points if it does, minus 4 if not, and both bytes are consumed either way.
            test = bytes(i) = &H8E

            If test Then
                Dim hasNext As Boolean = (i <= UBound(bytes) - 1)

                If hasNext Then
                    Dim matched As Boolean = (bytes(i + 1) >= &HA1 And bytes(i + 1) <= &HDF)
                    If matched Then
                        score += 2 * 2
                    Else
                        score -= 2 * 2
                    End If
                    i += 1
                End If
            Else
                ' 0x8F introduces a three-byte sequence whose next two bytes must both lie in
                ' 0xA1-0xFE: plus or minus 6, and all three bytes are consumed.
                test = bytes(i) = &H8F

                If test Then
                    Dim hasRoom As Boolean = (i <= UBound(bytes) - 2)

                    ' With fewer than two bytes left, the 0x8F byte is skipped alone and earns
                    ' nothing.
                    If hasRoom Then
                        test = (bytes(i + 1) >= &HA1 And bytes(i + 1) <= &HFE And (bytes(i + 2) >= &HA1 And bytes(i + 2) <= &HFE))
                        If test Then
                            score += 2 * 3

                        Else
                            score -= 2 * 3

                        End If
                        i += 2
                    End If
                Else
                    ' Any other byte in 0xA1-0xFE starts a two-byte character whose second byte
                    ' must also lie in 0xA1-0xFE: plus or minus 4, pair consumed.
                    Dim matched As Boolean = (bytes(i) >= &HA1 And bytes(i) <= &HFE)
                    If matched Then
                        Dim hasNext As Boolean = (i <= UBound(bytes) - 1)
                        If hasNext Then
                            test = (bytes(i + 1) >= &HA1 And bytes(i + 1) <= &HFE)
                            If test Then
                                score += 2 * 2
                            Else
                                score -= 2 * 2
                            End If
                            i += 1
                        End If
                    Else
                        ' Bytes outside every EUC range fall back to the same ASCII and control
                        ' scoring the other scorers use.
                        matched = (bytes(i) >= &H20 And bytes(i) <= &H7E)
                        If matched Then
                            score += 1
                        Else
                            matched = (bytes(i) >= &H0 And bytes(i) <= &H1F) Or (bytes(i) = &H7F)
                            If matched Then
                                Dim isWhitespace As Boolean = (bytes(i) = 9 Or bytes(i) = 13 Or bytes(i) = 10)
                                If isWhitespace Then
                                    score += 1
                                Else
                                    score += ControlCharScore
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            i += 1
        Loop

        Return score * 100 / ((maxIndex + 1) * 2)
    End Function

    Private Function ScoreUnicode(ByRef bytes As Byte(), Optional ByVal checkBom As Boolean = False) As Double
        Dim score As Double
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = (maxIndex > UBound(bytes))
        If test Then maxIndex = UBound(bytes)
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex

        Do While i <= lastIndex
            ' With checkBom True, FF FE at the very start returns CertainScore at once;
            ' DetectEncoding calls this without the flag, so there the check is skipped.
            test = i = 0 And checkBom

            If test Then
                If bytes(i) = &HFF Then
                    Dim hasNext As Boolean = i <= UBound(bytes) - 1

                    If hasNext Then
                        Dim isBom As Boolean = (bytes(i + 1) = &HFE)
                        If isBom Then Return CertainScore
                    End If
                End If
            End If
            ' Reads two bytes at a time as a little-endian code unit, bytes(i) low and bytes(i +
            ' 1) high. A lone trailing byte of odd-length input earns nothing.
            Dim hasPair As Boolean = i <= UBound(bytes) - 1

            If hasPair Then
                ' The high byte picks a band. Bands 0x00, 0x01-0x33, 0x4E-0x9F, 0xD8-0xDF and
                ' 0xF8-0xFF are scored by ScoreUnicodeChar, and the other bands add 0.
                test = (bytes(i + 1) = &H0)
                If test Then
                    score += ScoreUnicodeChar(bytes, i)
                Else
                    test = (bytes(i + 1) >= &H1 And bytes(i + 1) <= &H33)
                    If test Then
                        score += ScoreUnicodeChar(bytes, i)
                    Else
                        test = (bytes(i + 1) >= &H34 And bytes(i + 1) <= &H4D)
                        If test Then
                            score += 0
                        Else
                            test = (bytes(i + 1) >= &H4E And bytes(i + 1) <= &H9F)
                            If test Then
                                score += ScoreUnicodeChar(bytes, i)
                            Else
                                test = (bytes(i + 1) >= &HA0 And bytes(i + 1) <= &HAB)
                                If test Then
                                    score += 0
                                Else
                                    test = (bytes(i + 1) >= &HAC And bytes(i + 1) <= &HD7)
                                    If test Then
                                        score += 0
                                    Else
                                        test = (bytes(i + 1) >= &HD8 And bytes(i + 1) <= &HDF)
                                        If test Then
                                            score += ScoreUnicodeChar(bytes, i)
                                        Else
                                            test = (bytes(i + 1) >= &HE0 And bytes(i + 1) <= &HF7)
                                            If test Then
                                                score += 0
                                            Else
                                                test = (bytes(i + 1) >= &HF8 And bytes(i + 1) <= &HFF)
                                                If test Then
                                                    score += ScoreUnicodeChar(bytes, i)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' With the increment below, this moves i by two so every pair starts on an even
                ' index.
                i += 1
            End If

            i += 1
        Loop

        Return score * 100 / ((maxIndex + 1) * 2)
    End Function

    Private Function ScoreUnicodeChar(ByRef bytes As Byte(), ByVal index As Long) As Double
        ' Any run-time error inside this function skips to the next statement instead of reaching
        ' the caller, so a failing step leaves whatever score has built up so far.
        On Error Resume Next
        ScoreUnicodeChar = 0
        ' Returns 0 when index lies past the last element.
        If UBound(bytes) <= index - 1 Then Exit Function
        Dim pair As Byte() = New Byte(1) {}
        pair(0) = bytes(index)
        pair(1) = bytes(index + 1)
        ' Decodes the pair with the UTF-16 little-endian encoding; an empty result is replaced
        ' with "?" so that it takes the no-score path below.
        Dim text As String = System.Text.Encoding.GetEncoding("UNICODE").GetString(pair)
        If text = "" Then
            text = "?"
        End If

        ' A pair scores nothing when Asc of the decoded text is hex 3F, the question mark.
        If Hex(Asc(text)) <> "3F" Then
            ' When both bytes look like ASCII (low 0-126, high 1-126), each earns 1 if printable
            ' or 0.5 if below 32, so at most 2. Example: plain text "AB", bytes 41 42, gets 2 for
            ' the pair.
            If pair(0) >= 0 And pair(0) <= 126 And pair(1) >= 1 And pair(1) <= 126 Then

                If pair(0) >= 32 Then
                    ScoreUnicodeChar += 1
                Else
                    ScoreUnicodeChar += 0.5
                End If


                If pair(1) >= 32 Then
                    ScoreUnicodeChar += 1
                Else
                    ScoreUnicodeChar += 0.5
                End If
            Else

                ' A zero high byte is the UTF-16 form of an ASCII character. Printable ones and
                ' tab, CR or LF earn 4, and other controls earn 1. Example: 41 00 ("A") gets 4,
                ' the maximum for a pair.
                If pair(1) = 0 Then

                    If pair(0) >= 32 Then
                        ScoreUnicodeChar += 4
                    Else
                        Dim isWhitespace As Boolean = (pair(0) = 9 Or pair(0) = 13 Or pair(0) = 10)

                        If isWhitespace Then
                            ScoreUnicodeChar += 4
                        Else
                            ScoreUnicodeChar += 1
                        End If
                    End If
                Else
                    ' Any other decodable pair, which reaches here with a nonzero high byte, earns
                    ' the full 4.
                    ScoreUnicodeChar += 4
                End If
            End If
        End If
    End Function

    Private Function ScoreUtf7(ByRef bytes As Byte(), Optional ByVal reserved As Boolean = False) As Double
        ' inBase64 marks an open +...- shifted run. count is 1 at the '+' and then grows by one
        ' per base64 character. bitOffset and bitMask describe the leftover bits of the last
        ' base64 character read.
        Dim inBase64 As Boolean
        Dim score As Double
        Dim bitOffset As Long
        Dim bitMask As Long
        ' A character's base64 value is its position in this string minus one, because InStr is
        ' 1-based.
        Dim base64Chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = maxIndex > UBound(bytes)
        If test Then maxIndex = UBound(bytes)
        Dim count As Long = 0
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex

        Do While i <= lastIndex
            ' A '+' outside a run opens one and earns nothing by itself; inside a run '+' is a
            ' base64 character.
            test = bytes(i) = &H2B And Not inBase64

            If test Then
                count = 1
                inBase64 = True
            Else
                test = bytes(i) = &H2D

                If test Then
                    ' A '-' outside any run (count 0) earns 1, like any printable byte.
                    Dim matched As Boolean = count <= &H0

                    If matched Then
                        count += 1
                        score += count * 1
                    Else
                        ' "+-" is a literal plus sign; count becomes 2, so the pair earns 4.
                        matched = count = &H1

                        If matched Then
                            count += 1
                            score += count * 2
                        Else
                            ' Closing a run of three or more characters earns 2 * (count + 1), but
                            ' only when fewer than six bits are left over and those low bits of
                            ' the last character are zero. Example: "+AGE-" gives count 4,
                            ' bitOffset 2 and mask 3; 'E' has value 4, 4 And 3 = 0, so it scores
                            ' 10 for 5 bytes. Runs closing at count 2 or 3 earn nothing.
                            matched = count >= &H4 And bitOffset < &H6 And ((InStr(base64Chars, Chr(bytes(i - 1))) - 1) And bitMask) = &H0

                            If matched Then
                                count += 1
                                score += count * 2
                            End If
                        End If
                    End If

                    ' Any '-' ends the run state whether or not it scored.
                    count = &H0
                    inBase64 = False
                Else
                    Dim matched As Boolean = inBase64

                    If matched Then
                        ' A non-base64 byte inside a run silently ends it and earns nothing
                        ' itself.
                        test = InStr(base64Chars, Chr(bytes(i))) > &H0

                        If test Then
                            ' Bits left after the whole bytes of count * 6 bits: count 1 gives
                            ' offset 6 and mask 63, count 2 gives 4 and 15, count 3 gives 2 and 3,
                            ' count 4 gives 0 and 0, then the cycle repeats.
                            Dim bytePos As Long = CLng(Int(count * 6 / 8))
                            bitOffset = count * 6 - bytePos * 8
                            bitMask = CLng(2 ^ bitOffset - 1)
                            count += 1
                        Else
                            count = &H0
                            inBase64 = False
                        End If
                    Else
                        ' Bytes outside runs earn the shared ASCII and control points, so plain
                        ' ASCII text also scores 50 here.
                        matched = (bytes(i) >= &H20 And bytes(i) <= &H7E)
                        If matched Then
                            score += 1
                        Else
                            matched = (bytes(i) >= &H0 And bytes(i) <= &H1F) Or (bytes(i) = &H7F)

                            If matched Then
                                test = (bytes(i) = 9 Or bytes(i) = 13 Or bytes(i) = 10)
                                If test Then
                                    score += 1
                                Else
                                    score += ControlCharScore
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            i += 1
        Loop

        Return score * 100 / ((maxIndex + 1) * 2)
    End Function

    Private Function ScoreUtf8(ByRef bytes As Byte(), Optional ByVal checkBom As Boolean = False) As Double
        Dim score As Double
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = (maxIndex > UBound(bytes))
        If test Then maxIndex = UBound(bytes)
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex

        Do While i <= lastIndex
            ' With checkBom True, EF BB BF at the start returns CertainScore at once;
            ' DetectEncoding calls this without the flag.
            test = i = 0 And checkBom

            If test Then
                Dim isLead As Boolean = bytes(i) = &HEF
                If isLead Then
                    Dim hasRoom As Boolean = i <= UBound(bytes) - 2

                    If hasRoom Then
                        Dim isBom As Boolean = (bytes(i + 1) = &HBB And bytes(i + 2) = &HBF)
                        If isBom Then Return CertainScore
                    End If
                End If
            End If
            ' Lead bytes are tested from the longest form down because the masks overlap: 0xF0 And
            ' 0xE0 = 0xE0, so testing the three-byte mask first would misread a four-byte lead.
            ' Any byte from 0xFC up, 0xFF included, is taken as a six-byte lead.
            Dim matched As Boolean = (bytes(i) And &HFC) = &HFC

            If matched Then
                Dim hasRoom As Boolean = i <= UBound(bytes) - 5

                If hasRoom Then
                    ' All five following bytes must be continuation bytes (0x80-0xBF) for the
                    ' sequence to earn 12 and be skipped.
                    Dim valid As Boolean = (bytes(i + 1) >= &H80 And bytes(i + 1) <= &HBF And (bytes(i + 2) >= &H80 And bytes(i + 2) <= &HBF) And (bytes(i + 3) >= &H80 And bytes(i + 3) <= &HBF) And (bytes(i + 4) >= &H80 And bytes(i + 4) <= &HBF) And (bytes(i + 5) >= &H80 And bytes(i + 5) <= &HBF))

                    ' An invalid or truncated sequence earns nothing and costs nothing, and only
                    ' the lead byte is passed over; unlike the Shift-JIS and EUC scorers, there is
                    ' no penalty here.
                    If valid Then
                        score += 2 * 6
                        i += 5
                    End If
                End If
            Else
                matched = (bytes(i) And &HF8) = &HF8

                If matched Then
                    Dim hasRoom As Boolean = i <= UBound(bytes) - 4

                    If hasRoom Then
                        Dim valid As Boolean = (bytes(i + 1) >= &H80 And bytes(i + 1) <= &HBF And (bytes(i + 2) >= &H80 And bytes(i + 2) <= &HBF) And (bytes(i + 3) >= &H80 And bytes(i + 3) <= &HBF) And (bytes(i + 4) >= &H80 And bytes(i + 4) <= &HBF))

                        If valid Then
                            score += 5 * 2
                            i += 4
                        End If
                    End If
                Else
                    matched = (bytes(i) And &HF0) = &HF0

                    If matched Then
                        Dim hasRoom As Boolean = i <= UBound(bytes) - 3

                        If hasRoom Then
                            Dim valid As Boolean = (bytes(i + 1) >= &H80 And bytes(i + 1) <= &HBF And (bytes(i + 2) >= &H80 And bytes(i + 2) <= &HBF) And (bytes(i + 3) >= &H80 And bytes(i + 3) <= &HBF))

                            If valid Then
                                ' Valid sequences of every length earn 2 points per byte, so here
                                ' the four-byte form earns 8.
                                score += DoubleWeight * 2 * 2
                                i += 3
                            End If
                        End If
                    Else
                        matched = (bytes(i) And &HE0) = &HE0

                        If matched Then
                            Dim hasRoom As Boolean = i <= UBound(bytes) - 2

                            If hasRoom Then
                                Dim valid As Boolean = (bytes(i + 1) >= &H80 And bytes(i + 1) <= &HBF And (bytes(i + 2) >= &H80 And bytes(i + 2) <= &HBF))

                                If valid Then
                                    score += 2 * 3
                                    i += 2
                                End If
                            End If
                        Else
                            ' A two-byte lead is any byte from 0xC0 up that the wider masks did
                            ' not catch. A stray continuation byte (0x80-0xBF) fails every test
                            ' and earns nothing.
                            matched = (bytes(i) And &HC0) = &HC0

                            If matched Then
                                Dim hasRoom As Boolean = i <= UBound(bytes) - 1

                                If hasRoom Then
                                    Dim valid As Boolean = (bytes(i + 1) >= &H80 And bytes(i + 1) <= &HBF)

                                    If valid Then
                                        score += 2 * 2
                                        i += 1
                                    End If
                                End If
                            Else
                                matched = (bytes(i) >= &H20 And bytes(i) <= &H7E)

                                If matched Then
                                    score += 1
                                Else
                                    matched = (bytes(i) >= &H0 And bytes(i) <= &H1F) Or (bytes(i) = &H7F)

                                    If matched Then
                                        Dim isWhitespace As Boolean = (bytes(i) = 9 Or bytes(i) = 13 Or bytes(i) = 10)

                                        If isWhitespace Then
                                            score += 1
                                        Else
                                            score += ControlCharScore
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            i += 1
        Loop

        Return score * 100 / ((maxIndex + 1) * 2)
    End Function

    Private Function ScoreBinary(ByRef bytes As Byte(), Optional ByVal reserved As Boolean = False) As Double
        Dim score As Double
        ' Counts consecutive control bytes other than tab, CR and LF; tab, CR, LF and bytes from
        ' 0x80 up reset it.
        Dim controlRun As Long
        Dim maxIndex As Double = MaxBytes - 1
        Dim test As Boolean = (maxIndex > UBound(bytes))
        If test Then maxIndex = UBound(bytes)
        Dim firstIndex As Long = 0
        Dim lastIndex As Long = CLng(maxIndex)
        Dim i As Long = firstIndex

        Do While i <= lastIndex

            ' Controls other than tab, CR and LF earn 2, the top weight. Every other byte earns 1,
            ' so binary rises above the text scorers mainly on control-heavy data.
            test = (bytes(i) >= &H0 And bytes(i) <= &H1F) Or (bytes(i) = &H7F)

            If test Then
                Dim flag As Boolean = (bytes(i) = 9 Or bytes(i) = 13 Or bytes(i) = 10)

                If flag Then
                    score += 1
                    controlRun = 0
                Else
                    ' The run length is tracked but both branches below add the same 2 points.
                    controlRun += 1
                    flag = controlRun >= 2

                    If flag Then
                        score += 2
                    Else
                        score += 2
                    End If
                End If
            Else
                Dim flag As Boolean = (bytes(i) >= &H20 And bytes(i) <= &H7E)

                If flag Then
                    score += 1
                Else
                    ' Bytes 0x80-0xFF earn one point here, the same as printable ASCII.
                    score += 1
                    controlRun = 0
                End If
            End If
            i += 1
        Loop

        ' Example: 100 NUL bytes give 200 points and 200 * 100 / 200 = 100; 100 printable ASCII
        ' bytes give 50.
        Return score * 100 / ((maxIndex + 1) * 2)
    End Function
End Class
End Namespace
