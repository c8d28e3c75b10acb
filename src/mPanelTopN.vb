' Drives a results panel that lists the leading contestants of one distance, either for the whole
' field or for one category at a time, and holds that panel's layout and colour settings. A
' periodic DoCheck counts calls down from RefreshTime. When the count runs out it moves
' SelectedCategory on to the next category if rotation is on, then refills Contestants from the
' results web service or, for a local event, from the parent's contestant list. Column widths are
' pushed from the panel onto the header row and onto every result row so they line up. Settings
' round-trip through Json.NET: the parameterless constructor is used while reading, and InitJSON
' must then run to attach the parent, commands, header row and brushes that are not stored. Clone
' copies the settings into a second panel for another screen.
Imports RemoteDisplay.vmRemoteDisplay
Imports System.ServiceModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.IO
Imports System.ServiceModel.Security
Imports System.Net.Security
Imports Newtonsoft.Json


Partial Public Class mPanelTopN
    Inherits panelMasterObject
    ''' <summary>
    ''' Distance whose results are shown; it is matched against each contestant's Distance locally
    ''' and passed unchanged to the web service. Setting it raises no ListHeader notification, so
    ''' the header text catches up on the next SelectedCategory change.
    ''' </summary>
    Public Property SelectedDistance As String
        Get
            Return _SelectedDistance
        End Get
        Set(value As String)
            _SelectedDistance = value
            OnPropertyChanged("SelectedDistance")
        End Set
    End Property
    Private _SelectedDistance As String
    ''' <summary>
    ''' Builds a new panel on the same parent and copies each setting across one property at a time,
    ''' so a new setting must also be added here to carry over through CreateScreen. Order matters
    ''' in places: the two background colours come before MyDegrees, whose setter rebuilds a
    ''' gradient, and MyBackgroundBrush is copied after it so the source panel's brush replaces that
    ''' rebuilt one.
    ''' </summary>
    Public Function Clone() As mPanelTopN
        Dim MP As New mPanelTopN(MyParent)

        MP.PanelName = Me.PanelName
        MP.SelectedAffiliation = Me.SelectedAffiliation
        MP.SelectedCategory = Me.SelectedCategory
        MP.SelectedDistance = Me.SelectedDistance
        MP.RefreshTime = Me.RefreshTime
        MP.SortOn = Me.SortOn
        MP.TopNCount = Me.TopNCount
        MP.SelectedContestantView = Me.SelectedContestantView
        MP.isConfigPanelExpanded = Me.isConfigPanelExpanded
        MP.isCreated = Me.isCreated
        MP.FontSize = Me.FontSize
        MP.PlaceColumnVisibile = Me.PlaceColumnVisibile
        MP.BibColumnVisibile = Me.BibColumnVisibile
        MP.FirstNameColumnVisibile = Me.FirstNameColumnVisibile
        MP.MiddleNameColumnVisibile = Me.MiddleNameColumnVisibile
        MP.LastNameColumnVisibile = Me.LastNameColumnVisibile
        MP.FullNameColumnVisibile = Me.FullNameColumnVisibile
        MP.AffiliationColumnVisibile = Me.AffiliationColumnVisibile
        MP.CategoryColumnVisibile = Me.CategoryColumnVisibile
        MP.GunResultColumnVisibile = Me.GunResultColumnVisibile
        MP.MatResultColumnVisibile = Me.MatResultColumnVisibile
        MP.LastCheckpointNameColumnVisibile = Me.LastCheckpointNameColumnVisibile
        MP.LastCheckpointTimeColumnVisibile = Me.LastCheckpointTimeColumnVisibile
        MP.CheckPointsColumnVisibile = Me.CheckPointsColumnVisibile
        MP.TotDistanceColumnVisibile = Me.TotDistanceColumnVisibile
        MP.DistanceColumnVisibile = Me.DistanceColumnVisibile
        MP.FlagColumnVisibile = Me.FlagColumnVisibile

        MP.ContestantHeaderVisible = Me.ContestantHeaderVisible
        MP.DistanceHeaderVisible = Me.DistanceHeaderVisible

        MP.SelectedMonitor = Me.SelectedMonitor
        MP.wndHeight = Me.wndHeight
        MP.wndLeft = Me.wndLeft
        MP.wndTop = Me.wndTop
        MP.wndWidth = Me.wndWidth
        MP.WndStyle = Me.WndStyle
        MP.Fullscreen = Me.Fullscreen
        MP.SelectedContestantViewKey = Me.SelectedContestantViewKey
        ' Runs after the view key has been copied, so it sees the copied key rather than the
        ' default.
        MP.SetContPlate()

        MP.MyBorderLeft = Me.MyBorderLeft
        MP.MyBorderRight = Me.MyBorderRight
        MP.MyBorderTop = Me.MyBorderTop
        MP.MyBorderBottom = Me.MyBorderBottom
        MP.SelectedBorderColor = Me.SelectedBorderColor
        ' Brushes are reference objects, so this and the other brush assignments leave both panels
        ' holding the same brush instances.
        MP.MyBorderBursh = Me.MyBorderBursh

        MP.SelectedFontColor = Me.SelectedFontColor
        MP.MyFontBursh = Me.MyFontBursh
        MP.SelectedFontStokeColor = Me.SelectedFontStokeColor
        MP.MyFontStokeBursh = Me.MyFontStokeBursh
        MP.MyFontStoke = Me.MyFontStoke
        MP.MyFontSize = Me.MyFontSize
        MP.MyFontFamily = Me.MyFontFamily
        MP.MyFontBold = Me.MyFontBold

        MP.SelectedBackgroundColor1 = Me.SelectedBackgroundColor1
        MP.SelectedBackgroundColor2 = Me.SelectedBackgroundColor2
        MP.MyDegrees = Me.MyDegrees
        MP.MyBackgroundBrush = Me.MyBackgroundBrush

        MP.BackgroundImageFile = Me.BackgroundImageFile
        MP.MyBGImage = Me.MyBGImage
        MP.GifImageVisibility = Me.GifImageVisibility
        MP.ImageStrechList = Me.ImageStrechList
        MP.SelectedBackgroundStretch = Me.SelectedBackgroundStretch
        ' The window objects themselves are added, so the clone's MyScreens lists the same windows
        ' as this panel.
        For Each w As Window In Me.MyScreens
            MP.MyScreens.Add(w)
        Next

        ' These setters have side effects: bAll can fill SelectedCategories from the parent and
        ' bSelected clears it, so the selection is rebuilt from this panel's list only after all
        ' three are set.
        MP.bAll = Me.bAll
        MP.bOverall = Me.bOverall
        MP.bSelected = Me.bSelected
        ' Copying item by item gives the clone its own collection; assigning the property instead
        ' would make both panels edit one list.
        MP.SelectedCategories.Clear()
        For Each p In SelectedCategories
            MP.SelectedCategories.Add(p)
        Next
        Return MP
    End Function
    ''' <summary>
    ''' Category currently shown. DoCheck reassigns it on each refresh unless a rotation mode is on
    ''' and the current value is not in the list being rotated.
    ''' </summary>
    Public Property SelectedCategory As String
        Get
            Return _SelectedCategory
        End Get
        Set(value As String)
            _SelectedCategory = value
            OnPropertyChanged("SelectedCategory")
            ' ListHeader is derived from this value, so bindings are told to re-read it as well.
            OnPropertyChanged("ListHeader")
        End Set
    End Property
    ''' <summary>
    ''' Caption for the list. Distance "10K" with category "All" gives "10K - Overall", and with "
    ''' M40 " gives "10K - M40" because the category is trimmed. Only a value equal to "All" after
    ''' trimming counts as the overall view.
    ''' </summary>
    Public ReadOnly Property ListHeader As String
        Get
            If Trim(SelectedCategory) = "All" Then
                Return SelectedDistance & " - Overall"
            Else
                Return SelectedDistance & " - " & Trim(SelectedCategory)
            End If
        End Get
    End Property
    Private _SelectedCategory As String
    ''' <summary>
    ''' Passed trimmed to the web service; the local-event query does not use it.
    ''' </summary>
    Public Property SelectedAffiliation As String
        Get
            Return _SelectedAffiliation
        End Get
        Set(value As String)
            _SelectedAffiliation = value
            OnPropertyChanged("SelectedAffiliation")
        End Set
    End Property
    Private _SelectedAffiliation As String

    ''' <summary>
    ''' Counted in DoCheck calls, not seconds: the default 10 means every tenth call refreshes.
    ''' </summary>
    Private _RefreshTime As Integer = 10
    Public Property RefreshTime As Integer
        Get
            Return _RefreshTime
        End Get
        Set(value As Integer)
            _RefreshTime = value
            OnPropertyChanged("RefreshTime")
        End Set
    End Property
    ''' <summary>
    ''' Chooses the ranking order for both data sources. In the local query, any value other than
    ''' OnMatResult and OnBib gets the gun-result ordering.
    ''' </summary>
    Private _SortOn As wsResults.ResultSortType = wsResults.ResultSortType.OnGunResult
    Public Property SortOn As wsResults.ResultSortType
        Get
            Return _SortOn
        End Get
        Set(value As wsResults.ResultSortType)
            _SortOn = value
            OnPropertyChanged("SortOn")
        End Set
    End Property
    ''' <summary>
    ''' Rows currently shown. DoCheck clears and refills this same collection on each refresh
    ''' instead of replacing it, so bindings to it stay attached.
    ''' </summary>
    <JsonIgnore()>
    Public Property Contestants As ObservableCollection(Of mContestantObject)
        Get
            Return _Contestants
        End Get
        Set(value As ObservableCollection(Of mContestantObject))
            _Contestants = value
            OnPropertyChanged("Contestants")
        End Set
    End Property
    Private _Contestants As New ObservableCollection(Of mContestantObject)
    ''' <summary>
    ''' A contestant object used as the caption row: its text fields hold column labels instead of
    ''' data, and it receives the same column widths as the data rows.
    ''' </summary>
    <JsonIgnore()>
    Public Property ContestantHeader As mContestantObject
        Get
            Return _ContestantHeader
        End Get
        Set(value As mContestantObject)
            _ContestantHeader = value
            OnPropertyChanged("ContestantHeader")
        End Set
    End Property
    Private _ContestantHeader As mContestantObject
    ''' <summary>
    ''' Starts at 0, so the first DoCheck drops it to -1 and refreshes at once.
    ''' </summary>
    Private _RefreshCounter As Integer
    Public Property RefreshCounter As Integer
        Get
            Return _RefreshCounter
        End Get
        Set(value As Integer)
            _RefreshCounter = value
            OnPropertyChanged("RefreshCounter")
        End Set
    End Property
    Private _TopNCount As Integer = 15
    Public Property TopNCount As Integer
        Get
            Return _TopNCount
        End Get
        Set(value As Integer)
            ' Values below 1 are raised to 1, so 0 and -5 both store 1 and at least one row is
            ' always requested.
            If value < 1 Then
                _TopNCount = 1
            Else
                _TopNCount = value
            End If
            OnPropertyChanged("TopNCount")
        End Set
    End Property
    Private _GridVisibility As Visibility = Visibility.Visible
    Public Property GridVisibility As Visibility
        Get
            Return _GridVisibility
        End Get
        Set(value As Visibility)
            _GridVisibility = value
            OnPropertyChanged("GridVisibility")
        End Set
    End Property
    ''' <summary>
    ''' OpenPanel sets this flag and ClosePanel clears it.
    ''' </summary>
    Private _isConfigPanelExpanded As Boolean = False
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
    ''' Set to True on the copies that CreateScreen registers with the parent.
    ''' </summary>
    Private _isCreated As Boolean = False
    Public Property isCreated As Boolean
        Get
            Return _isCreated
        End Get
        Set(value As Boolean)
            _isCreated = value
            OnPropertyChanged("isCreated")
        End Set
    End Property
    ''' <summary>
    ''' Registers a copy rather than this instance, so later edits to this panel do not change the
    ''' registered screen.
    ''' </summary>
    Private Sub CreateScreen()
        Dim MP As mPanelTopN = Clone()
        MP.isCreated = True
        MyParent.Screens.Add(MP)
    End Sub
    ''' <summary>
    ''' Opens a window whose DataContext is this panel itself, so it shows this panel's live rows
    ''' and settings. wndLeft and wndTop are offsets inside the chosen monitor's working area: with
    ''' the working area starting at x 1920 and wndLeft 100, the window opens at x 2020.
    ''' SelectedMonitor must be set before this runs.
    ''' </summary>
    Private Sub AddWindow()

        Dim MyForm As New frmPanelTopN

        MyForm.Left = wndLeft + SelectedMonitor.MyMonitor.WorkingArea.Left
        MyForm.Top = wndTop + SelectedMonitor.MyMonitor.WorkingArea.Top

        MyForm.DataContext = Me
        ' Kept in MyScreens so the panel holds a reference to every window it opened.
        MyScreens.Add(MyForm)
        MyForm.Show()
    End Sub
    Private _MyForm As frmPanelResults
    <JsonIgnore()>
    Public Property DoSaveScreen As DoSaveScreenCommand
    <JsonIgnore()>
    Public Property DoAddWindow As DoAddWindowCommand
    <JsonIgnore()>
    Public Property DoOpenSettingsPanel As DoOpenSettingsPanelCommand
    <JsonIgnore()>
    Public Property DoCloseSettinsPanel As DoCloseSettinsPanelCommand
    <JsonIgnore()>
    Public Property DoOpenConfigScreen As DoOpenConfigScreenCommand


    <JsonIgnore()>
    Public Property DoAddItem As DoAddItemCommand
    <JsonIgnore()>
    Public Property DoRemoveItem As DoRemoveItemCommand
    <JsonIgnore()>
    Public Property DoSelectColor As DoSelectColorCommand
    <JsonIgnore()>
    Public Property DoClearBrush As DoClearBrushCommand
    <JsonIgnore()>
    Public Property DoSelectFile As DoSelectFileCommand
    ''' <summary>
    ''' Only stored; DoCheck shows the overall view whenever neither bAll nor bSelected is set.
    ''' </summary>
    Private _bOverall As Boolean = True
    Public Property bOverall As Boolean
        Get
            Return _bOverall
        End Get
        Set(value As Boolean)
            _bOverall = value

            OnPropertyChanged("bOverall")
        End Set
    End Property
    ''' <summary>
    ''' When set, DoCheck rotates through every category of the parent. It is tested before
    ''' bSelected, so it wins if both are True.
    ''' </summary>
    Private _bAll As Boolean = False
    Public Property bAll As Boolean
        Get
            Return _bAll
        End Get
        Set(value As Boolean)
            _bAll = value
            OnPropertyChanged("bAll")

            ' Turning bAll on replaces the selection with every category of the parent. Turning it
            ' off leaves the list as it is. While Json.NET fills the panel there is no parent yet,
            ' and the saved selection stands.
            If _bAll AndAlso MyParent IsNot Nothing Then
                SelectedCategories.Clear()
                For Each I In MyParent.ListCategories
                    SelectedCategories.Add(I)
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' Rotation through the user's own SelectedCategories; turning it on starts that list empty.
    ''' </summary>
    Private _bSelected As Boolean = False
    Public Property bSelected As Boolean
        Get
            Return _bSelected
        End Get
        Set(value As Boolean)
            _bSelected = value
            OnPropertyChanged("bSelected")
            If _bSelected Then
                SelectedCategories.Clear()

            End If
        End Set
    End Property
    Private Sub ClosePanel()
        isConfigPanelExpanded = False
    End Sub
    ''' <summary>
    ''' Categories DoCheck cycles through when bSelected is on; an empty list makes it show the
    ''' overall view.
    ''' </summary>
    Private _SelectedCategories As New ObservableCollection(Of String)
    Public Property SelectedCategories As ObservableCollection(Of String)
        Get
            Return _SelectedCategories
        End Get
        Set(value As ObservableCollection(Of String))
            _SelectedCategories = value
            OnPropertyChanged("SelectedCategories")
        End Set
    End Property
    Public Property SelectedFromCategoryList As String
        Get
            Return _SelectedFromCategoryList
        End Get
        Set(value As String)
            _SelectedFromCategoryList = value
            OnPropertyChanged("SelectedFromCategoryList")
        End Set
    End Property
    Public Property SelectedFromSelectedCategoryList As String
        Get
            Return _SelectedFromSelectedCategoryList
        End Get
        Set(value As String)
            _SelectedFromSelectedCategoryList = value
            OnPropertyChanged("SelectedFromSelectedCategoryList")
        End Set
    End Property
    Private _SelectedFromCategoryList As String
    Private _SelectedFromSelectedCategoryList As String
    ''' <summary>
    ''' Applies one column width to the header row and to every current row, so resizing a column
    ''' lines the whole list up. ColName is one of the colwd names below; any other name is ignored.
    ''' Before the header row exists the call does nothing. Rows created later take their widths
    ''' from the panel's own colwd values in DoCheck, not from here.
    ''' </summary>
    Public Overrides Sub SetColLength(ByVal ColName As String, ByVal Length As Double)
        If ContestantHeader Is Nothing Then Return
        Select Case ColName
            Case "colwdFlag"
                ContestantHeader.colwdFlag = Length
                For Each xR In Contestants
                    xR.colwdFlag = Length
                Next
            Case "colwdPlace"
                ContestantHeader.colwdPlace = Length
                For Each xR In Contestants
                    xR.colwdPlace = Length
                Next
            Case "colwdBib"
                ContestantHeader.colwdBib = Length
                For Each xR In Contestants
                    xR.colwdBib = Length
                Next
            Case "colwdAffiliation"
                ContestantHeader.colwdAffiliation = Length
                For Each xR In Contestants
                    xR.colwdAffiliation = Length
                Next
            Case "colwdCategory"
                ContestantHeader.colwdCategory = Length
                For Each xR In Contestants
                    xR.colwdCategory = Length
                Next
            Case "colwdLastCheckpointName"
                ContestantHeader.colwdLastCheckpointName = Length
                For Each xR In Contestants
                    xR.colwdLastCheckpointName = Length
                Next
            Case "colwdLastCheckpointTime"
                ContestantHeader.colwdLastCheckpointTime = Length
                For Each xR In Contestants
                    xR.colwdLastCheckpointTime = Length
                Next
            Case "colwdTotDistance"
                ContestantHeader.colwdTotDistance = Length
                For Each xR In Contestants
                    xR.colwdTotDistance = Length
                Next
            Case "colwdDistance"
                ContestantHeader.colwdDistance = Length
                For Each xR In Contestants
                    xR.colwdDistance = Length
                Next
            Case "colwdGunResult"
                ContestantHeader.colwdGunResult = Length
                For Each xR In Contestants
                    xR.colwdGunResult = Length
                Next
            Case "colwdMatResult"
                ContestantHeader.colwdMatResult = Length
                For Each xR In Contestants
                    xR.colwdMatResult = Length
                Next
            Case "colwdMiddleName"
                ContestantHeader.colwdMiddleName = Length
                For Each xR In Contestants
                    xR.colwdMiddleName = Length
                Next
        End Select

    End Sub
    ''' <summary>
    ''' Creates every command with this panel as its target. Commands are not serialized, so both
    ''' the parent constructor and InitJSON call this; a panel read from JSON has no commands until
    ''' InitJSON runs.
    ''' </summary>
    Private Sub WireupCommands()
        DoOpenConfigScreen = New DoOpenConfigScreenCommand(Me)
        DoAddWindow = New DoAddWindowCommand(Me)
        DoSaveScreen = New DoSaveScreenCommand(Me)
        DoOpenSettingsPanel = New DoOpenSettingsPanelCommand(Me)
        DoCloseSettinsPanel = New DoCloseSettinsPanelCommand(Me)
        DoAddItem = New DoAddItemCommand(Me)
        DoRemoveItem = New DoRemoveItemCommand(Me)
        DoSelectColor = New DoSelectColorCommand(Me)
        DoClearBrush = New DoClearBrushCommand(Me)
        DoSelectFile = New DoSelectFileCommand(Me)
    End Sub
    <JsonIgnore()>
    Public Property MyBackgroundBrush As Brush
        Get
            Return _MyBackgroundBrush
        End Get
        Set(value As Brush)
            _MyBackgroundBrush = value
            OnPropertyChanged("MyBackgroundBrush")
        End Set
    End Property
    ''' <summary>
    ''' Starting brush for a panel read from JSON; the parent constructor overwrites the field with
    ''' the MainBackgroundBrush resource.
    ''' </summary>
    Private _MyBackgroundBrush As Brush = New SolidColorBrush(Colors.Green)
    Public Property SelectedBackgroundColor1 As Color
        Get
            Return _SelectedBackgroundColor1
        End Get
        Set(value As Color)
            _SelectedBackgroundColor1 = value
            OnPropertyChanged("SelectedBackgroundColor1")
        End Set
    End Property
    Private _SelectedBackgroundColor1 As Color = Colors.Black
    Public Property SelectedBackgroundColor2 As Color
        Get
            Return _SelectedBackgroundColor2
        End Get
        Set(value As Color)
            _SelectedBackgroundColor2 = value
            OnPropertyChanged("SelectedBackgroundColor2")
        End Set
    End Property
    Private _SelectedBackgroundColor2 As Color = Colors.DarkGray
    ''' <summary>
    ''' Gradient angle in degrees. Setting it always rebuilds the background as a linear gradient of
    ''' the two background colours, replacing any solid or image brush. The default 90 runs the
    ''' gradient from top to bottom.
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
    Private _MyDegrees As Double = 90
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
    Public Property MyBGImage As Image
        Get
            Return _MyBGImage
        End Get
        Set(value As Image)
            _MyBGImage = value
            OnPropertyChanged("MyBGImage")
        End Set
    End Property
    Private _MyBGImage As Image
    ''' <summary>
    ''' Visible while a GIF background is chosen. SelectFile sets it because a GIF is not put into
    ''' MyBackgroundBrush.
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
    Private _GifImageVisibility As System.Windows.Visibility
    ''' <summary>
    ''' Stretch choices for the background image, rebuilt in both constructors and in InitJSON. Its
    ''' order must match the numeric Stretch values, because InitJSON indexes it by KeyValue.
    ''' </summary>
    <JsonIgnore()>
    Public Property ImageStrechList As List(Of mKeyPair)
        Get
            Return _ImageStrechList
        End Get
        Set(value As List(Of mKeyPair))
            _ImageStrechList = value
            OnPropertyChanged("ImageStrechList")
        End Set
    End Property
    Private _ImageStrechList As List(Of mKeyPair)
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
    Public Property MyBorderBursh As Brush
        Get
            Return _MyBorderBursh
        End Get
        Set(value As Brush)
            _MyBorderBursh = value
            OnPropertyChanged("MyBorderBursh")
        End Set
    End Property
    Private _MyBorderBursh As Brush = New SolidColorBrush(Colors.White)
    Public Property SelectedBorderColor As Color
        Get
            Return _SelectedBorderColor
        End Get
        Set(value As Color)
            _SelectedBorderColor = value
            OnPropertyChanged("SelectedBorderColor")
        End Set
    End Property
    Private _SelectedBorderColor As Color = Colors.White
    Public Property MyFontBursh As Brush
        Get
            Return _MyFontBursh
        End Get
        Set(value As Brush)
            _MyFontBursh = value
            OnPropertyChanged("MyFontBursh")
        End Set
    End Property
    Private _MyFontBursh As Brush = New SolidColorBrush(Colors.Red)
    Public Property SelectedFontColor As Color
        Get
            Return _SelectedFontColor
        End Get
        Set(value As Color)
            _SelectedFontColor = value
            OnPropertyChanged("SelectedFontColor")
        End Set
    End Property
    Private _SelectedFontColor As Color = Colors.Red
    Public Property MyFontStokeBursh As Brush
        Get
            Return _MyFontStokeBursh
        End Get
        Set(value As Brush)
            _MyFontStokeBursh = value
            OnPropertyChanged("MyFontStokeBursh")
        End Set
    End Property
    Private _MyFontStokeBursh As Brush = New SolidColorBrush(Colors.White)
    Public Property SelectedFontStokeColor As Color
        Get
            Return _SelectedFontStokeColor
        End Get
        Set(value As Color)
            _SelectedFontStokeColor = value
            OnPropertyChanged("SelectedFontStokeColor")
        End Set
    End Property
    Private _SelectedFontStokeColor As Color = Colors.White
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
    ''' Built fresh from the four side values on each read; each side's setter raises a change for
    ''' this property so the border is redrawn.
    ''' </summary>
    Public ReadOnly Property MyBorderThickness As Thickness
        Get
            Return New Thickness(MyBorderLeft, MyBorderTop, MyBorderRight, MyBorderBottom)
        End Get
    End Property
    Private _MyBorderThickness As Thickness = New Thickness(2)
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
    ''' Only the "Background" target is handled; any other target name changes nothing.
    ''' </summary>
    Private Sub ClearBrush(ByVal Target As String)
        Select Case Target
            Case "Background"
                MyBackgroundBrush = Nothing
        End Select
    End Sub
    ''' <summary>
    ''' Lets the user pick a background image. If the dialog is cancelled, FileName stays empty,
    ''' File.Exists returns False and nothing changes. A GIF clears the brush and turns
    ''' GifImageVisibility on; any other file becomes an ImageBrush and the GIF element is hidden.
    ''' </summary>
    Private Sub SelectFile(ByVal Target As String)
        Dim OFD As New Microsoft.Win32.OpenFileDialog
        OFD.Filter = "Image Files|*.jpg;*.png;*.gif|All Files|*.*"
        OFD.ShowDialog()
        If System.IO.File.Exists(OFD.FileName) Then
            Select Case Target
                Case "Background"
                    BackgroundImageFile = OFD.FileName
                    ' The extension is upper-cased so .gif, .Gif and .GIF are treated alike.
                    If System.IO.Path.GetExtension(BackgroundImageFile).ToUpper = ".GIF" Then
                        MyBackgroundBrush = Nothing
                        GifImageVisibility = Visibility.Visible
                    Else
                        ' OpenFileDialog returns a full path, which the Uri constructor accepts as
                        ' an absolute file URI.
                        Dim tmpB As New ImageBrush(New BitmapImage(New Uri(BackgroundImageFile)))
                        MyBackgroundBrush = tmpB
                        GifImageVisibility = Visibility.Hidden
                    End If

            End Select
        End If
    End Sub
    ''' <summary>
    ''' Serves the border, font, stroke and background targets alike. The picker writes the chosen
    ''' colour into SelectedColor and returns True only when the user confirms; on False nothing
    ''' changes. Each case stores the colour and then rebuilds the matching brush from it.
    ''' </summary>
    Private Sub SelectColorForBorder(ByVal Target As String)
        Dim SelectedColor As System.Windows.Media.Color
        If ColorPickerWPF.ColorPickerWindow.ShowDialog(SelectedColor) Then
            Select Case Target
                Case "Border"
                    SelectedBorderColor = SelectedColor
                    MyBorderBursh = New SolidColorBrush(SelectedBorderColor)
                Case "Font"
                    SelectedFontColor = SelectedColor
                    MyFontBursh = New SolidColorBrush(SelectedFontColor)

                Case "FontStoke"
                    SelectedFontStokeColor = SelectedColor
                    MyFontStokeBursh = New SolidColorBrush(SelectedFontStokeColor)
                Case "Background1SCB"
                    'this is background solid
                    SelectedBackgroundColor1 = SelectedColor
                    MyBackgroundBrush = New SolidColorBrush(SelectedBackgroundColor1)
                ' Both gradient cases rebuild from the two stored colours and the current angle,
                ' so changing one end keeps the other end's colour.
                Case "Background1LGB"
                    SelectedBackgroundColor1 = SelectedColor
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
                Case "Background2LGB"
                    SelectedBackgroundColor2 = SelectedColor
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)

            End Select


        End If
    End Sub
    ''' <summary>
    ''' Completes a panel that Json.NET has filled through the parameterless constructor.
    ''' InitJSONmaster runs first so the parent and base state are in place, then the pieces that
    ''' are not stored are restored. The header row is rebuilt with fixed captions because it is not
    ''' serialized.
    ''' </summary>
    Public Overrides Sub InitJSON(ByVal DF As vmRemoteDisplay)
        InitJSONmaster(DF)
        MyMasterPanel = Me
        PanelTypeName = "TopN"
        WireupCommands()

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
        ImageStrechList.Add(New mKeyPair("None", CStr(Stretch.None)))
        ImageStrechList.Add(New mKeyPair("Fill", CStr(Stretch.Fill)))
        ImageStrechList.Add(New mKeyPair("Uniform", CStr(Stretch.Uniform)))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", CStr(Stretch.UniformToFill)))

        ' The stored stretch choice is a separate object read from JSON. It is replaced by the
        ' list entry at the index held in KeyValue, so the selection becomes the same instance as
        ' an entry in ImageStrechList. KeyValue comes from CStr of a Stretch value, which gives
        ' its number: a saved Uniform has KeyValue "2" and maps to ImageStrechList(2).
        If SelectedBackgroundStretch IsNot Nothing Then
            SelectedBackgroundStretch = ImageStrechList(CInt(SelectedBackgroundStretch.KeyValue))
        End If


        ' MyBackgroundBrush is not serialized, so a saved image background is reloaded from disk.
        ' If the file is missing, the brush keeps its field default. A GIF is shown by its own
        ' element, so it clears the brush as choosing it does.
        If System.IO.File.Exists(Trim(BackgroundImageFile)) Then
            Dim tmpB As ImageBrush = Nothing
            If System.IO.Path.GetExtension(BackgroundImageFile).ToUpper <> ".GIF" Then tmpB = New ImageBrush(New BitmapImage(New Uri(BackgroundImageFile)))
            MyBackgroundBrush = tmpB
        End If

        ResetColWidthsForJSON()
    End Sub
    ''' <summary>
    ''' Used by Json.NET when reading saved panels. It sets no parent, commands or header row, so
    ''' InitJSON must follow before the panel is shown or refreshed. The stretch list is built here
    ''' so the choices exist while properties are being read.
    ''' </summary>
    <JsonConstructor()>
    Public Sub New()

        MyBase.New()
        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", CStr(Stretch.None)))
        ImageStrechList.Add(New mKeyPair("Fill", CStr(Stretch.Fill)))
        ImageStrechList.Add(New mKeyPair("Uniform", CStr(Stretch.Uniform)))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", CStr(Stretch.UniformToFill)))

    End Sub
    Public Sub New(ByVal Df As vmRemoteDisplay)

        MyBase.New(Df)

        MyMasterPanel = Me
        PanelTypeName = "TopN"
        WireupCommands()


        ' Defaults come from application resources. The casts need MainBackgroundBrush to be a
        ' LinearGradientBrush, MainBorderBrush a SolidColorBrush and MainBorderThickness a
        ' Thickness, or CType throws. Backing fields are set directly, so no change notifications
        ' are raised here.
        _MyBackgroundBrush = CType(My.Application.Resources("MainBackgroundBrush"), LinearGradientBrush)
        _MyBorderBursh = CType(My.Application.Resources("MainBorderBrush"), SolidColorBrush)
        _MyBorderThickness = CType(My.Application.Resources("MainBorderThickness"), Thickness)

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
        ImageStrechList.Add(New mKeyPair("None", CStr(Stretch.None)))
        ImageStrechList.Add(New mKeyPair("Fill", CStr(Stretch.Fill)))
        ImageStrechList.Add(New mKeyPair("Uniform", CStr(Stretch.Uniform)))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", CStr(Stretch.UniformToFill)))
        ' A new panel starts with the first entry, "None".
        SelectedBackgroundStretch = ImageStrechList(0)
    End Sub
    Public Sub OpenPanel()
        isConfigPanelExpanded = True
    End Sub
    ''' <summary>
    ''' Called repeatedly. Each call lowers RefreshCounter, and only a call that brings it to 0 or
    ''' below does any work, after resetting it to RefreshTime; with RefreshTime 10 every tenth call
    ''' refreshes. The reset happens before the await below, so calls arriving while a web request
    ''' is pending only count down and start no second request. Each refresh first picks the
    ''' category to show, then reloads the rows.
    ''' </summary>
    Public Overrides Async Sub DoCheck()

        RefreshCounter = RefreshCounter - 1
        If RefreshCounter > 0 Then Return
        RefreshCounter = RefreshTime

        ' Rotation over all of the parent's categories. A blank current category starts at the
        ' first one, which needs at least one category to exist; otherwise the current one is
        ' found and the next taken, wrapping at the end. With M20, M30, W20 the sequence is M20,
        ' M30, W20, M20. A value not found in the list stays as it is.
        If bAll Then
            If Trim(SelectedCategory) = "" Then
                SelectedCategory = MyParent.ListCategories(0)
            Else
                Dim i As Integer = 0
                For Each Cat In MyParent.ListCategories
                    If Cat = SelectedCategory Then
                        If i = MyParent.ListCategories.Count - 1 Then
                            SelectedCategory = MyParent.ListCategories(0)
                            Exit For
                        Else
                            SelectedCategory = MyParent.ListCategories(i + 1)
                            Exit For
                        End If
                    End If
                    i += 1

                Next
            End If
        ElseIf bSelected Then
            ' Same rotation over the user's own list; an empty list falls back to the overall
            ' view.
            If SelectedCategories.Count = 0 Then
                SelectedCategory = "All"
            ElseIf Trim(SelectedCategory) = "" Then
                SelectedCategory = SelectedCategories(0)
            Else
                Dim i As Integer = 0
                For Each Cat In SelectedCategories
                    If Cat = SelectedCategory Then
                        If i = SelectedCategories.Count - 1 Then
                            SelectedCategory = SelectedCategories(0)
                            Exit For
                        Else
                            SelectedCategory = SelectedCategories(i + 1)
                            Exit For
                        End If
                    End If
                    i += 1

                Next
            End If
        Else
            ' Neither rotation mode is on, so every category is shown together.
            SelectedCategory = "All"
        End If


        ' Remote events ask the results web service; local events rank the parent's own
        ' contestants.
        If Not MyParent.isLocalEvent Then
            ' A new client for each refresh. It is closed on success and aborted on any exception.
            ' If the call throws before Contestants.Clear, the rows shown before stay in place.
            Dim MyService As New wsResults.MyResultWebserviceClient
            Try
                ' A local copy of the row limit, counted down per row added; inside this block it
                ' hides the field of the same name. With TopNCount 15 and 40 results returned, the
                ' first 15 are kept in the order the service returned them.
                Dim _TopNCount As Integer = TopNCount
                ' Category and affiliation are trimmed before sending; the overall view passes the
                ' word All as the category.
                Dim MyList As wsResults.ContestantObject() = Await MyService.GetResultsAsync(MyParent.SelectedEventID, SortOn, SelectedDistance, Trim(SelectedCategory), Trim(SelectedAffiliation))
                Contestants.Clear()
                For Each MyC In MyList
                    Dim TmpC As New mContestantObject(MyParent, Me, MyC)
                    ' New rows take the panel's current column widths so they line up with the
                    ' header row.
                    TmpC.colwdAffiliation = colwdAffiliation
                    TmpC.colwdCategory = colwdCategory
                    TmpC.colwdDistance = colwdDistance
                    TmpC.colwdGunResult = colwdGunResult
                    TmpC.colwdLastCheckpointName = colwdLastCheckpointName
                    TmpC.colwdLastCheckpointTime = colwdLastCheckpointTime
                    TmpC.colwdMatResult = colwdMatResult
                    TmpC.colwdMiddleName = colwdMiddleName
                    TmpC.colwdPlace = colwdPlace
                    TmpC.colwdTotDistance = colwdTotDistance
                    TmpC.colwdBib = colwdBib
                    TmpC.colwdFlag = colwdFlag
                    Contestants.Add(TmpC)
                    _TopNCount -= 1
                    If _TopNCount <= 0 Then Exit For
                Next
                MyService.Close()

                Return
            Catch ex As Exception
                MyService.Abort()
            End Try
        Else
            ' Q1 is a deferred query: it runs when the loop below enumerates it, after Contestants
            ' has been cleared. Unlike the web call, it filters on distance and category only.
            Dim Q1 As IEnumerable(Of mContestantObject)
            Select Case SortOn
                ' Contestants with the highest LastCheckpointIndex come first, then the lower
                ' MatResult, then the earlier checkpoint time. A runner at checkpoint 3 therefore
                ' ranks above one at checkpoint 2 even with a larger MatResult.
                Case wsResults.ResultSortType.OnMatResult
                    If SelectedCategory = "All" Then
                        Q1 = (From X In MyParent.LocalContestants Where X.Distance = SelectedDistance Order By X.LastCheckpointIndex Descending, X.MatResult, X.LastCheckpointTime Select X).Take(TopNCount)
                    Else
                        Q1 = (From X In MyParent.LocalContestants Where X.Distance = SelectedDistance And X.Category = SelectedCategory Order By X.LastCheckpointIndex Descending, X.MatResult, X.LastCheckpointTime Select X).Take(TopNCount)
                    End If
                ' Plain ascending bib order, with no progress or time ordering.
                Case wsResults.ResultSortType.OnBib
                    If SelectedCategory = "All" Then
                        Q1 = (From X In MyParent.LocalContestants Where X.Distance = SelectedDistance Order By X.BibNumber Select X).Take(TopNCount)
                    Else
                        Q1 = (From X In MyParent.LocalContestants Where X.Distance = SelectedDistance And X.Category = SelectedCategory Order By X.BibNumber Select X).Take(TopNCount)
                    End If
                ' Gun-result ordering covers OnGunResult and any other sort type, with the same
                ' progress-first rule as the mat ordering.
                Case Else
                    If SelectedCategory = "All" Then
                        Q1 = (From X In MyParent.LocalContestants Where X.Distance = SelectedDistance Order By X.LastCheckpointIndex Descending, X.GunResult, X.LastCheckpointTime Select X).Take(TopNCount)
                    Else
                        Q1 = (From X In MyParent.LocalContestants Where X.Distance = SelectedDistance And X.Category = SelectedCategory Order By X.LastCheckpointIndex Descending, X.GunResult, X.LastCheckpointTime Select X).Take(TopNCount)
                    End If

            End Select
            ' Places come from position in the sorted, limited sequence: the first row is 1, the
            ' next 2, so equal times still get distinct places.
            Dim Rankning As Integer = 1
            Contestants.Clear()
            For Each R In Q1
                ' Place, master panel and widths are set on the object Clone returns rather than
                ' on the entry in LocalContestants.
                Dim tmpR As mContestantObject = R.Clone
                tmpR.Place = Rankning
                tmpR.PlaceString = CStr(Rankning)
                tmpR.MyMasterPanel = Me
                tmpR.colwdAffiliation = colwdAffiliation
                tmpR.colwdCategory = colwdCategory
                tmpR.colwdDistance = colwdDistance
                tmpR.colwdGunResult = colwdGunResult
                tmpR.colwdLastCheckpointName = colwdLastCheckpointName
                tmpR.colwdLastCheckpointTime = colwdLastCheckpointTime
                tmpR.colwdMatResult = colwdMatResult
                tmpR.colwdMiddleName = colwdMiddleName
                tmpR.colwdPlace = colwdPlace
                tmpR.colwdTotDistance = colwdTotDistance
                tmpR.colwdBib = colwdBib
                tmpR.colwdFlag = colwdFlag


                Contestants.Add(tmpR)
                Rankning += 1
            Next

        End If

    End Sub

End Class
