' Holds the state of a live-results display panel: contestant rows, a header row of captions,
' checkpoint and distance filters, and the border, font and background settings that bound windows
' read. Setters raise OnPropertyChanged so WPF bindings refresh, and derived values
' (CheckpointFilter in netto mode, MyBorderThickness, the gradient rebuilt from MyDegrees) raise
' extra notifications for the values they affect. Command objects are built with a reference to
' this instance, beside private helpers that open file and color dialogs, clone the panel into the
' parent's Screens, or open another window bound to it. A fresh panel comes from New(Df). A saved
' one comes from the parameterless JSON constructor followed by InitJSON, which rebuilds what
' JsonIgnore leaves out of the saved data.
Imports Newtonsoft.Json
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Imports ColorPickerWPF
Partial Public Class mPanelLiveView
    Inherits panelMasterObject
    ''' <summary>
    ''' The rows shown by the panel; marked JsonIgnore, so a saved panel starts with whatever
    ''' collection the field initializer gives it.
    ''' </summary>
    <JsonIgnore()> Public Property Contestants As ObjectModel.ObservableCollection(Of mContestantObject)
        Get
            Return _Contestants
        End Get
        Set(value As ObjectModel.ObservableCollection(Of mContestantObject))
            _Contestants = value
            OnPropertyChanged("Contestants")
        End Set
    End Property
    Private _Contestants As New ObjectModel.ObservableCollection(Of mContestantObject)
    ''' <summary>
    ''' A contestant object used as the column-header row: its fields hold captions instead of
    ''' results, and its column widths are kept in step with every row by SetColLength.
    ''' </summary>
    <JsonIgnore()> Public Property ContestantHeader As mContestantObject
        Get
            Return _ContestantHeader
        End Get
        Set(value As mContestantObject)
            _ContestantHeader = value
            OnPropertyChanged("ContestantHeader")
        End Set
    End Property
    Private _ContestantHeader As mContestantObject
    Public Property isConfigPanelExpanded As Boolean
        Get
            Return _isConfigPanelExpanded
        End Get
        Set(value As Boolean)
            _isConfigPanelExpanded = value
            OnPropertyChanged("isConfigPanelExpanded")
        End Set
    End Property
    Private _isConfigPanelExpanded As Boolean = False
    ''' <summary>
    ''' Only clones made by CreateScreen are set to True; Clone itself copies the flag as it stands.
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
    Private _isCreated As Boolean = False
    Private _DistanceFilter As String = ""
    ''' <summary>
    ''' The stored filter and the exposed filter can differ: while IsNetto is on, readers always get
    ''' "Finish" and the stored value waits untouched until netto is turned off.
    ''' </summary>
    Public Property CheckpointFilter As String
        Get
            If IsNetto Then
                Return "Finish"
            Else
                Return _CheckpointFilter
            End If
        End Get
        Set(value As String)
            _CheckpointFilter = value
            OnPropertyChanged("CheckpointFilter")
        End Set
    End Property
    Private _CheckpointFilter As String = ""
    Public Property DistanceFilter As String
        Get
            Return _DistanceFilter
        End Get
        Set(value As String)
            _DistanceFilter = value
            OnPropertyChanged("DistanceFilter")
        End Set
    End Property
    Private _IsNetto As Boolean = False
    Public Property IsNetto As Boolean
        Get
            Return _IsNetto
        End Get
        Set(value As Boolean)
            _IsNetto = value
            OnPropertyChanged("IsNetto")
            ' The exposed checkpoint filter depends on this flag, so its bindings are told to
            ' re-read it as well.
            OnPropertyChanged("CheckpointFilter")
        End Set
    End Property
    ''' <summary>
    ''' Sets the Length for a column
    ''' </summary>
    ''' <param name="ColName">Name of column</param>
    ''' <param name="Length">Length set</param>
    Public Overrides Sub SetColLength(ColName As String, Length As Double)
        ' Before the header exists no width is stored anywhere, and rows keep their own widths.
        If Not ContestantHeader Is Nothing Then
            ' Header and rows get the same width so columns line up, e.g. SetColLength("colwdBib",
            ' 40) sets colwdBib to 40 on the header and on each contestant; a column name not
            ' listed here is ignored.
            Select Case ColName
                Case "colwdFlag"
                    ContestantHeader.colwdFlag = Length
                    For Each item In Contestants
                        item.colwdFlag = Length
                    Next
                Case "colwdPlace"
                    ContestantHeader.colwdPlace = Length
                    For Each item In Contestants
                        item.colwdPlace = Length
                    Next
                Case "colwdBib"
                    ContestantHeader.colwdBib = Length
                    For Each item In Contestants
                        item.colwdBib = Length
                    Next
                Case "colwdAffiliation"
                    ContestantHeader.colwdAffiliation = Length
                    For Each item In Contestants
                        item.colwdAffiliation = Length
                    Next
                Case "colwdCategory"
                    ContestantHeader.colwdCategory = Length
                    For Each item In Contestants
                        item.colwdCategory = Length
                    Next
                Case "colwdLastCheckpointName"
                    ContestantHeader.colwdLastCheckpointName = Length
                    For Each item In Contestants
                        item.colwdLastCheckpointName = Length
                    Next
                Case "colwdLastCheckpointTime"
                    ContestantHeader.colwdLastCheckpointTime = Length
                    For Each item In Contestants
                        item.colwdLastCheckpointTime = Length
                    Next
                Case "colwdTotDistance"
                    ContestantHeader.colwdTotDistance = Length
                    For Each item In Contestants
                        item.colwdTotDistance = Length
                    Next
                Case "colwdDistance"
                    ContestantHeader.colwdDistance = Length
                    For Each item In Contestants
                        item.colwdDistance = Length
                    Next
                Case "colwdGunResult"
                    ContestantHeader.colwdGunResult = Length
                    For Each item In Contestants
                        item.colwdGunResult = Length
                    Next
                Case "colwdMatResult"
                    ContestantHeader.colwdMatResult = Length
                    For Each item In Contestants
                        item.colwdMatResult = Length
                    Next
                Case "colwdMiddleName"
                    ContestantHeader.colwdMiddleName = Length
                    For Each item In Contestants
                        item.colwdMiddleName = Length
                    Next
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The clone shares MyParent with this panel and is marked as created before it joins the
    ''' parent's Screens list.
    ''' </summary>
    Private Sub CreateScreen()
        Dim Scrn = Clone()
        Scrn.isCreated = True
        MyParent.Screens.Add(Scrn)
    End Sub
    ''' <summary>
    ''' The new window is bound to this very instance, not a copy, so changes made here show in
    ''' every window it opened; MyScreens keeps track of them.
    ''' </summary>
    Private Sub AddWindow()
        Dim objl As New frmPanelLiveView
        objl.DataContext = Me
        MyScreens.Add(objl)
        objl.Show()
    End Sub
    Public Sub OpenPanel()
        Me.isConfigPanelExpanded = True
    End Sub
    Private Sub ClosePanel()
        Me.isConfigPanelExpanded = False
    End Sub

    ''' <summary>
    ''' Builds a new panel on the same parent and copies settings one by one; brushes and other
    ''' reference-type values are assigned, so both panels point at the same objects rather than
    ''' separate copies.
    ''' </summary>
    Public Function Clone() As mPanelLiveView
        Dim _TmpScreens As New mPanelLiveView(Me.MyParent)

        _TmpScreens.PanelName = Me.PanelName
        _TmpScreens.SelectedContestantView = Me.SelectedContestantView
        _TmpScreens.isConfigPanelExpanded = Me.isConfigPanelExpanded
        _TmpScreens.isCreated = Me.isCreated
        _TmpScreens.FontSize = Me.FontSize
        _TmpScreens.DistanceFilter = Me.DistanceFilter
        ' The stored filter is copied, not the getter's "Finish" of a netto source, so the clone
        ' gets it back when netto is turned off.
        _TmpScreens.CheckpointFilter = Me._CheckpointFilter

        _TmpScreens.PlaceColumnVisibile = Me.PlaceColumnVisibile
        _TmpScreens.BibColumnVisibile = Me.BibColumnVisibile
        _TmpScreens.FirstNameColumnVisibile = Me.FirstNameColumnVisibile
        _TmpScreens.MiddleNameColumnVisibile = Me.MiddleNameColumnVisibile
        _TmpScreens.LastNameColumnVisibile = Me.LastNameColumnVisibile
        _TmpScreens.FullNameColumnVisibile = Me.FullNameColumnVisibile
        _TmpScreens.AffiliationColumnVisibile = Me.AffiliationColumnVisibile
        _TmpScreens.CategoryColumnVisibile = Me.CategoryColumnVisibile
        _TmpScreens.GunResultColumnVisibile = Me.GunResultColumnVisibile
        _TmpScreens.MatResultColumnVisibile = Me.MatResultColumnVisibile
        _TmpScreens.LastCheckpointNameColumnVisibile = Me.LastCheckpointNameColumnVisibile
        _TmpScreens.LastCheckpointTimeColumnVisibile = Me.LastCheckpointTimeColumnVisibile
        _TmpScreens.CheckPointsColumnVisibile = Me.CheckPointsColumnVisibile
        _TmpScreens.TotDistanceColumnVisibile = Me.TotDistanceColumnVisibile
        _TmpScreens.DistanceColumnVisibile = Me.DistanceColumnVisibile
        _TmpScreens.FlagColumnVisibile = Me.FlagColumnVisibile

        _TmpScreens.ContestantHeaderVisible = Me.ContestantHeaderVisible
        _TmpScreens.DistanceHeaderVisible = Me.DistanceHeaderVisible

        _TmpScreens.SelectedMonitor = Me.SelectedMonitor
        _TmpScreens.wndHeight = Me.wndHeight
        _TmpScreens.wndLeft = Me.wndLeft
        _TmpScreens.wndTop = Me.wndTop
        _TmpScreens.wndWidth = Me.wndWidth
        _TmpScreens.WndStyle = Me.WndStyle
        _TmpScreens.Fullscreen = Me.Fullscreen
        _TmpScreens.SelectedContestantViewKey = Me.SelectedContestantViewKey
        ' Runs once the view key is set, so whatever it builds is based on the copied key.
        _TmpScreens.SetContPlate()

        ' IsNetto is copied after the stored checkpoint filter, so a netto clone exposes "Finish"
        ' while still holding the source's own filter.
        _TmpScreens.IsNetto = Me.IsNetto

        _TmpScreens.MyBorderLeft = Me.MyBorderLeft
        _TmpScreens.MyBorderRight = Me.MyBorderRight
        _TmpScreens.MyBorderTop = Me.MyBorderTop
        _TmpScreens.MyBorderBottom = Me.MyBorderBottom
        _TmpScreens.SelectedBorderColor = Me.SelectedBorderColor
        _TmpScreens.MyBorderBursh = Me.MyBorderBursh

        _TmpScreens.SelectedFontColor = Me.SelectedFontColor
        _TmpScreens.MyFontBursh = Me.MyFontBursh


        _TmpScreens.SelectedFontStokeColor = Me.SelectedFontStokeColor
        _TmpScreens.MyFontStokeBursh = Me.MyFontStokeBursh

        _TmpScreens.MyFontStoke = Me.MyFontStoke
        _TmpScreens.MyFontSize = Me.MyFontSize
        _TmpScreens.MyFontFamily = Me.MyFontFamily
        _TmpScreens.MyFontBold = Me.MyFontBold

        _TmpScreens.SelectedBackgroundColor1 = Me.SelectedBackgroundColor1
        _TmpScreens.SelectedBackgroundColor2 = Me.SelectedBackgroundColor2
        _TmpScreens.MyDegrees = Me.MyDegrees
        _TmpScreens.MyBackgroundBrush = Me.MyBackgroundBrush

        _TmpScreens.BackgroundImageFile = Me.BackgroundImageFile
        _TmpScreens.MyBGImage = Me.MyBGImage

        _TmpScreens.GifImageVisibility = Me.GifImageVisibility
        _TmpScreens.ImageStrechList = Me.ImageStrechList
        _TmpScreens.SelectedBackgroundStretch = Me.SelectedBackgroundStretch
        ' The window list is shared item by item: the clone's MyScreens holds the same window
        ' objects, whose DataContext is still the source panel.
        For Each itm In Me.MyScreens
            _TmpScreens.MyScreens.Add(itm)
        Next
        Return _TmpScreens
    End Function
    ''' <summary>
    ''' Only the "Background" target is handled; clearing sets the brush to Nothing, so no
    ''' background brush is painted.
    ''' </summary>
    Private Sub ClearBrush(Target As String)
        Select Case Target
            Case "Background"
                MyBackgroundBrush = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Lets the user pick an image for the target. The dialog result is not checked; a cancelled
    ''' dialog leaves FileName empty, File.Exists is then False, and nothing changes.
    ''' </summary>
    Private Sub SelectFile(Target As String)

        Dim Fileopen As New OpenFileDialog()
        Fileopen.Filter = "Image Files|*.jpg;*.png;*.gif|All Files|*.*"
        Fileopen.ShowDialog()
        If File.Exists(Fileopen.FileName) Then
            Select Case Target
                Case "Background"
                    BackgroundImageFile = Fileopen.FileName
                    ' The comparison is case-insensitive through ToUpper. A GIF is shown by a
                    ' separate element made visible here, so the brush is cleared; other images
                    ' become an ImageBrush and that element is hidden.
                    If Path.GetExtension(BackgroundImageFile).ToUpper = ".GIF" Then
                        MyBackgroundBrush = Nothing
                        GifImageVisibility = Windows.Visibility.Visible

                    Else
                        MyBackgroundBrush = New ImageBrush(New BitmapImage(New Uri(BackgroundImageFile)))
                        GifImageVisibility = Windows.Visibility.Hidden
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Shows the ColorPickerWPF dialog and, only when it returns True, stores the picked color for
    ''' the target and builds a matching brush; an unknown target changes nothing.
    ''' </summary>
    Private Sub SelectColorForBorder(Target As String)
        ' open the dialog for the user to select the color
        Dim color As System.Windows.Media.Color
        If ColorPickerWindow.ShowDialog(color) Then
            ' Ok, user pressed OK button in the dialog
            Select Case Target
                Case "Border"
                    SelectedBorderColor = color
                    MyBorderBursh = New SolidColorBrush(SelectedBorderColor)
                Case "Font"
                    SelectedFontColor = color
                    MyFontBursh = New SolidColorBrush(SelectedFontColor)
                Case "FontStoke"
                    SelectedFontStokeColor = color
                    MyFontStokeBursh = New SolidColorBrush(SelectedFontStokeColor)
                Case "Background1SCB"
                    SelectedBackgroundColor1 = color
                    MyBackgroundBrush = New SolidColorBrush(SelectedBackgroundColor1)
                ' Either gradient stop can be replaced on its own: the other stop and MyDegrees
                ' are kept, e.g. stop 1 Black, picked White for stop 2, angle 90 gives a
                ' Black-to-White vertical gradient.
                Case "Background1LGB"
                    SelectedBackgroundColor1 = color
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
                Case "Background2LGB"
                    SelectedBackgroundColor2 = color
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Commands are not saved; WireupCommands recreates them for each instance built by New(Df) or
    ''' finished by InitJSON.
    ''' </summary>
    <JsonIgnore()> Public Property DoSaveScreen As DoSaveScreenCommand
    <JsonIgnore()> Public Property DoAddWindow As DoAddWindowCommand
    <JsonIgnore()> Public Property DoOpenSettingsPanel As DoOpenSettingsPanelCommand
    <JsonIgnore()> Public Property DoCloseSettinsPanel As DoCloseSettinsPanelCommand
    <JsonIgnore()> Public Property DoOpenConfigScreen As DoOpenConfigScreenCommand
    <JsonIgnore()> Public Property DoSelectColor As DoSelectColorCommand
    <JsonIgnore()> Public Property DoClearBrush As DoClearBrushCommand
    <JsonIgnore()> Public Property DoSelectFile As DoSelectFileCommand

    ''' <summary>
    ''' Sets up the commands for this particular object
    ''' </summary>
    Private Sub WireupCommands()
        ' set up the commands
        DoAddWindow = New DoAddWindowCommand(Me)
        ' Each command is given this panel, so the commands act on the same instance the window is
        ' bound to.
        DoSaveScreen = New DoSaveScreenCommand(Me)
        DoOpenSettingsPanel = New DoOpenSettingsPanelCommand(Me)
        DoCloseSettinsPanel = New DoCloseSettinsPanelCommand(Me)
        DoOpenConfigScreen = New DoOpenConfigScreenCommand(Me)
        DoSelectColor = New DoSelectColorCommand(Me)
        DoClearBrush = New DoClearBrushCommand(Me)
        DoSelectFile = New DoSelectFileCommand(Me)
    End Sub

    ''' <summary>
    ''' The brush itself is not saved; it is rebuilt from the saved colors and angle, or from the
    ''' saved image file in InitJSON.
    ''' </summary>
    <JsonIgnore()> Public Property MyBackgroundBrush As System.Windows.Media.Brush
        Get
            Return _MyBackgroundBrush
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyBackgroundBrush = value
            OnPropertyChanged("MyBackgroundBrush")
        End Set
    End Property
    Private _MyBackgroundBrush As System.Windows.Media.Brush = New SolidColorBrush(Windows.Media.Colors.Green)
    Public Property SelectedBackgroundColor1 As Windows.Media.Color
        Get
            Return _SelectedBackgroundColor1
        End Get
        Set(value As Windows.Media.Color)
            _SelectedBackgroundColor1 = value
            OnPropertyChanged("SelectedBackgroundColor1")
        End Set
    End Property
    Private _SelectedBackgroundColor1 As Windows.Media.Color = Windows.Media.Colors.Black
    Public Property SelectedBackgroundColor2 As Windows.Media.Color
        Get
            Return _SelectedBackgroundColor2
        End Get
        Set(value As Windows.Media.Color)
            _SelectedBackgroundColor2 = value
            OnPropertyChanged("SelectedBackgroundColor2")
        End Set
    End Property
    Private _SelectedBackgroundColor2 As Windows.Media.Color = Windows.Media.Colors.DarkGray

    ''' <summary>
    ''' Angle of the background gradient in degrees; 0 runs left to right and 90 top to bottom.
    ''' </summary>
    Public Property MyDegrees As Double
        Get
            Return _MyDegrees
        End Get
        Set(value As Double)
            _MyDegrees = value
            OnPropertyChanged("MyDegrees")
            ' Setting the angle always replaces the background with a fresh two-color gradient,
            ' even if a solid brush or image was in use; this also happens when a saved value is
            ' read back.
            MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
        End Set
    End Property
    Private _MyDegrees As Double = 90
    ''' <summary>
    ''' Path of the chosen background image; it is saved with the panel and reapplied by InitJSON
    ''' when the file still exists.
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
    Private _BackgroundImageFile As String
    Public Property MyBGImage As Windows.Controls.Image
        Get
            Return _MyBGImage
        End Get
        Set(value As Windows.Controls.Image)
            _MyBGImage = value
            OnPropertyChanged("MyBGImage")
        End Set
    End Property
    Public Property GifImageVisibility As Windows.Visibility
        Get
            Return _GifImageVisibility
        End Get
        Set(value As Windows.Visibility)
            _GifImageVisibility = value
            OnPropertyChanged("GifImageVisibility")
        End Set
    End Property
    ''' <summary>
    ''' The list of stretch choices is rebuilt in code rather than saved; each entry's KeyValue
    ''' equals the Stretch enum value, which is also its position in the list.
    ''' </summary>
    <JsonIgnore()> Public Property ImageStrechList As List(Of mKeyPair)
        Get
            Return _ImageStrechList
        End Get
        Set(value As List(Of mKeyPair))
            _ImageStrechList = value
            OnPropertyChanged("ImageStrechList")
        End Set
    End Property
    Private _GifImageVisibility As Windows.Visibility
    Private _ImageStrechList As List(Of mKeyPair)
    Private _MyBGImage As Windows.Controls.Image
    ''' <summary>
    ''' This value is saved; InitJSON swaps it for the matching entry of the rebuilt list so a bound
    ''' selector finds it among its items.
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
    Private _SelectedBackgroundStretch As mKeyPair

    Public Property MyBorderBursh As System.Windows.Media.Brush
        Get
            Return _MyBorderBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyBorderBursh = value
            OnPropertyChanged("MyBorderBursh")
        End Set
    End Property
    Private _MyBorderBursh As System.Windows.Media.Brush = New SolidColorBrush(Windows.Media.Colors.White)
    Public Property SelectedBorderColor As Windows.Media.Color
        Get
            Return _SelectedBorderColor
        End Get
        Set(value As Windows.Media.Color)
            _SelectedBorderColor = value
            OnPropertyChanged("SelectedBorderColor")
        End Set
    End Property
    Private _SelectedBorderColor As Windows.Media.Color = Windows.Media.Colors.White

    Public Property MyFontBursh As System.Windows.Media.Brush
        Get
            Return _MyFontBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyFontBursh = value
            OnPropertyChanged("MyFontBursh")
        End Set
    End Property
    Private _MyFontBursh As System.Windows.Media.Brush = New SolidColorBrush(Windows.Media.Colors.Red)
    Public Property SelectedFontColor As Windows.Media.Color
        Get
            Return _SelectedFontColor
        End Get
        Set(value As Windows.Media.Color)
            _SelectedFontColor = value
            OnPropertyChanged("SelectedFontColor")
        End Set
    End Property
    Private _SelectedFontColor As Windows.Media.Color = Windows.Media.Colors.Red


    Public Property MyFontStokeBursh As System.Windows.Media.Brush
        Get
            Return _MyFontStokeBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyFontStokeBursh = value
            OnPropertyChanged("MyFontStokeBursh")
        End Set
    End Property
    Private _MyFontStokeBursh As System.Windows.Media.Brush = New SolidColorBrush(Windows.Media.Colors.White)
    Public Property SelectedFontStokeColor As Windows.Media.Color
        Get
            Return _SelectedFontStokeColor
        End Get
        Set(value As Windows.Media.Color)
            _SelectedFontStokeColor = value
            OnPropertyChanged("SelectedFontStokeColor")
        End Set
    End Property
    Private _SelectedFontStokeColor As Windows.Media.Color = Windows.Media.Colors.White
    Public Property MyFontStoke As Double
        Get
            Return _MyFontStoke
        End Get
        Set(value As Double)
            _MyFontStoke = value
            OnPropertyChanged("MyFontStoke")
        End Set
    End Property
    Private _MyFontStoke As Double = 1
    Public Property MyFontSize As Double
        Get
            Return _MyFontSize
        End Get
        Set(value As Double)
            _MyFontSize = value
            OnPropertyChanged("MyFontSize")
        End Set
    End Property
    Private _MyFontSize As Double = 100
    Public Property MyFontFamily As String
        Get
            Return _MyFontFamily
        End Get
        Set(value As String)
            _MyFontFamily = value
            OnPropertyChanged("MyFontFamily")
        End Set
    End Property
    Private _MyFontFamily As String = "Segoe UI"
    Public Property MyFontBold As Boolean
        Get
            Return _MyFontBold
        End Get
        Set(value As Boolean)
            _MyFontBold = value
            OnPropertyChanged("MyFontBold")
        End Set
    End Property
    Private _MyFontBold As Boolean = False

    ''' <summary>
    ''' Computed fresh from the four side values in Thickness order left, top, right, bottom; e.g.
    ''' sides 1, 2, 1, 2 give 1 left and right and 2 top and bottom.
    ''' </summary>
    Public ReadOnly Property MyBorderThickness As Windows.Thickness
        Get
            Return New Thickness(MyBorderLeft, MyBorderTop, MyBorderRight, MyBorderBottom)
        End Get
    End Property
    Private _MyBorderThickness As Windows.Thickness = New Thickness(2)

    Public Property MyBorderBottom As Double
        Get
            Return _MyBorderBottom
        End Get
        Set(value As Double)
            _MyBorderBottom = value
            OnPropertyChanged("MyBorderBottom")
            ' Each side setter also announces MyBorderThickness, since that value is computed from
            ' the sides and has no setter of its own.
            OnPropertyChanged("MyBorderThickness")
        End Set
    End Property
    Private _MyBorderBottom As Double = 1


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
    Private _MyBorderTop As Double = 1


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
    Private _MyBorderRight As Double = 1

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
    Private _MyBorderLeft As Double = 1

    ''' <summary>
    ''' Used when reading a saved panel: it only builds the stretch list, so commands, the header
    ''' row and the master link stay unset until InitJSON runs.
    ''' </summary>
    <JsonConstructor()> Public Sub New()
        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", CInt(Stretch.None)))
        ImageStrechList.Add(New mKeyPair("Fill", CInt(Stretch.Fill)))
        ImageStrechList.Add(New mKeyPair("Uniform", CInt(Stretch.Uniform)))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", CInt(Stretch.UniformToFill)))
    End Sub
    ''' <summary>
    ''' Builds a fresh panel on the given display: commands, application-wide default brushes, a
    ''' header row with fixed captions, and a stretch list with "None" selected.
    ''' </summary>
    Public Sub New(Df As vmRemoteDisplay)
        MyBase.New(Df)

        'Set up the master 
        MyMasterPanel = Me
        PanelTypeName = "LiveView"

        WireupCommands()
        PlaceColumnVisibile = False
        ' Written to the fields directly, so no change notice is raised; CType throws if a
        ' resource is missing or is not of the named brush type.
        _MyBackgroundBrush = CType(My.Application.Resources("MainBackgroundBrush"), LinearGradientBrush)
        _MyBorderBursh = CType(My.Application.Resources("MainBorderBrush"), SolidColorBrush)
        _MyBorderThickness = CType(My.Application.Resources("MainBorderThickness"), Thickness)
        ' The header needs MyParent, so it is built after the base constructor has taken Df.
        ContestantHeader = New mContestantObject(MyParent)
        ContestantHeader.MyMasterPanel = Me
        ContestantHeader.BibNumberString = "Bib"
        ContestantHeader.PlaceString = "Pl."
        ContestantHeader.FullName = "Name"
        ContestantHeader.Affiliation = "Affiliation"
        ContestantHeader.Category = "Category"
        ContestantHeader.Distance = "Distance"
        ContestantHeader.GunResult = "Gunresult"
        ContestantHeader.LastCheckpointName = "Checkpoint"
        ContestantHeader.LastCheckpointTime = "Result"
        ContestantHeader.TotalDistanceString = "Tot. Dist."

        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", CInt(Stretch.None)))
        ImageStrechList.Add(New mKeyPair("Fill", CInt(Stretch.Fill)))
        ImageStrechList.Add(New mKeyPair("Uniform", CInt(Stretch.Uniform)))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", CInt(Stretch.UniformToFill)))
        ' Position 0 is the "None" entry, so new panels start with an unscaled background image.
        SelectedBackgroundStretch = ImageStrechList(0)
    End Sub
    ''' <summary>
    ''' Completes a panel read from JSON by rebuilding what JsonIgnore left out: commands, the
    ''' header row, the stretch list, and the background brush from the saved image.
    ''' </summary>
    Public Overrides Sub InitJSON(DF As vmRemoteDisplay)
        InitJSONmaster(DF)
        'Set up the master 
        MyMasterPanel = Me
        PanelTypeName = "LiveView"

        ' Commands are rebuilt here because the JSON constructor does not create them.
        WireupCommands()
        PlaceColumnVisibile = False
        ContestantHeader = New mContestantObject(MyParent)
        ContestantHeader.MyMasterPanel = Me
        ContestantHeader.BibNumberString = "Bib"
        ContestantHeader.PlaceString = "Pl."
        ContestantHeader.FullName = "Name"
        ContestantHeader.Affiliation = "Affiliation"
        ContestantHeader.Category = "Category"
        ContestantHeader.Distance = "Distance"
        ContestantHeader.GunResult = "Gunresult"
        ContestantHeader.LastCheckpointName = "Checkpoint"
        ContestantHeader.LastCheckpointTime = "Result"
        ContestantHeader.TotalDistanceString = "Tot. Dist."

        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", CInt(Stretch.None)))
        ImageStrechList.Add(New mKeyPair("Fill", CInt(Stretch.Fill)))
        ImageStrechList.Add(New mKeyPair("Uniform", CInt(Stretch.Uniform)))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", CInt(Stretch.UniformToFill)))

        If Not SelectedBackgroundStretch Is Nothing Then
            ' The saved KeyValue is used as an index, e.g. a saved "Uniform" pair has KeyValue 2
            ' and becomes ImageStrechList(2); a value outside 0 to 3 throws.
            SelectedBackgroundStretch = ImageStrechList(CInt(SelectedBackgroundStretch.KeyValue))
        End If
        ' A missing, empty or Nothing path leaves the background as it came from the saved angle.
        ' A GIF is shown by its own element, so it clears the brush as choosing it does.
        If File.Exists(Trim(BackgroundImageFile)) Then
            If Path.GetExtension(BackgroundImageFile).ToUpper = ".GIF" Then MyBackgroundBrush = Nothing Else MyBackgroundBrush = New ImageBrush(New BitmapImage(New Uri(BackgroundImageFile)))
        End If
        ResetColWidthsForJSON()
    End Sub
    Public Overrides Async Sub DoCheck()

    End Sub
End Class
