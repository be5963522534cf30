' Provides string helpers in one stateless module: splitting, bit strings, byte-length slicing,
' searching, trimming, deletion, fixed-width number formatting, numeric text cleanup and a
' similarity score. Byte lengths are measured two ways. The B functions encode to Shift_JIS and
' slice the bytes. The A functions weigh each char as 1 or 2 through LenC and always return whole
' chars. PaddStr builds on LenA and LeftA, and atoi, atol, atof and atod pass their input through
' NumberStr or NumberStr2 before the framework Parse call, so no call depends on another having
' run first.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Text

Public Module StringLib

#Region "分割"

    '文字列分割
    Public Sub vbSplit(ByVal [Str] As String, ByVal Dlm As String, ByRef Dat() As String)
        'Str 分割する文字列
        'Dlm 区切り文字
        'Dat 文字列配列

        Dim ps As Integer
        Dim dp As Integer
        Dim i As Integer = 0

        ' Dat starts with one slot and gains one per delimiter found, so it holds one more piece
        ' than there are delimiters; an empty Str gives a single empty element.
        ReDim Dat(i)
        ps = 0
        Do
            ' InStr is 1-based on the remaining text and yields 0 once Dlm no longer occurs there.
            dp = InStr([Str].Substring(ps), Dlm)
            '分割する文字列がみつからない場合
            If dp = 0 Then
                ' The tail after the last delimiter becomes the final piece, which is empty when
                ' Str ends with Dlm.
                Dat(i) = [Str].Substring(ps)
                Exit Do
            End If

            ' The dp - 1 characters before the delimiter form this piece.
            Dat(i) = [Str].Substring(ps, dp - 1)
            i += 1

            ReDim Preserve Dat(i)

            ' Moves ps to the first char after the delimiter: for "a,b" split on ",", dp = 2, so
            ' ps becomes 0 + 2 + 1 - 1 = 2, leaving "b" as the last piece.
            ps = ps + dp + Dlm.Length - 1
        Loop

    End Sub

#End Region

#Region "ビット操作"

    ''' <summary>
    ''' Builds a Len-character string of 0s and 1s from the low Len bits of Var, testing one bit per
    ''' pass with a mask that doubles each time.
    ''' </summary>
    Public Function LongToBit(ByVal Var As Long, ByVal Len As Integer) As String
        'Var ビット列に変換したい整数
        'Len 必要なビット幅

        Dim i As Integer
        Dim H As Long
        Dim Mask As Long
        ' Bit has Len + 1 slots; slot 0 is never written and only slots 1 to Len are returned.
        Dim Bit(Len) As Char

        Mask = 1
        For i = 1 To Len
            H = Var And Mask
            If H = 0 Then
                Bit(i) = "0"c
            Else
                Bit(i) = "1"c
            End If
            Mask = Mask << 1
        Next i

        ' The least significant bit comes first: Var = 1 with Len = 4 gives "1000".
        Return New String(Bit, 1, Len)

    End Function

#End Region

