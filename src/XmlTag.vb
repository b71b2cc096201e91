' Breaks XML-like text into tags and checks attribute values against a rule table,
' csTagList.hashTag, keyed by tag name. ClassTag consumes characters from the front of a ByRef
' string: FuncGetTagWhole gathers the raw tag into strWole up to '>', FuncGetTagName extracts the
' name and hands any attribute text to a ClassTagAttribute, and FuncSetKindsByTagName encodes the
' tag as an integer kind. FuncGetErrorPart collects text found outside tags.
' ClassSetAttributeAndContent takes one attribute's tag name, attribute name and value, finds its
' rule in the same table, and records type and length failures as messages. The
' character-consuming methods read the first character directly, so each expects non-empty input.
Imports System.Text.RegularExpressions

''' <summary>
''' One instance describes one tag. strWole grows as text is consumed, and intKinds holds 998 for
''' '?' tags, 999 for unknown names or unclosed tags, 0 for self-closing tags, the table code for an
''' opening tag, and 100 minus that code for a closing tag.
''' </summary>
Public Class ClassTag
    Public intKinds As Integer
    Public strWole As String
    Public strErr As String
    Public strTagName As String
    Public hashTableTagName As New Hashtable
    Public csAttribute As New ClassTagAttribute

    ''' <summary>
    ''' Numbers the table's names from 2 upward in Hashtable enumeration order, which is not
    ''' insertion order. Opening codes run from 2 to n+1 and closing codes from 100-(n+1) to 98, so
    ''' the two ranges stay apart only while the table holds at most 48 names.
    ''' </summary>
    Public Sub New()
        Dim intCount As Integer = 2
        For Each entry As DictionaryEntry In csTagList.hashTag
            Dim strA As String = entry.Key
            hashTableTagName.Add(strA, intCount)
            intCount += 1
        Next
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order: '?' prefix, unknown name, the end of strWole, then the
    ''' table code, so an unknown self-closing tag still gets 999. strWole must hold at least two
    ''' characters. If 'item' has code 3, 'item' gives 3, '/item' gives 97, and with strWole
    ''' '&lt;item/&gt;' the result is 0. The function always returns True.
    ''' </summary>
    Public Function FuncSetKindsByTagName(text As String) As Boolean
        If text(0) = "?" Then
            intKinds = 998
            Return True
        ElseIf text(0) = "/" Then
            Dim newText As String = text
            ' Mid is 1-based, so position 2 drops the leading slash before the lookup.
            newText = Mid(newText, 2)
            If hashTableTagName.ContainsKey(newText) = False Then
                intKinds = 999
                Return True
            End If
        Else
            Dim newText As String = text
            If hashTableTagName.ContainsKey(newText) = False Then
                intKinds = 999
                Return True
            End If
        End If

        ' Only reached for known names; a closing tag such as '</item>' ends in 'm>' and falls
        ' through to the code lookup.
        If strWole(strWole.Length - 2) = "/" And strWole(strWole.Length - 1) = ">" Then
            intKinds = 0
            Return True
        ElseIf strWole(strWole.Length - 2) = "?" And strWole(strWole.Length - 1) = ">" Then
            intKinds = 998
            Return True
        End If

        If text(0) = "/" Then
            text = Mid(text, 2)
            ' The Hashtable returns an Object, and late binding turns 100 minus that value into an
            ' Integer code.
            intKinds = 100 - hashTableTagName(text)
        Else
            intKinds = CInt(hashTableTagName(text))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Works on a copy of strWole, so strWole itself keeps its brackets; the copy loses its first
    ''' character, the '&lt;', before the name is read.
    ''' </summary>
    Public Function FuncGetTagName() As Boolean
        '関数の以降中に「<」が来てもエラー処理ではばかずtagWoleに追加する
        Dim newTagName As String
        Dim tmptagWole As String = strWole
        If FuncOneCharErase(tmptagWole) = False Then Return False

        '一行目のtab文字を削除
        While (tmptagWole(0) = vbTab Or Char.IsWhiteSpace(tmptagWole(0)) = True)
            If FuncOneCharErase(tmptagWole) = False Then
                intKinds = 999
                Return False
            End If
        End While

        Dim intCount As Integer = 0
        '空白スペースが来るまでタグ名を追加し続ける
        While Char.IsWhiteSpace(tmptagWole(intCount)) = False
            newTagName = newTagName + tmptagWole(intCount)
            intCount += 1
            If intCount + 1 < tmptagWole.Length AndAlso tmptagWole(intCount) = "/" AndAlso tmptagWole(intCount + 1) = ">" Then
                strTagName = newTagName
                FuncSetKindsByTagName(strTagName)
                csAttribute.flagCorrectPartsOrder = True
                Return True
            ElseIf tmptagWole(intCount) = ">" Then
                strTagName = newTagName
                FuncSetKindsByTagName(strTagName)
                csAttribute.flagCorrectPartsOrder = True
                Return True
            ElseIf intCount >= tmptagWole.Length - 1 Then
                Return False
            End If
        End While

        ' Whitespace after the name means attributes follow. A new ClassTagAttribute gets the name
        ' and either the table's element rules or, for a name not in the table, an empty rule set
        ' with flagYesNoElements False.
        Dim newclassTagAttribute As New ClassTagAttribute
        newclassTagAttribute.strTagName = newTagName
        If csTagList.hashTag.ContainsKey(newTagName) = True Then
            newclassTagAttribute.csTagIncludeElements = csTagList.hashTag(newTagName)
        Else
            Dim cstmpIncludeElements As New ClassTagIncludeElements
            cstmpIncludeElements.flagYesNoElements = False
            newclassTagAttribute.csTagIncludeElements = cstmpIncludeElements
        End If
        ' Because Mid is 1-based, the passed text starts with the whitespace that ended the name.
        ' For '<item id="1">' the copy is 'item id="1">', intCount reaches 4, and the parser
        ' receives ' id="1">'.
        newclassTagAttribute.FuncParseElement(Mid(tmptagWole, intCount + 1))
        csAttribute = newclassTagAttribute
        strTagName = newTagName
        FuncSetKindsByTagName(strTagName)
        Return True
    End Function

    ''' <summary>
    ''' Removes one leading character, or the whole leading whitespace run, and returns False if
    ''' nothing remains. An empty string on entry fails at text(0). For example, '  ab' becomes
    ''' 'ab', while 'x' becomes empty and returns False.
    ''' </summary>
    Public Function FuncOneCharErase(ByRef text As String) As Boolean
        If text(0) = vbTab Or Char.IsWhiteSpace(text(0)) = True Then
            text = text.TrimStart()
        Else
            text = Mid(text, 2)
        End If
        '長さ１の文字列が入ってきたらエラー
        If text.Length <= 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Handles a '&lt;' met before the current tag closed: it reads the name after the '&lt;' at
    ''' the front of text and always sets intKinds to 999 once a name is read. It works on a copy,
    ''' so the caller's text is not consumed despite ByRef.
    ''' </summary>
    Public Function FuncNothingCloseBracket(ByRef text As String) As Boolean
        Dim newTagName As String
        Dim tmptagWole As String = text
        If FuncOneCharErase(tmptagWole) = False Then Return False

        '一行目のtab文字を削除
        While (tmptagWole(0) = vbTab Or Char.IsWhiteSpace(tmptagWole(0)))
            If FuncOneCharErase(tmptagWole) = False Then
                intKinds = 999
                Return False
            End If
        End While

        Dim intCount As Integer = 0
        '空白スペースが来るまでタグ名を追加し続ける
        While Char.IsWhiteSpace(tmptagWole(intCount)) = False
            newTagName = newTagName + tmptagWole(intCount)
            intCount += 1
            If intCount >= tmptagWole.Length Then
                strTagName = newTagName
                intKinds = 999
                Return True
            End If
        End While
        strTagName = newTagName
        intKinds = 999
        Return True
    End Function

    ''' <summary>
    ''' Because only the first whitespace character is copied while FuncOneCharErase drops the whole
    ''' run, whitespace runs collapse, so '&lt;a   b&gt;' is stored as '&lt;a b&gt;'. intCount
    ''' starts at 0, so the tag's own opening '&lt;' is accepted and only a later '&lt;' counts as
    ''' an unclosed tag.
    ''' </summary>
    Public Function FuncGetTagWhole(ByRef text As String) As Boolean
        Dim intCount As Integer
        While text(0) <> ">"

            If text(0) = "<" And intCount > 0 Then
                ' The new '<' stays at the front of text, so the next tag can start there, and
                ' strWole keeps the partial tag.
                FuncNothingCloseBracket(text)
                Return True
            End If

            strWole += text(0)

            ' False here means the input ended before any '>' appeared.
            If FuncOneCharErase(text) = False Then Return False
            intCount += 1
        End While

        If text(0) = ">" Then
            strWole += text(0)
            ' If '>' was the last character, this call empties text and its False result is
            ' ignored; the result of FuncGetTagName is ignored as well.
            FuncOneCharErase(text)
            FuncGetTagName()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Appends everything before the next '&lt;' to strErr and leaves text starting at that '&lt;'.
    ''' The parameter has no declared type, so it is an Object and indexing is late-bound.
    ''' Whitespace runs collapse as in FuncGetTagWhole, and False means no further '&lt;' was found.
    ''' </summary>
    Public Function FuncGetErrorPart(ByRef text) As Boolean
        While text(0) <> "<"
            strErr = strErr & text(0)
            If FuncOneCharErase(text) = False Then
                Return False
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Returns False at the first angle bracket, double or single quote, carriage return or line
    ''' feed; an empty string returns True. A CR LF pair is already rejected by its CR alone.
    ''' </summary>
    Public Shared Function FuncCheckPureString(ByVal text As String) As Boolean '文字列pureかどうかチェック
        For i = 0 To text.Length - 1
            '<,>,",',\r,\n,\r\nが含まれていたらFalseを返す
            If text(i) = "<" Or
                text(i) = ">" Or
                text(i) = """"c Or
                text(i) = "'"c Or
                text(i) = vbLf Or
                text(i) = vbCr Or
                text(i) = vbCrLf Then
                Return False
            End If
        Next i
        Return True
    End Function

End Class


''' <summary>
''' Set strTagName, strAttributeName and strContents, then call FuncCheckAll and read
''' flagContentsError and listErrMessage. Both accumulate across calls, and nothing in this class
''' clears them.
''' </summary>
Public Class ClassSetAttributeAndContent
    Public strAttributeName As String = ""
    Public strTagName As String = ""
    Public strContents As String = ""
    ''' <summary>
    ''' Set by FuncSetCs to True only when a rule exists for this tag and attribute; while it is
    ''' False, every check returns True at once.
    ''' </summary>
    Public flagRequired As Boolean = False
    ''' <summary>
    ''' Holds the rule found by FuncSetCs. When no rule is found it keeps its earlier value, which
    ''' is unused because flagRequired is then False.
    ''' </summary>
    Private cs As New ClassTagElementsType
    Public listErrMessage As New List(Of String)
    Public flagContentsError As Boolean = False

    Public Function FuncSetCs() As Boolean
        If csTagList.hashTag.ContainsKey(strTagName) = True Then
            If csTagList.hashTag(strTagName).hashTag.ContainsKey(strAttributeName) = True Then
                cs = csTagList.hashTag(strTagName).hashTag(strAttributeName)
                flagRequired = True
            Else
                flagRequired = False
            End If
        Else
            flagRequired = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Always returns True, so callers should act on flagContentsError. Type and length are both
    ''' checked, so 'abc' under a type-1 rule with minimum length 5 adds two messages.
    ''' </summary>
    Public Function FuncCheckAll() As Boolean
        FuncSetCs()
        If flagRequired = False Then
            Return True
        Else
            FuncCheckType()
            FuncCheckLength()
            Return True
        End If
    End Function

    ''' <summary>
    ''' intType selects the check: 0 any text, 1 Integer, 2 Integer of 0 or more, 3 letters, 4
    ''' upper-case letters, 5 lower-case letters, 6 full-width text; any other code passes.
    ''' Integer.TryParse allows surrounding whitespace and a sign, so '-3' passes type 1 but fails
    ''' type 2 with its own message.
    ''' </summary>
    Public Function FuncCheckType() As Boolean
        If flagRequired = False Then
            Return True
        Else
            If cs.intType = 0 Then '文字列だったら
                Return True
            ElseIf cs.intType = 1 Then 'Int型だったら
                Dim intTmp As Integer
                If (Integer.TryParse(strContents, intTmp) = True) Then
                    Return True
                Else
                    listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値はInteger型ではありません")
                    flagContentsError = True
                    Return False
                End If
            ElseIf cs.intType = 2 Then 'Int型0以上だったら
                Dim intTmp As Integer
                If (Integer.TryParse(strContents, intTmp) = True) Then
                    If intTmp < 0 Then
                        listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値が0以上の数値ではありません")
                        flagContentsError = True
                    End If
                    Return intTmp >= 0
                Else
                    listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値はInteger型ではありません")
                    flagContentsError = True
                    Return False
                End If
            ElseIf cs.intType = 3 Then 'アルファベットかどうか
                If IsAlphabet(strContents) = False Then
                    listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値はアルファベットではありません")
                    flagContentsError = True
                    Return False
                End If
            ElseIf cs.intType = 4 Then 'アルファベット大文字かどうか
                If IsUppercaseAlphabet(strContents) = False Then
                    listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値はアルファベット大文字ではありません")
                    flagContentsError = True
                    Return False
                End If
            ElseIf cs.intType = 5 Then 'アルファベット小文字かどうか
                If IsLowercaseAlphabet(strContents) = False Then
                    listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値はアルファベット小文字ではありません")
                    flagContentsError = True
                    Return False
                End If
            ElseIf cs.intType = 6 Then 'UTF8全角
                If FuncCheckZENKAKU(strContents) = False Then
                    listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の設定値は全角文字列ではありません")
                    flagContentsError = True
                    Return False
                End If
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' The + requires at least one character, so an empty value fails types 3 to 5. Only ASCII
    ''' letters match, and in .NET the $ anchor also matches before a final newline.
    ''' </summary>
    Function IsAlphabet(target As String) As Boolean
        Return Regex.IsMatch(target, "^[a-zA-Z]+$")
    End Function

    Function IsUppercaseAlphabet(target As String) As Boolean
        Return Regex.IsMatch(target, "^[A-Z]+$")
    End Function

    Function IsLowercaseAlphabet(target As String) As Boolean
        Return Regex.IsMatch(target, "^[a-z]+$")
    End Function

    ''' <summary>
    ''' A character that takes one byte in Shift_JIS (ASCII or half-width kana) makes it return
    ''' False, so only full-width text passes, and an empty string passes.
    ''' </summary>
    Public Function FuncCheckZENKAKU(ByVal target As String) As Boolean
        ' These lines only print encoding names to the console on every call; they do not affect
        ' the result.
        Console.WriteLine(System.Text.Encoding.UTF8.EncodingName)
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Console.WriteLine(enc.EncodingName)
        Console.WriteLine(System.Text.Encoding.ASCII.EncodingName)

        Dim length = enc.GetByteCount(target)
        For i = 0 To target.Length - 1
            ' A character that Shift_JIS cannot represent is encoded as a one-byte '?'
            ' replacement, so it fails as well.
            If enc.GetByteCount(target(i).ToString()) < 2 Then
                Return False
            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Lengths are counted in characters, and a Nothing value skips both checks. An over-long value
    ''' adds a message and sets flagContentsError but still returns True, and only a too-short value
    ''' returns False. With intMaxLength 5, 'abcdefg' (7 characters) is reported as too long.
    ''' </summary>
    Public Function FuncCheckLength() As Boolean
        If flagRequired = False Then
            Return True
        Else
            '上にながいかどうか
            If strContents IsNot Nothing AndAlso strContents.Length > cs.intMaxLength Then
                listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の長さが最大の長さより大きいです")
                flagContentsError = True
            End If
            '下に短いかどうか
            If strContents IsNot Nothing AndAlso strContents.Length < cs.intMinLength Then
                listErrMessage.Add("タグ名「" & strTagName & "」の属性「" & strAttributeName & "」の長さが最小の長さより小さいです")
                flagContentsError = True
                Return False
            End If
            Return True
        End If
    End Function

End Class

''' <summary>
''' A plain holder that pairs an integer kind, 0 by default, with the text of one attribute part; it
''' has no behaviour of its own.
''' </summary>
Public Class ClassTagAttributeParts
    Public intAttributeKinds As Integer = 0
    Public strAttriButePartsContents As String
End Class
