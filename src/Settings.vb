''' <summary>
''' Stores the program's preferences as public read/write properties over private fields that carry
''' defaults: integer sizes, positions, splitter distances and intervals, a Double zoom step,
''' boolean flags and '#RRGGBB' colour strings. The shared Instance property creates one default
''' object on first use. LoadFromXmlFile and SaveToXmlFile move settings between the appSettings
''' variable and settings.config in the startup folder, using XmlSerializer and UTF-8 without a
''' byte-order mark. XmlSerializer builds a new object through the parameterless constructor, so
''' every field initializer runs first and only the elements present in the file overwrite them.
''' Properties missing from the file therefore keep their defaults.
''' </summary>
<Serializable()>
Public Class Settings

    ''' <summary>
    ''' These defaults apply when no file has been loaded or when the file lacks the matching
    ''' element; the setters do no range checks, so zero or negative values are stored as given.
    ''' </summary>
    Private _intForm1PosX As Integer = 100
    Private _intForm1PosY As Integer = 100
    Private _intForm1Width As Integer = 1000
    Private _intForm1Height As Integer = 600

    ''' <summary>
    ''' Interval and timing defaults are plain integers; nothing in this class keeps them above
    ''' zero.
    ''' </summary>
    Private _intTimer2and3Interval As Integer = 250
    ''' <summary>
    ''' The zoom step is a Double multiplier; the setter accepts any value, including zero or
    ''' negatives.
    ''' </summary>
    Private _zoomAmount As Double = 1.1
    Private _intTimeToLongPush As Integer = 500
    ''' <summary>
    ''' Each padding and size value is independent, so nothing here keeps thumbnail size and padding
    ''' consistent with each other.
    ''' </summary>
    Private _intThumbnailTopPadding As Integer = 20
    Private _intThumbnailLeftPadding As Integer = 15
    Private _intThumbnailHeight As Integer = 100
    Private _intThumbnailWidth As Integer = 100

    ''' <summary>
    ''' Normal-window splitter defaults; the maximized counterparts below are held separately and
    ''' derived from the screen.
    ''' </summary>
    Private _intSplitterDistance1 As Integer = 250
    Private _intSplitterDistance2 As Integer = 200
    Private _intSplitterDistance4 As Integer = 300

    ''' <summary>
    ''' Stored as Integer but exposed through a Boolean property. VB reads -1 as True and 0 as False
    ''' and writes True back as -1, so checkbox1 starts True and checkbox2 starts False.
    ''' </summary>
    Private _flagForm1CheckBox1 As Integer = -1
    Private _flagForm1CheckBox2 As Integer = 0

    ''' <summary>
    ''' Same Integer-behind-Boolean pattern as above, so this default reads as True.
    ''' </summary>
    Private _flagForm3CheckBox1 As Integer = -1
    Private _intForm1Timer2Interval As Integer = 300
    ''' <summary>
    ''' Unlike the flags above, this one and flagForm3CheckBox5 are declared Boolean, so no Integer
    ''' conversion takes place.
    ''' </summary>
    Private _flagForm3CheckBox2 As Boolean = False

    ''' <summary>
    ''' Colours are kept as strings so XmlSerializer writes them as plain text; nothing here checks
    ''' their format, so a malformed value loaded from the file is kept as is.
    ''' </summary>
    Private _strListView1And2BackColor As String = "#E3F2FD"
    Private _strThumbnaiMarginColor As String = "#64B5F6"
    Private _strThumbnaiSelectedBorderColor As String = "#FFFF00"
    Private _strPictureBoxAndForm2BackColor As String = "#CFD8DC"

    Private _strThumbnailVirtualFontColor As String = "#111111"
    Private _strThumbnailVirtualSelectedFontColor As String = "#000000"

    Private _flagForm3CheckBox5 As Boolean = True

    ''' <summary>
    ''' Second-window geometry defaults, independent of the first window's values.
    ''' </summary>
    Private _intForm2PosX As Integer = 100
    Private _intForm2PosY As Integer = 100
    Private _intForm2Width As Integer = 600
    Private _intForm2Height As Integer = 500

    ''' <summary>
    ''' Default 2; the setter stores any integer, including one outside the range of whatever list
    ''' it indexes.
    ''' </summary>
    Private _intForm1ComboBox1 As Integer = 2

    ''' <summary>
    ''' Evaluated each time a Settings object is constructed, so the default is the folder the
    ''' executable started from.
    ''' </summary>
    Private _strCurrentDirectoryPathButton1Click As String = Application.StartupPath

    ''' <summary>
    ''' Starts at 0 until a state is written; the setter stores any integer without checking it
    ''' against the values named in the comment.
    ''' </summary>
    Private _intWindowState As Integer = 0 'normalだったら１maximizedだったら２

    '最大化時のSplitterDistance////////////////////////////////////
    Private _intSplitterDistance1Maximized As Integer = Screen.PrimaryScreen.Bounds.Width / 5
    ''' <summary>
    ''' Computed from the primary screen when an instance is built. The division yields a Double
    ''' that VB rounds to the nearest integer with ties going to even, so a 1920-pixel width gives
    ''' 384 and a 1366 width gives 273 (from 273.2).
    ''' </summary>
    Private _intSplitterDistance2Maximized As Integer = Screen.PrimaryScreen.Bounds.Width / 5
    ''' <summary>
    ''' Half the primary screen height, so 1080 gives 540; a value loaded from the file replaces it.
    ''' </summary>
    Private _intSplitterDistance4Maximized As Integer = Screen.PrimaryScreen.Bounds.Height / 2
    '最大化時のSplitterDistance////////////////////////////////////

    '最大化時のSplitterDistance////////////////////////////////////
    Public Property intSplitterDistance1Maximized() As Integer
        Get
            Return _intSplitterDistance1Maximized
        End Get
        Set(value As Integer)
            _intSplitterDistance1Maximized = value
        End Set
    End Property

    Public Property intSplitterDistance2Maximized() As Integer
        Get
            Return _intSplitterDistance2Maximized
        End Get
        Set(value As Integer)
            _intSplitterDistance2Maximized = value
        End Set
    End Property

    Public Property intSplitterDistance4Maximized() As Integer
        Get
            Return _intSplitterDistance4Maximized
        End Get
        Set(value As Integer)
            _intSplitterDistance4Maximized = value
        End Set
    End Property
    '最大化時のSplitterDistance////////////////////////////////////


    Public Property intWindowState() As Integer
        Get
            Return _intWindowState
        End Get
        Set(value As Integer)
            _intWindowState = value
        End Set
    End Property

    Public Property strCurrentDirectoryPathButton1Click() As String
        Get
            Return _strCurrentDirectoryPathButton1Click
        End Get
        Set(value As String)
            _strCurrentDirectoryPathButton1Click = value
        End Set
    End Property

    Public Property intForm1ComboBox1() As Integer
        Get
            Return _intForm1ComboBox1
        End Get
        Set(value As Integer)
            _intForm1ComboBox1 = value
        End Set
    End Property

    Public Property strThumbnailVirtualSelectedFontColor() As String
        Get
            Return _strThumbnailVirtualSelectedFontColor
        End Get
        Set(value As String)
            _strThumbnailVirtualSelectedFontColor = value
        End Set
    End Property

    Public Property strThumbnailVirtualFontColor() As String
        Get
            Return _strThumbnailVirtualFontColor
        End Get
        Set(value As String)
            _strThumbnailVirtualFontColor = value
        End Set
    End Property

    Public Property intForm2PosX() As Integer
        Get
            Return _intForm2PosX
        End Get
        Set(value As Integer)
            _intForm2PosX = value
        End Set
    End Property

    Public Property intForm2PosY() As Integer
        Get
            Return _intForm2PosY
        End Get
        Set(value As Integer)
            _intForm2PosY = value
        End Set
    End Property

    Public Property intForm2Width() As Integer
        Get
            Return _intForm2Width
        End Get
        Set(value As Integer)
            _intForm2Width = value
        End Set
    End Property

    Public Property intForm2Height() As Integer
        Get
            Return _intForm2Height
        End Get
        Set(value As Integer)
            _intForm2Height = value
        End Set
    End Property

    Public Property flagForm3CheckBox5() As Boolean
        Get
            Return _flagForm3CheckBox5
        End Get
        Set(value As Boolean)
            _flagForm3CheckBox5 = value
        End Set
    End Property

    Public Property strPictureBoxAndForm2BackColor() As String
        Get
            Return _strPictureBoxAndForm2BackColor
        End Get
        Set(value As String)
            _strPictureBoxAndForm2BackColor = value
        End Set
    End Property

    Public Property strListView1And2BackColor() As String
        Get
            Return _strListView1And2BackColor
        End Get
        Set(value As String)
            _strListView1And2BackColor = value
        End Set
    End Property

    Public Property strThumbnaiMarginColor() As String
        Get
            Return _strThumbnaiMarginColor
        End Get
        Set(value As String)
            _strThumbnaiMarginColor = value
        End Set
    End Property

    Public Property strThumbnaiSelectedBorderColor() As String
        Get
            Return _strThumbnaiSelectedBorderColor
        End Get
        Set(value As String)
            _strThumbnaiSelectedBorderColor = value
        End Set
    End Property

    Public Property flagForm1CheckBox1() As Boolean
        Get
            ' Converted from the Integer field, so any nonzero stored value reads as True.
            Return _flagForm1CheckBox1
        End Get
        Set(value As Boolean)
            ' True is stored as -1 and False as 0.
            _flagForm1CheckBox1 = value
        End Set
    End Property

    Public Property flagForm1CheckBox2() As Boolean
        Get
            Return _flagForm1CheckBox2
        End Get
        Set(value As Boolean)
            _flagForm1CheckBox2 = value
        End Set
    End Property

    Public Property flagForm3CheckBox2() As Boolean
        Get
            Return _flagForm3CheckBox2
        End Get
        Set(value As Boolean)
            _flagForm3CheckBox2 = value
        End Set
    End Property

    Public Property intForm1Timer2Interval() As Integer
        Get
            Return _intForm1Timer2Interval
        End Get
        Set(value As Integer)
            _intForm1Timer2Interval = value
        End Set
    End Property

    Public Property flagForm3CheckBox1() As Boolean
        Get
            ' Reads the Integer field through the same conversion, so the default -1 returns True.
            Return _flagForm3CheckBox1
        End Get
        Set(value As Boolean)
            _flagForm3CheckBox1 = value
        End Set
    End Property

    Public Property intSplitterDistance1() As Integer
        Get
            Return _intSplitterDistance1
        End Get
        Set(value As Integer)
            _intSplitterDistance1 = value
        End Set
    End Property

    Public Property intSplitterDistance2() As Integer
        Get
            Return _intSplitterDistance2
        End Get
        Set(value As Integer)
            _intSplitterDistance2 = value
        End Set
    End Property

    Public Property intSplitterDistance4() As Integer
        Get
            Return _intSplitterDistance4
        End Get
        Set(value As Integer)
            _intSplitterDistance4 = value
        End Set
    End Property

    Public Property intForm1PosX() As Integer
        Get
            Return _intForm1PosX
        End Get
        Set(value As Integer)
            _intForm1PosX = value
        End Set
    End Property

    Public Property intForm1PosY() As Integer
        Get
            Return _intForm1PosY
        End Get
        Set(value As Integer)
            _intForm1PosY = value
        End Set
    End Property

    Public Property intForm1Width() As Integer
        Get
            Return _intForm1Width
        End Get
        Set(value As Integer)
            _intForm1Width = value
        End Set
    End Property

    Public Property intForm1Height() As Integer
        Get
            Return _intForm1Height
        End Get
        Set(value As Integer)
            _intForm1Height = value
        End Set
    End Property

    Public Property intTimer2and3Interval() As Integer
        Get
            Return _intTimer2and3Interval
        End Get
        Set(value As Integer)
            _intTimer2and3Interval = value
        End Set
    End Property

    Public Property zoomAmount() As Double
        Get
            Return _zoomAmount
        End Get
        Set(value As Double)
            _zoomAmount = value
        End Set
    End Property

    Public Property intTimeToLongPush() As Integer
        Get
            Return _intTimeToLongPush
        End Get
        Set(value As Integer)
            _intTimeToLongPush = value
        End Set
    End Property

    Public Property intThumbnailTopPadding() As Integer
        Get
            Return _intThumbnailTopPadding
        End Get
        Set(value As Integer)
            _intThumbnailTopPadding = value
        End Set
    End Property

    Public Property intThumbnailLeftPadding() As Integer
        Get
            Return _intThumbnailLeftPadding
        End Get
        Set(value As Integer)
            _intThumbnailLeftPadding = value
        End Set
    End Property

    Public Property intThumbnailHeight() As Integer
        Get
            Return _intThumbnailHeight
        End Get
        Set(value As Integer)
            _intThumbnailHeight = value
        End Set
    End Property

    Public Property intThumbnailWidth() As Integer
        Get
            Return _intThumbnailWidth
        End Get
        Set(value As Integer)
            _intThumbnailWidth = value
        End Set
    End Property

    <System.NonSerialized()>
    Private Shared _instance As Settings

    <System.Xml.Serialization.XmlIgnore()>
    Public Shared Property Instance() As Settings
        Get
            ' Builds a default object on first read; assigning Nothing makes the next read create
            ' a fresh default one.
            If _instance Is Nothing Then _instance = New Settings()
            Return _instance
        End Get
        Set(value As Settings)
            ' Replaces the shared object outright; LoadFromXmlFile does not touch it and assigns
            ' to appSettings instead.
            _instance = value
        End Set
    End Property

    '設定ファイルを読み込み、コピーする
    Public Shared Sub LoadFromXmlFile()
        'ファイル名を指定する
        Dim filePath As String = GetSettingPath()

        ' Left Nothing until the StreamReader opens, which lets the Catch block tell whether there
        ' is a reader to dispose.
        Dim sr As System.IO.StreamReader
        'XmlSerializerオブジェクトを作成
        Dim xmlSerializer As System.Xml.Serialization.XmlSerializer =
        New System.Xml.Serialization.XmlSerializer(GetType(Settings))

        ' A missing or unreadable file, malformed XML, or XML that does not describe a Settings
        ' object all end up in the Catch block.
        Try
            '読み込むファイルを開く
            sr = New System.IO.StreamReader(filePath,
                New System.Text.UTF8Encoding(False))
            '読み込む
            Dim obj As Object = xmlSerializer.Deserialize(sr)
            ' Closed right after reading, so the file is released before the result is stored.
            sr.Close()

            'Settingsのインスタンスにコピーする
            appSettings = CType(obj, Settings)
        Catch ex As Exception
            ' When the StreamReader constructor itself failed, sr is still Nothing and nothing is
            ' disposed.
            If sr IsNot Nothing Then sr.Dispose()
            ' The caller receives a plain Exception that carries only the message text, so it
            ' cannot catch a FileNotFoundException or an InvalidOperationException by type.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    '設定ファイルに書き込む
    Public Shared Sub SaveToXmlFile()
        'ファイル名を指定する
        Dim filePath As String = GetSettingPath()

        '書き込むファイルを開く
        Dim sw As New System.IO.StreamWriter(filePath, False,
            New System.Text.UTF8Encoding(False))
        'XmlSerializerオブジェクトを作成
        Dim xmlSerializer As System.Xml.Serialization.XmlSerializer =
            New System.Xml.Serialization.XmlSerializer(GetType(Settings))
        'シリアル化し、XMLファイルに保存する
        xmlSerializer.Serialize(sw, appSettings)
        ' Close flushes the buffered XML. Because the writer was opened with append set to False,
        ' an existing settings file is overwritten rather than extended.
        sw.Close()
    End Sub

    '設定ファイルのパスを取得する
    Private Shared Function GetSettingPath() As String
        ' Joins a backslash and the fixed file name onto the startup folder, so loading and saving
        ' always use the same file.
        Return System.Windows.Forms.Application.StartupPath & "\settings.config"
    End Function
End Class
