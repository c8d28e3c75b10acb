' Clock panel view model that holds the clock's appearance (font, border, background brush or
' image, window position) and its mode, and builds the displayed text on demand in FormatTime.
' Every constructor starts a DispatcherTimer that ticks every 100 ms and raises a ClockDisplay
' change so bound views read the text again, except while the clock is stopped. A panel comes from
' the parameterized constructor, from Clone, or from JSON through the parameterless constructor,
' after which InitJSON supplies the parent, commands, a fresh timer and the non-serialized brush.
' Colour, file and panel actions run through command objects created in WireupCommands, and
' AddWindow shows a frmPanelClock bound to this instance.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Newtonsoft.Json

Partial Public Class mPanelClock
    Inherits panelMasterObject

    ''' <summary>
    ''' Each constructor creates and starts one of these; InitJSON stops the one made by the JSON
    ''' constructor and replaces it.
    ''' </summary>
    Dim MyDisplayTimer As Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Counts down by one on each tick while the parent reports a local event, and wraps back to
    ''' 600; at 100 ms per tick, a full cycle spans 60 seconds of such ticks.
    ''' </summary>
    Dim iRefreshCounter As Integer = 600
    ''' <summary>
    ''' Has no backing field: every read calls FormatTime, so the text is only as fresh as the last
    ''' change notification, which comes from the timer and the ClockState setter.
    ''' </summary>
    Public ReadOnly Property ClockDisplay As String
        Get
            Return FormatTime()
        End Get
    End Property

    ''' <summary>
    ''' FormatTime reads its KeyValue as a count of UTC ticks marking when the clock started, with
    ''' "0" meaning not started; both the parameterized constructor and InitJSON reset it to the
    ''' parent's first clock.
    ''' </summary>
    Public Property SelectedClock As KeyPairObject
        Get
            Return _SelectedClock
        End Get
        Set(value As KeyPairObject)
            _SelectedClock = value
            OnPropertyChanged("SelectedClock")
        End Set
    End Property
        ''' <summary>
        ''' The setter also raises ClockDisplay, which matters for Stopped: the timer stops
        ''' notifying in that state, so this notification is what makes a view show 0:00.
        ''' </summary>
        Public Property ClockState As ClockStates
            Get
                Return _ClockState
            End Get
            Set(value As ClockStates)
                _ClockState = value
                OnPropertyChanged("ClockState")
                OnPropertyChanged("ClockDisplay")
            End Set
        End Property
        ''' <summary>
        ''' Choices offered for ClockState; the constructors and InitJSON clear and refill it with
        ''' Stopped, ShowDateTime and Running in that order.
        ''' </summary>
        Public Property TheClockStates As List(Of ClockStates)
            Get
                Return _TheClockStates
            End Get
            Set(value As List(Of ClockStates))
                _TheClockStates = value
                OnPropertyChanged("TheClockStates")
            End Set
        End Property
    Dim _isCreated As Boolean = False
    ''' <summary>
    ''' CreateScreen sets this to True on the copy it adds to the parent's screen list; Clone
    ''' carries the source's value across.
    ''' </summary>
    Public Property isCreated As Boolean
        Get
            Return _isCreated
        End Get
        Set(value As Boolean)
            _isCreated = value
            OnPropertyChanged("isCreated")
        End Set
    End Property


    Dim _ImageStrechList As List(Of mKeyPair)
    ''' <summary>
    ''' Not serialized, so every constructor rebuilds it. Each entry's number equals its position in
    ''' the list, and the numbering follows WPF's Stretch values, which lets InitJSON look a saved
    ''' selection up by number.
    ''' </summary>
    <JsonIgnore>
    Public Property ImageStrechList As List(Of mKeyPair)
        Get
            Return _ImageStrechList
        End Get
        Set(value As List(Of mKeyPair))
            _ImageStrechList = value
            OnPropertyChanged("ImageStrechList")
        End Set
    End Property

    Dim _SelectedBackgroundStretch As mKeyPair
    ''' <summary>
    ''' Serialized, but after loading, InitJSON swaps it for the list entry with the same number, so
    ''' the selection refers to an instance held in ImageStrechList.
    ''' </summary>
    Public Property SelectedBackgroundStretch As mKeyPair
        Get
            Return _SelectedBackgroundStretch
        End Get
        Set(value As mKeyPair)
            _SelectedBackgroundStretch = value
            OnPropertyChanged("SelectedBackgroundStretch")
        End Set
    End Property

    Dim _isConfigPanelExpanded As Boolean = False
    Public Property isConfigPanelExpanded As Boolean
        Get
            Return _isConfigPanelExpanded
        End Get
        Set(value As Boolean)
            _isConfigPanelExpanded = value
            OnPropertyChanged("isConfigPanelExpanded")
        End Set
    End Property


    ''' <summary>
    ''' Saves the panel as a new screen: a copy marked as created is appended to the parent's
    ''' Screens, so later edits to this panel's own properties do not alter the saved entry, though
    ''' reference-typed values such as brushes and lists are shared through Clone.
    ''' </summary>
    Private Sub CreateScreen()

        Dim MyCopy As mPanelClock = Clone()
        MyCopy.isCreated = True

        MyParent.Screens.Add(MyCopy)
    End Sub


    ''' <summary>
    ''' Builds a new panel through the parameterized constructor, which gives the copy its own timer
    ''' and commands, then overwrites its settings from this one. Values are assigned, not
    ''' duplicated, so brushes, the image, the state list and the selected clock are the same
    ''' objects in both panels. Order matters: MyBackgroundBrush is assigned after MyDegrees, whose
    ''' setter replaces the background with a gradient, so the copy keeps the source's actual brush.
    ''' </summary>
    Public Function Clone() As mPanelClock
        Dim tRet As New mPanelClock(Me.MyParent) With {
            .PanelName = Me.PanelName,
            .isCreated = Me.isCreated,
            .SelectedClock = SelectedClock,
            .TheClockStates = TheClockStates,
            .ClockState = ClockState,
            .MyBorderLeft = MyBorderLeft,
            .MyBorderRight = MyBorderRight,
            .MyBorderTop = MyBorderTop,
            .MyBorderBottom = MyBorderBottom,
            .SelectedBorderColor = SelectedBorderColor,
            .MyBorderBursh = MyBorderBursh,
            .SelectedFontColor = SelectedFontColor,
            .MyFontBursh = MyFontBursh,
            .SelectedFontStokeColor = SelectedFontStokeColor,
            .MyFontStokeBursh = MyFontStokeBursh,
            .MyFontStoke = MyFontStoke,
            .MyFontSize = MyFontSize,
            .MyFontFamily = MyFontFamily,
            .MyFontBold = MyFontBold,
            .SelectedBackgroundColor1 = SelectedBackgroundColor1,
            .SelectedBackgroundColor2 = SelectedBackgroundColor2,
            .MyDegrees = MyDegrees,
            .MyBackgroundBrush = MyBackgroundBrush,
            .BackgroundImageFile = BackgroundImageFile,
            .MyBGImage = MyBGImage,
            .GifImageVisibility = GifImageVisibility,
            .ImageStrechList = ImageStrechList,
            .SelectedBackgroundStretch = SelectedBackgroundStretch,
            .wndHeight = wndHeight,
            .wndLeft = wndLeft,
            .wndTop = wndTop,
            .wndWidth = wndWidth,
            .WndStyle = WndStyle,
            .Fullscreen = Fullscreen
            }
        Return tRet
    End Function

    ''' <summary>
    ''' Opens a display window whose DataContext is this panel, so the window follows every property
    ''' change here. The stored position is relative to the selected monitor's working area: with a
    ''' working area starting at x 1920 and wndLeft 100, the window's Left is 2020.
    ''' </summary>
    Private Sub AddWindow()

        Dim NewDisp As New frmPanelClock With {.Left = wndLeft + SelectedMonitor.MyMonitor.WorkingArea.Left,
                                               .Top = wndTop + SelectedMonitor.MyMonitor.WorkingArea.Top,
                                               .DataContext = Me}

        MyScreens.Add(NewDisp)
        NewDisp.Show()


    End Sub

    Public Sub OpenPanel()
        isConfigPanelExpanded = True
    End Sub

    Private Sub ClosePanel()
        isConfigPanelExpanded = False
    End Sub

    ''' <summary>
    ''' Despite the name, this sets any of the panel's colours, and Target picks which one. Nothing
    ''' changes if the dialog is cancelled or Target is not listed. Each case stores the colour and
    ''' builds a new brush from it, and the stored colours are reused when a gradient is rebuilt
    ''' later.
    ''' </summary>
    Private Sub SelectColorForBorder(Target As String)
        Dim SelColor As Color
        ' The block runs only when the dialog returns True; SelColor is the colour it hands back.
        If ColorPickerWPF.ColorPickerWindow.ShowDialog(SelColor) Then

            Select Case Target
                Case "Border"
                    SelectedBorderColor = SelColor
                    MyBorderBursh = New SolidColorBrush(SelectedBorderColor)
                Case "Font"
                    SelectedFontColor = SelColor
                    MyFontBursh = New SolidColorBrush(SelectedFontColor)
                Case "FontStoke"
                    SelectedFontStokeColor = SelColor
                    MyFontStokeBursh = New SolidColorBrush(SelectedFontStokeColor)

                ' Background1SCB makes a solid background from the first colour. The two gradient
                ' cases rebuild from both stored colours and MyDegrees, so picking one end of the
                ' gradient keeps the other end.
                Case "Background1SCB"
                    SelectedBackgroundColor1 = SelColor
                    MyBackgroundBrush = New SolidColorBrush(SelectedBackgroundColor1)
                Case "Background1LGB"
                    SelectedBackgroundColor1 = SelColor
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
                Case "Background2LGB"
                    SelectedBackgroundColor2 = SelColor
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
            End Select


        End If
    End Sub
    ''' <summary>
    ''' Only Background is handled; it leaves MyBackgroundBrush as Nothing until a colour, a file or
    ''' a MyDegrees change sets a new one.
    ''' </summary>
    Private Sub ClearBrush(Target As String)
        Select Case Target
            Case "Background"
                MyBackgroundBrush = Nothing
        End Select

    End Sub

    ''' <summary>
    ''' Only Background is handled. Whether a file was chosen is judged by File.Exists on the
    ''' dialog's FileName; a cancelled dialog names no existing file, so nothing changes then.
    ''' </summary>
    Private Sub SelectFile(Target As String)
        Dim ofd As New Microsoft.Win32.OpenFileDialog()
        ofd.Filter = "Image Files|*.jpg;*.png;*.gif|All Files|*.*"
        ofd.ShowDialog()
        If System.IO.File.Exists(ofd.FileName) Then
            Select Case Target
                Case "Background"
                    BackgroundImageFile = ofd.FileName
                    ' GIF files skip the brush route: the brush is cleared and GifImageVisibility
                    ' becomes Visible, while any other image becomes an ImageBrush and that
                    ' visibility is Hidden. ToUpper makes the test case-insensitive, so .gif and
                    ' .Gif both match.
                    If System.IO.Path.GetExtension(BackgroundImageFile).ToUpper() = ".GIF" Then
                        MyBackgroundBrush = Nothing
                        GifImageVisibility = Visibility.Visible
                    Else
                        MyBackgroundBrush = New ImageBrush(New BitmapImage(New System.Uri(BackgroundImageFile)))
                        GifImageVisibility = Visibility.Hidden
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The green default stays only on the JSON constructor path; the parameterized constructor
    ''' writes the application's resource brush straight into this field.
    ''' </summary>
    Dim _MyBackgroundBrush As System.Windows.Media.Brush = New SolidColorBrush(Colors.Green)
    <JsonIgnore>
    Public Property MyBackgroundBrush As System.Windows.Media.Brush
        Get
            Return _MyBackgroundBrush
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyBackgroundBrush = value
            OnPropertyChanged("MyBackgroundBrush")
        End Set
    End Property
    Dim _SelectedBackgroundColor1 As Color = Colors.Black
    Public Property SelectedBackgroundColor1 As Color
        Get
            Return _SelectedBackgroundColor1
        End Get
        Set(value As Color)
            _SelectedBackgroundColor1 = value
            OnPropertyChanged("SelectedBackgroundColor1")
        End Set
    End Property
    Dim _SelectedBackgroundColor2 As Color = Colors.DarkGray
    Public Property SelectedBackgroundColor2 As Color
        Get
            Return _SelectedBackgroundColor2
        End Get
        Set(value As Color)
            _SelectedBackgroundColor2 = value
            OnPropertyChanged("SelectedBackgroundColor2")
        End Set
    End Property
    Dim _MyDegrees As Double = 90
    ''' <summary>
    ''' Every change rebuilds the background as a two-colour gradient at this angle, replacing any
    ''' solid or image brush. With the default of 90, the first colour runs from the top to the
    ''' second colour at the bottom.
    ''' </summary>
    Public Property MyDegrees As Double
        Get
            Return _MyDegrees
        End Get
        Set(value As Double)
            _MyDegrees = value
            OnPropertyChanged("MyDegrees")
            MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
        End Set
    End Property
    Dim _BackgroundImageFile As String
    ''' <summary>
    ''' Setting the path does not change the brush by itself; SelectFile and InitJSON build the
    ''' brush from it.
    ''' </summary>
    Public Property BackgroundImageFile As String
        Get
            Return _BackgroundImageFile
        End Get
        Set(value As String)
            _BackgroundImageFile = value
            OnPropertyChanged("BackgroundImageFile")

        End Set
    End Property

    Dim _MyBGImage As Image
    Public Property MyBGImage As Image
        Get
            Return _MyBGImage
        End Get
        Set(value As Image)
            _MyBGImage = value
            OnPropertyChanged("MyBGImage")
        End Set
    End Property
    Dim _GifImageVisibility As Visibility
    ''' <summary>
    ''' SelectFile sets this to Visible when a GIF is chosen and to Hidden for other images;
    ''' InitJSON leaves it at its loaded value.
    ''' </summary>
    Public Property GifImageVisibility As Visibility
        Get
            Return _GifImageVisibility
        End Get
        Set(value As Visibility)
            _GifImageVisibility = value
            OnPropertyChanged("GifImageVisibility")
        End Set
    End Property

    Dim _MyBorderBursh As System.Windows.Media.Brush = New SolidColorBrush(Colors.White)
    ''' <summary>
    ''' SelectColorForBorder rebuilds this brush from SelectedBorderColor. Neither setter updates
    ''' the other, and the font and outline brush pairs work the same way.
    ''' </summary>
    Public Property MyBorderBursh As System.Windows.Media.Brush
        Get
            Return _MyBorderBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyBorderBursh = value
            OnPropertyChanged("MyBorderBursh")
        End Set
    End Property
    Dim _SelectedBorderColor As Color = Colors.White
    Public Property SelectedBorderColor As Color
        Get
            Return _SelectedBorderColor
        End Get
        Set(value As Color)
            _SelectedBorderColor = value
            OnPropertyChanged("SelectedBorderColor")

        End Set
    End Property

    Dim _MyFontBursh As System.Windows.Media.Brush = New SolidColorBrush(Colors.White)

    Public Property MyFontBursh As System.Windows.Media.Brush
        Get
            Return _MyFontBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyFontBursh = value
            OnPropertyChanged("MyFontBursh")
        End Set
    End Property
    Dim _SelectedFontColor As Color = Colors.White
    Public Property SelectedFontColor As Color
        Get
            Return _SelectedFontColor
        End Get
        Set(value As Color)
            _SelectedFontColor = value
            OnPropertyChanged("SelectedFontColor")

        End Set
    End Property

    Dim _MyFontStokeBursh As System.Windows.Media.Brush = New SolidColorBrush(Colors.Black)

    Public Property MyFontStokeBursh As System.Windows.Media.Brush
        Get
            Return _MyFontStokeBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyFontStokeBursh = value
            OnPropertyChanged("MyFontStokeBursh")
        End Set
    End Property
    Dim _SelectedFontStokeColor As Color = Colors.Black
    Public Property SelectedFontStokeColor As Color
        Get
            Return _SelectedFontStokeColor
        End Get
        Set(value As Color)
            _SelectedFontStokeColor = value
            OnPropertyChanged("SelectedFontStokeColor")

        End Set
    End Property


    Dim _MyFontStoke As Double = 1
    Public Property MyFontStoke As Double
        Get
            Return _MyFontStoke
        End Get
        Set(value As Double)
            _MyFontStoke = value
            OnPropertyChanged("MyFontStoke")
        End Set
    End Property

    Dim _MyFontSize As Double = 100
    Public Property MyFontSize As Double
        Get
            Return _MyFontSize
        End Get
        Set(value As Double)
            _MyFontSize = value
            OnPropertyChanged("MyFontSize")
        End Set
    End Property


    Dim _MyFontFamily As String = "Segoe UI"
    Public Property MyFontFamily As String
        Get
            Return _MyFontFamily
        End Get
        Set(value As String)
            _MyFontFamily = value
            OnPropertyChanged("MyFontFamily")
        End Set
    End Property

    Dim _MyFontBold As Boolean = False
    Public Property MyFontBold As Boolean
        Get
            Return _MyFontBold
        End Get
        Set(value As Boolean)
            _MyFontBold = value
            OnPropertyChanged("MyFontBold")
        End Set
    End Property
    Dim _MyStartDate As DateTime = Now
    ''' <summary>
    ''' Computed from the four side properties on each read, and each side's setter raises this name
    ''' too, so a view bound to the thickness follows single-side edits. Thickness takes left, top,
    ''' right, bottom in that order.
    ''' </summary>
    Public ReadOnly Property MyBorderThickness As System.Windows.Thickness
        Get
            Return New System.Windows.Thickness(MyBorderLeft, MyBorderTop, MyBorderRight, MyBorderBottom)
        End Get
    End Property
    Dim _MyBorderThickness As System.Windows.Thickness = New System.Windows.Thickness(2)

    Dim _MyBorderBottom As Double = 1
    Public Property MyBorderBottom As Double
        Get
            Return _MyBorderBottom
        End Get
        Set(value As Double)
            _MyBorderBottom = value
            OnPropertyChanged("MyBorderBottom")
            OnPropertyChanged("MyBorderThickness")
        End Set
    End Property
    Dim _MyBorderTop As Double = 1
    Public Property MyBorderTop As Double
        Get
            Return _MyBorderTop
        End Get
        Set(value As Double)
            _MyBorderTop = value
            OnPropertyChanged("MyBorderTop")
            OnPropertyChanged("MyBorderThickness")
        End Set
    End Property
    Dim _MyBorderRight As Double = 1
    Public Property MyBorderRight As Double
        Get
            Return _MyBorderRight
        End Get
        Set(value As Double)
            _MyBorderRight = value
            OnPropertyChanged("MyBorderRight")
            OnPropertyChanged("MyBorderThickness")
        End Set
    End Property
    Dim _MyBorderLeft As Double = 1
    Public Property MyBorderLeft As Double
        Get
            Return _MyBorderLeft
        End Get
        Set(value As Double)
            _MyBorderLeft = value
            OnPropertyChanged("MyBorderLeft")
            OnPropertyChanged("MyBorderThickness")
        End Set
    End Property

    ''' <summary>
    ''' The serializer calls this before it fills in the saved properties, so the saved values
    ''' overwrite these defaults. It sets no parent, commands or selected clock, and its timer is
    ''' replaced later; InitJSON supplies all of these afterward.
    ''' </summary>
    <JsonConstructor>
    Sub New()
        ' Clearing first keeps the list at exactly these three states, whatever it held before.
        TheClockStates.Clear()
        TheClockStates.Add(ClockStates.Stopped)
        TheClockStates.Add(ClockStates.ShowDateTime)
        TheClockStates.Add(ClockStates.Running)

        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", 0))
        ImageStrechList.Add(New mKeyPair("Fill", 1))
        ImageStrechList.Add(New mKeyPair("Uniform", 2))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", 3))

        MyDisplayTimer = New Windows.Threading.DispatcherTimer()
        MyDisplayTimer.Interval = New System.TimeSpan(0, 0, 0, 0, 100)

        AddHandler MyDisplayTimer.Tick, AddressOf MyDisplayTimer_Tick

        MyDisplayTimer.Start()
    End Sub
    ''' <summary>
    ''' Builds a new panel for the given parent. Resource values are written into the backing
    ''' fields, so no change notifications are raised for them. The parent must have at least one
    ''' clock, because the first one becomes the selection.
    ''' </summary>
    Sub New(DF As vmRemoteDisplay)
        MyBase.New(DF)

        PanelTypeName = "Clock"
        MyMasterPanel = Me
        WireupCommands()
        _MyBackgroundBrush = CType(My.Application.Resources("MainBackgroundBrush"), LinearGradientBrush)
        _MyBorderBursh = CType(My.Application.Resources("MainBorderBrush"), SolidColorBrush)
        _MyBorderThickness = CType(My.Application.Resources("MainBorderThickness"), System.Windows.Thickness)

        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", 0))
        ImageStrechList.Add(New mKeyPair("Fill", 1))
        ImageStrechList.Add(New mKeyPair("Uniform", 2))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", 3))

        SelectedBackgroundStretch = ImageStrechList(0)


        TheClockStates.Clear()
        TheClockStates.Add(ClockStates.Stopped)
        TheClockStates.Add(ClockStates.ShowDateTime)
        TheClockStates.Add(ClockStates.Running)

        SelectedClock = MyParent.Clocks(0)

        MyDisplayTimer = New Windows.Threading.DispatcherTimer()
        MyDisplayTimer.Interval = New System.TimeSpan(0, 0, 0, 0, 100)


        AddHandler MyDisplayTimer.Tick, AddressOf MyDisplayTimer_Tick

        MyDisplayTimer.Start()
    End Sub

    ''' <summary>
    ''' Finishes a panel made by the JSON constructor once its saved properties are in place:
    ''' attaches the parent, names the panel type, creates commands, rebuilds the state list and the
    ''' timer, and restores the stretch selection and the background brush.
    ''' </summary>
    Public Overrides Sub InitJSON(DF As vmRemoteDisplay)
        MyBase.InitJSONmaster(DF)

        PanelTypeName = "Clock"
        MyMasterPanel = Me
        WireupCommands()

        TheClockStates.Clear()
        TheClockStates.Add(ClockStates.Stopped)
        TheClockStates.Add(ClockStates.ShowDateTime)
        TheClockStates.Add(ClockStates.Running)

        ' The timer the JSON constructor started is replaced, so it is stopped first.
        MyDisplayTimer.Stop()
        MyDisplayTimer = New Windows.Threading.DispatcherTimer()
        MyDisplayTimer.Interval = New System.TimeSpan(0, 0, 0, 0, 100)

        AddHandler MyDisplayTimer.Tick, AddressOf MyDisplayTimer_Tick

        MyDisplayTimer.Start()

        ' The saved stretch's number is used as the list index, so a saved Uniform (2) becomes
        ' ImageStrechList(2); nothing changes when no stretch was saved.
        If SelectedBackgroundStretch IsNot Nothing Then SelectedBackgroundStretch = ImageStrechList(SelectedBackgroundStretch.KeyValue)
        ' MyBackgroundBrush is not serialized, so after loading it can only be rebuilt from the
        ' saved image path. Trim turns a missing path into "", which File.Exists rejects. This
        ' runs after deserialization, so it overrides the gradient set by the MyDegrees setter. A
        ' GIF is shown by its own element, so it clears the brush as choosing it does.
        If System.IO.File.Exists(Trim(BackgroundImageFile)) Then
            If System.IO.Path.GetExtension(BackgroundImageFile).ToUpper() = ".GIF" Then MyBackgroundBrush = Nothing Else MyBackgroundBrush = New ImageBrush(New BitmapImage(New System.Uri(BackgroundImageFile)))
        End If

        ' The saved clock choice is not kept: the parent's first clock is selected, which requires
        ' the parent to have one.
        SelectedClock = MyParent.Clocks(0)
    End Sub
    Dim _SelectedClock As RemoteDisplay.KeyPairObject
    Dim _TheClockStates As List(Of ClockStates) = New List(Of ClockStates)
    ''' <summary>
    ''' New panels start as Running, so FormatTime shows the elapsed time from the selected clock at
    ''' once.
    ''' </summary>
    Dim _ClockState As RemoteDisplay.ClockStates = ClockStates.Running


    Public Overrides Sub DoCheck()
    End Sub

    Public Overrides Sub SetColLength(ColName As String, Length As Double)
    End Sub

#Region "ICommand Objects"

    ''' <summary>
    ''' Commands are not serialized; WireupCommands creates them again for every panel.
    ''' </summary>
    <JsonIgnore>
    Public Property DoSaveScreen As DoSaveScreenCommand

    <JsonIgnore>
    Public Property DoSelectColor As DoSelectColorCommand

    <JsonIgnore>
    Public Property DoClearBrush As DoClearBrushCommand

    <JsonIgnore>
    Public Property DoSelectFile As DoSelectFileCommand
    <JsonIgnore>
    Public Property DoAddWindow As DoAddWindowCommand
    <JsonIgnore>
    Public Property DoOpenConfigScreen As DoOpenConfigScreenCommand

    <JsonIgnore>
    Public Property DoCloseSettinsPanel As DoCloseSettinsPanelCommand
    <JsonIgnore>
    Public Property DoOpenSettingsPanel As DoOpenSettingsPanelCommand
#End Region

    ''' <summary>
    ''' Each command receives this panel. The parameterized constructor and InitJSON call this, but
    ''' the JSON constructor does not.
    ''' </summary>
    Public Sub WireupCommands()
        DoSaveScreen = New DoSaveScreenCommand(Me)
        DoSelectColor = New DoSelectColorCommand(Me)
        DoClearBrush = New DoClearBrushCommand(Me)
        DoSelectFile = New DoSelectFileCommand(Me)
        DoAddWindow = New DoAddWindowCommand(Me)
        DoOpenSettingsPanel = New DoOpenSettingsPanelCommand(Me)
        DoCloseSettinsPanel = New DoCloseSettinsPanelCommand(Me)
        DoOpenConfigScreen = New DoOpenConfigScreenCommand(Me)
    End Sub

#Region "Timer"

    ''' <summary>
    ''' Runs every 100 ms on the UI dispatcher. Outside Stopped it only raises ClockDisplay so
    ''' bindings call FormatTime again; no time is stored here.
    ''' </summary>
    Private Sub MyDisplayTimer_Tick(sender As Object, e As EventArgs)
        If ClockState <> ClockStates.Stopped Then OnPropertyChanged("ClockDisplay")
        ' The counter starts at 600, so the first tick during a local event takes it to 599; after
        ' it reaches 0, the next such tick resets it to 600 and then lowers it to 599.
        If MyParent.isLocalEvent Then
            If iRefreshCounter <= 0 Then iRefreshCounter = 600
            iRefreshCounter -= 1
        End If
    End Sub
    ''' <summary>
    ''' Returns 0:00 when no clock is selected, when the clock is stopped, or when the selected
    ''' clock is "0". Otherwise it formats a TimeSpan as hours:minutes:seconds, leaving out the
    ''' hours when they are zero and padding minutes and seconds to two digits. Only the Hours
    ''' component is shown, so whole days are dropped: 1 day 2 h 3 min 4 s gives 2:03:04.
    ''' </summary>
    Public Function FormatTime() As String
        Dim sTime As String = ""
        If SelectedClock Is Nothing Then
            sTime = "0:00"
        Else
            Select Case ClockState
                Case ClockStates.Stopped
                    sTime = "0:00"

                Case ClockStates.ShowDateTime
                    ' Time since local midnight, that is, the time of day on a 24-hour clock: at
                    ' 14:05:09 this gives 14:05:09, and at 00:07:03 it gives just 07:03.
                    Dim ts As System.TimeSpan = Now - New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)
                    If ts.Hours > 0 Then sTime = ts.Hours & ":"
                    sTime &= Make2(ts.Minutes) & ":" & Make2(ts.Seconds)
                Case Else
                    ' KeyValue is a string, and "0" marks a clock that has not been started.
                    If SelectedClock.KeyValue = "0" Then
                        sTime = "0:00"
                    Else
                        ' KeyValue is read as a UTC tick count and converted to local time before
                        ' subtracting, so a clock started 90 seconds ago shows 01:30.
                        Dim ts As System.TimeSpan = Now - New Date(CLng(SelectedClock.KeyValue), DateTimeKind.Utc).ToLocalTime()
                        If ts.Hours > 0 Then sTime = ts.Hours & ":"
                        sTime &= Make2(ts.Minutes) & ":" & Make2(ts.Seconds)
                    End If
            End Select
        End If
        Return sTime
    End Function


    ''' <summary>
    ''' Pads on the left with zeros to at least two characters. Integer arguments are turned into
    ''' text on the call, so 7 becomes 07, while 12 and longer strings are returned unchanged.
    ''' </summary>
    Private Function Make2(sIn As String) As String
        Dim tOut As String = sIn
        Do Until tOut.Length >= 2
            tOut = "0" & tOut
        Loop
        Return tOut
    End Function

#End Region


End Class
