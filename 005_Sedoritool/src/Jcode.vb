''' <summary>
''' Guesses the text encoding of a byte array and returns its name as a string, or Nothing when it
''' cannot decide. The passes run in a fixed order. A control-byte scan comes first and returns
''' early for UTF-16-like or binary data. An escape-sequence scan then returns "JIS" or "ASCII" on
''' the first match. Three counting passes for Shift-JIS, EUC-JP and UTF-8 follow, and their byte
''' totals are compared at the end. No state is kept between calls.
''' </summary>
Public Module Jcode
    'GetCode関数：与えられたByte型配列から文字コードを判別し、適切な文字コードの名前を返す
    Public Function GetCode(ByVal byts() As Byte) As String
        Dim byt1, byt2 As Byte
        Dim i, len, j As Integer
        Dim unicode, sjis, euc, utf8 As Integer

        ' An empty array skips every loop, leaves all counts at zero and returns Nothing; a
        ' Nothing array fails here on Length.
        len = byts.Length

        'バイナリファイルかどうか
        unicode = 0 'NULL文字などの制御文字をカウントする
        For i = 0 To len - 1
            ' A Byte is never negative, so the first test only checks for values up to 6.
            If 0 <= byts(i) AndAlso byts(i) <= 6 OrElse byts(i) = &H7F Then
                'その他の制御文字が含まれていればバイナリファイルとみなす
            ElseIf byts(i) = &HFF Then
                '0xFFもバイナリの文字とみなす
            Else
                Continue For
            End If
            'NULL文字と、次の文字を調べる
            unicode += 1
            ' j counts zero bytes that follow an ASCII-range byte, excluding the first and last
            ' positions; for 41 00 42 00 the zero at index 1 qualifies, so j becomes 1.
            If i < len - 1 AndAlso byts(i) = 0 AndAlso i > 0 AndAlso byts(i - 1) <= &H7F Then
                j += 1
            End If
        Next i

        'NULL文字が含まれている場合、またNULLの次の文字に制御文字以外の文字が来ない場合、バイナリファイルとみなす
        If unicode > 0 Then
            ' Zero bytes after ASCII text suggest UTF-16; control bytes without that pattern are
            ' treated as binary.
            If j > 0 Then
                Return "Unicode"
            Else
                Return Nothing
            End If
        End If

        ' Returns on the first recognised escape sequence in byte order, before any counting pass
        ' runs.
        For i = 0 To len - 2
            byt1 = byts(i)
            byt2 = byts(i + 1)

            'JISかどうか
            'ESC$B以降が漢字
            'ESC$@はJIS78
            If byt1 = &H1B Then
                ' An ESC followed by a high byte ends detection as "ASCII" at once.
                If byt2 >= &H80 Then
                    Return "ASCII"
                ElseIf i < len - 2 AndAlso byt2 = &H24 AndAlso byts(i + 2) = &H40 Then
                    'ESC$@(78' JIS)
                    Return "JIS"
                ElseIf i < len - 2 AndAlso byt2 = &H24 AndAlso byts(i + 2) = &H42 Then
                    'ESC$B(83' JIS)
                    Return "JIS"
                ElseIf i < len - 5 AndAlso byt2 = &H26 AndAlso byts(i + 2) = &H40 AndAlso byts(i + 3) = &H1B AndAlso byts(i + 4) = &H24 AndAlso byts(i + 5) = &H42 Then
                    'ESC$&@ ESC$Bと2回で1文字, (90' JIS)
                    Return "JIS"
                ElseIf i < len - 3 AndAlso byt2 = &H24 AndAlso byts(i + 2) = &H28 AndAlso byts(i + 3) = &H44 Then
                    'ESC$(D
                    Return "JIS"
                ElseIf i < len - 2 Then
                    ' ESC ( B and ESC ( J switch back to single-byte sets, so even text with only
                    ' these returns "JIS".
                    If byt2 = &H28 Then
                        If byts(i + 2) = &H42 OrElse byts(i + 2) = &H4A Then
                            Return "JIS"
                        End If
                    End If
                    If i < len - 2 AndAlso byt2 = &H28 AndAlso byts(i + 2) = &H49 Then
                        'ESC(I
                        Return "JIS"
                    End If
                End If
            End If
        Next i

        ' Each matched lead/trail pair adds 2; the three counting passes scan the whole array
        ' independently, so their totals are comparable byte counts.
        For i = 0 To len - 2
            byt1 = byts(i)
            byt2 = byts(i + 1)

            'S-JISかどうか
            If (&H81 <= byt1 AndAlso byt1 <= &H9F) OrElse (&HE0 <= byt1 AndAlso byt1 <= &HFC) Then
                'S-JISの１バイト目として有り得る
                If (&H40 <= byt2 AndAlso byt2 <= &H7E) OrElse (&H80 <= byt2 AndAlso byt2 <= &HFC) Then
                    'S-JISの２バイト目として有り得る
                    '(ユーザー定義外字にマッチすることもあります)
                    sjis += 2
                    ' Together with Next this skips the trail byte, so it is not reread as a lead
                    ' byte.
                    i += 1
                End If
            End If
        Next i

        ' Two-byte pairs, 0x8E half-width kana and 0x8F three-byte sequences all add their full
        ' length.
        For i = 0 To len - 2
            byt1 = byts(i)
            byt2 = byts(i + 1)

            'EUC-JPかどうか
            If (&HA1 <= byt1 AndAlso byt1 <= &HFE) AndAlso (&HA1 <= byt2 AndAlso byt2 <= &HFE) Then
                'EUCの第１、２バイトとして有り得る(0xA1-0xFE)
                euc += 2
                i += 1
            ElseIf byt1 = &H8E AndAlso (&HA1 <= byt2 AndAlso byt2 <= &HDF) Then
                '半角カナかもしれない(0xA1-0xDF)
                euc += 2
                i += 1
            ElseIf i < len - 2 AndAlso byt1 = &H8F AndAlso (&HA1 <= byt2 AndAlso byt2 <= &HFE) AndAlso (&HA1 <= byts(i + 2) AndAlso byts(i + 2) <= &HFE) Then
                '3バイト文字は、有り得ない？(定義はある)
                euc += 3
                i += 2
            End If
        Next i

        ' Only two- and three-byte UTF-8 sequences are counted; four-byte sequences add nothing.
        For i = 0 To len - 2
            byt1 = byts(i)
            byt2 = byts(i + 1)

            'UTF-8
            If (&HC0 <= byt1 AndAlso byt1 <= &HDF) AndAlso _
               (&H80 <= byt2 AndAlso byt2 <= &HBF) Then
                utf8 += 2
                i += 1
            ElseIf i < len - 2 AndAlso _
                   (&HE0 <= byt1 AndAlso byt1 <= &HEF) AndAlso _
                   (&H80 <= byt2 AndAlso byt2 <= &HBF) AndAlso _
                   (&H80 <= byts(i + 2) AndAlso byts(i + 2) <= &HBF) Then
                utf8 += 3
                i += 2
            End If
        Next i

        ' Needs a strict maximum, and any tie returns Nothing. For E3 81 82: Shift-JIS matches E3
        ' 81 for 2, EUC-JP gets 0 and UTF-8 gets 3, so "UTF-8" is returned.
        If euc > sjis AndAlso euc > utf8 Then
            Return "EUC-JP"
        ElseIf sjis > euc AndAlso sjis > utf8 Then
            Return "Shift-JIS"
        ElseIf utf8 > euc AndAlso utf8 > sjis Then
            Return "UTF-8"
        End If

        Return Nothing
    End Function

End Module