#Region "バイト数"

    '文字列のバイト数を返す - マルチバイト文字
    Public Function LenB(ByVal [str] As String) As Integer
        'Str 文字列

        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount([str])

    End Function

    '文字列の先頭nバイトの取得 - マルチバイト文字
    Public Function LeftB(ByVal [str] As String, ByVal ByteLen As Integer) As String
        'Str 文字列
        'ByteLen (先頭から取得する)バイト数

        Dim sjis_enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        ' Decodes only the first ByteLen bytes of the Shift_JIS encoding; a ByteLen above the
        ' encoded length makes GetString throw.
        Return sjis_enc.GetString(sjis_enc.GetBytes([str]), 0, ByteLen)

    End Function

    '文字列の末尾nバイトの取得 - マルチバイト文字
    Public Function RightB(ByVal [str] As String, ByVal ByteLen As Integer) As String
        'Str 文字列
        'ByteLen (末尾から取得する)バイト数

        Dim sjis_enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        ' The offset is the total byte count minus ByteLen, so "abc" with ByteLen 2 starts at byte
        ' 1 and returns "bc"; a ByteLen above the byte count gives a negative offset and GetString
        ' throws.
        Return sjis_enc.GetString(sjis_enc.GetBytes([str]), sjis_enc.GetByteCount([str]) - ByteLen, ByteLen)

    End Function

    '文字列の任意の位置の文字列を取得
    Public Function MidB(ByVal [str] As String, ByVal Start As Integer, ByVal ByteLen As Integer) As String
        'Str 文字列
        'Start 開始位置
        'ByteLen 取得バイト数

        Dim sjis_enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        ' Start is 1-based, hence Start - 1 as the byte offset: MidB("abcd", 2, 2) returns "bc".
        Return sjis_enc.GetString(sjis_enc.GetBytes([str]), Start - 1, ByteLen)

    End Function

    '文字のバイト数を返す - ANK文字は1バイト、それ以外は2バイトとして数える
    Public Function LenC(ByVal Cha As Char) As Integer

        Dim i As Integer

        ' This is one UTF-16 code unit; the two units of a surrogate pair are weighed separately,
        ' so such a pair counts as 4.
        i = System.Convert.ToInt32(Cha)
        If i = 63 Then
            If Cha = "?"c Then
                Return 1    'ANK
            Else
                Return 2
            End If
        ElseIf (i >= 0 AndAlso i <= 255) OrElse (i >= &HFF61 AndAlso i <= &HFF9F) Then
            Return 1        'ANK
        Else
            Return 2        '全角
        End If

    End Function

    '文字列のバイト数を返す - ANK文字は1バイト、それ以外は2バイトとして数える
    Public Function LenA(ByVal [str] As String) As Integer
        'Str 文字列

        Dim i As Integer
        Dim Cnt As Integer = 0

        ' Sums LenC over every char, so "aあ" measures 1 + 2 = 3 and an empty string measures 0.
        For i = 0 To [str].Length - 1
            Cnt = Cnt + LenC([str].Chars(i))
        Next

        Return Cnt

    End Function

    '文字列の先頭バイトを返す - ANK文字は1バイト、それ以外は2バイトとして数える
    Public Function LeftA(ByVal [str] As String, ByVal ByteLen As Integer) As String
        'Str 文字列
        'ByteLen 取得バイト数

        Dim i As Integer
        Dim C As Integer
        Dim Cnt As Integer = 0

        ' A zero or negative budget returns an empty string before the loop.
        If ByteLen < 1 Then
            Return ""
        End If

        For i = 0 To [str].Length - 1
            C = LenC([str].Chars(i))
            ' Stops before the first char that would push the total past ByteLen, so a two-byte
            ' char is never split and the result can fall one byte short: LeftA("aあb", 2) returns
            ' "a".
            If Cnt + C > ByteLen Then
                Return [str].Substring(0, i)
            End If
            Cnt = Cnt + C
        Next

        ' Reached only when the whole string fits within ByteLen.
        Return [str]

    End Function

    '文字列の末尾バイトを返す - ANK文字は1バイト、それ以外は2バイトとして数える
    Public Function RightA(ByVal [str] As String, ByVal ByteLen As Integer) As String
        'Str 文字列
        'ByteLen 取得バイト数

        Dim i, C, Cnt, L As Integer

        If ByteLen < 1 Then
            Return ""
        End If

        Cnt = 0
        L = 0
        ' Walks backward from the last char, with L counting the chars already kept from the end.
        For i = [str].Length - 1 To 0 Step -1
            C = LenC([str].Chars(i))
            If Cnt + C > ByteLen Then
                ' i is the first char that does not fit, so the kept tail starts at i + 1:
                ' RightA("aあb", 2) keeps "b", then "あ" would make 3, so "b" is returned.
                Return [str].Substring(i + 1, L)
            End If
            Cnt = Cnt + C
            L = L + 1
        Next


        Return [str]

    End Function

    '文字列の任意の位置からのバイト文字列 - ANK文字は1バイト、それ以外は2バイトとして数える
    Public Function MidA(ByVal [str] As String, ByVal Start As Integer, ByVal ByteLen As Integer) As String
        'Str 文字列
        'Start 開始バイト位置
        'ByteLen 取得バイト数

        Dim i As Integer
        Dim C As Integer
        ' Ptr stays -1 until the first char inside the window is found; Len counts chars taken
        ' from there, Pos is the byte offset where char i starts, and LPos is the bytes used so
        ' far within the window.
        Dim Ptr As Integer = -1
        Dim Len As Integer
        Dim Pos As Integer = 0
        Dim LPos As Integer

        If ByteLen < 1 Then
            Return ""
        End If

        LPos = 0
        Len = 0
        For i = 0 To [str].Length - 1
            C = LenC([str].Chars(i))    'この文字のバイト数
            ' Start is a 0-based byte offset, unlike MidB: a char enters once its bytes reach past
            ' Start, which includes a two-byte char whose second byte sits at Start. MidA("abcd",
            ' 1, 2) returns "bc", as MidB("abcd", 2, 2) does.
            If Pos + C > Start Then
                If Ptr = -1 Then
                    Ptr = i
                    ' LPos starts at Pos - Start, which is -1 for a straddling char, so only its
                    ' bytes from Start on count against ByteLen.
                    LPos = Pos - Start
                End If

                ' Trace MidA("aあb", 2, 2): "a" ends before byte 2, "あ" straddles it with LPos -1 +
                ' 2 = 1, "b" brings LPos to 2 without exceeding the budget, and the result is
                ' "あb".
                If LPos + C > ByteLen Then
                    Return [str].Substring(Ptr, Len)
                End If
                Len = Len + 1
                LPos = LPos + C

            End If
            Pos = Pos + C
        Next

        '開始バイト位置が文字列を超えている
        If Ptr = -1 Then
            Return ""
        End If

        ' The window ran to the end of the string without filling ByteLen, so everything from Ptr
        ' is returned.
        Return [str].Substring(Ptr, Len)

    End Function

    '文字列の任意の位置からのバイト文字列 - 開始位置がキャリッジリターンと改行の間なら改行の次の文字から始める
    Public Function MidA2(ByVal [str] As String, ByVal Start As Integer, ByVal ByteLen As Integer) As String
        'Str 文字列
        'Start 開始バイト位置
        'ByteLen 取得バイト数

        Dim i As Integer
        Dim C As Integer
        Dim Ptr As Integer = -1
        Dim Len As Integer
        Dim Pos As Integer = 0
        Dim LPos As Integer
        Dim WChar As Char   'ワーキング
        ' PChar starts as the default char, so a line feed that is the very first char of the
        ' string is not skipped.
        Dim PChar As Char   '直前の文字(キャリッジリターン検出用)

        If ByteLen < 1 Then
            Return ""
        End If

        LPos = 0
        Len = 0
        For i = 0 To [str].Length - 1
            WChar = [str].Chars(i)  'この文字
            C = LenC(WChar)         'この文字のバイト数
            If Pos + C > Start Then
                If Ptr = -1 Then
                    ' Only a line feed that would become the first char and directly follows a
                    ' carriage return is skipped; a start that lands on the carriage return itself
                    ' keeps the pair.
                    If PChar <> System.Convert.ToChar(13) OrElse WChar <> System.Convert.ToChar(10) Then    'キャリッジリターンの後が改行ならその次の行から始める
                        ' After a skipped line feed, the next char gets LPos = 1, so the skipped
                        ' byte still counts against ByteLen: "ab", CR, LF, "cd" with Start 3 and
                        ' ByteLen 2 returns only "c".
                        Ptr = i
                        LPos = Pos - Start
                    End If
                End If

                ' Chars before the start, including a skipped line feed, are never added to Len.
                If Ptr <> -1 Then
                    If LPos + C > ByteLen Then
                        Return [str].Substring(Ptr, Len)
                    End If
                    Len = Len + 1
                    LPos = LPos + C
                End If

            End If
            Pos = Pos + C
            ' PChar records every char, inside the window or not, so the carriage-return test
            ' always sees the true predecessor.
            PChar = WChar
        Next

        '開始バイト位置が文字列を超えている
        If Ptr = -1 Then
            Return ""
        End If

        Return [str].Substring(Ptr, Len)

    End Function

