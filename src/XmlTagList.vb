' Parses the text of XML-like tags into attribute parts, checks whether opening and closing tags
' pair up, and guesses the character encoding of raw bytes. FuncParseTags splits input into
' ClassTag items held in module-level lists and counts per-item errors from each item's attribute
' data. FuncCheckConsistencyXML then removes matched open/close pairs from that same list until no
' more can be removed. ClassTagAttribute walks attribute text character by character into name,
' equals and contents parts, and FuncCheckPartsOrder validates their sequence. ClassTagList builds
' the table of allowed tags, and ClassEncoding works on its own, picking an Encoding from a byte
' order mark or from byte statistics.
Imports System.Text
''' <summary>
''' Holds the parsed attribute parts of one tag: FuncParseElement fills listParts, then
''' FuncCheckPartsOrder turns each name, =, contents triple into a ClassSetAttributeAndContent.
''' </summary>
Public Class ClassTagAttribute
    Public intKinds As Integer
    ''' <summary>
    ''' Collects, one per occurrence, characters outside a quoted value that are not letters,
    ''' digits, whitespace, quotes, = or a tag end.
    ''' </summary>
    Public strErr As String
    Public strTagName As String
    Public hashTableTagName As New Hashtable

    ''' <summary>
    ''' Kind 0 marks a part not yet classified. While FuncParseElement runs, parts are only added,
    ''' so listParts.Last always has an element.
    ''' </summary>
    Public listParts As New List(Of ClassTagAttributeParts)
    Public flagCorrectPartsOrder As Boolean = False

    Public csTagIncludeElements As New ClassTagIncludeElements
    Public listCsSetAttributeAndContent As New List(Of ClassSetAttributeAndContent)

    ''' <summary>
    ''' Seeds listParts with one unclassified part so the first listParts.Last call in
    ''' FuncParseElement has something to read; Last on an empty list throws.
    ''' </summary>
    Sub New()
        Dim class1 As New ClassTagAttributeParts
        listParts.Add(class1)
    End Sub

    ''' <summary>
    ''' Consumes input from the front of text in place: a leading whitespace run is trimmed as a
    ''' whole, otherwise exactly one character is dropped. For example, "  a=" becomes "a=", and
    ''' "a=" becomes "=". Returns False once text is empty so callers stop looping. text must be
    ''' non-empty on entry, because text(0) is read first.
    ''' </summary>
    Function FuncOneCharErase(ByRef text As String) As Boolean
        If text(0) = vbTab Or Char.IsWhiteSpace(text(0)) Then
            text = text.TrimStart()
        Else
            text = Mid(text, 2)
        End If
        If text.Length <= 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks that parts run name, =, contents over and over, and records one
    ''' ClassSetAttributeAndContent per completed triple. A trailing unclassified part, left by a
    ''' closing quote, is dropped first. An empty part list passes with no attributes recorded.
    ''' </summary>
    Function FuncCheckPartsOrder() As Boolean
        Dim listCorrectOrder() As Integer
        If listParts.Last.intAttributeKinds = 0 Then
            listParts.RemoveAt(listParts.Count - 1)
        End If


        ' The expected sequence has Count+2 slots, more than the comparison loop reads, so
        ' indexing it by part position stays in range.
        ReDim listCorrectOrder(listParts.Count + 1)
        Dim currentKinds As Integer = 1 '1:attributename 2:=(equal) 3:contents

        ' Fills the pattern 1,2,3,1,2,3…; for five parts the expected kinds are 1,2,3,1,2.
        For i As Integer = 0 To listParts.Count
            listCorrectOrder(i) = currentKinds
            currentKinds += 1
            If currentKinds >= 4 Then
                currentKinds = 1
            End If
        Next

        ' Stops at the first mismatch. Triples before it have already been added to
        ' listCsSetAttributeAndContent, even though the flag then reports failure.
        For i As Integer = 0 To listParts.Count - 1
            If listCorrectOrder(i) <> listParts(i).intAttributeKinds Then
                flagCorrectPartsOrder = False
                Return False
            End If
            If listCorrectOrder(i) = 3 Then
                Dim aaa As New ClassSetAttributeAndContent
                aaa.strTagName = strTagName
                ' A 3 can only match at index 2 or later, because the expected sequence starts
                ' 1,2,3, so i-2 is always the name part of this triple.
                aaa.strAttributeName = listParts(i - 2).strAttriButePartsContents
                aaa.strContents = listParts(i).strAttriButePartsContents
                Call aaa.FuncCheckAll()
                listCsSetAttributeAndContent.Add(aaa)
            End If
        Next
        flagCorrectPartsOrder = True
        Return True
    End Function

    ''' <summary>
    ''' Scans attribute text one character at a time, deciding each character's role from the kind
    ''' of the last part. A quote opens or closes a value, and = outside a value adds an equals part
    ''' plus a fresh unclassified part. Letters and digits grow a name or value, and &gt; or /&gt;
    ''' ends the scan. Quote characters are never stored. Example a="x": the parts become name a, =,
    ''' contents x, then an empty part that FuncCheckPartsOrder removes. The return value is always
    ''' True; the real outcome is in flagCorrectPartsOrder.
    ''' </summary>
    Function FuncParseElement(ByVal text As String) As Boolean

        Dim text2 As String = text
        While text2.Length > 0
            ' Whitespace is trimmed before the part kind is examined, so spaces do not end a name
            ' and are not kept inside a quoted value: t="a b" yields the contents ab.
            If Char.IsWhiteSpace(text2(0)) Or text2(0) = vbTab Then
                '区切り文字毎に作成
                If Me.FuncOneCharErase(text2) Then
                    Continue While
                Else
                    Exit While
                End If
            End If


            If text2(0) = """"c Then
                '開始/終了

                If Me.listParts.Last.intAttributeKinds = 3 Then
                    '現在の区分がContensだった ->新しい属性の開始
                    Dim class1 As New ClassTagAttributeParts
                    ' This branch is taken by the quote that closes a value, which is why a
                    ' trailing empty part is normal after the last attribute.
                    Me.listParts.Add(class1)
                ElseIf Me.listParts.Last.intAttributeKinds = 1 Then
                    '要素名の後ろにスペースがなかった場合でも対応
                    Dim class1 As New ClassTagAttributeParts
                    ' For a"x" this produces name, contents with no = between them, which
                    ' FuncCheckPartsOrder rejects at the second part.
                    class1.intAttributeKinds = 3
                    Me.listParts.Add(class1)
                ElseIf Me.listParts.Last.intAttributeKinds = 0 Then
                    ' An opening quote, normally following the empty part pushed by =, turns that
                    ' part into contents.
                    Me.listParts.Last.intAttributeKinds = 3
                End If

            ElseIf text2(0) = "=" And Not (Me.listParts.Last.intAttributeKinds = 3) Then
                '属性名と属性値の間の=である
                Dim class1 As New ClassTagAttributeParts
                class1.intAttributeKinds = 2
                class1.strAttriButePartsContents = "="
                Me.listParts.Add(class1)
                ' The extra empty part lets the value that follows be classified by the next quote
                ' or letter, instead of extending the equals part.
                Me.listParts.Add(New ClassTagAttributeParts)


            ElseIf Char.IsLetterOrDigit(text2(0)) Then
                '英数と判断
                If Me.listParts.Last.intAttributeKinds = 0 Then
                    '開始の場合には属性名と判断する
                    Me.listParts.Last.intAttributeKinds = 1
                    Me.listParts.Last.strAttriButePartsContents &= text2(0)

                ElseIf Me.listParts.Last.intAttributeKinds = 1 Then
                    '属性名に文字を加える

                    Me.listParts.Last.strAttriButePartsContents &= text2(0)

                ElseIf Me.listParts.Last.intAttributeKinds = 2 Then

                ElseIf Me.listParts.Last.intAttributeKinds = 3 Then
                    '属性値に追加
                    Me.listParts.Last.strAttriButePartsContents &= text2(0)
                End If
            Else
                '終端判定
                If text2.Length >= 2 AndAlso text2(0) = "/" AndAlso text2(1) = ">" OrElse text2(0) = ">" Then
                    ' And binds before OrElse, so the test reads as (/ followed by >) or >. It
                    ' comes before the contents append, so > ends the scan even inside a quoted
                    ' value.
                    Exit While
                End If
                '上記に当てはまらない記号が出現(終端記号なしタグはない前提)
                If Me.listParts.Last.intAttributeKinds = 3 Then
                    '属性値に追加
                    Me.listParts.Last.strAttriButePartsContents &= text2(0)
                Else
                    Me.strErr &= text2(0)
                End If
                'Example:a=q sd>

            End If

            If Me.FuncOneCharErase(text2) = False Then
                Exit While
            End If
        End While

        ' For a=q sd> the parts are name a, =, name qsd, so the check fails at the third part,
        ' where contents is expected.
        Call FuncCheckPartsOrder()
        Return True
    End Function

End Class


''' <summary>
''' Describes one allowed attribute of a tag: its type code from the list in ClassTagList and its
''' length bounds.
''' </summary>
Public Class ClassTagElementsType
    Public strTagName, strElementName As String
    Public intType As Integer
    Public intMaxLength As Integer

    Public intMinLength As Integer


End Class

''' <summary>
''' Describes one allowed tag. hashTag maps an attribute name to its ClassTagElementsType. In the
''' table ClassTagList builds, flagYesNoElements is True for the tag whose hashTag has entries.
''' </summary>
Public Class ClassTagIncludeElements

    Public strTagName As String
    Public flagYesNoElements As Boolean
    Public hashTag As New Hashtable

    Sub New()

    End Sub


End Class


''' <summary>
''' Builds the fixed table of allowed tags in hashTag, keyed by tag name: TreeView with no attribute
''' entries, and node with its attribute descriptions.
''' </summary>
Public Class ClassTagList
    Public intCountTag As Integer
    Public listTag As New List(Of ClassTagIncludeElements)
    Public hashTag As New Hashtable
    Sub New()

        Dim array(2) As ClassTagIncludeElements
        For i As Integer = 0 To 1
            array(i) = New ClassTagIncludeElements
        Next
        array(0).strTagName = "TreeView"
        array(0).flagYesNoElements = False
        Dim arrayEl(5) As ClassTagElementsType
        For i As Integer = 0 To 4
            arrayEl(i) = New ClassTagElementsType
        Next
        array(1).strTagName = "node"
        array(1).flagYesNoElements = True

        'xml文書で使用できる変数の型
        '0 文字列型
        '1 真偽値型(1/0)
        '2 整数型
        arrayEl(0).strTagName = "node"
        arrayEl(0).strElementName = "text"
        arrayEl(0).intType = 0
        arrayEl(0).intMaxLength = 2048
        arrayEl(0).intMinLength = 0

        arrayEl(1).strTagName = "node"
        arrayEl(1).strElementName = "imageindex"
        arrayEl(1).intType = 2
        arrayEl(1).intMaxLength = 1
        arrayEl(1).intMinLength = 1

        arrayEl(2).strTagName = "node"
        arrayEl(2).strElementName = "tooltiptext"
        arrayEl(2).intType = 0
        arrayEl(2).intMaxLength = 2048
        arrayEl(2).intMinLength = 1

        arrayEl(3).strTagName = "node"
        arrayEl(3).strElementName = "name"
        arrayEl(3).intType = 0
        arrayEl(3).intMaxLength = 2048
        arrayEl(3).intMinLength = 0

        arrayEl(4).strTagName = "node"
        arrayEl(4).strElementName = "tag"
        arrayEl(4).intType = 0
        arrayEl(4).intMaxLength = 2048
        arrayEl(4).intMinLength = 0

        For i As Integer = 0 To 3
            ' Hashtable.Add throws on a duplicate key, so each element name must be unique within
            ' a tag.
            array(1).hashTag.Add(key:=arrayEl(i).strElementName, value:=arrayEl(i))
        Next


        Me.intCountTag = array.Count
        For i As Integer = 0 To 1
            ' Tag names must likewise be unique, or the constructor throws.
            Me.hashTag.Add(key:=array(i).strTagName, value:=array(i))
        Next


    End Sub

End Class

''' <summary>
''' Guesses a text encoding for raw bytes. Both functions return Nothing when they cannot decide, so
''' callers must check for it.
''' </summary>
Public Class ClassEncoding
    ''' <summary>
    ''' Returns an encoding matching a byte order mark at the start of bytes, or Nothing. Each
    ''' returned object reports that mark as its preamble, and the UTF-8 one also throws on invalid
    ''' bytes.
    ''' </summary>
    Public Shared Function DetectEncodingFromBOM(ByVal bytes As Byte()) As Encoding
        If bytes.Length < 2 Then
            Return Nothing
        End If

        If bytes(0) = &HFE AndAlso bytes(1) = &HFF Then
            'BigEndianUnicode
            Return New UnicodeEncoding(True, True)

        ElseIf bytes(0) = &HFF AndAlso bytes(1) = &HFE Then
            ' A UTF-32 little-endian mark begins with the same two bytes as UTF-16 little-endian,
            ' so the two zero bytes after it decide between them.
            If bytes.Length >= 4 AndAlso bytes(2) = 0 AndAlso bytes(3) = 0 Then
                'UTF-32LE
                Return New UTF32Encoding(False, True)
            Else
                'Unicode
                Return New UnicodeEncoding(False, True)
            End If

        ElseIf bytes.Length < 3 Then
            Return Nothing
        End If

        If bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then
            'UTF-8
            Return New UTF8Encoding(True, True)
        ElseIf bytes.Length < 4 Then
            Return Nothing
        End If

        If bytes(0) = 0 AndAlso bytes(1) = 0 AndAlso bytes(2) = &HFE AndAlso bytes(3) = &HFF Then
            'UTF-32BE
            Return New UTF32Encoding(True, True)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Guesses the encoding of text without a byte order mark through ordered tests: control bytes,
    ''' then pure 7-bit ASCII, then JIS escape sequences, then a vote among Shift-JIS, EUC and UTF-8
    ''' byte patterns. The first test that decides returns its result. Nothing means binary-looking
    ''' data or a tied vote. An empty array passes every loop untouched and is reported as ASCII.
    ''' </summary>
    Public Shared Function GetCode(ByVal bytes As Byte()) As Encoding
        Dim length As Integer = bytes.Length
        Dim byte1 As Byte
        Dim byte2 As Byte
        Dim byte3 As Byte
        Dim byte4 As Byte

        '制御文字・バイナリが含まれているか調べる
        Dim flagNonBom As Boolean = False

        Dim i As Integer

        For i = 0 To length - 1
            byte1 = bytes(i)
            ' Bytes 0–6, 127 and 255 count as non-text. A zero followed by a byte up to 127
            ' returns UTF-16 at once: 41 00 42 00 returns Unicode at the zero in position 1. Any
            ' other such byte leaves the whole buffer undecided.
            If byte1 <= 6 OrElse byte1 = 127 OrElse byte1 = 255 Then
                flagNonBom = True
                If byte1 = 0 AndAlso i < length - 1 AndAlso bytes(i + 1) <= 127 Then
                    'Unicode
                    Return Encoding.Unicode
                End If
            End If
        Next
        If flagNonBom Then
            Return Nothing
        End If

        Dim flagASCII As Boolean = True

        'ASCII Encodeing
        For i = 0 To length - 1
            byte1 = bytes(i)
            ' ESC is excluded from ASCII so that 7-bit JIS text, which relies on ESC sequences,
            ' falls through to the escape scan.
            If byte1 = &H1B OrElse 128 <= byte1 Then
                flagASCII = False
                Exit For
            End If
        Next

        If flagASCII Then
            Return Encoding.ASCII
        End If


        'JISだと思われる文字コードの取得

        'JISX0208 1990(JIS)
        'ESC $ @
        'JISX0208 1978(old JIS)
        'ESC $ B
        'JISX0201 Roman / JISX0201 Roman(JIS)
        'ESC ( B
        'JISX0201 Roman(old JIS)
        'ESC ( J
        'JISX0201 Katakana
        'ESC ( I
        For i = 0 To length - 3
            byte1 = bytes(i)
            byte2 = bytes(i + 1)
            byte3 = bytes(i + 2)

            ' Every recognised escape sequence returns the same code page. Three bytes are read at
            ' each position, and the four- and six-byte forms are guarded by the i < length - 3
            ' and i < length - 5 checks.
            If byte1 = &H1B Then
                If byte2 = &H24 AndAlso byte3 = &H40 Then
                    Return Encoding.GetEncoding(50220)
                    '"JIS"
                ElseIf byte2 = AscW("$"c) AndAlso byte3 = AscW("B"c) Then
                    Return Encoding.GetEncoding(50220)
                ElseIf byte2 = AscW("("c) AndAlso (byte3 = AscW("B"c) OrElse byte3 = AscW("J"c)) Then
                    Return Encoding.GetEncoding(50220)
                ElseIf byte2 = AscW("("c) AndAlso byte3 = AscW("I"c) Then
                    Return Encoding.GetEncoding(50220)
                    '"JIS"
                End If
                If i < length - 3 Then
                    byte4 = bytes(i + 3)
                    If byte2 = AscW("$"c) AndAlso byte3 = AscW("("c) AndAlso byte4 = AscW("D"c) Then
                        Return Encoding.GetEncoding(50220)
                        '"JIS"
                    End If
                    If i < length - 5 AndAlso byte2 = AscW("&"c) AndAlso byte3 = AscW("@"c) AndAlso byte4 = &H1B AndAlso bytes(i + 4) = AscW("$"c) AndAlso bytes(i + 5) = AscW("B"c) Then
                        Return Encoding.GetEncoding(50220)
                        '"JIS"
                    End If
                End If
            End If
        Next

        Dim shiftJISChars As Integer = 0
        Dim eucChars As Integer = 0
        Dim utf8Chars As Integer = 0

        'SHIFT JIS?
        '他のコードとbyteの範囲が重複しているので注意
        For i = 0 To length - 2
            byte1 = bytes(i)
            byte2 = bytes(i + 1)
            'ShiftJIS 1byte
            If (129 <= byte1 AndAlso byte1 <= 159) OrElse (224 <= byte1 AndAlso byte1 <= 252) Then
                'ShiftJIS 2byte
                If (64 <= byte2 AndAlso byte2 <= 126) OrElse (128 <= byte2 AndAlso byte2 <= 252) Then
                    shiftJISChars += 2
                    ' Changing the For variable inside the loop is allowed in Visual Basic;
                    ' together with Next it skips the trail byte, so that byte is not read as a
                    ' new lead. The byte ranges overlap the EUC and UTF-8 ranges, so the same
                    ' bytes can score in all three loops.
                    i += 1
                End If
            End If
        Next

        '文字コードの推定

        'EUC Encoding ?
        For i = 0 To length - 2
            byte1 = bytes(i)
            byte2 = bytes(i + 1)

            ' And binds before OrElse: a pair counts when both bytes are A1–FE, or when 8E is
            ' followed by A1–DF. The three-byte 8F form is tried only when that test fails and a
            ' third byte exists.
            If (161 <= byte1 AndAlso byte1 <= 254) AndAlso (161 <= byte2 AndAlso byte2 <= 254) OrElse (byte1 = &H8E AndAlso 161 <= byte2 AndAlso byte2 <= 223) Then
                'JIS X 0208
                'Or  JIS X 0201(Katakana)
                eucChars += 2
                i += 1

            ElseIf i < length - 2 Then
                '0212 byte3
                byte3 = bytes(i + 2)
                If byte1 = &H8F AndAlso (161 <= byte2 AndAlso byte2 <= 254) AndAlso (161 <= byte3 AndAlso byte3 <= 254) Then
                    'JIS X 0212-1990
                    eucChars += 3
                    i += 2
                End If
            End If
        Next


        'UTF-8
        For i = 0 To length - 2
            byte1 = bytes(i)
            byte2 = bytes(i + 1)

            If (192 <= byte1 AndAlso byte1 <= 223) AndAlso (128 <= byte2 AndAlso byte2 <= 191) Then
                'UTF-8
                utf8Chars += 2
                i += 1

            ElseIf i < length - 2 Then
                byte3 = bytes(i + 2)

                ' Only two- and three-byte UTF-8 sequences are counted; longer sequences add
                ' nothing to the score.
                If (224 <= byte1 AndAlso byte1 <= 239) AndAlso (128 <= byte2 AndAlso byte2 <= 191) AndAlso (128 <= byte3 AndAlso byte3 <= 191) Then
                    utf8Chars += 3
                    i += 2
                End If
            End If
        Next

        ' Only a strict winner is returned, so equal top scores, including all zero, fall through
        ' to Nothing. Example: bytes E3 81 82 score 2 as Shift-JIS (E3 lead, 81 trail), 0 as EUC
        ' and 3 as UTF-8, so UTF-8 wins.
        If eucChars > shiftJISChars AndAlso eucChars > utf8Chars Then
            'EUC-JP
            Return Encoding.GetEncoding(51932)

        ElseIf shiftJISChars > eucChars AndAlso shiftJISChars > utf8Chars Then
            'Shift-JIS
            Return Encoding.GetEncoding(932)


        ElseIf utf8Chars > eucChars AndAlso utf8Chars > shiftJISChars Then
            'UTF8
            Return Encoding.UTF8

        End If
        'unknown
        Return Nothing


    End Function

