' Helpers around f2's PictureBox2: they park it at the top center, decide whether it may slide in,
' hit-test mouse points against two top zones, and copy a box-wide strip of a control into a new
' bitmap through GDI BitBlt.
Imports System.Drawing


Module Module4

    Private Declare Function BitBlt Lib "gdi32.dll" (
        ByVal hdcDest As IntPtr,
        ByVal nXDest As Integer,
        ByVal nYDest As Integer,
        ByVal nWidth As Integer,
        ByVal nHeight As Integer,
        ByVal hdcSrc As IntPtr,
        ByVal nXSrc As Integer,
        ByVal nYSrc As Integer,
        ByVal dwRop As Integer) As Boolean

    Public Image1 As Image 'Thumnail表示へ
    Public bmp As Bitmap 'Fade Outで遊ぶため

    ''' <summary>
    ''' GDI raster operation that copies source pixels unchanged.
    ''' </summary>
    Const SRCCOPY As Integer = 13369376

    Public flagMouseCursorOnForm2 As Boolean = False

    '-----------------以下は保留とする。透過処理を検討するためのもの---------------------
    Public Function FuncDisplayTranslucentForm() As Boolean 'FadeOutでFeet風に遊ぶ方法を検討中
        Dim positionNowX As Integer

        positionNowX = f2.ClientSize.Width / 2
        Dim halfPictureBox2 As Integer = CType(f2.PictureBox2.Width / 2, Integer)

        f2.PointToScreen(New Point(f2.PictureBox2.Location.X, f2.PictureBox2.Location.Y))
        f2.PointToScreen(New Point(f2.Left, f2.Top))

        Dim testHeight As Integer = f2.PictureBox2.Height

        f2.PictureBox2.Visible = True
        Form2.PointToClient(New Point(Form2.PictureBox2.Location.X, Form2.PictureBox2.Location.Y))
        ' A Top of -40 hides the box's upper 40 pixels; FuncMoveSlideForm later sets Top to 0.
        f2.PictureBox2.Top = -40
        f2.PictureBox2.Left = CType(f2.ClientSize.Width / 2 - f2.PictureBox2.Width / 2, Integer)


        Return True
    End Function

    Public Function FuncMoveSlideForm() As Boolean
        If f2.Cursor <> Cursors.Hand Then 'Formの幅が255以下になると気持ち悪い。ButtonのVisibleがおかしくなる
            ' Needs a non-hand cursor and a size of at least 255×100; otherwise the function ends
            ' without Return and yields False.
            If Not (f2.Width < 255 Or f2.Height < 100) Then
                f2.CaputureControlBegin() 'Form2全体のレイアウトをキャプチャする
                f2.PictureBox2.Top = 0
                f2.PictureBox2.BringToFront()
                Return True
            End If
        End If

    End Function

    Public Function FuncJudgementMouseCursorOnFormTop(ByVal x As Integer, ByVal y As Integer) As Boolean
        If ((y < 45) And (y >= 0)) Then
            ' Example: width 600 and box width 100 accept x from 200 to 400, for y 0 to 44.
            If (x >= f2.Width / 2 - (f2.PictureBox2.Width / 2 + 50) And x <= f2.Width / 2 + f2.PictureBox2.Width / 2 + 50) Then
                'フェードアウトマークボタンの上にいるとき
                Return True
            End If
        End If
        Return False

    End Function

    Public Function CaptureControl(ctrl As Control) As Bitmap
        Dim g1 As Graphics = ctrl.CreateGraphics()
        Dim bmpWork As Bitmap = New Bitmap(f2.PictureBox2.Width, f2.PictureBox2.Height, g1)

        Dim g2 As Graphics = Graphics.FromImage(bmpWork)

        Dim hdc2 As IntPtr = g1.GetHdc()
        Dim hdc As IntPtr = g2.GetHdc()
        ' The source starts at x PictureBox2.Left and y 0, so the copy is the control's strip
        ' under the box column.
        BitBlt(hdc, 0, 0, bmpWork.Width, bmpWork.Height, hdc2, f2.PictureBox2.Left, 0, SRCCOPY)

        ' Each device context is released before its Graphics is disposed.
        g1.ReleaseHdc(hdc2)
        g2.ReleaseHdc(hdc)

        g2.Dispose()
        g1.Dispose()

        Return bmpWork

    End Function

    Public Function FuncJudgementMouseCursorOnBookMark(ByVal x As Integer, ByVal y As Integer) As Boolean
        If ((y < 40) And (y > 0)) Then
            ' Accepts x 66 to 99 and y 1 to 39.
            If (x < 100 And x > 65) Then
                Return True
            End If
        End If
        Return False

    End Function
End Module