#End Region

#Region "文字列"

    '文字列が空白か
    Public Function IsBlank(ByVal [Str] As String) As Boolean
        'Str 文字列

        Return [Str].Trim.Equals("")

    End Function

    '対象文字列の含まれる個数を返す
    Public Function CountStr(ByVal StrA As String, ByVal StrB As String) As Integer

        Dim CP As Integer           'カレント位置カウンタ
        Dim CNT As Integer          '一致した数のカウンタ
        Dim Len As Integer          '文字数

        '文字長を取得
        Len = StrA.Length

        'エラーチェック
        If Len = 0 Then
            ' An empty StrA counts 0 before IndexOf is ever called.
            Return 0
        End If

        CP = 0      'カレント位置を初期化
        CNT = 0     '一致した数を初期化

        'ループして位置及び一致した数を取得
        Do
            CP = StrA.IndexOf(StrB, CP)

            If CP = -1 Then
                Exit Do
            Else
                ' Resuming one char past a match's start counts overlapping matches: "aaa" holds
                ' "aa" twice, at 0 and 1. An empty StrB matches at every index, so it counts
                ' StrA.Length.
                CP = CP + 1
                CNT = CNT + 1
            End If
        Loop While CP < Len

        Return CNT
        
    End Function

    ''' <summary>
    ''' Runs the same search as CountStr and also records where each match starts.
    ''' </summary>
    Public Sub CountStrEx(ByVal StrA As String, ByVal StrB As String, ByRef Pos() As Integer, ByRef nPos As Integer)

        Dim CP As Integer           'カレント位置カウンタ
        Dim CNT As Integer          '一致した数のカウンタ
        Dim Len As Integer          '文字数

        ' Pos(0) is never filled; matches go from Pos(1) to Pos(nPos), so an empty StrA or no
        ' match leaves only the unused slot and nPos = 0.
        ReDim Pos(0)
        nPos = 0

        '文字長を取得
        Len = StrA.Length

        'エラーチェック
        If Len = 0 Then
            Exit Sub
        End If

        CP = 0      'カレント位置を初期化
        CNT = 0     '一致した数を初期化

        'ループして位置及び一致した数を取得
        Do
            CP = StrA.IndexOf(StrB, CP)

            If CP = -1 Then
                Exit Do
            Else
                CP = CP + 1
                CNT = CNT + 1
                ReDim Preserve Pos(CNT)
                ' The stored value is CP after the + 1, which is the match's 1-based position:
                ' "aaa" with "aa" gives Pos(1) = 1 and Pos(2) = 2.
                Pos(CNT) = CP
            End If
        Loop While CP < Len

        nPos = CNT
        
    End Sub

    'Nullを取り除く
    Public Function TrimNulls(ByVal [Str] As String) As String
        '[Str] 文字列

        Dim CP As Integer           'カレント位置カウンタ

        CP = [Str].IndexOf(System.Convert.ToChar(0))

        If CP = -1 Then
            Return [Str]
        End If

        ' Everything from the first NUL on is dropped, even non-NUL text after it: "ab", NUL, "cd"
        ' gives "ab".
        Return [Str].Substring(0, CP)

    End Function

    '文字列異なる先頭位置を返す 0…異なる文字がない場合・異なる先頭位置はの先頭位置は１オリジン
    Public Function StrDiff(ByVal StrA As String, ByVal StrB As String) As Integer

        Dim i As Integer
        Dim Diff As Integer
        Dim ALen As Integer
        Dim BLen As Integer
        Dim MinLen As Integer

        '文字長を取得
        ALen = StrA.Length
        BLen = StrB.Length

        '最小値を計算
        MinLen = Math.Min(ALen, BLen)

        ' This default covers the case where no compared char differs: 0 for equal lengths,
        ' otherwise one past the shorter length, so "ab" against "abc" gives 3.
        If ALen = BLen Then
            Diff = 0            '文字列大小は等しい場合は０にする
        Else
            Diff = MinLen + 1   '文字列大小は等しくない場合は小さい方を優先する
        End If

        'ループして比較
        For i = 0 To MinLen - 1
            If StrA.Chars(i) <> StrB.Chars(i) Then
                ' A real mismatch overrides the default with its 1-based index: "abc" against
                ' "abd" gives 3.
                Diff = i + 1
                Exit For
            End If
        Next

        Return Diff
        
    End Function

    'Punc文字列の連結を取り除く
    Public Function PreSplit(ByVal [Str] As String, ByVal Punc As Char) As String
        'Str 対象文字列
        'Punc 連結を取り除く文字

        Dim i As Integer
        Dim c As Char
        Dim prevWasPunc As Boolean
        Dim sb As StringBuilder

        sb = New StringBuilder
        prevWasPunc = False
        For i = 0 To [Str].Length - 1
            c = [Str].Chars(i)
            ' Collapses each run of Punc to its first occurrence: "a,,,b" with "," gives "a,b". A
            ' single leading or trailing Punc is kept, so a later split on Punc still yields empty
            ' end pieces but no empty middle ones.
            If c = Punc Then
                If prevWasPunc = False Then
                    sb.Append(c)
                    prevWasPunc = True
                End If
            Else
                prevWasPunc = False
                sb.Append(c)
            End If
        Next

        Return sb.ToString

    End Function

    'CSVからタブ区切りに変換
    Public Function CsvToTab(ByVal [Str] As String) As String
        'Str 文字列

        Dim i As Integer
        Dim c As Char
        Dim inQuotes As Boolean
        Dim sb As StringBuilder

        sb = New StringBuilder
        inQuotes = False
        For i = 0 To [Str].Length - 1
            c = [Str].Chars(i)
            ' Quote chars toggle the in-field state and are themselves dropped, so a doubled quote
            ' toggles twice and vanishes: x""y inside quotes yields xy.
            If c = """"c Then
                inQuotes = Not inQuotes
            ElseIf inQuotes = False AndAlso c = ","c Then
                sb.Append(System.Convert.ToChar(9))
            Else
                sb.Append(c)
            End If
        Next

        Return sb.ToString

    End Function

#Region "アライン"

    '文字列のアライン
    Public Function PaddStr(ByVal [Str] As String, ByVal MaxByte As Integer, ByVal Alin As Long) As String
        'Str 対象文字列
        'MaxByte 対象バイト数
        'Alin アライン(1:右詰, 0:左詰)

        Dim Len As Integer

        ' Width is measured with LenA, so a two-byte char takes two columns.
        Len = LenA([Str])

        Select Case Len
            Case Is < MaxByte
                ' Alin 0 pads on the right (left-justified); any other value pads on the left:
                ' "ab" with MaxByte 5 and Alin 1 gives three spaces then "ab".
                If Alin = 0 Then
                    Return [Str] & New String(" "c, MaxByte - Len)
                Else
                    Return New String(" "c, MaxByte - Len) & [Str]
                End If

            Case MaxByte
                Return [Str]

            Case Else
                ' Truncation goes through LeftA, which can stop one byte short before a two-byte
                ' char; that gap is filled by a trailing space whatever Alin is: "aあ" with MaxByte
                ' 2 gives "a" plus one space.
                [Str] = LeftA([Str], MaxByte)
                Len = LenA([Str])
                If Len = MaxByte Then
                    Return [Str]
                Else
                    Return [Str] & New String(" "c, MaxByte - Len)
                End If

        End Select
    End Function

#End Region

#End Region

#Region "変換"

    'Stringを数字にパースしてから数字に変換
    Public Function atoi(ByVal [Str] As String) As Integer
        '[Str] 文字列
        Return Integer.Parse(NumberStr([Str]))
    End Function


    'Stringを数字にパースしてから数字に変換
    Public Function atol(ByVal [Str] As String) As Long
        '[Str] 文字列
        Return Long.Parse(NumberStr([Str]))
    End Function


    'Stringを数字にパースしてから数字に変換
    Public Function atof(ByVal [Str] As String) As Single
        '[Str] 文字列
        Return Single.Parse(NumberStr2([Str]))
    End Function


    'Stringを数字にパースしてから数字に変換
    Public Function atod(ByVal [Str] As String) As Double
        '[Str] 文字列
        Return Double.Parse(NumberStr2([Str]))
    End Function


    ''' <summary>
    ''' Reduces text to an integer string for atoi and atol. ASCII and fullwidth digits are
    ''' accepted, as are commas after the first digit and a minus before or after the digits, while
    ''' digits after a decimal point are dropped. Text that breaks these rules, and empty or
    ''' whitespace-only text, returns "0".
    ''' </summary>
    Public Function NumberStr(ByVal [Str] As String) As String
        Dim i As Integer
        Dim ch As Char
        Dim sign As String = ""
        Dim sb As New StringBuilder
        Dim stFig As Boolean = True '成否
        Dim stDig As Boolean = False    '数字側が有効か
        Dim stSig As Boolean = False    '符号側が有効か
        ' stSpc marks a space seen after digits; like stSig it makes any later digit fail, so "1
        ' 2" returns "0".
        Dim stSpc As Boolean = False
        Dim stDot As Boolean = False    'ドット

        '空文字の場合は直ちに０を返す
        If [Str].Trim.Length = 0 Then Return "0"

        For i = 0 To [Str].Length - 1
            ch = [Str].Chars(i)
            Select Case ch
                Case "0"c To "9"c   '0～9
                    If stSig Or stSpc Then stFig = False : Exit For
                    ' After the decimal point digits are checked but not kept, which truncates the
                    ' value: "1,234.56" returns "1234".
                    If Not stDot Then sb.Append(ch)
                    stDig = True
                Case "０"c To "９"c   '０～９
                    If stSig Or stSpc Then stFig = False : Exit For
                    ' Subtracting 65248 maps a fullwidth digit to its ASCII digit: "５" (code
                    ' 65301) becomes "5" (code 53).
                    If Not stDot Then sb.Append(System.Convert.ToChar(System.Convert.ToInt32(ch) - 65248))
                    stDig = True
                Case "-"c, "－"c    'マイナス
                    If stSig Then stFig = False : Exit For
                    ' A minus after digits acts as a trailing sign, so "123-" returns "-123"; any
                    ' further minus or digit then fails.
                    If stDig Then stSig = True
                    sign = "-"
                Case "+"c, "＋"c
                    ' A plus is accepted but never written; after digits it also closes the
                    ' number.
                    If stDig Then stSig = True
                Case " "c, "　"c
                    If stDig Then stSpc = True
                Case "."c, "．"c
                    ' A point before any digit, or a second point, fails, so ".5" returns "0".
                    If stDot Or Not stDig Then stFig = False : Exit For
                    stDot = True
                Case ","c, "，"c
                    If stDig Then  '数字が有効なときはカンマを無視する
                        Continue For
                    Else
                        stFig = False : Exit For
                    End If
                Case Else
                    stFig = False : Exit For
            End Select
        Next

        If stFig = True Then
            Return sign & sb.ToString
        Else
            Return "0"
        End If

    End Function

    'Stringを数字にパースして数値文字列を生成
    Public Function NumberStr2(ByVal [Str] As String) As String
        ' Unlike NumberStr, this version keeps fraction digits and the point, lets a point come
        ' before any digit, and accepts one exponent letter, for atof and atod.
        Dim PreChar As Char    'パース済みの直前の文字(指数(e,E,d,D)の符号(+,-)処理用)
        Dim i As Integer
        Dim ch As Char
        Dim sign As String = ""
        Dim sb As New StringBuilder
        Dim stFig As Boolean = True '成否
        Dim stDig As Boolean = False    '数字側が有効か
        Dim stSig As Boolean = False    '符号側が有効か
        Dim stSpc As Boolean = False
        Dim stDot As Boolean = False    'ドット
        Dim stExp As Boolean = False    '指数

        '空文字の場合は直ちに０を返す
        If [Str].Trim.Length = 0 Then Return "0"

        For i = 0 To [Str].Length - 1
            ch = [Str].Chars(i)
            Select Case ch
                Case "0"c To "9"c   '0～9
                    If stSig Or stSpc Then stFig = False : Exit For
                    sb.Append(ch)
                    stDig = True
                Case "０"c To "９"c   '０～９
                    If stSig Or stSpc Then stFig = False : Exit For
                    ch = System.Convert.ToChar(System.Convert.ToInt32(ch) - 65248)
                    sb.Append(ch)
                    stDig = True
                Case "-"c, "－"c    'マイナス
                    If stSig Then stFig = False : Exit For
                    ' PreChar holds the normalized previous char, so a minus right after any
                    ' exponent letter is written into the exponent: "1.5E-3" gives "1.5e-3".
                    ' Elsewhere it sets the leading or trailing sign as in NumberStr.
                    If PreChar = "e"c Then  '指数の場合
                        ch = "-"c
                        sb.Append(ch)
                    Else
                        If stDig Then stSig = True
                        sign = "-"
                    End If
                Case "+"c, "＋"c
                    ' A plus right after the exponent letter is dropped, so "12E+3" gives "12e3".
                    If PreChar <> "e"c Then  '指数の場合は何もしない
                        If stDig Then stSig = True
                    End If
                Case " "c, "　"c
                    If stDig Then stSpc = True
                Case "."c, "．"c
                    ' Only a second point fails; ".5" passes through as ".5".
                    If stDot Then stFig = False : Exit For
                    ch = "."c
                    sb.Append(ch)
                    stDot = True
                Case "e"c, "ｅ"c, "E"c, "Ｅ"c, "d"c, "ｄ"c, "D"c, "Ｄ"c
                    ' Every exponent letter, fullwidth ones included, is written as "e"; it needs
                    ' a digit before it and may appear only once.
                    If stExp Or Not stDig Then stFig = False : Exit For
                    ch = "e"c
                    sb.Append(ch)
                    stExp = True
                Case ","c, "，"c
                    If Not stDig Then  '数字が有効なときはカンマを無視する
                        stFig = False : Exit For
                    End If
                Case Else
                    stFig = False : Exit For
            End Select

            ' PreChar stores ch after normalization, which lets the sign tests compare against "e"
            ' alone.
            PreChar = ch

        Next

        If stFig = True Then
            Return sign & sb.ToString
        Else
            Return "0"
        End If

    End Function

    ''' <summary>
    ''' Right-aligns Value's decimal text in Leng columns with leading spaces; text longer than
    ''' Leng, minus sign included, becomes Leng asterisks: itoa(42, 5) gives three spaces then "42",
    ''' and itoa(12345, 3) gives "***".
    ''' </summary>
    Public Function itoa(ByVal Value As Integer, ByVal Leng As Integer) As String
        Dim Str As String
        Dim s As Integer

        Str = Value.ToString
        s = Str.Length

        'エラーチェック
        If s < Leng Then                                      '指定長以下の場合
            Return Str.PadLeft(Leng)                          '右スペースパディング
        ElseIf s = Leng Then
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Works like itoa, for a Long.
    ''' </summary>
    Public Function ltoa(ByVal Value As Long, ByVal Leng As Integer) As String
        Dim Str As String
        Dim s As Integer

        Str = Value.ToString
        s = Str.Length

        'エラーチェック
        If s < Leng Then                                      '指定長以下の場合
            Return Str.PadLeft(Leng)                          '右スペースパディング
        ElseIf s = Leng Then
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Works like itoa, except that zero is shown as blanks: itob(0, 3) gives three spaces.
    ''' </summary>
    Public Function itob(ByVal Value As Integer, ByVal Leng As Integer) As String
        Dim Str As String
        Dim s As Integer

        If Value = 0 Then
            Str = " "
        Else
            Str = Value.ToString
        End If
        s = Str.Length

        'エラーチェック
        If s < Leng Then                                      '指定長以下の場合
            Return Str.PadLeft(Leng)                          '右スペースパディング
        ElseIf s = Leng Then
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Long counterpart of itob, with zero likewise shown as blanks.
    ''' </summary>
    Public Function ltob(ByVal Value As Long, ByVal Leng As Integer) As String
        Dim Str As String
        Dim s As Integer

        If Value = 0 Then
            Str = " "
        Else
            Str = Value.ToString
        End If
        s = Str.Length

        'エラーチェック
        If s < Leng Then                                      '指定長以下の場合
            Return Str.PadLeft(Leng)                          '右スペースパディング
        ElseIf s = Leng Then
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Zero-pads to Leng digits with the "D" format; the minus sign is extra, so itoz(-5, 3)
    ''' formats as "-005", four chars, and returns "***".
    ''' </summary>
    Public Function itoz(ByVal Value As Integer, ByVal Leng As Integer) As String
        Dim Str As String
        Dim s As Integer

        Str = Value.ToString("D" & Leng.ToString)
        s = Str.Length

        'エラーチェック
        If s <= Leng Then                                     '指定長以下の場合
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Long counterpart of itoz, with the same overflow to asterisks.
    ''' </summary>
    Public Function ltoz(ByVal Value As Long, ByVal Leng As Integer) As String
        Dim Str As String
        Dim s As Integer

        Str = Value.ToString("D" & Leng.ToString)
        s = Str.Length

        'エラーチェック
        If s <= Leng Then                                     '指定長以下の場合
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Formats Value with Lend decimals using "F", which rounds and uses the current culture's
    ''' decimal separator, then right-aligns in Leng columns: ftoa(3.14159, 6, 2) gives two spaces
    ''' then "3.14". Leng must exceed Lend, or asterisks come back at once.
    ''' </summary>
    Public Function ftoa(ByVal Value As Single, ByVal Leng As Integer, ByVal Lend As Integer) As String
        Dim Str As String
        Dim s As Integer

        '上位桁数が桁数を上まわる場合
        If Leng <= Lend Then
            Return New String(CChar("*"), Leng)               'エラー
        End If

        Str = Value.ToString("F" & Lend.ToString)
        s = Str.Length

        'エラーチェック
        If s < Leng Then                                      '指定長以下の場合
            Return Str.PadLeft(Leng)                          '右スペースパディング
        ElseIf s = Leng Then
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

    ''' <summary>
    ''' Double counterpart of ftoa, with the same rounding, alignment and asterisk rules.
    ''' </summary>
    Public Function dtoa(ByVal Value As Double, ByVal Leng As Integer, ByVal Lend As Integer) As String
        Dim Str As String
        Dim s As Integer

        '上位桁数が桁数を上まわる場合
        If Leng <= Lend Then
            Return New String(CChar("*"), Leng)               'エラー
        End If

        Str = Value.ToString("F" & Lend.ToString)
        s = Str.Length

        'エラーチェック
        If s < Leng Then                                      '指定長以下の場合
            Return Str.PadLeft(Leng)                          '右スペースパディング
        ElseIf s = Leng Then
            Return Str
        Else                                                  '指定長を超える場合
            Return New String(CChar("*"), Leng)               'エラー
        End If

    End Function

