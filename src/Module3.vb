' Builds letterboxed thumbnails and defines a file-entry record whose CompareTo orders entries by
' name, size or stored time. CompareTo picks its rule from the module-wide flagSortPettern on
' every call, so the flag must be set before a sort starts and left alone while it runs. Name
' rules use the extension-less name cut in the constructor, and time rules parse the stored time
' strings as Long, so those strings must hold digits only.
Imports System.Drawing
Imports System.Collections
Imports System.Linq

Module Module3
    ' Globalな変数
    Public flagSortPettern As Integer = 0 'ソートのパターンを入れる変数
    Public fileListArrayList As New ArrayList 'ファイルリストを入れているArrayListの変数

    ''' <summary>
    ''' Scales the source by one ratio so it fits both sides, then centers it on a margin-colored
    ''' w×h bitmap; the caller owns the result.
    ''' </summary>
    Function createThumbnail(image As Image, w As Integer, h As Integer) As Image
        '新しいImageオブジェクトの作成
        Dim newImg As New Bitmap(w, h)
        '新しいImageのGraphicsオブジェクトの作成
        Dim g As Graphics = Graphics.FromImage(newImg)

        '画像を縮小して描画する
        Using sb As New SolidBrush(colorThumbnaiMargin)
            ' The whole canvas is painted first so the strips the scaled image leaves uncovered
            ' show the margin color.
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        Dim rw As Double = CDbl(w) / image.Width
        Dim rh As Double = CDbl(h) / image.Height
        ' Example: a 400×200 source into 100×100 gives rw 0.25 and rh 0.5; the smaller ratio 0.25
        ' keeps the aspect, so the draw size is 100×50.
        Dim r As Double = Math.Min(rw, rh)
        Dim drawWidth As Integer = CInt(image.Width * r)
        Dim drawHeight As Integer = CInt(image.Height * r)
        ' Integer division centers the drawing: 100×50 in 100×100 is drawn at (0, 25), leaving
        ' 25-pixel bands above and below.
        g.DrawImage(image, (w - drawWidth) \ 2, (h - drawHeight) \ 2, drawWidth, drawHeight)

        ' Only the bitmap goes back to the caller, so its Graphics is released here.
        g.Dispose()

        Return newImg
    End Function

    ''' <summary>
    ''' Holds one file's name parts, size and time strings; only the index number can change after
    ''' construction, through indexNoSet.
    ''' </summary>
    Public Class FileListClass
        Implements IComparable

        Private _fullFileName As String 'フルパスファイル名
        Public ReadOnly Property fullFileName() As String
            Get
                Return Me._fullFileName
            End Get
        End Property
        Private _fileName As String 'ファイル名
        Public ReadOnly Property fileName() As String
            Get
                Return Me._fileName
            End Get
        End Property
        Private _fileNameNoneEx As String 'ファイル名(拡張子なし)
        Public ReadOnly Property fileNameNoneEx() As String
            Get
                Return Me._fileNameNoneEx
            End Get
        End Property
        Private _fileSize As Integer 'ファイルサイズ
        Public ReadOnly Property fileSize() As Integer
            Get
                Return Me._fileSize
            End Get
        End Property
        Private _extension As String '拡張子
        Public ReadOnly Property extension() As String
            Get
                Return Me._extension
            End Get
        End Property
        Private _fileCreateTime As String 'ファイル作成時刻
        Public ReadOnly Property fileCreateTime() As String
            Get
                Return Me._fileCreateTime
            End Get
        End Property
        Private _fileLastWriteTime As String 'ファイル変更時刻
        Public ReadOnly Property fileLastWriteTime() As String
            Get
                Return Me._fileLastWriteTime
            End Get
        End Property
        Private _indexNo As Integer
        ''' <summary>
        ''' Stored as Integer but handed out as a string through CStr.
        ''' </summary>
        Public ReadOnly Property indexNo() As String
            Get
                Return CStr(Me._indexNo)
            End Get
        End Property
        Public Sub indexNoSet(Value1 As Integer) 'IndexNoをセットするための手段
            Me._indexNo = Value1
        End Sub

        Public Sub New(ByVal fullFileName As String, ByVal fileName As String, ByVal fileNameNoneEx As String, ByVal fileSize As Integer, ByVal extension As String, ByVal fileCreateTime As String, ByVal fileLastWriteTime As String, ByVal indexNo As Integer)
            Me._fullFileName = fullFileName
            Me._fileName = fileName
            ' Everything before the last dot is kept: for "photo.v2.jpg" InStrRev gives 9 and Left
            ' keeps 8 characters, "photo.v2". With no dot InStrRev gives 0, and Left then receives
            ' -1 and raises an ArgumentException.
            Me._fileNameNoneEx = Left(fileName, InStrRev(fileName, ".") - 1)
            Me._fileSize = fileSize
            Me._extension = extension
            Me._fileCreateTime = fileCreateTime
            Me._fileLastWriteTime = fileLastWriteTime
            Me._indexNo = indexNo
        End Sub

        'IComparableインターフェイスのCompareTo()メソッドを実装する
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

            '同じ時はNothingを受け取る。既存のtypeと同じ型の時は中に入る処理。
            If obj Is Nothing Then
                ' A Nothing argument shows a message and ranks this entry after it.
                MessageBox.Show("CompareTo関数でobjがNothingです")
                Return 1
            End If
            ' Every DirectCast below relies on this check.
            If Me.GetType IsNot obj.GetType Then
                Throw New ArgumentException("別の型とは比較できません。", "obj")
            End If

            '同じ中身を比較している時の処理。
            If Me.fileNameNoneEx Is DirectCast(obj, FileListClass).fileNameNoneEx Then
                ' Is compares string references, so this early 0 applies only when both entries
                ' hold the same string instance; equal text in separate strings goes on to the
                ' rule checks.
                System.Diagnostics.Debug.WriteLine("fileNameNoneExとobj.fileNameNoneExが同じです")
                Return 0
            End If

            '以下はSortを選択した時に毎回　実行されるルーチン
            If flagSortPettern = 0 Then
                'NoneSort なんでも入って来た順のままにする
            ElseIf flagSortPettern = 1 Then
                'Aphabet
                If Me.fileNameNoneEx.Length = DirectCast(obj, FileListClass).fileNameNoneEx.Length Then
                    If Me.fileNameNoneEx = DirectCast(obj, FileListClass).fileNameNoneEx Then
                        Return 0
                    End If
                    Dim i As Integer = 0
                    ' Rules 1 and 2 run the same code. And does not short-circuit, so Chars(i) is
                    ' read on every test; the equality check above guarantees a differing
                    ' position, so i stops there before reaching the length.
                    While i < Me.fileNameNoneEx.Length And i < DirectCast(obj, FileListClass).fileNameNoneEx.Length And
                        Me.fileNameNoneEx.Chars(i) = DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i)
                        i += 1
                    End While
                    Return AscW(Me.fileNameNoneEx.Chars(i)) - AscW(DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i))
                Else
                    ' Length decides first: "b" against "ab" returns 1 minus 2, so "b" sorts
                    ' first; equal lengths fall to the first differing character, "abc" against
                    ' "abd" giving c minus d, -1.
                    Return Me.fileNameNoneEx.Length - DirectCast(obj, FileListClass).fileNameNoneEx.Length
                End If
            ElseIf flagSortPettern = 2 Then
                'aphabet
                If Me.fileNameNoneEx.Length = DirectCast(obj, FileListClass).fileNameNoneEx.Length Then
                    Dim i As Integer = 0
                    If Me.fileNameNoneEx = DirectCast(obj, FileListClass).fileNameNoneEx Then
                        Return 0
                    End If
                    While i < Me.fileNameNoneEx.Length And i < DirectCast(obj, FileListClass).fileNameNoneEx.Length And
                    Me.fileNameNoneEx.Chars(i) = DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i)

                        i += 1
                    End While
                    Return AscW(Me.fileNameNoneEx.Chars(i)) - AscW(DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i))
                Else
                    Return Me.fileNameNoneEx.Length - DirectCast(obj, FileListClass).fileNameNoneEx.Length
                End If
            ElseIf flagSortPettern = 3 Then
                Dim i As Integer = 0
                ' Rules 3 and 4 run the same code: characters are compared before lengths, so "ab"
                ' against "b" returns a minus b, -1.
                While i < Me.fileNameNoneEx.Length And i < DirectCast(obj, FileListClass).fileNameNoneEx.Length
                    If Me.fileNameNoneEx.Chars(i) = DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i) Then
                        i += 1
                        Continue While
                    End If
                    Return AscW(Me.fileNameNoneEx.Chars(i)) - AscW(DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i))
                End While
                If i = Me.fileNameNoneEx.Length And i = DirectCast(obj, FileListClass).fileNameNoneEx.Length Then
                    ' Both names ran out together, so the text is identical and the last-character
                    ' difference is 0.
                    Return AscW(Me.fileNameNoneEx.Chars(i - 1)) - AscW(DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i - 1))
                ElseIf i = Me.fileNameNoneEx.Length Or i = DirectCast(obj, FileListClass).fileNameNoneEx.Length Then
                    ' One name is a prefix of the other and the shorter sorts first: "ab" against
                    ' "abc" stops at i 2 and returns 2 minus 3.
                    Return Me.fileNameNoneEx.Length - DirectCast(obj, FileListClass).fileNameNoneEx.Length
                End If
            ElseIf flagSortPettern = 4 Then
                '反転させた時
                Dim i As Integer = 0
                While i < Me.fileNameNoneEx.Length And i < DirectCast(obj, FileListClass).fileNameNoneEx.Length
                    If Me.fileNameNoneEx.Chars(i) = DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i) Then
                        i += 1
                        Continue While
                    End If
                    Return AscW(Me.fileNameNoneEx.Chars(i)) - AscW(DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i))
                End While
                If i = Me.fileNameNoneEx.Length And i = DirectCast(obj, FileListClass).fileNameNoneEx.Length Then
                    Return AscW(Me.fileNameNoneEx.Chars(i - 1)) - AscW(DirectCast(obj, FileListClass).fileNameNoneEx.Chars(i - 1))
                ElseIf i = Me.fileNameNoneEx.Length Or i = DirectCast(obj, FileListClass).fileNameNoneEx.Length Then
                    Return Me.fileNameNoneEx.Length - DirectCast(obj, FileListClass).fileNameNoneEx.Length
                End If
            ElseIf flagSortPettern = 5 Then
                'File Size 大きい順Sort
                Return DirectCast(obj, FileListClass).fileSize - Me.fileSize

            ElseIf flagSortPettern = 6 Then
                'File Size 小さい順Sort
                Return Me.fileSize - DirectCast(obj, FileListClass).fileSize
            ElseIf flagSortPettern = 7 Then
                ' Only the sign of the difference is returned. With obj minus Me, larger values
                ' come first: Me "100" and obj "250" give 150, so 1 puts Me after obj. Long.Parse
                ' raises a FormatException on non-numeric text.
                Dim val As Long = Long.Parse(DirectCast(obj, FileListClass).fileCreateTime) - Long.Parse(Me.fileCreateTime)
                If val > 0 Then
                    Return 1
                ElseIf val < 0 Then
                    Return -1
                Else
                    Return 0
                End If
            ElseIf flagSortPettern = 8 Then
                ' Operands reversed from rule 7, so smaller values come first.
                Dim val As Long = Long.Parse(Me.fileCreateTime) - Long.Parse(DirectCast(obj, FileListClass).fileCreateTime)
                If val > 0 Then
                    Return 1
                ElseIf val < 0 Then
                    Return -1
                Else
                    Return 0
                End If
            ElseIf flagSortPettern = 9 Then
                ' Rule 7's descending order applied to the last-write strings.
                Dim val As Long = Long.Parse(DirectCast(obj, FileListClass).fileLastWriteTime) - Long.Parse(Me.fileLastWriteTime)
                If val > 0 Then
                    Return 1
                ElseIf val < 0 Then
                    Return -1
                Else
                    Return 0
                End If

            ElseIf flagSortPettern = 10 Then
                Dim val As Long = Long.Parse(Me.fileLastWriteTime) - Long.Parse(DirectCast(obj, FileListClass).fileLastWriteTime)
                If val > 0 Then
                    Return 1
                ElseIf val < 0 Then
                    Return -1
                Else
                    Return 0
                End If
            End If
            ' Reached for rule 0 and for values outside 1 to 10; every other rule returns earlier.
            Return 0
        End Function
    End Class


End Module