End Class


Module XMLModule1
    Structure stAttribute
        Dim tagName As String
        Dim attributeName As String
        Dim intType As Integer
        Dim intMaxLen As Integer
        Dim intMinLen As Integer

    End Structure


    ''' <summary>
    ''' FuncParseTags appends to arrayCs and listStrRichTextBox without clearing them, so entries carry over
    ''' between calls.
    ''' </summary>
    Public arrayCs As New ArrayList
    ''' <summary>
    ''' Created when the module is first used, which builds the allowed-tag table in ClassTagList's
    ''' constructor.
    ''' </summary>
    Public csTagList As New ClassTagList
    Public listAttributeSt As New List(Of stAttribute)
    Public hashTagNameAndStAttribute As New Hashtable
    ''' <summary>
    ''' Receives the same ClassTag objects as arrayCs, in the same order. The pair removal does not
    ''' touch it, so it keeps every parsed item while arrayCs shrinks.
    ''' </summary>
    Public listStrRichTextBox As New List(Of ClassTag)

    Public Sub FuncShowArrayList(arr As ArrayList)
        For i As Integer = 0 To arr.Count - 1


        Next

    End Sub
    ''' <summary>
    ''' Finds items of kind intKinds and removes at most one matched pair per call. A pair is two
    ''' kinds that sum to 100, with the later one larger. Returns True after a removal, or when the
    ''' kind occurs without a partner, and False when it does not occur. flagErr is set for a layout
    ''' it cannot match. arr2 refers to the same ArrayList as arr, so removals act on the caller's
    ''' list directly.
    ''' </summary>
    Public Function FuncCheckIsThereKindsFromArrayList(ByRef arr As ArrayList, intKinds As Integer, ByRef flagErr As Boolean) As Boolean
        Dim arr2 As ArrayList = arr
        Dim flagReturn As Boolean = False
        For i As Integer = 0 To arr.Count - 1
            If CType(arr2(i), ClassTag).intKinds = intKinds Then
                '同じ番号が見つかった
                flagReturn = True
                ' Kinds 0 and 1 sit between a tag and its partner: the opener is the item just
                ' before, and the closer is the first item after any run of 0/1 items.
                If intKinds = 0 Or intKinds = 1 Then
                    '対を探す
                    If i <= 0 Then
                        flagErr = True
                        Return False
                    End If

                    '探す方向
                    '+<-  ->-
                    Dim idx As Integer = i + 1
                    Dim oppositeKinds As Integer = CType(arr2(i - 1), ClassTag).intKinds
                    Dim l As Integer = i - 1
                    'i=8,idx=9 kinds=2 tag ....<a/> .....
                    While CType(arr2(idx), ClassTag).intKinds = 0 Or CType(arr2(idx), ClassTag).intKinds = 1
                        '同じならidx++
                        idx += 1
                        If idx >= arr2.Count Then
                            flagErr = True
                            Return False
                        End If
                    End While
                    '対が見つかった
                    If CType(arr2(idx), ClassTag).intKinds <= oppositeKinds Then

                    ElseIf CType(arr2(idx), ClassTag).intKinds + oppositeKinds = 100 Then
                        If FuncDeleteFromArrayList(arr2, l, idx) Then
                            arr = arr2
                            Return True
                        Else
                            flagErr = True
                            Return False
                        End If

                    End If
                ElseIf intKinds = 999 Then

                    ' Returning False with flagErr unset tells the caller there is nothing left to
                    ' do for kind 999.
                    Return False
                Else

                    '対のタグを探す
                    If CType(arr2(i), ClassTag).intKinds < CType(arr2(i + 1), ClassTag).intKinds AndAlso CType(arr2(i), ClassTag).intKinds + CType(arr2(i + 1), ClassTag).intKinds = 100 Then

                        If FuncDeleteFromArrayList(arr2, i, i + 1) Then
                            arr = arr2
                            Return True
                        Else
                            flagErr = True
                            Return False
                        End If

                    End If
                End If
            End If

        Next
        ' A kind found without a partner returns True, so FuncCheckConsistencyXML keeps retrying
        ' it after other removals.
        If flagReturn Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Removes the inclusive index range idxL..idxR, so 0 and 2 removes three items. If the indexes
    ''' are out of range, RemoveRange throws, and that is reported as False.
    ''' </summary>
    Public Function FuncDeleteFromArrayList(ByRef arr As ArrayList, idxL As Integer, idxR As Integer) As Boolean
        Try
            arr.RemoveRange(index:=idxL, count:=idxR - idxL + 1)

            Return True
        Catch

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Strips matched pairs kind by kind, from 0 up to the tag-name count plus one, pass after
    ''' pass. The document is consistent only when the list ends empty; leftover items are
    ''' unmatched. A flagErr from any search ends the check at once with False.
    ''' </summary>
    Public Function FuncCheckConsistencyXML(arr As ArrayList) As Boolean
        Dim BoolTagName As New ClassTag
        ' The pair removals below change the caller's list, not a copy.
        Dim flagCheck(BoolTagName.hashTableTagName.Count + 2) As Boolean
        If CType(arr(0), ClassTag).intKinds = 998 Then
            FuncDeleteFromArrayList(arr, 0, 0)
        End If

        Call FuncShowArrayList(arr)
        For i As Integer = 0 To BoolTagName.hashTableTagName.Count
            flagCheck(i) = False
        Next

        Dim arr3 As ArrayList

        Dim flagFinish As Boolean

        Do
            ' The clone only records the count before the pass, so the loop condition can tell
            ' whether anything was removed.
            arr3 = CType(arr.Clone, ArrayList)
            flagFinish = True
            For i As Integer = 0 To BoolTagName.hashTableTagName.Count + 1
                If flagCheck(i) = False Then
                    flagFinish = False

                    Dim flagErr As Boolean = False
                    ' False without an error marks the kind as settled. True leaves it for the
                    ' next pass, because one removal can expose another pair. For 2, 3, 97, 98,
                    ' with both kinds in range, the kind-2 search finds no partner beside 2, the
                    ' kind-3 search removes 3 and 97, and the next pass removes 2 and 98.
                    If FuncCheckIsThereKindsFromArrayList(arr, i, flagErr) = False And flagErr = False Then
                        flagCheck(i) = True
                    ElseIf flagErr Then
                        Return False
                    End If
                End If
            Next
        Loop While flagFinish = False AndAlso arr3.Count <> arr.Count
        '対象がなくなる 配列が変わった（「処理をしていないタグがあった」の意味）

        If arr.Count > 0 Then
            FuncShowArrayList(arr)

            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Tokenises text: each &lt; starts a tag read by FuncGetTagWhole, and anything else is read by
    ''' FuncGetErrorPart. Such an item becomes kind 1 when FuncCheckPureString accepts its strErr,
    ''' and kind 999 otherwise. It then counts errors over everything in arrayCs, including items
    ''' from earlier calls, and runs the pair check. It returns True only when all pairs match and
    ''' no error was counted.
    ''' </summary>
    Public Function FuncParseTags(text As String, index As Integer) As Boolean
        Dim tag As New ClassTag
        ' Removing all line breaks first means a tag written across several lines is scanned as
        ' one run of characters.
        text = text.Replace(ControlChars.Cr, "")
        text = text.Replace(ControlChars.Lf, "")
        While text.Length > 0
            If Char.IsWhiteSpace(text(0)) Or text(0) = vbTab Then
                '区切り文字毎に作成
                If tag.FuncOneCharErase(text) = False Then
                    Exit While
                End If
            End If
            If text(0) = "<" Then
                Dim s1 As New ClassTag

                If s1.FuncGetTagWhole(text) = False Then
                    Exit While
                End If
                arrayCs.Add(s1)
                listStrRichTextBox.Add(s1)


            Else
                Dim s1 As New ClassTag
                If s1.FuncGetErrorPart(text) = False Then
                    Exit While
                End If
                '名前のkinds
                If (ClassTag.FuncCheckPureString(s1.strErr)) Then
                    s1.intKinds = 1
                    ' Plain text has no attributes, so its order flag is set True to keep it out
                    ' of the error count below.
                    s1.csAttribute.flagCorrectPartsOrder = True
                    arrayCs.Add(s1)
                    listStrRichTextBox.Add(s1)
                Else
                    s1.intKinds = 999
                    arrayCs.Add(s1)
                    listStrRichTextBox.Add(s1)

                End If

            End If
        End While
        Dim sLen = text.Length
        Dim errorCount As Integer = 0
        ' Each tag adds one error for a bad attribute order, plus one for every entry in
        ' listErrMessage of each attribute/value pair. Each kind-999 item adds one error.
        For i As Integer = 0 To arrayCs.Count - 1
            If CType(arrayCs(i), ClassTag).intKinds <> 999 Then
                Dim s1 As Integer = CType(arrayCs(i), ClassTag).intKinds
                If CType(arrayCs(i), ClassTag).csAttribute.flagCorrectPartsOrder = False Then
                    errorCount += 1
                End If
                For i2 = 0 To CType(arrayCs(i), ClassTag).csAttribute.listCsSetAttributeAndContent.Count - 1
                    If CType(arrayCs(i), ClassTag).csAttribute.listCsSetAttributeAndContent(i2).listErrMessage IsNot Nothing Then
                        For i3 As Integer = 0 To CType(arrayCs(i), ClassTag).csAttribute.listCsSetAttributeAndContent(i2).listErrMessage.Count - 1
                            errorCount += 1
                        Next
                    End If
                Next
            Else
                errorCount += 1
                For i2 = 0 To CType(arrayCs(i), ClassTag).csAttribute.listParts.Count - 1
                Next
            End If

        Next


        ' This call removes matched items from arrayCs itself, so afterwards arrayCs holds only
        ' what could not be paired.
        If FuncCheckConsistencyXML(arrayCs) = False Then
            Return False
        End If
        If errorCount > 0 Then
            Return False
        End If
        Return True
    End Function
End Module