#End Region

#Region "削除"

    'ターゲットの文字列をすべて消す
    Public Function DelStr(ByVal [Str] As String, ByVal Target As String) As String
        ' Removes every occurrence; String.Replace rejects an empty Target with an exception.
        Return [Str].Replace(Target, "")
    End Function


    'ターゲットの文字列が末尾に一致するならそれを消す
    Public Function DelStrLast(ByVal [Str] As String, ByVal Target As String) As String
        'Str 対象文字列
        'Target 検出文字列

        Dim Len1 As Integer
        Dim Len2 As Integer

        '後方一致しない場合
        If [Str].EndsWith(Target) = False Then
            Return [Str]
        End If

        Len1 = [Str].Length
        Len2 = Target.Length

        ' Only one trailing copy goes: "a.txt.txt" with ".txt" gives "a.txt".
        Return [Str].Remove(Len1 - Len2, Len2)

    End Function

    'ターゲットの文字列が末尾に一致するならそれ及びその先頭に連なる数字類を消す
    Public Function DelStrLast2(ByVal [Str] As String, ByVal Target As String) As String
        'Str 対象文字列
        'Target 検出文字列

        Dim CLen As Integer
        Dim St As Integer
        Dim Len2 As Integer
        Dim C As Char

        '後方一致しない場合
        If [Str].EndsWith(Target) = False Then
            Return [Str]
        End If

        CLen = [Str].Length
        Len2 = Target.Length
        ' St is the index just before Target; the scan widens the removal leftward over digits and
        ' the fullwidth point, and takes the whole prefix if it is all such chars.
        St = CLen - Len2 - 1

        For i As Integer = St To 0 Step -1
            C = [Str].Chars(i)
            ' Char.IsDigit accepts any Unicode decimal digit, fullwidth ones included, but the
            ' ASCII point is not in the set: "size12cm" with "cm" gives "size", while "1.5cm"
            ' gives "1.".
            If Char.IsDigit(C) OrElse C = "．"c Then
                Len2 = Len2 + 1
            Else
                Exit For
            End If
        Next

        Return [Str].Remove(CLen - Len2, Len2)

    End Function

    'ターゲットの文字列が最初に現れるところまでを消す
    Public Function DelStrLeft(ByVal [Str] As String, ByVal Target As String) As String
        'Str 対象文字列
        'Target 検出文字列

        Dim CP As Integer

        CP = [Str].IndexOf(Target)
        If CP = -1 Then
            Return [Str]
        End If

        ' Text before the first Target is removed and Target itself is kept: "key=val" with "="
        ' gives "=val".
        Return [Str].Remove(0, CP)

    End Function

    'ターゲットの文字列が最初に現れるところから末尾までを消す
    Public Function DelStrRight(ByVal [Str] As String, ByVal Target As String) As String
        'Str 対象文字列
        'Target 検出文字列

        Dim CP As Integer

        CP = [Str].IndexOf(Target)
        If CP = -1 Then
            Return [Str]
        End If

        ' Target and everything after it go: "key=val" gives "key".
        Return [Str].Substring(0, CP)

    End Function

    'LStrからRStrまでを消す
    Public Function DelStrRange(ByVal [Str] As String, ByVal LStr As String, ByVal RStr As String) As String
        'Str 対象文字列
        'LStr 検出開始文字列
        'RStr 検出終了文字列

        Dim CP1 As Integer
        Dim CP2 As Integer

        ' Only the first LStr, and the first RStr after it, are used, so one call removes one
        ' range: "a(b)c(d)" gives "ac(d)".
        CP1 = [Str].IndexOf(LStr)
        If CP1 = -1 Then
            Return [Str]
        End If

        ' RStr is searched from just past LStr, so LStr's own characters cannot also serve as the
        ' RStr.
        CP2 = [Str].IndexOf(RStr, CP1 + LStr.Length)
        If CP2 = -1 Then
            Return [Str]
        End If

        ' Removal runs from LStr's start through RStr's end: "a(bc)d" with "(" and ")" gives "ad".
        Return [Str].Remove(CP1, CP2 - CP1 + RStr.Length)

    End Function

