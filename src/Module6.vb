''' <summary>
''' Keeps a thumbnail cache of images in a "cache" folder beside the executable and an index of it
''' in CacheList.txt. At startup, FuncCheckPicsInFolder and FuncCheckPicsInText load the cached
''' thumbnails and the index. FuncCheckConsistencyPicsAndText must run after both, because it
''' matches the two sets and fills htImgs. During the run, the background worker takes paths from
''' queImgsFullPathForCreateCache and writes new thumbnails. It also rewrites the index through
''' FuncSaveImageClassesToText when htImgs has grown. The hashtables and the queue are module-level
''' state shared by all of these routines.
''' </summary>
Module Module6
    ''' <summary>
    ''' Keyed by the cache file's bare name, for example "5000001a.jpg", and holding its Image.
    ''' </summary>
    Public htImgsInFolder As New Hashtable
    ''' <summary>
    ''' Keyed by fileNameEdited and holding the stFileInfo records read from CacheList.txt.
    ''' </summary>
    Public htImgsInText As New Hashtable
    ''' <summary>
    ''' Keyed by the original image's full path, so the worker can tell whether a path already has a
    ''' thumbnail.
    ''' </summary>
    Public htImgs As New Hashtable
    ''' <summary>
    ''' Separates the six fields of each CacheList.txt line, both when writing and when reading.
    ''' </summary>
    Dim delimiter As String = "###"
    Public queImgsFullPathForCreateCache As New Queue(Of String)
    Public backgroundWorkerForCreatCache As New System.ComponentModel.BackgroundWorker


    ''' <summary>
    ''' One cache entry. fileNameEdited is intRnd followed by fileName and is the thumbnail's file
    ''' name inside the cache folder.
    ''' </summary>
    Public Structure stFileInfo
        Dim fileFullPath As String
        Dim fileName As String
        Dim intRnd As Integer
        Dim fileNameEdited As String
        Dim fileSize As Integer
        Dim ext As String
        Dim img As Image
    End Structure
    Public Function FuncCheckPicsInFolder() As Boolean

        'ドロップされたファイルを格納するListやImageリスト
        Dim liimg As New List(Of Image)
        Dim listItems As New List(Of ListViewItem)


        ' Only the top level of the cache folder is read, and each file is stored under its bare
        ' name.
        Dim file2 = System.IO.Directory.GetFiles(Application.StartupPath & "\cache\", "*", System.IO.SearchOption.TopDirectoryOnly)

        For Each filename In file2
            Dim fs As System.IO.FileStream = System.IO.File.OpenRead(filename)
            htImgsInFolder.Add(System.IO.Path.GetFileName(filename), Image.FromStream(fs, False, False))
            fs.Dispose()
        Next

        Return True
    End Function

    Public Function FuncCheckPicsInText() As Boolean
        Dim tyukeiPATH As String = Application.StartupPath & "\CacheList.txt"
        Dim fileCacheFromTxt As String = tyukeiPATH

        Try
            If System.IO.Path.GetExtension(fileCacheFromTxt) = ".txt" Then
                Dim dataLine As String
                '読み取り用にファイルを開く
                Using reader As New System.IO.StreamReader(fileCacheFromTxt, System.Text.Encoding.GetEncoding("Shift_JIS"))

                    'ストリームの末尾まで繰り返す
                    dataLine = reader.ReadLine
                    Do While Not dataLine Is Nothing
                        '読み込んだものを処理している。

                        If dataLine <> "" Then
                            Dim arrStrData() As String
                            ' Fields are expected in the order FuncSaveImageClassesToText writes
                            ' them. A line with fewer than six fields throws, and the outer
                            ' generic Catch then ends the whole read.
                            arrStrData = Split(dataLine, delimiter, -1, CompareMethod.Text)
                            Dim tmpFileInfo As New stFileInfo
                            tmpFileInfo.fileFullPath = arrStrData(0)
                            tmpFileInfo.fileName = arrStrData(1)
                            ' intRnd and fileSize are converted implicitly from the text fields.
                            tmpFileInfo.intRnd = arrStrData(2)
                            tmpFileInfo.fileNameEdited = arrStrData(3)
                            tmpFileInfo.fileSize = arrStrData(4)
                            tmpFileInfo.ext = arrStrData(5)
                            Try
                                ' The image is opened from the original full path, not from the
                                ' cache. An entry whose source image can no longer be opened is
                                ' dropped.
                                Using fs As System.IO.FileStream = System.IO.File.OpenRead(arrStrData(0))
                                    tmpFileInfo.img = Image.FromStream(fs, False, False)
                                End Using
                            Catch ex As Exception
                                '開けないファイルは完全スキップ
                                dataLine = reader.ReadLine
                                Continue Do
                            End Try


                            '辞書追加
                            If htImgsInText.ContainsKey(tmpFileInfo.fileNameEdited) = False Then
                                htImgsInText.Add(tmpFileInfo.fileNameEdited, tmpFileInfo)
                            End If
                        End If
                        dataLine = reader.ReadLine
                    Loop
                End Using

                Form1.Text = fileCacheFromTxt & "ファイルを読み取り用に開きました。"
            End If

        Catch ex As ArgumentException
            '空文字や不正な値の場合
            Form1.Text = "パスが指定されていません。"
        Catch ex As System.IO.FileNotFoundException
            '存在しないファイルを指定した場合
            Form1.Text = "ファイルが見つかりません。"
        Catch ex As Exception
            '上記以外の例外が発生した場合
            Form1.Text = Err.Description
        End Try

        Return True
    End Function
    Public Function FuncCheckConsistencyPicsAndText() As Boolean
        Dim tmpStFileInfoInFolder, tmpStFileInfoInText As stFileInfo

        For Each imgFullPath As String In htImgsInFolder.Keys
            '一致するキーがある場合
            If htImgsInText.Contains(imgFullPath) = True Then
                ' The index record is copied and then given the thumbnail loaded from the cache
                ' folder, which makes it a complete htImgs entry keyed by the original path.
                tmpStFileInfoInFolder = htImgsInText(imgFullPath)
                tmpStFileInfoInText = htImgsInText(imgFullPath)
                tmpStFileInfoInFolder.img = htImgsInFolder(imgFullPath)
                htImgs.Add(tmpStFileInfoInFolder.fileFullPath, tmpStFileInfoInFolder)
            Else
                ' A cached thumbnail with no matching index line is deleted from disk.
                System.IO.File.Delete(Application.StartupPath & "\cache\" & imgFullPath)
            End If
        Next
        Return True
    End Function
    Public Sub backgroundWorkerForCreatCache_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim HashSaveLatestLineCounts As Integer
        Dim interval As Integer = 0
        ' Runs until Module1.flagCreateCache becomes False. Each pass drains the queue, then
        ' sleeps for one second.
        While Module1.flagCreateCache

            While queImgsFullPathForCreateCache.Count > 0
                Dim tmpPath As String = queImgsFullPathForCreateCache.Dequeue()
                ' Paths that already have an entry are skipped, so each source image gets one
                ' thumbnail.
                If htImgs.ContainsKey(tmpPath) = False Then
                    Dim tmpImg As Image
                    Try
                        tmpImg = Image.FromFile(tmpPath)
                    Catch
                        ' An unreadable image gets a thumbnail of Module1.imgError instead. It is
                        ' cloned because tmpImg is disposed below.
                        tmpImg = Module1.imgError.Clone
                    End Try

                    Dim tmpImgCache As System.Drawing.Image = createThumbnailForCache(tmpImg, 100, 80)
                    tmpImg.Dispose()

                    Dim tmpFi As New System.IO.FileInfo(tmpPath)
                    Dim tmpFileInfo As New stFileInfo
                    tmpFileInfo.fileFullPath = tmpPath
                    tmpFileInfo.fileName = System.IO.Path.GetFileName(tmpPath)
                    Dim lMin As Long = 1
                    Dim lMax As Long = 10000000
                    Randomize()
                    ' Rnd returns a value in [0,1), so the result lies between 1 and 10000000. For
                    ' example, 0.5 gives 5000001, which turns "a.jpg" into "5000001a.jpg".
                    tmpFileInfo.intRnd = Int((lMax - lMin + 1) * Rnd()) + lMin
                    tmpFileInfo.fileNameEdited = tmpFileInfo.intRnd.ToString & tmpFileInfo.fileName
                    ' A missing file is recorded with a size of 0.
                    tmpFileInfo.fileSize = If(tmpFi.Exists, tmpFi.Length, 0)
                    tmpFileInfo.ext = System.IO.Path.GetExtension(tmpFileInfo.fileName)
                    htImgs.Add(tmpPath, tmpFileInfo)
                    tmpImgCache.Save(Application.StartupPath & "\cache\" & tmpFileInfo.fileNameEdited)
                    tmpImgCache.Dispose()

                End If
            End While

            interval += 1
            System.Threading.Thread.Sleep(1000)
            ' The index is rewritten at most about every ten seconds, and only when the entry
            ' count differs from the last save.
            If interval >= 10 Then
                interval = 0
                If Not HashSaveLatestLineCounts = htImgs.Count Then
                    HashSaveLatestLineCounts = htImgs.Count
                    FuncSaveImageClassesToText()
                End If
            End If
        End While
    End Sub
    Public Sub backgroundWorkerForCreatCache1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Scales the image to fit inside w by h while keeping its aspect ratio, centred on a
    ''' background of colorThumbnaiMargin. For example, 400x200 into 100x80 gives ratios 0.25 and
    ''' 0.4. The smaller ratio, 0.25, produces 100x50 drawn at (0,15).
    ''' </summary>
    Function createThumbnailForCache(image As Image, w As Integer, h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using

        Dim ratioH As Double = CDbl(w) / CDbl(image.Width)
        Dim ratioV As Double = CDbl(h) / CDbl(image.Height)
        Dim ratio As Double = Math.Min(ratioH, ratioV)

        Dim scaleW As Integer = CInt(image.Width * ratio)
        Dim scaleH As Integer = CInt(image.Height * ratio)
        g.DrawImage(image, (w - scaleW) \ 2, (h - scaleH) \ 2, scaleW, scaleH)
        g.Dispose()

        Return thumbnail

    End Function


    Public Function FuncSaveImageClassesToText() As Boolean
        Dim objectFileInfo As stFileInfo
        ' The file is deleted and recreated empty, so each save replaces the whole index with the
        ' current htImgs.
        System.IO.File.Delete(Application.StartupPath & "\CacheList.txt")


        System.IO.File.Create(Application.StartupPath & "\CacheList.txt").Close()


        For Each objectFileInfo In htImgs.Values

            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
            ' Each record appends one Shift_JIS line with a separate writer, matching the encoding
            ' FuncCheckPicsInText reads with.
            Dim writer As New System.IO.StreamWriter(Application.StartupPath & "\CacheList.txt", True, enc)


            writer.WriteLine(objectFileInfo.fileFullPath & delimiter & objectFileInfo.fileName & delimiter & objectFileInfo.intRnd & delimiter & objectFileInfo.fileNameEdited & delimiter & objectFileInfo.fileSize & delimiter & objectFileInfo.ext)

            writer.Close()
        Next
        Return True
    End Function
End Module
