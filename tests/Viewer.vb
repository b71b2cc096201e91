Imports System.Threading
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the viewer in this process on one UI thread with its own message loop, as the program
''' joins it: Form1's default instance, f2 and f3. Tests call into that thread and answer the
''' message boxes and dialogs that the program opens. The runner's first argument, the test
''' assembly, reaches the program as a start file that is no picture, so each start also answers
''' the program's two messages for it.
''' </summary>
Friend Module Viewer
    Private ctl As Control
    Private uiContext As SynchronizationContext
    Public ReadOnly StartDir As String = Application.StartupPath
    Public ReadOnly Messages As New List(Of String)

    Private Sub EnsureThread()
        If ctl IsNot Nothing Then Return
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                ctl = New Control()
                                ctl.CreateControl()
                                uiContext = New WindowsFormsSynchronizationContext()
                                SynchronizationContext.SetSynchronizationContext(uiContext)
                                ' Mono's context posts through one control made by whichever thread
                                ' first made a control: a test's JIT may have run the program's module
                                ' initializers (New Form2) on its own thread. Posts come here instead.
                                GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, ctl)
                                AddHandler Application.ThreadException, Sub(sender, e) Console.WriteLine("UI EXCEPTION " & e.Exception.ToString())
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>
    ''' Mono runs an invoked call in the caller's context, so the call is put back into the UI
    ''' thread's: the program's workers post their completion there.
    ''' </summary>
    Private Function OnUi(Of T)(ByVal f As Func(Of T)) As Func(Of T)
        Return Function()
                   SynchronizationContext.SetSynchronizationContext(uiContext)
                   Return f()
               End Function
    End Function

    Public Function Ui(Of T)(ByVal f As Func(Of T)) As T
        EnsureThread()
        Return CType(ctl.Invoke(OnUi(f)), T)
    End Function

    Public Sub Ui(ByVal a As Action)
        Ui(Function()
               a()
               Return True
           End Function)
    End Sub

    ''' <summary>Runs a on the UI thread without waiting, for calls that open a modal window.</summary>
    Public Sub Later(ByVal a As Action)
        EnsureThread()
        ctl.BeginInvoke(OnUi(Function()
                                 a()
                                 Return True
                             End Function))
    End Sub

    Public Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 20000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            If Ui(cond) Then Return True
            If sw.ElapsedMilliseconds > ms Then Return False
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>Lets the program's timers and workers run for ms milliseconds.</summary>
    Public Sub Pump(Optional ByVal ms As Integer = 500)
        Thread.Sleep(ms)
        Ui(Sub() Application.DoEvents())
    End Sub

    ''' <summary>Waits until no listing is queued or collecting: the program drops a request that comes while one collects.</summary>
    Public Sub Idle()
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Pump(200)
        Loop Until sw.ElapsedMilliseconds > 20000 OrElse Ui(Function() queClassDrawThumbnail.Count = 0 AndAlso Not BackCollectFilePath.IsBusy)
    End Sub

    ''' <summary>The modal window on top, unless it is one of except, those open before.</summary>
    Public Function ModalForm(Optional ByVal except As Form() = Nothing) As Form
        Dim f As Form = Ui(Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(m) m.Modal AndAlso m.Visible))
        Return If(except IsNot Nothing AndAlso except.Contains(f), Nothing, f)
    End Function

    ''' <summary>
    ''' Waits for a modal window, closes it with result and returns its message (a message box's
    ''' text, else the window's title). OK answers a Yes/No box with Yes. In a file or folder
    ''' dialog, chosen is chosen and its OK button pressed, through the fields of Mono's dialog.
    ''' </summary>
    Public Function Answer(Optional ByVal result As DialogResult = DialogResult.OK, Optional ByVal except As Form() = Nothing, Optional ByVal chosen As String = Nothing) As String
        Dim f As Form = Nothing
        If Not WaitFor(Function() ModalForm(except) IsNot Nothing) Then Return Nothing
        f = ModalForm(except)
        Return Ui(Function()
                      If f.GetType().Name = "DialogForm" AndAlso chosen IsNot Nothing Then Return Choose(f, chosen)
                      Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                      Dim text As String = If(fi Is Nothing, f.Text, CStr(fi.GetValue(f)))
                      Dim buttons As FieldInfo = f.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance)
                      If result = DialogResult.OK AndAlso buttons IsNot Nothing AndAlso CType(buttons.GetValue(f), MessageBoxButtons) = MessageBoxButtons.YesNo Then result = DialogResult.Yes
                      f.DialogResult = result
                      Return text
                  End Function)
    End Function

    Private Function Choose(ByVal f As Form, ByVal chosen As String) As String
        Dim all As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim dlg As Object = f.GetType().GetField("owner", all).GetValue(f)
        Dim field As Func(Of String, Object) = Function(n)
                                                   Dim t As Type = dlg.GetType()
                                                   While t.GetField(n, all) Is Nothing
                                                       t = t.BaseType
                                                   End While
                                                   Return t.GetField(n, all).GetValue(dlg)
                                               End Function
        If TypeOf dlg Is FolderBrowserDialog Then
            dlg.GetType().GetField("selectedPath", all).SetValue(dlg, chosen)
            CType(field("okButton"), Button).PerformClick()
        Else
            CType(field("fileNameComboBox"), ComboBox).Text = chosen
            CType(field("openSaveButton"), Button).PerformClick()
        End If
        Return f.Text
    End Function

    ''' <summary>Runs a, which opens one or more message boxes, and answers each with OK (and chosen, see Answer).</summary>
    Public Function AnswerAll(ByVal a As Action, Optional ByVal result As DialogResult = DialogResult.OK, Optional ByVal chosen As String = Nothing) As List(Of String)
        Dim done As Boolean = False
        Dim failure As Exception = Nothing
        Dim open As Form() = Ui(Function() Application.OpenForms.Cast(Of Form)().Where(Function(m) m.Modal).ToArray())
        Later(Sub()
                  Try
                      a()
                  Catch ex As Exception
                      failure = ex
                  Finally
                      done = True
                  End Try
              End Sub)
        Dim texts As New List(Of String)
        Do
            If WaitFor(Function() done OrElse ModalForm(open) IsNot Nothing) AndAlso Not done Then
                texts.Add(Answer(result, open, chosen))
            Else
                Exit Do
            End If
        Loop
        If failure IsNot Nothing Then Throw New Exception(String.Join("|", texts), failure)
        Return texts
    End Function

    ''' <summary>Raises a control's event as Windows Forms does, through its protected On method.</summary>
    Public Sub Fire(ByVal target As Control, ByVal onMethod As String, ByVal e As EventArgs)
        Ui(Sub() target.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(target, {e}))
    End Sub

    ''' <summary>Input through X by xdotool's arguments, which X and Mono deliver as they deliver a user's.</summary>
    Public Sub XInput(ByVal args As String)
        Process.Start("xdotool", args).WaitForExit()
        Pump()
    End Sub

    ''' <summary>The screen point of a control's centre, as xdotool's "x y".</summary>
    Public Function Centre(ByVal c As Control) As String
        Return Ui(Function()
                      Dim p As Point = c.PointToScreen(New Point(c.Width \ 2, c.Height \ 2))
                      Return p.X & " " & p.Y
                  End Function)
    End Function

    Public Function Mouse(ByVal button As MouseButtons, Optional ByVal x As Integer = 1, Optional ByVal y As Integer = 1) As MouseEventArgs
        Return New MouseEventArgs(button, 1, x, y, 0)
    End Function

    ''' <summary>Opens dir through the drive and folder lists, as the program's own calls do, in view 0 to 2.</summary>
    Public Sub OpenFolder(ByVal dir As String, Optional ByVal view As Integer = 0)
        Ui(Sub() Main.ComboBox1.SelectedIndex = view)
        Idle()
        Ui(Sub() Main.DriveListBox1.Drive = dir)
        Idle()
        Ui(Sub() Main.DirListBox1.Path = dir)
        Dim n As Integer = Directory.GetFiles(dir).Length
        WaitFor(Function() Main.ListBox2.Items.Count = n AndAlso (n = 0 OrElse Main.ListBox2.Items(0).ToString().StartsWith(dir)))
        Idle()
    End Sub

    ''' <summary>Form1's default instance, which is kept per thread: always the UI thread's.</summary>
    Public ReadOnly Property Main As Form1
        Get
            Return Ui(Function() Y20230217vb_picture_viewer.My.MyProject.Forms.Form1)
        End Get
    End Property

    ''' <summary>
    ''' Starts the viewer unless it runs. fresh closes it first and starts it as on a new machine:
    ''' no settings.config, no TreeView.xml and the settings a new process has.
    ''' </summary>
    Public Sub Start(Optional ByVal fresh As Boolean = False)
        If Ui(Function() Application.OpenForms.OfType(Of Form1).Any()) Then
            If Not fresh Then Return
            Quit()
        End If
        If fresh Then
            File.Delete(Path.Combine(StartDir, "settings.config"))
            File.Delete(Path.Combine(StartDir, "TreeView.xml"))
            Ui(Sub() appSettings = New Settings)
        End If
        ' Form1_Load adds the favourites menus' items to module fields: a new process has them empty.
        Ui(Sub()
               For Each m As ContextMenuStrip In {ctMenuStrip_f1_0, ctMenuStrip_f1_1, ctMenuStrip_f1_2, ctMenuStrip_f1_3, ctMenuStrip_f1_DirListBox, ctMenuStrip_f1_tw1, ctMenuStrip_f1_tw2, ctMenuStrip_f1_tw3}
                   m.Items.Clear()
               Next
           End Sub)
        Messages.Clear()
        Messages.AddRange(AnswerAll(Sub() Main.Show()))
        Idle()
    End Sub

    ''' <summary>Closes the viewer as 終了 does, answering its questions with OK.</summary>
    Public Function Quit() As List(Of String)
        Return AnswerAll(Sub() Main.終了XToolStripMenuItem.PerformClick())
    End Function

    ''' <summary>A new folder under the temp folder holding a small picture under each name: JPEG for .jpg, else PNG.</summary>
    Public Function MakeFolder(ByVal ParamArray names As String()) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "viewer" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        For i As Integer = 0 To names.Length - 1
            Using bmp As New Bitmap(20 + i, 10 + i)
                bmp.Save(Path.Combine(dir, names(i)), If(names(i).EndsWith(".jpg"), Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png))
            End Using
        Next
        Return dir
    End Function
End Module