#End Region

#Region "取得"

    'LStrからRStrまでの文字列を取得
    Public Function GetStrRange(ByVal [Str] As String, ByVal LStr As String, ByVal RStr As String) As String
        'Str 対象文字列
        'LStr 検出開始文字列
        'RStr 検出終了文字列

        Dim CP1 As Integer
        Dim CP2 As Integer

        CP1 = [Str].IndexOf(LStr)
        If CP1 = -1 Then
            Return ""
        End If

        ' Markers do not nest: "(a(b)c)" returns "a(b", since the first ")" after the opening "("
        ' ends the range.
        CP2 = [Str].IndexOf(RStr, CP1 + LStr.Length)
        If CP2 = -1 Then
            Return ""
        End If

        ' This is the text between the markers, both excluded: "a(bc)d" gives "bc". A missing
        ' marker also gives "".
        Return [Str].Substring(CP1 + LStr.Length, CP2 - CP1 - LStr.Length)

    End Function

#End Region

#Region "比較"

    '二つの文字列の類似性を返す
    Public Function WordSimilar(ByVal StrA As String, ByVal StrB As String) As Double

        'StrA 判定する文字列1
        'StrB 判定する文字列2
        '戻り値=類似率

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim wordA() As String
        Dim wordB() As String
        Dim aLen As Integer
        Dim bLen As Integer
        Dim lenMul As Integer
        Dim painting(,) As Byte
        Dim count As Integer

        'それぞれの文字を配列に格納
        aLen = StrA.Length
        bLen = StrB.Length
        lenMul = aLen * bLen
        ' An empty string on either side returns 0 before the grid is built.
        If lenMul < 1 Then
            Return 0
        End If

        ' wordA, wordB and painting are 1-based; row and column 0 stay unused.
        ReDim wordA(aLen)
        ReDim wordB(bLen)
        ReDim painting(aLen, bLen)
        For i = 1 To aLen
            wordA(i) = StrA.Substring(i - 1, 1)
        Next
        For i = 1 To bLen
            wordB(i) = StrB.Substring(i - 1, 1)
        Next

        '同じ文字なら１を、違っていたら０を代入
        For i = 1 To aLen
            For j = 1 To bLen
                ' String.Compare with True ignores case under the current culture, so "A" matches
                ' "a".
                If String.Compare(wordA(i), wordB(j), True) = 0 Then
                    painting(i, j) = 1
                Else
                    painting(i, j) = 0
                End If
            Next
        Next

        '斜め右方向に１が続く場合、その終点を２にする
        'ただし、終点が抜かされてない場合
        For i = 1 To aLen
            For j = 1 To bLen
                ' For each matching cell, every earlier match on the same diagonal, k steps
                ' up-left, marks the other two corners of the square they span with 2, unless
                ' those corners already hold a match. For "ab" against "ab", cell (2,2) sees
                ' (1,1), so (2,1) and (1,2) become 2.
                If painting(i, j) = 1 Then
                    For k = 1 To Math.Min(i, j) - 1
                        If painting(i - k, j - k) = 1 Then
                            If painting(i, j - k) = 0 Then
                                painting(i, j - k) = 2
                            End If
                            If painting(i - k, j) = 0 Then
                                painting(i - k, j) = 2
                            End If
                        End If
                    Next
                End If
            Next
        Next

        '１の数をカウントする（終点も１と見なす）
        count = 0
        ' The base score is the share of cells marked 1 or 2: "ab" against "ab" fills all four
        ' cells for 100, while "ab" against "ba" marks only (1,2) and (2,1), giving 50.
        For i = 1 To aLen
            For j = 1 To bLen
                If painting(i, j) > 0 Then
                    count += 1
                End If
            Next
        Next

        '終点が抜かされていない場合は、加点する
        Select Case aLen
            ' When lengths differ and the longer string sorts after the shorter, half the cells
            ' outside the shorter string's square are added, rounded by Convert.ToInt32: "ab"
            ' against "abc" adds (6 - 4) / 2 = 1 to 4 marked cells, giving 5 / 6 * 100, about
            ' 83.3.
            Case Is < bLen
                If String.Compare(StrB, StrA, True) > 0 Then
                    count += System.Convert.ToInt32((lenMul - (aLen * aLen)) / 2)
                End If
            Case Is > bLen
                If String.Compare(StrA, StrB, True) > 0 Then
                    count += System.Convert.ToInt32((lenMul - (bLen * bLen)) / 2)
                End If
        End Select

        '答えを導く
        Return CDbl(count) / CDbl(lenMul) * 100

    End Function


#End Region

End Module
