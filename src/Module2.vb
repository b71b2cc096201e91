' Builds the thumbnail grid for the pictures listed in jpgFiles and shows it in Form1.ListView1.
' FuncThumbnailBegin is the entry point. It cancels any earlier run and resets the shared flags.
' With 70 files or fewer it renders every thumbnail at once on the calling thread; otherwise it
' cuts jpgFiles into five consecutive slices bounded by num0..num3 and starts Back0..Back4. The
' worker routines FuncBackgroundWorker0..4 each fill their own thumbnailN array and
' thumbnailNCount and raise flagN when their slice is done. FuncInitializecBackgroundWorker and
' FuncInitializeListImageList must run first, because FuncThumbnailBegin reads the workers and the
' image lists they create.
Imports System.ComponentModel
Module Module2
    Public imagelist1 As New ImageList
    Public imagelist1c As New ImageList
    Public imagelist1b As New ImageList
    Public imagelist2b As New ImageList
    Public imagelist3b As New ImageList
    Public imagelist4b As New ImageList
    ''' <summary>
    ''' Filled with 21 ImageList objects by FuncInitializeListImageList; FuncProcessFewPictureFiles
    ''' picks one by cs.intListImageList, so that index has to stay within 0..20.
    ''' </summary>
    Public listImageList As New List(Of ImageList)
    Public listImageList2 As New List(Of ImageList)
    Public imagelistVirtual As New ImageList
    Public jpgFiles As New ArrayList
    ''' <summary>
    ''' Set True only after FuncProcessFewPictureFiles has added every item for a small folder.
    ''' </summary>
    Public flagFew As Boolean = False
    ''' <summary>
    ''' Completion flags for the five slices; each is cleared in FuncThumbnailBegin and set True
    ''' only when its worker finishes the slice without being cancelled.
    ''' </summary>
    Public flag0 As Boolean = False
    Public flag1 As Boolean = False
    Public flag2 As Boolean = False
    Public flag3 As Boolean = False
    Public flag4 As Boolean = False
    ''' <summary>
    ''' One buffer per slice, indexed from 0 at the start of that slice rather than by the file's
    ''' position in jpgFiles.
    ''' </summary>
    Public thumbnailFew(intMaxFileNum + 100) As Image
    Public thumbnail0(intMaxFileNum + 100) As Image
    Public thumbnail1(intMaxFileNum + 100) As Image
    Public thumbnail2(intMaxFileNum / 1 + 100) As Image
    Public thumbnail3(intMaxFileNum / 1 + 100) As Image
    Public thumbnail4(intMaxFileNum / 1 + 100) As Image
    ''' <summary>
    ''' Number of leading entries in the matching thumbnail array that are finished.
    ''' </summary>
    Public thumbnailFewCount As Integer = 0
    Public thumbnail0Count As Integer = 0
    Public thumbnail1Count As Integer = 0
    Public thumbnail2Count As Integer = 0
    Public thumbnail3Count As Integer = 0
    Public thumbnail4Count As Integer = 0
    ''' <summary>
    ''' All five of these, and the Begin flags below, are cleared together whenever a new batch
    ''' starts.
    ''' </summary>
    Public flag0AddListView As Boolean = False
    Public flag1AddListView As Boolean = False
    Public flag2AddListView As Boolean = False
    Public flag3AddListView As Boolean = False
    Public flag4AddListView As Boolean = False
    Public flagAddListViewComplete As Boolean = False
    Public flag0BeginAddListView As Boolean = False
    Public flag1BeginAddListView As Boolean = False
    Public flag2BeginAddListView As Boolean = False
    Public flag3BeginAddListView As Boolean = False
    Public flag4BeginAddListView As Boolean = False
    ''' <summary>
    ''' Each is set True just before its worker is started.
    ''' </summary>
    Public flagBack0Busy As Boolean = False
    Public flagBack1Busy As Boolean = False
    Public flagBack2Busy As Boolean = False
    Public flagBack3Busy As Boolean = False
    Public flagBack4Busy As Boolean = False
    Public flagBeginBackCollectFilePath As Boolean = False
    Public flagBackCollectFilePathComplete As Boolean = False
    ''' <summary>
    ''' Entry point for drawing a folder's thumbnails; cs carries the target image-list index and
    ''' the current folder path.
    ''' </summary>
    Public Sub FuncThumbnailBegin(ByVal cs As classDrawThumbnail)

        Dim strX As String = ""
        ' Asks any running batch to stop before the shared arrays, counts and flags are reset.
        FuncCancelFuncThumbnailBegin(strX) '終了を待つ例

        ' Keeps asking until none of the five workers reports busy, because RunWorkerAsync throws
        ' on a worker that is still running and an old worker would otherwise keep writing into
        ' arrays the new batch reuses.
        Do While Back0.IsBusy OrElse Back1.IsBusy OrElse Back2.IsBusy OrElse Back3.IsBusy OrElse Back4.IsBusy

            strX = ""
            FuncCancelFuncThumbnailBegin(strX)

        Loop

        ' The folder list and Button1 stay disabled until the batch has been set up or, for small
        ' folders, finished.
        Form1.ListBox1.Enabled = False
        Form1.Button1.Enabled = False
        Form1.ListView1.Clear()
        FuncSetThumbnailSpacing()
        flag0 = False
        flag1 = False
        flag2 = False
        flag3 = False
        flag4 = False
        flag0AddListView = False
        flag1AddListView = False
        flag2AddListView = False
        flag3AddListView = False
        flag4AddListView = False
        flag0BeginAddListView = False
        flag1BeginAddListView = False
        flag2BeginAddListView = False
        flag3BeginAddListView = False
        flag4BeginAddListView = False
        Form1.ListView1.OwnerDraw = False
        ' Small folders (70 files or fewer) skip the workers entirely, so Button2 and Timer1 are
        ' switched off and the controls re-enabled before returning.
        If jpgFiles.Count <= 70 Then
            FuncProcessFewPictureFiles(cs)
            Form1.Button2.Enabled = False
            Form1.Timer1.Enabled = False
            Form1.ListBox1.Enabled = True
            Form1.Button1.Enabled = True
            Return
        End If

        ' Slice bounds use floating division and are rounded into Integers, to even on a tie. For
        ' 101 files: num1 = 25.25 -> 25, num2 = 50.5 -> 50, num3 = 75.75 -> 76, num0 = 25/3 -> 8.
        ' That gives slices [0,8), [8,25), [25,50), [50,76) and [76,101).
        num1 = jpgFiles.Count / 4
        num2 = jpgFiles.Count / 2
        num3 = jpgFiles.Count / 2 + jpgFiles.Count / 4
        ' num0 is a third of the first quarter, so Back0 gets a short first slice.
        num0 = num1 / 3

        If jpgFiles.Count > 0 Then
            Form1.Button2.Enabled = True
        End If

        ' The timer runs for as long as the workers do, and its Tag keeps cs within reach.
        Form1.Timer1.Enabled = True
        Form1.Timer1.Tag = cs

        ' Back0 receives the whole cs, while the other four receive only the folder path.
        flagBack0Busy = True
        Back0.RunWorkerAsync(cs)
        flagBack1Busy = True
        Back1.RunWorkerAsync(cs.strCurrentFolderPath)
        flagBack2Busy = True
        Back2.RunWorkerAsync(cs.strCurrentFolderPath)
        flagBack3Busy = True
        Back3.RunWorkerAsync(cs.strCurrentFolderPath)
        flagBack4Busy = True
        Back4.RunWorkerAsync(cs.strCurrentFolderPath)

    End Sub

    ''' <summary>
    ''' Returns a new w×h bitmap with the image scaled uniformly to fit and centred on the margin
    ''' colour; the caller owns the result.
    ''' </summary>
    Public Function createThumbnailForFewPictureFiles(ByRef image As Image, ByRef w As Integer, ByRef h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        ' The smaller of the two ratios wins so the whole picture fits. For w=160, h=120 and an
        ' 800×400 image: ratios 0.2 and 0.3, so 0.2 gives 160×80 drawn at (0, 20).
        Dim scale As Double = w / image.Width
        Dim scale2 As Double = h / image.Height

        Dim scale3 As Double = Math.Min(scale, scale2)
        Dim newWidth As Integer = image.Width * scale3
        Dim newHeight As Integer = image.Height * scale3
        g.DrawImage(image, (w - newWidth) \ 2, (h - newHeight) \ 2, newWidth, newHeight)
        g.Dispose()
        Return thumbnail
    End Function


    ''' <summary>
    ''' Synchronous path for small folders: builds every thumbnail in order and adds one ListView
    ''' item per file, whose image index equals its position in jpgFiles.
    ''' </summary>
    Public Sub FuncProcessFewPictureFiles(ByRef cs As classDrawThumbnail)
        Dim img As Image
        Dim items As New List(Of ListViewItem)
        For index As Integer = 0 To jpgFiles.Count - 1

            Try
                img = Image.FromFile(jpgFiles(index))
            Catch
                img = imgError.Clone
            End Try

            Dim infoItem As String
            ' Writes the thumbnail into slot index of the chosen ImageList, keeping each item's
            ' image index equal to its file index.
            listImageList(cs.intListImageList).Images(index) = createThumbnailForFewPictureFiles(img, appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            img.Dispose()
            ' Updated after every file, so it always equals the number of thumbnails already
            ' stored.
            thumbnailFewCount = index + 1
            ' The caption is the result of FuncGetEndName only when that setting is on; otherwise
            ' items carry no text.
            If appSettings.flagForm3CheckBox1 = False Then
                infoItem = ""
            Else
                infoItem = FuncGetEndName(jpgFiles(index))
            End If
            Form1.ListView1.Items.Add(infoItem, index)
        Next
        ' The image list is attached only after all items have been added.
        Form1.ListView1.LargeImageList = listImageList(cs.intListImageList)

        FunkToolStripStatusLabel1_FileNum()
        flagFew = True

    End Sub

    ''' <summary>
    ''' createThumbnail0..4 share the same letterboxing as createThumbnailForFewPictureFiles; each
    ''' worker calls only its own copy.
    ''' </summary>
    Public Function createThumbnail0(ByRef image As Image, ByRef w As Integer, ByRef h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        Dim scale As Double = w / image.Width
        Dim scale2 As Double = h / image.Height

        Dim scale3 As Double = Math.Min(scale, scale2)
        Dim newWidth As Integer = image.Width * scale3
        Dim newHeight As Integer = image.Height * scale3
        g.DrawImage(image, (w - newWidth) \ 2, (h - newHeight) \ 2, newWidth, newHeight)
        g.Dispose()
        Return thumbnail
    End Function
    Public Function createThumbnail1(ByRef image As Image, ByRef w As Integer, ByRef h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        Dim scale As Double = w / image.Width
        Dim scale2 As Double = h / image.Height

        Dim scale3 As Double = Math.Min(scale, scale2)
        Dim newWidth As Integer = image.Width * scale3
        Dim newHeight As Integer = image.Height * scale3
        g.DrawImage(image, (w - newWidth) \ 2, (h - newHeight) \ 2, newWidth, newHeight)
        g.Dispose()
        Return thumbnail
    End Function
    Public Function createThumbnail2(ByRef image As Image, ByRef w As Integer, ByRef h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        Dim scale As Double = w / image.Width
        Dim scale2 As Double = h / image.Height

        Dim scale3 As Double = Math.Min(scale, scale2)
        Dim newWidth As Integer = image.Width * scale3
        Dim newHeight As Integer = image.Height * scale3
        g.DrawImage(image, (w - newWidth) \ 2, (h - newHeight) \ 2, newWidth, newHeight)
        g.Dispose()
        Return thumbnail
    End Function
    Public Function createThumbnail3(ByRef image As Image, ByRef w As Integer, ByRef h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        Dim scale As Double = w / image.Width
        Dim scale2 As Double = h / image.Height

        Dim scale3 As Double = Math.Min(scale, scale2)
        Dim newWidth As Integer = image.Width * scale3
        Dim newHeight As Integer = image.Height * scale3
        g.DrawImage(image, (w - newWidth) \ 2, (h - newHeight) \ 2, newWidth, newHeight)
        g.Dispose()
        Return thumbnail
    End Function
    Public Function createThumbnail4(ByRef image As Image, ByRef w As Integer, ByRef h As Integer) As Image
        Dim thumbnail As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(thumbnail)
        Using sb As New SolidBrush(colorThumbnaiMargin)
            g.FillRectangle(sb, 0, 0, w, h)
        End Using
        Dim scale As Double = w / image.Width
        Dim scale2 As Double = h / image.Height

        Dim scale3 As Double = Math.Min(scale, scale2)
        Dim newWidth As Integer = image.Width * scale3
        Dim newHeight As Integer = image.Height * scale3
        g.DrawImage(image, (w - newWidth) \ 2, (h - newHeight) \ 2, newWidth, newHeight)
        g.Dispose()
        Return thumbnail
    End Function


    Public imgList As ImageList
    ''' <summary>
    ''' Exclusive upper bounds of slices 0..3, set in FuncThumbnailBegin; the last slice runs from
    ''' num3 to the end of jpgFiles.
    ''' </summary>
    Public num0 As Integer
    Public num1 As Integer
    Public num2 As Integer
    Public num3 As Integer
    ''' <summary>
    ''' Each of these stays Nothing until FuncInitializecBackgroundWorker has run.
    ''' </summary>
    Public Back0 As BackgroundWorker
    Public Back1 As BackgroundWorker
    Public Back2 As BackgroundWorker
    Public Back3 As BackgroundWorker
    Public Back4 As BackgroundWorker
    Public BackAddListView0 As BackgroundWorker
    Public BackAddListView1 As BackgroundWorker
    Public BackAddListView2 As BackgroundWorker
    Public BackAddListView3 As BackgroundWorker
    Public BackAddListView4 As BackgroundWorker


    ''' <summary>
    ''' Fills thumbnail0 for files 0 to num0-1, checking for cancellation after each file.
    ''' </summary>
    Public Sub FuncBackgroundWorker0(ByRef sender As Object,
                            ByRef e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As BackgroundWorker = _
            DirectCast(sender, BackgroundWorker)
        Dim img As Image
        For index As Integer = 0 To num0 - 1

            Try
                img = Image.FromFile(jpgFiles(index))
            Catch
                ' A copy is used so that the shared error image survives the Dispose that follows.
                img = imgError.Clone
            End Try

            thumbnail0(index) = createThumbnail0(img, appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            img.Dispose()
            ' Cancellation is checked after each thumbnail is stored, so a cancel takes effect
            ' after at most one more file. The count is not advanced for that last entry, and
            ' flag0 stays False.
            If worker.CancellationPending = True Then
                e.Cancel = True
                Exit Sub
            End If
            ' The count is published only after the entry is in the array, so a reader that trusts
            ' the count never sees an empty slot.
            thumbnail0Count = index + 1
        Next

        ' Reached only when the whole slice has been processed without cancellation.
        flag0 = True

    End Sub
    Public Sub FuncBackgroundWorker1(ByRef sender As Object,
                            ByRef e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As BackgroundWorker = _
            DirectCast(sender, BackgroundWorker)
        Dim img As Image
        ' Slice [num0, num1). The array position is index - num0, so file num0 lands in
        ' thumbnail1(0).
        For index As Integer = num0 To num1 - 1

            Try
                img = Image.FromFile(jpgFiles(index))
            Catch
                img = imgError.Clone
            End Try

            thumbnail1(index - num0) = createThumbnail1(img, appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            img.Dispose()
            If worker.CancellationPending = True Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail1Count = index + 1 - num0
        Next


        flag1 = True

    End Sub
    ''' <summary>
    ''' Same pattern for slice [num1, num2) into thumbnail2, offset by num1.
    ''' </summary>
    Public Sub FuncBackgroundWorker2(ByRef sender As Object,
                            ByRef e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As BackgroundWorker = _
            DirectCast(sender, BackgroundWorker)
        Dim img As Image
        For index As Integer = num1 To num2 - 1

            Try
                img = Image.FromFile(jpgFiles(index))
            Catch
                img = imgError.Clone
            End Try

            thumbnail2(index - num1) = createThumbnail2(img, appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            img.Dispose()
            If worker.CancellationPending = True Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail2Count = index + 1 - num1
        Next


        flag2 = True

    End Sub
    ''' <summary>
    ''' Same pattern for slice [num2, num3) into thumbnail3, offset by num2.
    ''' </summary>
    Public Sub FuncBackgroundWorker3(ByRef sender As Object,
                            ByRef e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As BackgroundWorker = _
            DirectCast(sender, BackgroundWorker)

        Dim img As Image
        For index As Integer = num2 To num3 - 1

            Try
                img = Image.FromFile(jpgFiles(index))
            Catch
                img = imgError.Clone
            End Try

            thumbnail3(index - num2) = createThumbnail3(img, appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            img.Dispose()
            If worker.CancellationPending = True Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail3Count = index + 1 - num2
        Next

        flag3 = True

    End Sub
    Public Sub FuncBackgroundWorker4(ByRef sender As Object,
                            ByRef e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As BackgroundWorker = _
            DirectCast(sender, BackgroundWorker)

        Dim img As Image
        ' The last slice reads jpgFiles.Count directly, so it takes whatever remains after num3,
        ' including any rounding leftover.
        For index As Integer = num3 To jpgFiles.Count - 1

            Try
                img = Image.FromFile(jpgFiles(index))
            Catch
                img = imgError.Clone
            End Try

            thumbnail4(index - num3) = createThumbnail4(img, appSettings.intThumbnailWidth, appSettings.intThumbnailHeight)
            img.Dispose()
            If worker.CancellationPending = True Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail4Count = index + 1 - num3
        Next

        flag4 = True

    End Sub


    Public BackCollectFilePath As BackgroundWorker
    ''' <summary>
    ''' Creates the file-path collector, the five thumbnail workers and the five list-view workers.
    ''' It makes every one of them cancellable and wires each DoWork and RunWorkerCompleted to the
    ''' matching handler on Form1. It has to run once before FuncThumbnailBegin.
    ''' </summary>
    Public Sub FuncInitializecBackgroundWorker()
        BackCollectFilePath = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        BackCollectFilePath.WorkerSupportsCancellation = True
        '関連付け
        AddHandler BackCollectFilePath.DoWork, _
            AddressOf Form1.BackCollectFilePath_DoWork
        ' Completion handlers are attached alongside DoWork, so every worker reports back to Form1
        ' whether it finished or was cancelled.
        AddHandler BackCollectFilePath.RunWorkerCompleted, _
         AddressOf Form1.BackCollectFilePath_RunWorkerCompleted


        Back0 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        Back0.WorkerSupportsCancellation = True
        '関連付け
        AddHandler Back0.DoWork, _
            AddressOf Form1.Back0_DoWork
        AddHandler Back0.RunWorkerCompleted, _
         AddressOf Form1.Back0_RunWorkerCompleted


        Back1 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        Back1.WorkerSupportsCancellation = True
        '関連付け
        AddHandler Back1.DoWork, _
            AddressOf Form1.Back1_DoWork
        AddHandler Back1.RunWorkerCompleted, _
         AddressOf Form1.Back1_RunWorkerCompleted

        Back2 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        Back2.WorkerSupportsCancellation = True
        '関連付け
        AddHandler Back2.DoWork, _
            AddressOf Form1.Back2_DoWork
        AddHandler Back2.RunWorkerCompleted, _
         AddressOf Form1.Back2_RunWorkerCompleted


        Back3 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        Back3.WorkerSupportsCancellation = True
        '関連付け
        AddHandler Back3.DoWork, _
            AddressOf Form1.Back3_DoWork
        AddHandler Back3.RunWorkerCompleted, _
         AddressOf Form1.Back3_RunWorkerCompleted


        Back4 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        Back4.WorkerSupportsCancellation = True
        '関連付け
        AddHandler Back4.DoWork, _
            AddressOf Form1.Back4_DoWork
        AddHandler Back4.RunWorkerCompleted, _
         AddressOf Form1.Back4_RunWorkerCompleted

        BackAddListView0 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        BackAddListView0.WorkerSupportsCancellation = True
        '関連付け
        AddHandler BackAddListView0.DoWork, _
            AddressOf Form1.BackAddListView0_DoWork
        AddHandler BackAddListView0.RunWorkerCompleted, _
         AddressOf Form1.BackAddListView0_RunWorkerCompleted

        BackAddListView1 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        BackAddListView1.WorkerSupportsCancellation = True
        '関連付け
        AddHandler BackAddListView1.DoWork, _
            AddressOf Form1.BackAddListView1_DoWork
        AddHandler BackAddListView1.RunWorkerCompleted, _
         AddressOf Form1.BackAddListView1_RunWorkerCompleted

        BackAddListView2 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        BackAddListView2.WorkerSupportsCancellation = True
        '関連付け
        AddHandler BackAddListView2.DoWork, _
            AddressOf Form1.BackAddListView2_DoWork
        AddHandler BackAddListView2.RunWorkerCompleted, _
         AddressOf Form1.BackAddListView2_RunWorkerCompleted

        BackAddListView3 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        BackAddListView3.WorkerSupportsCancellation = True
        '関連付け
        AddHandler BackAddListView3.DoWork, _
            AddressOf Form1.BackAddListView3_DoWork
        AddHandler BackAddListView3.RunWorkerCompleted, _
         AddressOf Form1.BackAddListView3_RunWorkerCompleted

        BackAddListView4 = _
          New System.ComponentModel.BackgroundWorker
        '中断可能にする
        BackAddListView4.WorkerSupportsCancellation = True
        '関連付け
        AddHandler BackAddListView4.DoWork, _
            AddressOf Form1.BackAddListView4_DoWork
        AddHandler BackAddListView4.RunWorkerCompleted, _
         AddressOf Form1.BackAddListView4_RunWorkerCompleted
    End Sub
    Public strToolStripStatusLabel1 As String
    ''' <summary>
    ''' Adds 21 ImageList objects (indices 0..20) to each of the two lists. Repeated calls append
    ''' more rather than replacing the existing ones.
    ''' </summary>
    Public Sub FuncInitializeListImageList()
        For i As Integer = 0 To 20
            Dim newImageList = New ImageList
            listImageList.Add(newImageList)
        Next

        For i As Integer = 0 To 20
            Dim imageList2 = New ImageList
            listImageList2.Add(imageList2)
        Next
    End Sub

End Module
