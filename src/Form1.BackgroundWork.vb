' Runs the background steps that fill the thumbnail view, and handles resizing, double-clicks and
' owner drawing for the same form. A collecting worker builds the sorted file list from a folder
' or from the bookmark-list helpers, copies the paths into jpgFiles and puts one placeholder per
' file into the chosen image list. Five workers then build thumbnails over consecutive index
' ranges bounded by num0 to num3 and the file count, each into its own array with its own progress
' count. Five matching workers copy those thumbnails over the placeholders and add list items to
' the shared classDrawThumbnail. The split bounds and jpgFiles must stay fixed while any of these
' workers run, and busy, done flags and e.Result carry each step's outcome out.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "バックグランドワーカー"

    ''' <summary>
    ''' Builds fileListArrayList and jpgFiles for the view described by e.Argument, then fills image
    ''' list intListImageList with placeholders. On success e.Result is the same classDrawThumbnail.
    ''' Cancellation, a placeholder resize failure, or a file count above intMaxFileNum all end it
    ''' early with no result.
    ''' </summary>
    Public Sub BackCollectFilePath_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        ToolStripStatusLabel1.Text = "ファイル情報の収集を開始しました"

        Dim BackCollectFilePath As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim stCdi As classDrawThumbnail = CType(e.Argument, classDrawThumbnail)

        ' intNum picks the source: 2 collects the folders listed under strCurrentFolderPath in the
        ' bookmark list, 3 collects the elements under node nd, and 1 or any other value leaves
        ' the flag False so the folder itself is scanned below.
        If stCdi.intNum = 1 Then
            flagBookMarkListOpen = False
        ElseIf stCdi.intNum = 2 Then
            flagBookMarkListOpen = True
            strStatusBarTextFolderOrList = "リスト内のフォルダ"
            ' The collection is emptied first so entries from a previously opened list are not
            ' mixed into the new one.
            arrListBookMarkListFullFileNameCollection.Clear()
            FuncBookMarkListFolderElementCollect(stCdi.strCurrentFolderPath)
            FuncCreateArrayListFromBookMarkList()
            flagBookMarkListOpen = True
        ElseIf stCdi.intNum = 3 Then
            strStatusBarTextFolderOrList = "リスト"
            flagBookMarkListOpen = True
            arrListBookMarkListFullFileNameCollection.Clear()
            FuncCollectBookMarkListElement(stCdi.nd)
            FuncCreateArrayListFromBookMarkList()
        Else
            flagBookMarkListOpen = False
        End If

        ' First cancellation point, after the list modes have done their collecting and before any
        ' folder scan starts.
        If BackCollectFilePath.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ToolStripStatusLabel1.Text = "ファイル情報の収集をしています　１／３"

        Dim strCurrentFolderPath As String = stCdi.strCurrentFolderPath

        Dim i As Integer
        Dim strFileCreationTimeYear As String
        Dim strFileCreationTimeMonth As String
        Dim strFileCreationTimeDay As String
        Dim strFileCreationTimeHour As String
        Dim strFileCreationTimeMinute As String
        Dim strFileCreationTimeSecond As String
        Dim strFileCreationTimeCollect As String
        Dim strFileModifiedTimeYear As String
        Dim strFileModifiedTimeMonth As String
        Dim strFileModifiedTimeDay As String
        Dim strFileModifiedTimeHour As String
        Dim strFileModifiedTimeMinute As String
        Dim strFileModifiedTimeSecond As String
        Dim strFileModifiedTimeCollect As String

        Dim mClass As FileListClass


        ' Only folder mode clears and rebuilds fileListArrayList here; in modes 2 and 3 the list
        ' is left as the bookmark helpers above made it.
        If flagBookMarkListOpen = False Then
            fileListArrayList.Clear()
            Console.WriteLine("並び替え前")

            ' Every file in the folder itself is listed, with no subfolders; the extension test
            ' below decides which ones are kept.
            Dim fileNames As String() = Directory.GetFiles(strCurrentFolderPath, "*",
                                                               System.IO.SearchOption.TopDirectoryOnly)
            For Each strFileFullName As String In fileNames

                ' Checked once per file, so a large folder can be abandoned part way;
                ' fileListArrayList then holds only the files seen so far.
                If BackCollectFilePath.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If

                Dim strFileEndName As String = FuncGetEndName(strFileFullName)
                ' The extension is lowercased before the picture test, so "A.JPG" and "a.jpg" both
                ' give ".jpg".
                Dim strTmp As String = System.IO.Path.GetExtension(strFileFullName).ToLower

                Dim pic As Boolean = FuncDiscriminationPicFileExtension(strTmp)

                If pic = True Then
                    Dim fileinfo As New System.IO.FileInfo(strFileFullName)

                    'ファイル作成時刻を取得するために
                    strFileCreationTimeYear = fileinfo.CreationTime.Year.ToString("0000")
                    strFileCreationTimeMonth = fileinfo.CreationTime.Month.ToString("00")
                    strFileCreationTimeDay = fileinfo.CreationTime.Day.ToString("00")
                    strFileCreationTimeHour = fileinfo.CreationTime.Hour.ToString("00")
                    strFileCreationTimeMinute = fileinfo.CreationTime.Minute.ToString("00")
                    strFileCreationTimeSecond = fileinfo.CreationTime.Second.ToString("00")
                    ' Each part is zero padded to a fixed width, so the stamp is always 14 digits,
                    ' year first, down to seconds; month 4 becomes "04". String order therefore
                    ' matches time order.
                    strFileCreationTimeCollect = strFileCreationTimeYear + strFileCreationTimeMonth + strFileCreationTimeDay + _
                        strFileCreationTimeHour + strFileCreationTimeMinute + strFileCreationTimeSecond

                    'ファイル最終書き込み時刻を取得するために
                    strFileModifiedTimeYear = fileinfo.LastWriteTime.Year.ToString("0000")
                    strFileModifiedTimeMonth = fileinfo.LastWriteTime.Month.ToString("00")
                    strFileModifiedTimeDay = fileinfo.LastWriteTime.Day.ToString("00")
                    strFileModifiedTimeHour = fileinfo.LastWriteTime.Hour.ToString("00")
                    strFileModifiedTimeMinute = fileinfo.LastWriteTime.Minute.ToString("00")
                    strFileModifiedTimeSecond = fileinfo.LastWriteTime.Second.ToString("00")
                    ' Built the same way as the creation stamp, from the last write time.
                    strFileModifiedTimeCollect = strFileModifiedTimeYear + strFileModifiedTimeMonth + strFileModifiedTimeDay + _
                        strFileModifiedTimeHour + strFileModifiedTimeMinute + strFileModifiedTimeSecond

                    ' The entry holds the full path, the end name twice, the size, the extension
                    ' and both 14-digit stamps. CInt raises OverflowException for a length above
                    ' Integer.MaxValue.
                    fileListArrayList.Add(New FileListClass(strFileFullName, strFileEndName, strFileEndName, _
                                      CInt(fileinfo.Length), FuncGetExtension(strFileEndName), _
                                                        strFileCreationTimeCollect, strFileModifiedTimeCollect, -1))


                End If
            Next
        End If

        ToolStripStatusLabel1.Text = "ファイル情報の収集をしています　２／３"

        ' ArrayList.Sort without a comparer orders by the elements' own comparison, so
        ' FileListClass decides the order; sortNone keeps the directory or list order.
        If flagSortPettern <> FileSortPettern.sortNone Then
            fileListArrayList.Sort()
        End If
        ' The reversed patterns are sorted like their forward forms above and then reversed, so
        ' they give the opposite order.
        If flagSortPettern = FileSortPettern.sortShortFirstReversed Or flagSortPettern = FileSortPettern.sortCodeOrderReversed Then
            FuncReverseFileListArrayList(fileListArrayList)
        End If


        'すでにある画像を全部消去
        jpgFiles.Clear()

        ' A single placeholder, resized once to the thumbnail size, is reused for every slot. If
        ' resizing fails the method returns with neither e.Cancel nor e.Result set.
        Try
            imgWait = createThumbnail(imgWait,
                                      appSettings.intThumbnailWidth,
                                      appSettings.intThumbnailHeight)
        Catch ex As Exception
            Exit Sub
        End Try

        ' One placeholder is added per file, so image list index i matches jpgFiles(i). The later
        ' workers overwrite Images(i) at exactly that index.
        For i = 0 To fileListArrayList.Count - 1
            If BackCollectFilePath.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            mClass = CType(fileListArrayList(i), FileListClass)
            jpgFiles.Add(mClass.fullFileName)
            listImageList(stCdi.intListImageList).Images.Add(imgWait)
        Next


        ToolStripStatusLabel1.Text = "ファイル情報の収集が終わりました"

        ' This limit is checked after jpgFiles and the image list are already filled, so on this
        ' path they stay filled while e.Cancel is set.
        If jpgFiles.Count > intMaxFileNum Then
            MessageBox.Show("画像枚数が" & CStr(jpgFiles.Count) &
                            "枚あります。処理できる最大画像枚数は" & CStr(intMaxFileNum) &
                            "枚なので処理を中断します")
            e.Cancel = True
            Exit Sub
        End If

        ' The argument is returned so the completion handler gets the same image list index and
        ' item collection.
        e.Result = stCdi

    End Sub

    ''' <summary>
    ''' Builds thumbnails for jpgFiles indexes 0 to num0-1 into thumbnail0 at the same index.
    ''' thumbnail0Count grows after each one, so progress can be read while it runs, and flag0 is
    ''' set only when the whole range finishes. With num0 = 3 it does indexes 0, 1 and 2, and the
    ''' count ends at 3.
    ''' </summary>
    Public Sub Back0_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Set before anything else, so the worker reports busy as soon as DoWork starts.
        flagBack0Busy = True
        Dim Back0 As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim img As Image
        If Back0.CancellationPending Then
            e.Cancel = True
            flagBack0Busy = False
            Exit Sub
        End If

        For i As Integer = 0 To num0 - 1
            If Back0.CancellationPending Then
                e.Cancel = True
                flagBack0Busy = False
                Exit Sub
            End If
            Try
                ' A file that cannot be loaded gets a clone of imgError. Using a clone means the
                ' Dispose below never disposes the shared error image.
                img = Image.FromFile(CStr(jpgFiles(i)))
            Catch ex As Exception
                img = CType(imgError.Clone(), Image)
            End Try
            thumbnail0(i) = createThumbnail0(img,
                                              appSettings.intThumbnailWidth,
                                              appSettings.intThumbnailHeight)
            ' Disposing the loaded image right after scaling releases the file that Image.FromFile
            ' keeps open.
            img.Dispose()
            ' The count is advanced only after this check. When a cancel arrives here, the
            ' thumbnail just stored is not counted.
            If Back0.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail0Count = i + 1
        Next

        flagBack0Busy = False
        flag0 = True
    End Sub

    ''' <summary>
    ''' Same as Back0_DoWork for indexes num0 to num1-1, stored from slot 0 of thumbnail1. With num0
    ''' = 10 and num1 = 20, index 10 goes to thumbnail1(0), and after index 19 the count is 10.
    ''' </summary>
    Public Sub Back1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        flagBack1Busy = True
        Dim Back1 As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim img As Image
        If Back1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
        For i As Integer = num0 To num1 - 1
            If Back1.CancellationPending Then
                e.Cancel = True
                flagBack1Busy = False
                Exit Sub
            End If
            Try
                img = Image.FromFile(CStr(jpgFiles(i)))
            Catch ex As Exception
                img = CType(imgError.Clone(), Image)
            End Try
            ' The offset i - num0 keeps the array zero-based, so its size must be at least num1 -
            ' num0.
            thumbnail1(i - num0) = createThumbnail1(img,
                                                     appSettings.intThumbnailWidth,
                                                     appSettings.intThumbnailHeight)
            img.Dispose()
            If Back1.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail1Count = i + 1 - num0
        Next
        flagBack1Busy = False
        flag1 = True
    End Sub

    ''' <summary>
    ''' Same pattern for indexes num1 to num2-1, stored in thumbnail2 at i - num1; flag2 marks a
    ''' finished range.
    ''' </summary>
    Public Sub Back2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        flagBack2Busy = True
        Dim Back2 As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim img As Image
        If Back2.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If
        For i As Integer = num1 To num2 - 1
            If Back2.CancellationPending Then
                e.Cancel = True
                flagBack2Busy = False
                Exit Sub
            End If
            Try
                img = Image.FromFile(CStr(jpgFiles(i)))
            Catch ex As Exception
                img = CType(imgError.Clone(), Image)
            End Try
            thumbnail2(i - num1) = createThumbnail2(img,
                                                     appSettings.intThumbnailWidth,
                                                     appSettings.intThumbnailHeight)
            img.Dispose()
            If Back2.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail2Count = i + 1 - num1
        Next
        flagBack2Busy = False
        flag2 = True
    End Sub

    ''' <summary>
    ''' Same pattern for indexes num2 to num3-1, stored in thumbnail3 at i - num2; flag3 marks a
    ''' finished range.
    ''' </summary>
    Public Sub Back3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        flagBack3Busy = True
        Dim Back3 As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim img As Image

        If Back3.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        For i As Integer = num2 To num3 - 1

            If Back3.CancellationPending Then
                e.Cancel = True
                flagBack3Busy = False
                Exit Sub
            End If

            Try
                img = Image.FromFile(CStr(jpgFiles(i)))
            Catch ex As Exception
                img = CType(imgError.Clone(), Image)
            End Try
            thumbnail3(i - num2) = createThumbnail3(img,
                                                     appSettings.intThumbnailWidth,
                                                     appSettings.intThumbnailHeight)
            img.Dispose()
            If Back3.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail3Count = i + 1 - num2
        Next
        flagBack3Busy = False
        flag3 = True
    End Sub

    ''' <summary>
    ''' The last range runs from num3 to the end of jpgFiles, so it takes whatever the other four do
    ''' not. With 47 files and num3 = 40 it builds 7 thumbnails. If num3 is at least the count, the
    ''' loop does not run and flag4 is still set.
    ''' </summary>
    Public Sub Back4_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        flagBack4Busy = True
        Dim Back4 As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim img As Image

        If Back4.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        For i As Integer = num3 To jpgFiles.Count - 1

            If Back4.CancellationPending Then
                e.Cancel = True
                flagBack4Busy = False
                Exit Sub
            End If

            Try
                img = Image.FromFile(CStr(jpgFiles(i)))
            Catch ex As Exception
                img = CType(imgError.Clone(), Image)
            End Try
            thumbnail4(i - num3) = createThumbnail4(img,
                                                     appSettings.intThumbnailWidth,
                                                     appSettings.intThumbnailHeight)
            img.Dispose()
            If Back4.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            thumbnail4Count = i + 1 - num3
        Next
        flagBack4Busy = False
        flag4 = True
    End Sub

    ''' <summary>
    ''' Copies thumbnail0 into image list slots 0 to num0-1 over the placeholders, then adds one
    ''' item per slot to cdt.items, whose image index is that same slot. The finished cdt is
    ''' returned in e.Result, and flag0AddListView marks success.
    ''' </summary>
    Public Sub BackAddListView0_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim BackAddListView0 As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim strFileName As String

        Dim cdt As classDrawThumbnail = CType(e.Argument, classDrawThumbnail)

        For i As Integer = 0 To num0 - 1
            If BackAddListView0.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Try
                ' Each array entry is disposed right after it is assigned to its image list slot.
                ' A failure in either step cancels the whole worker.
                listImageList(cdt.intListImageList).Images(i) = thumbnail0(i)
                thumbnail0(i).Dispose()
            Catch ex As Exception
                e.Cancel = True
                Exit Sub
            End Try

            Try
                ' Items get the file's end name as text only when flagForm3CheckBox1 is set;
                ' otherwise the text is empty and only the thumbnail shows.
                If appSettings.flagForm3CheckBox1 = False Then
                    strFileName = ""
                Else
                    strFileName = FuncGetEndName(jpgFiles(i))
                End If

            Catch ex As Exception
                e.Cancel = True
                Exit Sub
            End Try
            ' Items go into cdt.items rather than into a control, so this worker does not touch
            ' the list view itself.
            cdt.items.Add(New ListViewItem(strFileName, i))
        Next

        ' The progress text is stored in a field rather than written to the label, and it is left
        ' unchanged when there are no files.
        If jpgFiles.Count > 0 Then
            strToolStripStatusLabel1 = "サムネイルをリストビューに追加しています ０．５／５"
        End If

        flag0AddListView = True

        e.Result = cdt
    End Sub

    ''' <summary>
    ''' Same as BackAddListView0_DoWork for slots num0 to num1-1, reading thumbnail1 at i - num0.
    ''' </summary>
    Public Sub BackAddListView1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim BackAddListView1 As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim strFileName As String

        Dim cdt As classDrawThumbnail = CType(e.Argument, classDrawThumbnail)

        For i As Integer = num0 To num1 - 1
            If BackAddListView1.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            Try
                listImageList(cdt.intListImageList).Images(i) = thumbnail1(i - num0)
                thumbnail1(i - num0).Dispose()
            Catch ex As Exception
                ' Unlike the first worker, a failure here returns without setting e.Cancel.
                ' flag1AddListView stays False and e.Result stays Nothing.
                Exit Sub
            End Try

            If appSettings.flagForm3CheckBox1 = False Then
                strFileName = ""
            Else
                strFileName = FuncGetEndName(jpgFiles(i))
            End If
            cdt.items.Add(New ListViewItem(strFileName, i))
        Next
        If jpgFiles.Count > 0 Then
            strToolStripStatusLabel1 = "サムネイルをリストビューに追加しています １／５"
        End If
        flag1AddListView = True

        e.Result = cdt
    End Sub

    ''' <summary>
    ''' Same pattern for slots num1 to num2-1 from thumbnail2. There is no Try here, so an exception
    ''' ends the worker and reaches its completion handler as the error.
    ''' </summary>
    Public Sub BackAddListView2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim BackAddListView2 As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim strFileName As String

        Dim cdt As classDrawThumbnail = CType(e.Argument, classDrawThumbnail)

        For i As Integer = num1 To num2 - 1
            If BackAddListView2.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            listImageList(cdt.intListImageList).Images(i) = thumbnail2(i - num1)
            thumbnail2(i - num1).Dispose()

            If appSettings.flagForm3CheckBox1 = False Then
                strFileName = ""
            Else
                strFileName = FuncGetEndName(jpgFiles(i))
            End If

            cdt.items.Add(New ListViewItem(strFileName, i))
        Next
        If jpgFiles.Count > 0 Then
            strToolStripStatusLabel1 = "サムネイルをリストビューに追加しています ２／５"
        End If
        flag2AddListView = True

        e.Result = cdt
    End Sub

    ''' <summary>
    ''' Same pattern for slots num2 to num3-1 from thumbnail3, with no Try, and flag3AddListView set
    ''' at the end.
    ''' </summary>
    Public Sub BackAddListView3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim BackAddListView3 As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim strFileName As String

        Dim cdt As classDrawThumbnail = CType(e.Argument, classDrawThumbnail)

        For i As Integer = num2 To num3 - 1
            If BackAddListView3.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            listImageList(cdt.intListImageList).Images(i) = thumbnail3(i - num2)
            thumbnail3(i - num2).Dispose()

            If appSettings.flagForm3CheckBox1 = False Then
                strFileName = ""
            Else
                strFileName = FuncGetEndName(jpgFiles(i))
            End If

            cdt.items.Add(New ListViewItem(strFileName, i))
        Next
        If jpgFiles.Count > 0 Then
            strToolStripStatusLabel1 = "サムネイルをリストビューに追加しています ３／５"
        End If
        flag3AddListView = True

        e.Result = cdt
    End Sub

    ''' <summary>
    ''' Same pattern from num3 to the last file, reading thumbnail4 at i - num3, so together the
    ''' five workers cover every index of jpgFiles.
    ''' </summary>
    Public Sub BackAddListView4_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        Dim BackAddListView4 As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim strFileName As String

        Dim cdt As classDrawThumbnail = CType(e.Argument, classDrawThumbnail)

        For i As Integer = num3 To jpgFiles.Count - 1
            If BackAddListView4.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If
            listImageList(cdt.intListImageList).Images(i) = thumbnail4(i - num3)
            thumbnail4(i - num3).Dispose()

            If appSettings.flagForm3CheckBox1 = False Then
                strFileName = ""
            Else
                strFileName = FuncGetEndName(jpgFiles(i))
            End If

            cdt.items.Add(New ListViewItem(strFileName, i))
        Next

        If jpgFiles.Count > 0 Then
            strToolStripStatusLabel1 = "サムネイルをリストビューに追加しています ４／５"
        End If
        flag4AddListView = True

        e.Result = cdt
    End Sub

    ''' <summary>
    ''' Any exception from the inner step is swallowed, so this worker never completes with an
    ''' error.
    ''' </summary>
    Public Sub BackAddListViewAll_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Try
            BackAddListViewAll_DoWork2(sender, e)
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Only raises flagAddListViewComplete, marking that the add-to-list stage as a whole has run.
    ''' </summary>
    Public Sub BackAddListViewAll_DoWork2(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        flagAddListViewComplete = True
    End Sub

#End Region

    ''' <summary>
    ''' Recomputes the list view and splitter sizes on every resize. After the form has been shown,
    ''' the normal state saves position and size to appSettings and applies the normal splitter
    ''' distances, while the maximized state applies the maximized set. A minimized window matches
    ''' neither branch, so nothing is saved.
    ''' </summary>
    Private Sub Form1_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        FuncListViewSizeAutoChange(Me)
        FuncSplitContainer3AutoSizeChange()
        ' Requiring flagForm1_Shown keeps resize events raised during startup from overwriting the
        ' saved settings.
        If flagForm1_Shown = True And Me.WindowState <> FormWindowState.Maximized _
                And Me.WindowState <> FormWindowState.Minimized Then
            appSettings.intForm1PosX = Me.Location.X
            appSettings.intForm1PosY = Me.Location.Y
            appSettings.intForm1Height = Me.Height
            appSettings.intForm1Width = Me.Width
            SplitContainer1.SplitterDistance = appSettings.intSplitterDistance1
            SplitContainer2.SplitterDistance = appSettings.intSplitterDistance2
            SplitContainer4.SplitterDistance = appSettings.intSplitterDistance4
            flagForm1Maximized = False
        End If
        If flagForm1_Shown = True And Me.WindowState = FormWindowState.Maximized Then
            SplitContainer1.SplitterDistance = appSettings.intSplitterDistance1Maximized
            SplitContainer2.SplitterDistance = appSettings.intSplitterDistance2Maximized
            SplitContainer4.SplitterDistance = appSettings.intSplitterDistance4Maximized
            flagForm1Maximized = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the double-clicked picture. With CheckBox2 checked it is shown in this form; otherwise
    ''' it is shown in the second form, which is created and shown on first use.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick

        Dim strTmp As String
        ' In mode 2, the ListView1 index is used as a ListBox2 index. The path is read from
        ' ListBox2, and its selection is kept in step. In other modes its items do not follow
        ' ListBox2, so nothing is opened.
        If flagForm3RadioButton = 2 Then
            If ListView1.SelectedItems.Count = 0 Then Exit Sub
            Dim intSelectNum As Integer
            intSelectNum = ListView1.SelectedItems(0).Index
            strTmp = ListBox2.Items(intSelectNum).ToString()
            ListBox2.SetSelected(ListView1.SelectedItems(0).Index, True)
        Else
            Exit Sub
        End If

        If CheckBox2.Checked = True Then
            ShowPicture(strTmp)
        Else
            If flagForm2Open = False Then
                FuncCreateForm2Instance()
                f2.Show()
                flagForm2Open = True
            End If
            ' A minimized viewer is restored to preWindowState before the new picture is passed to
            ' it.
            If f2.WindowState = FormWindowState.Minimized Then
                f2.WindowState = preWindowState
            End If
            f2.ShowPicture(strTmp)
        End If
    End Sub

    ''' <summary>
    ''' Like the ListView1 handler, but with no mode check. The selected index is always used
    ''' directly as a ListBox2 index, so both lists must hold the same entries in the same order.
    ''' </summary>
    Private Sub ListView2_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView2.DoubleClick
        Dim strTmp As String
        If ListView2.SelectedIndices.Count > 0 Then
            strTmp = ListBox2.Items(ListView2.SelectedIndices(0)).ToString()
            ListBox2.SetSelected(ListView2.SelectedIndices(0), True)
            If CheckBox2.Checked = True Then
                ShowPicture(strTmp)
            Else
                If flagForm2Open = False Then
                    FuncCreateForm2Instance()
                    f2.Show()
                    flagForm2Open = True
                End If
                If f2.WindowState = FormWindowState.Minimized Then
                    f2.WindowState = preWindowState
                End If
                f2.ShowPicture(strTmp)
            End If
        End If
    End Sub


    Private Sub ListView1_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick

    End Sub

    Private Sub ListView1_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged

    End Sub

    Private Sub ListView1_ItemActivate(sender As Object, e As System.EventArgs) Handles ListView1.ItemActivate

    End Sub


    Private Sub ListView1_MouseEnter(sender As Object, e As System.EventArgs) Handles ListView1.MouseEnter

    End Sub

    ''' <summary>
    ''' Owner-draws one item. On an item's first draw it builds that thumbnail and records the fact
    ''' in flagThumbnailNo, then paints the background, the image and optionally the name. Setting
    ''' DrawDefault to False leaves all painting to this code.
    ''' </summary>
    Public Sub ListView2_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles ListView2.DrawItem

        Static flagDrawItemNow As Boolean = False
        flagDrawItemNow = True
        e.DrawDefault = False

        ' Thumbnails are built lazily. Each index is built once and kept in thumbnail1 at the
        ' item's own index, and later draws reuse it.
        If flagThumbnailNo(e.ItemIndex) = False Then
            flagThumbnailNo(e.ItemIndex) = True
            'サムネイルを作り直してバックグランドの画像を書き換え
            Dim img As Image
            Try
                img = Image.FromFile(CStr(jpgFiles(e.ItemIndex)))
            Catch ex As Exception
                img = CType(imgError.Clone(), Image)
            End Try
            thumbnail1(e.ItemIndex) = createThumbnail(img,
                                  appSettings.intThumbnailWidth,
                                  appSettings.intThumbnailHeight)
            img.Dispose()
        End If

        'アイテムの状態によって、背景色を決定する
        If e.Item.Selected = True Then
            ' When selected, the fill is 4 pixels wider and taller than the thumbnail and starts
            ' at the item corner. The image drawn at +2 then leaves a 2 pixel frame; a 100 by 75
            ' thumbnail gives a 104 by 79 fill.
            Dim rectTmp As New Rectangle(e.Bounds.X, e.Bounds.Y,
                                      appSettings.intThumbnailWidth + 4,
                                      appSettings.intThumbnailHeight + 4)
            Using sb As New SolidBrush(colorThumbnaiSelectedBorderColor)
                e.Graphics.FillRectangle(sb, rectTmp)
            End Using
        Else
            Using sb As New SolidBrush(colorThumbnaiMargin)
                ' When not selected, only the area the image will cover is filled, at the same +2
                ' offset, so no frame shows.
                Dim rectTmp As New Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2,
                                          appSettings.intThumbnailWidth - 0,
                                          appSettings.intThumbnailHeight - 0)
                e.Graphics.FillRectangle(sb, rectTmp)
            End Using
        End If

        'サムネイル画像を描画する

        Dim mDrawImageRectangle As Rectangle =
            New Rectangle(New Point(e.Bounds.X + 2, e.Bounds.Y + 2),
                          New System.Drawing.Size(appSettings.intThumbnailWidth,
                                                  appSettings.intThumbnailHeight))

        ' The thumbnail is drawn scaled into the fixed thumbnail rectangle, whatever its own size.
        e.Graphics.DrawImage(thumbnail1(e.ItemIndex), mDrawImageRectangle)

        ' The name box starts 5 pixels below the image height and uses the rest of the item,
        ' centred both ways. With a 120 pixel item and a 75 pixel thumbnail, it starts at Y+80 and
        ' is 40 pixels tall.
        If appSettings.flagForm3CheckBox1 = True Then
            Dim sf As New System.Drawing.StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center

            '文字色を決定する
            If e.Item.Selected = True Then
                Using sb As New SolidBrush(colorThumbnailVirtualSelectedFontColor)
                    e.Graphics.DrawString(e.Item.Text, ListView1.Font, sb,
                                          New RectangleF(e.Bounds.X, e.Bounds.Y + mDrawImageRectangle.Height + 5, e.Bounds.Width, e.Bounds.Height - mDrawImageRectangle.Height - 5), sf)
                End Using
            Else
                Using sb As New SolidBrush(colorThumbnailVirtualFontColor)
                    e.Graphics.DrawString(e.Item.Text, ListView1.Font, sb,
                                          New RectangleF(e.Bounds.X, e.Bounds.Y + mDrawImageRectangle.Height + 5, e.Bounds.Width, e.Bounds.Height - mDrawImageRectangle.Height - 5), sf)
                End Using
            End If
        End If
        flagDrawItemNow = False
    End Sub

End Class
