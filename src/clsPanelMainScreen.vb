' Holds view-model state for the remote display's panels: a main screen, an event selector, and an
' abstract base for display panels whose layout is saved to and read from JSON. Setters raise
' change notifications for bound views, and column-width setters also hand each width to the
' subclass through SetColLength. Window positions are offsets in the selected monitor's working
' area, turned into screen coordinates for the windows in MyScreens. A base panel is built with
' its parent, or empty by the JSON reader and then completed by InitJSONmaster. The event selector
' downloads event lists, then switches the parent to the main panel.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows
Imports ColorPickerWPF
Imports System.ComponentModel

Partial Public Class panelMainScreen
    Inherits mBase

    ''' <summary>
    ''' Plain field-backed link to the owning view model, set by the constructor; it raises no
    ''' change notification.
    ''' </summary>
    Private _MyParent As vmRemoteDisplay
    Public Property MyParent As vmRemoteDisplay
        Get
            Return _MyParent
        End Get
        Set(value As vmRemoteDisplay)
            _MyParent = value
        End Set
    End Property

    ''' <summary>
    ''' The command properties are JsonIgnore, so serializing the panel writes none of the command
    ''' objects; WireupCommands builds each one.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public Property DoClearLiveView As DoClearLiveViewCommand

    <Newtonsoft.Json.JsonIgnore>
    Public Property DoResetConn As DoResetConnCommand

    <Newtonsoft.Json.JsonIgnore>
    Public Property DoLoadTemplate As DoLoadTemplateCommand

    <Newtonsoft.Json.JsonIgnore>
    Public Property DoAddTestLines As DoAddTestLinesCommand


    ''' <summary>
    ''' Each command receives this panel and can reach MyParent through it; calling this again would
    ''' replace all four command instances.
    ''' </summary>
    Private Sub WireupCommands()
        DoLoadTemplate = New DoLoadTemplateCommand(Me)
        DoClearLiveView = New DoClearLiveViewCommand(Me)
        DoResetConn = New DoResetConnCommand(Me)
        DoAddTestLines = New DoAddTestLinesCommand(Me)
    End Sub
    ''' <summary>
    ''' MyParent is assigned before WireupCommands, so the parent link is already in place when each
    ''' command is created from Me.
    ''' </summary>
    Public Sub New(DF As vmRemoteDisplay)
        MyParent = DF
        WireupCommands()
    End Sub

End Class

Partial Public MustInherit Class panelMasterObject
    Inherits mBase

    ''' <summary>
    ''' Each concrete panel supplies these. Every colwd setter below calls SetColLength with its own
    ''' property name as ColName, for example "colwdBib" with Length 20.
    ''' </summary>
    Public MustOverride Sub DoCheck()
    Public MustOverride Sub SetColLength(ByVal ColName As String, ByVal Length As Double)

    ''' <summary>
    ''' The parent and master-panel links are JsonIgnore, so a saved layout holds no object graph
    ''' back to the view model; after a JSON read, InitJSONmaster restores the parent.
    ''' </summary>
    Private _MyParent As vmRemoteDisplay
    <Newtonsoft.Json.JsonIgnore>
    Public Property MyParent As vmRemoteDisplay
        Get
            Return _MyParent
        End Get
        Set(value As vmRemoteDisplay)
            _MyParent = value
        End Set
    End Property

    ''' <summary>
    ''' Another panel of the same base type; setting it raises no change notification.
    ''' </summary>
    Private _MyMasterPanel As panelMasterObject

    <Newtonsoft.Json.JsonIgnore>
    Public Property MyMasterPanel As panelMasterObject
        Get
            Return _MyMasterPanel
        End Get
        Set(value As panelMasterObject)
            _MyMasterPanel = value
        End Set
    End Property

    ''' <summary>
    ''' PanelTypeName and PanelName are written to JSON, unlike the JsonIgnore members, and each
    ''' notifies under its own name.
    ''' </summary>
    Private _PanelTypeName As String
    Public Property PanelTypeName As String
        Get
            Return _PanelTypeName
        End Get
        Set(value As String)
            _PanelTypeName = value
            OnPropertyChanged("PanelTypeName")
        End Set
    End Property

    Private _PanelName As String
    Public Property PanelName As String
        Get
            Return _PanelName
        End Get
        Set(value As String)
            _PanelName = value
            OnPropertyChanged("PanelName")
        End Set
    End Property

    ''' <summary>
    ''' These are the windows showing this panel. SetWindowLoc moves and resizes each of them, and
    ''' the list is not written to JSON.
    ''' </summary>
    Private _MyScreens As New ObservableCollection(Of Window)
    <Newtonsoft.Json.JsonIgnore>
    Public Property MyScreens As ObservableCollection(Of Window)
        Get
            Return _MyScreens
        End Get
        Set(value As ObservableCollection(Of Window))
            _MyScreens = value
            OnPropertyChanged("MyScreens")
        End Set
    End Property

    ''' <summary>
    ''' The DataTemplate itself is not serialized. SelectedContestantViewKey is, and its setter
    ''' rebuilds this value through SetContPlate.
    ''' </summary>
    Private _SelectedContestantView As DataTemplate
    <Newtonsoft.Json.JsonIgnore>
    Public Property SelectedContestantView As DataTemplate
        Get
            If _SelectedContestantView Is Nothing Then
                Return Nothing
            Else
                Return _SelectedContestantView
            End If

        End Get
        Set(value As DataTemplate)
            _SelectedContestantView = value
            OnPropertyChanged("SelectedContestantView")
        End Set
    End Property

    ''' <summary>
    ''' The setter notifies first and then calls SetContPlate, which looks the template up by
    ''' KeyValue. JSON deserialization assigns the key while MyParent is still Nothing, so that
    ''' lookup fails inside SetContPlate's Try and the view is left as it was.
    ''' </summary>
    Private _SelectedContestantViewKey As mKeyPair
    Public Property SelectedContestantViewKey As mKeyPair
        Get
            Return _SelectedContestantViewKey
        End Get
        Set(value As mKeyPair)
            _SelectedContestantViewKey = value
            OnPropertyChanged("SelectedContestantViewKey")
            SetContPlate()
        End Set
    End Property

    ''' <summary>
    ''' Values below 6 are raised to 6. The two derived sizes are notified as well because they are
    ''' computed from this one. For example, setting 4 stores 6, giving FontSizeHeader 9 and
    ''' FontSizeSmall 4.2; the default 12 gives 18 and 8.4.
    ''' </summary>
    Private _FontSize As Double = 12
    Public Property FontSize As Double
        Get
            Return _FontSize
        End Get
        Set(value As Double)
            If value < 6 Then
                _FontSize = 6
            Else
                _FontSize = value
            End If
            OnPropertyChanged("FontSize")
            OnPropertyChanged("FontSizeHeader")
            OnPropertyChanged("FontSizeSmall")
        End Set
    End Property

    ''' <summary>
    ''' This is computed on each read rather than stored, so a bound view sees a new value only when
    ''' the FontSize setter notifies it.
    ''' </summary>
    Public ReadOnly Property FontSizeHeader As Double
        Get
            Return FontSize * 1.5
        End Get
    End Property

    ''' <summary>
    ''' This is seven tenths of FontSize; because of the floor of 6, its smallest value is 4.2.
    ''' </summary>
    Public ReadOnly Property FontSizeSmall As Double
        Get
            Return FontSize * 0.7
        End Get
    End Property

    ''' <summary>
    ''' The column-visibility flags are stored booleans that each notify under their own name.
    ''' Place, Bib, FullName, Affiliation, Category, LastCheckpointName and LastCheckpointTime start
    ''' True and the rest start False; DistanceColumnVisibile has no initializer, so it also starts
    ''' False.
    ''' </summary>
    Private _PlaceColumnVisibile As Boolean = True
    Public Property PlaceColumnVisibile As Boolean
        Get
            Return _PlaceColumnVisibile
        End Get
        Set(value As Boolean)
            _PlaceColumnVisibile = value
            OnPropertyChanged("PlaceColumnVisibile")
        End Set
    End Property

    Private _BibColumnVisibile As Boolean = True
    Public Property BibColumnVisibile As Boolean
        Get
            Return _BibColumnVisibile
        End Get
        Set(value As Boolean)
            _BibColumnVisibile = value
            OnPropertyChanged("BibColumnVisibile")
        End Set
    End Property

    Private _FirstNameColumnVisibile As Boolean = False
    Public Property FirstNameColumnVisibile As Boolean
        Get
            Return _FirstNameColumnVisibile
        End Get
        Set(value As Boolean)
            _FirstNameColumnVisibile = value
            OnPropertyChanged("FirstNameColumnVisibile")
        End Set
    End Property

    Private _MiddleNameColumnVisibile As Boolean = False
    Public Property MiddleNameColumnVisibile As Boolean
        Get
            Return _MiddleNameColumnVisibile
        End Get
        Set(value As Boolean)
            _MiddleNameColumnVisibile = value
            OnPropertyChanged("MiddleNameColumnVisibile")
        End Set
    End Property

    Private _LastNameColumnVisibile As Boolean = False
    Public Property LastNameColumnVisibile As Boolean
        Get
            Return _LastNameColumnVisibile
        End Get
        Set(value As Boolean)
            _LastNameColumnVisibile = value
            OnPropertyChanged("LastNameColumnVisibile")
        End Set
    End Property

    Private _FullNameColumnVisibile As Boolean = True
    Public Property FullNameColumnVisibile As Boolean
        Get
            Return _FullNameColumnVisibile
        End Get
        Set(value As Boolean)
            _FullNameColumnVisibile = value
            OnPropertyChanged("FullNameColumnVisibile")
        End Set
    End Property

    Private _AffiliationColumnVisibile As Boolean = True
    Public Property AffiliationColumnVisibile As Boolean
        Get
            Return _AffiliationColumnVisibile
        End Get
        Set(value As Boolean)
            _AffiliationColumnVisibile = value
            OnPropertyChanged("AffiliationColumnVisibile")
        End Set
    End Property

    Private _DistanceColumnVisibile As Boolean
    Public Property DistanceColumnVisibile As Boolean
        Get
            Return _DistanceColumnVisibile
        End Get
        Set(value As Boolean)
            _DistanceColumnVisibile = value
            OnPropertyChanged("DistanceColumnVisibile")
        End Set
    End Property

    Private _CategoryColumnVisibile As Boolean = True
    Public Property CategoryColumnVisibile As Boolean
        Get
            Return _CategoryColumnVisibile
        End Get
        Set(value As Boolean)
            _CategoryColumnVisibile = value
            OnPropertyChanged("CategoryColumnVisibile")
        End Set
    End Property


    Private _GunResultColumnVisibile As Boolean = False
    Public Property GunResultColumnVisibile As Boolean
        Get
            Return _GunResultColumnVisibile
        End Get
        Set(value As Boolean)
            _GunResultColumnVisibile = value
            OnPropertyChanged("GunResultColumnVisibile")
        End Set
    End Property

    Private _MatResultColumnVisibile As Boolean = False
    Public Property MatResultColumnVisibile As Boolean
        Get
            Return _MatResultColumnVisibile
        End Get
        Set(value As Boolean)
            _MatResultColumnVisibile = value
            OnPropertyChanged("MatResultColumnVisibile")
        End Set
    End Property


    Private _LastCheckpointNameColumnVisibile As Boolean = True
    Public Property LastCheckpointNameColumnVisibile As Boolean
        Get
            Return _LastCheckpointNameColumnVisibile
        End Get
        Set(value As Boolean)
            _LastCheckpointNameColumnVisibile = value
            OnPropertyChanged("LastCheckpointNameColumnVisibile")
        End Set
    End Property

    Private _LastCheckpointTimeColumnVisibile As Boolean = True
    Public Property LastCheckpointTimeColumnVisibile As Boolean
        Get
            Return _LastCheckpointTimeColumnVisibile
        End Get
        Set(value As Boolean)
            _LastCheckpointTimeColumnVisibile = value
            OnPropertyChanged("LastCheckpointTimeColumnVisibile")
        End Set
    End Property

    Private _CheckPointsColumnVisibile As Boolean = False
    Public Property CheckPointsColumnVisibile As Boolean
        Get
            Return _CheckPointsColumnVisibile
        End Get
        Set(value As Boolean)
            _CheckPointsColumnVisibile = value
            OnPropertyChanged("CheckPointsColumnVisibile")
        End Set
    End Property

    Private _TotDistanceColumnVisibile As Boolean = False
    Public Property TotDistanceColumnVisibile As Boolean
        Get
            Return _TotDistanceColumnVisibile
        End Get
        Set(value As Boolean)
            _TotDistanceColumnVisibile = value
            OnPropertyChanged("TotDistanceColumnVisibile")
        End Set
    End Property

    Private _FlagColumnVisibile As Boolean = False
    Public Property FlagColumnVisibile As Boolean
        Get
            Return _FlagColumnVisibile
        End Get
        Set(value As Boolean)
            _FlagColumnVisibile = value
            OnPropertyChanged("FlagColumnVisibile")
        End Set
    End Property

    ''' <summary>
    ''' The two header flags start True and work the same way as the column flags.
    ''' </summary>
    Private _ContestantHeaderVisible As Boolean = True
    Public Property ContestantHeaderVisible As Boolean
        Get
            Return _ContestantHeaderVisible
        End Get
        Set(value As Boolean)
            _ContestantHeaderVisible = value
            OnPropertyChanged("ContestantHeaderVisible")
        End Set
    End Property

    Private _DistanceHeaderVisible As Boolean = True
    Public Property DistanceHeaderVisible As Boolean
        Get
            Return _DistanceHeaderVisible
        End Get
        Set(value As Boolean)
            _DistanceHeaderVisible = value
            OnPropertyChanged("DistanceHeaderVisible")
        End Set
    End Property

    ''' <summary>
    ''' Only the monitor's name is persisted, through SelectedMonitorName; the mMonitorObject itself
    ''' is JsonIgnore.
    ''' </summary>
    Private _SelectedMonitor As mMonitorObject
    <Newtonsoft.Json.JsonIgnore>
    Public Property SelectedMonitor As mMonitorObject
        Get
            If _SelectedMonitor Is Nothing Then Return Nothing Else Return _SelectedMonitor
        End Get
        Set(value As mMonitorObject)
            ' A value of Nothing is not accepted, because SetWindowHeightAndTop reads its working
            ' area and the last step reads its Name. The position is clamped to the new monitor
            ' first, and then SelectedMonitorName is overwritten, so assigning a monitor also
            ' replaces any name read from JSON.
            _SelectedMonitor = value
            OnPropertyChanged("SelectedMonitor")
            SetWindowHeightAndTop()
            SelectedMonitorName = _SelectedMonitor.Name
        End Set
    End Property
    ''' <summary>
    ''' Only the position is clamped; width and height are left as set. wndTop and wndLeft are
    ''' offsets inside the working area, so a value below 0, or beyond the area's size, is reset to
    ''' 0. Example: with Height 1040, wndTop -50 becomes 0, 1100 becomes 0, and 500 stays.
    ''' </summary>
    Private Sub SetWindowHeightAndTop()
        If wndTop < 0 Then
            wndTop = 0
        ElseIf wndTop > SelectedMonitor.MyMonitor.WorkingArea.Height Then
            wndTop = 0
        End If
        If wndLeft < 0 Then
            wndLeft = 0
        ElseIf wndLeft > SelectedMonitor.MyMonitor.WorkingArea.Width Then
            wndLeft = 0
        End If
    End Sub

    ''' <summary>
    ''' Hands the whole panel to the parent's SaveTemplate, so MyParent must already be set by the
    ''' parameterised constructor or InitJSONmaster.
    ''' </summary>
    Private Sub CreateTemplateFromMe()
        MyParent.SaveTemplate(Me)
    End Sub


    ''' <summary>
    ''' The SelectedMonitor setter writes the monitor's Name here; being a plain string, it is kept
    ''' when the panel is saved as JSON.
    ''' </summary>
    Private _SelectedMonitorName As String
    Public Property SelectedMonitorName As String
        Get
            Return _SelectedMonitorName
        End Get
        Set(value As String)
            _SelectedMonitorName = value
            OnPropertyChanged("SelectedMonitorName")
        End Set
    End Property

    ''' <summary>
    ''' The default Maximized goes with EnableXY starting False.
    ''' </summary>
    Private _Fullscreen As WindowState = WindowState.Maximized
    Public Property Fullscreen As WindowState
        Get
            Return _Fullscreen
        End Get
        Set(value As WindowState)
            '0 = Normal
            '1 = Minimized
            '2 = Maximized
            _Fullscreen = value
            OnPropertyChanged("Fullscreen")
            ' Normal turns EnableXY on and Maximized turns it off. Minimized matches neither case
            ' and leaves EnableXY unchanged.
            Select Case _Fullscreen
                Case WindowState.Normal
                    EnableXY = True
                Case WindowState.Maximized
                    EnableXY = False
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The default is SingleBorderWindow.
    ''' </summary>
    Private _WndStyle As WindowStyle = WindowStyle.SingleBorderWindow
    Public Property WndStyle As WindowStyle
        Get
            Return _WndStyle
        End Get
        Set(value As WindowStyle)
            '0 = None (Chromeless)
            '1 = Singleborder Window
            '2 = ThreeD Border Window
            '3 = Toolwindow
            _WndStyle = value
            OnPropertyChanged("WndStyle")
        End Set
    End Property


    ''' <summary>
    ''' When Fullscreen changes through its setter, this shows whether the state is Normal; a direct
    ''' set here is not checked against Fullscreen.
    ''' </summary>
    Private _EnableXY As Boolean = False
    Public Property EnableXY As Boolean
        Get
            Return _EnableXY
        End Get
        Set(value As Boolean)
            _EnableXY = value
            OnPropertyChanged("EnableXY")
        End Set
    End Property
    ''' <summary>
    ''' wndTop and wndLeft are offsets inside the selected monitor's working area, not screen
    ''' coordinates. Each setter also notifies the matching Real property, which is derived from it.
    ''' </summary>
    Private _wndTop As Double = 0
    Public Property wndTop As Double
        Get
            Return _wndTop
        End Get
        Set(value As Double)
            _wndTop = value
            OnPropertyChanged("wndTop")
            OnPropertyChanged("wndTopReal")
        End Set
    End Property

    ''' <summary>
    ''' Screen coordinate is the offset plus the working area's Top; for example, offset 100 on an
    ''' area whose Top is 0 gives 100. Reading this with no monitor selected fails, because
    ''' SelectedMonitor is dereferenced.
    ''' </summary>
    Public ReadOnly Property wndTopReal As Double
        Get
            Return _wndTop + SelectedMonitor.MyMonitor.WorkingArea.Top
        End Get
    End Property

    Private _wndLeft As Double = 0
    Public Property wndLeft As Double
        Get
            Return _wndLeft
        End Get
        Set(value As Double)
            _wndLeft = value
            OnPropertyChanged("wndLeft")
            OnPropertyChanged("wndLeftReal")
        End Set
    End Property

    ''' <summary>
    ''' The same conversion applies horizontally: with a working area starting at Left 1920, a
    ''' wndLeft of 100 gives 2020.
    ''' </summary>
    Public ReadOnly Property wndLeftReal As Double
        Get
            Return _wndLeft + SelectedMonitor.MyMonitor.WorkingArea.Left
        End Get
    End Property

    ''' <summary>
    ''' Width and height default to 800 by 600 and are used exactly as set; nothing here fits them
    ''' to the monitor.
    ''' </summary>
    Private _wndWidth As Double = 800
    Public Property wndWidth As Double
        Get
            Return _wndWidth
        End Get
        Set(value As Double)
            _wndWidth = value
            OnPropertyChanged("wndWidth")
        End Set
    End Property

    Private _wndHeight As Double = 600
    Public Property wndHeight As Double
        Get
            Return _wndHeight
        End Get
        Set(value As Double)
            _wndHeight = value
            OnPropertyChanged("wndHeight")
        End Set
    End Property

    ''' <summary>
    ''' Maps KeyValue to a resource found on the parent form, and any other key falls back to
    ''' viewContestantDefault. If the resource is missing, TryCast yields Nothing and the current
    ''' template is kept. Any exception, such as a Nothing key or parent, is swallowed and leaves
    ''' the view unchanged.
    ''' </summary>
    Public Sub SetContPlate()
        Try
            Dim DT As DataTemplate
            Select Case SelectedContestantViewKey.KeyValue
                Case "viewContestantDefault"
                    DT = TryCast(MyParent.MyForm.TryFindResource("viewContestantDefault"), DataTemplate)
                Case "viewContestantCompact"
                    DT = TryCast(MyParent.MyForm.TryFindResource("viewContestantCompact"), DataTemplate)
                Case "viewContestantTwoRow"
                    DT = TryCast(MyParent.MyForm.TryFindResource("viewContestantTwoRow"), DataTemplate)
                Case Else
                    DT = TryCast(MyParent.MyForm.TryFindResource("viewContestantDefault"), DataTemplate)
            End Select
            If Not DT Is Nothing Then SelectedContestantView = DT
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the stored layout to each open window. The Real positions are used so the offset
    ''' lands on the selected monitor, while width and height are copied as they are. An empty
    ''' MyScreens does nothing.
    ''' </summary>
    Public Sub SetWindowLoc()
        For Each wnd As Window In MyScreens
            wnd.Top = wndTopReal
            wnd.Left = wndLeftReal
            wnd.Width = wndWidth
            wnd.Height = wndHeight
        Next
    End Sub

    ''' <summary>
    ''' Assigns each of the twelve column widths to itself. The values do not change, but every
    ''' setter runs again, raising its notification and calling SetColLength. This lets a subclass
    ''' apply widths that were assigned while the panel was being read from JSON.
    ''' </summary>
    Public Sub ResetColWidthsForJSON()
        colwdAffiliation = colwdAffiliation
        colwdBib = colwdBib
        colwdCategory = colwdCategory
        colwdDistance = colwdDistance
        colwdFlag = colwdFlag
        colwdGunResult = colwdGunResult
        colwdLastCheckpointName = colwdLastCheckpointName
        colwdLastCheckpointTime = colwdLastCheckpointTime
        colwdMatResult = colwdMatResult
        colwdMiddleName = colwdMiddleName
        colwdPlace = colwdPlace
        colwdTotDistance = colwdTotDistance
    End Sub

    ''' <summary>
    ''' Commands exist only at run time and are JsonIgnore. OriginalWireupCommands creates all
    ''' three, so a panel made by the parameterless constructor has none until InitJSONmaster runs.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public Property DoRefreshMonitors As DoRefreshMonitorsCommand

    <Newtonsoft.Json.JsonIgnore>
    Public Property DoSetWindowSize As DoSetWindowSizeCommand

    <Newtonsoft.Json.JsonIgnore>
    Public Property DoCreateTemplate As DoCreateTemplateCommand

    Private Sub OriginalWireupCommands()
        DoCreateTemplate = New DoCreateTemplateCommand(Me)
        DoRefreshMonitors = New DoRefreshMonitorsCommand(Me)
        DoSetWindowSize = New DoSetWindowSizeCommand(Me)
    End Sub

    ''' <summary>
    ''' Every colwd setter stores the value, notifies, and then calls SetColLength with its own
    ''' name, so the subclass hears each change, including those made during deserialization.
    ''' </summary>
    Public Property colwdPlace As Double
        Get
            Return _colwdPlace
        End Get
        Set(value As Double)
            _colwdPlace = value
            OnPropertyChanged("colwdPlace")
            SetColLength("colwdPlace", _colwdPlace)
        End Set
    End Property

    Public Property colwdBib As Double
        Get
            Return _colwdBib
        End Get
        Set(value As Double)
            _colwdBib = value
            OnPropertyChanged("colwdBib")
            SetColLength("colwdBib", _colwdBib)
        End Set
    End Property

    ''' <summary>
    ''' Width defaults are 20 for Place and Bib, 30 for Flag, and 100 for every other column.
    ''' </summary>
    Private _colwdBib As Double = 20

    Private _colwdPlace As Double = 20
    Public Property colwdAffiliation As Double
        Get
            Return _colwdAffiliation
        End Get
        Set(value As Double)
            _colwdAffiliation = value
            OnPropertyChanged("colwdAffiliation")
            SetColLength("colwdAffiliation", _colwdAffiliation)
        End Set
    End Property

    Public Property colwdCategory As Double
        Get
            Return _colwdCategory
        End Get
        Set(value As Double)
            _colwdCategory = value
            OnPropertyChanged("colwdCategory")
            SetColLength("colwdCategory", _colwdCategory)
        End Set
    End Property

    Public Property colwdLastCheckpointName As Double
        Get
            Return _colwdLastCheckpointName
        End Get
        Set(value As Double)
            _colwdLastCheckpointName = value
            OnPropertyChanged("colwdLastCheckpointName")
            SetColLength("colwdLastCheckpointName", _colwdLastCheckpointName)
        End Set
    End Property

    Public Property colwdLastCheckpointTime As Double
        Get
            Return _colwdLastCheckpointTime
        End Get
        Set(value As Double)
            _colwdLastCheckpointTime = value
            OnPropertyChanged("colwdLastCheckpointTime")
            SetColLength("colwdLastCheckpointTime", _colwdLastCheckpointTime)
        End Set
    End Property

    Public Property colwdTotDistance As Double
        Get
            Return _colwdTotDistance
        End Get
        Set(value As Double)
            _colwdTotDistance = value
            OnPropertyChanged("colwdTotDistance")
            SetColLength("colwdTotDistance", _colwdTotDistance)
        End Set
    End Property

    Public Property colwdDistance As Double
        Get
            Return _colwdDistance
        End Get
        Set(value As Double)
            _colwdDistance = value
            OnPropertyChanged("colwdDistance")
            SetColLength("colwdDistance", _colwdDistance)
        End Set
    End Property

    Public Property colwdMatResult As Double
        Get
            Return _colwdMatResult
        End Get
        Set(value As Double)
            _colwdMatResult = value
            OnPropertyChanged("colwdMatResult")
            SetColLength("colwdMatResult", _colwdMatResult)
        End Set
    End Property

    Public Property colwdGunResult As Double
        Get
            Return _colwdGunResult
        End Get
        Set(value As Double)
            _colwdGunResult = value
            OnPropertyChanged("colwdGunResult")
            SetColLength("colwdGunResult", _colwdGunResult)
        End Set
    End Property

    Public Property colwdMiddleName As Double
        Get
            Return _colwdMiddleName
        End Get
        Set(value As Double)
            _colwdMiddleName = value
            OnPropertyChanged("colwdMiddleName")
            SetColLength("colwdMiddleName", _colwdMiddleName)
        End Set
    End Property

    Public Property colwdFlag As Double
        Get
            Return _colwdFlag
        End Get
        Set(value As Double)
            _colwdFlag = value
            OnPropertyChanged("colwdFlag")
            SetColLength("colwdFlag", _colwdFlag)
        End Set

    End Property
    Private _colwdAffiliation As Double = 100
    Private _colwdCategory As Double = 100
    Private _colwdLastCheckpointName As Double = 100
    Private _colwdLastCheckpointTime As Double = 100
    Private _colwdTotDistance As Double = 100
    Private _colwdDistance As Double = 100
    Private _colwdGunResult As Double = 100
    Private _colwdMatResult As Double = 100
    Private _colwdMiddleName As Double = 100
    Private _colwdFlag As Double = 30

    ''' <summary>
    ''' The JSON reader uses this constructor. It sets no parent, commands or monitor, so
    ''' InitJSONmaster must run before the panel is used.
    ''' </summary>
    <Newtonsoft.Json.JsonConstructor>
    Public Sub New()
        'Do nothing here this is needed to initialize an object from a JSON file withOUT calling the ctor with vmRemoteDisplay in it.
    End Sub
    ''' <summary>
    ''' The parent is set first because both the template lookup and the monitor choice read it. The
    ''' default template is written straight to the field, so no notification is raised and
    ''' SelectedContestantViewKey stays unset.
    ''' </summary>
    Public Sub New(DF As vmRemoteDisplay)
        MyParent = DF
        OriginalWireupCommands()
        'Set the defaults (they are the first options in the combos)
        _SelectedContestantView = TryCast(MyParent.MyForm.TryFindResource("viewContestantDefault"), DataTemplate)
        'Set the monitor
        Try
            ' Takes the first monitor. If the list is empty, the exception is caught and
            ' SelectedMonitor stays Nothing, so the Real positions and SetWindowLoc cannot be used
            ' until a monitor is chosen.
            SelectedMonitor = MyParent.MyMonitors(0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Completes a panel built by the JSON reader, using the same steps as the parameterised
    ''' constructor. It writes the default template to the field whatever key was read. Choosing
    ''' monitor 0 clamps the saved wndTop and wndLeft to that monitor and overwrites the saved
    ''' SelectedMonitorName.
    ''' </summary>
    Public Sub InitJSONmaster(DF As vmRemoteDisplay)
        MyParent = DF
        OriginalWireupCommands()
        'Set the defaults (they are the first options in the combos)
        _SelectedContestantView = TryCast(MyParent.MyForm.TryFindResource("viewContestantDefault"), DataTemplate)
        'Set the monitor
        Try
            SelectedMonitor = MyParent.MyMonitors(0)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each concrete panel supplies its own setup to run after deserialization.
    ''' </summary>
    Public MustOverride Sub InitJSON(ByVal DF As vmRemoteDisplay)
End Class

Partial Public Class panelSelectEvent
    Inherits mBase

    Private _MyParent As vmRemoteDisplay
    Public Property MyParent As vmRemoteDisplay
        Get
            Return _MyParent
        End Get
        Set(value As vmRemoteDisplay)
            _MyParent = value
        End Set
    End Property

    ''' <summary>
    ''' SelectEvent clears this once the downloaded lists have been published.
    ''' </summary>
    Public Property isLoading As Boolean = False

    ''' <summary>
    ''' Called from the update action in threadprocDownloadData, on the dispatcher thread. It clears
    ''' the flag and asks the parent to show the "Main" panel.
    ''' </summary>
    Private Sub SelectEvent()
        isLoading = False
        MyParent.SetPanel("Main")
    End Sub

    ''' <summary>
    ''' Results go into local lists before anything on the parent changes, so the parent's lists are
    ''' cleared and refilled only inside the dispatcher action. If the call or a copy throws, the
    ''' catch swallows it and whatever was gathered so far is published. If GetEventMeta itself
    ''' fails, all three lists end up empty, yet the panel still switches to Main.
    ''' </summary>
    Private Sub threadprocDownloadData()
        Dim WebClient As New wsResults.MyResultWebserviceClient
        Dim TempAffList As New List(Of String)
        Dim TempCatList As New List(Of String)
        Dim TempDistList As New List(Of String)

        Try
            Dim results As wsResults.mEventMeta = WebClient.GetEventMeta(MyParent.SelectedEventID)
            For Each Aff As String In results.Affiliations
                TempAffList.Add(Aff)
            Next
            For Each Cat As String In results.Categories
                TempCatList.Add(Cat)
            Next
            For Each Dist As String In results.Distances
                TempDistList.Add(Dist)
            Next
        Catch

        End Try


        ' Each list is cleared before it is refilled, so no values from an earlier event remain.
        ' SelectEvent runs last, so the main panel opens with the new lists already in place.
        Dim updateAction As New Action(
          Sub()
              MyParent.ListAffiliations.Clear()
              For Each Affil As String In TempAffList
                  MyParent.ListAffiliations.Add(Affil)
              Next
              MyParent.ListCategories.Clear()
              For Each Categ As String In TempCatList
                  MyParent.ListCategories.Add(Categ)
              Next
              MyParent.ListDistances.Clear()
              For Each Dist As String In TempDistList
                  MyParent.ListDistances.Add(Dist)
              Next
              SelectEvent()
          End Sub)
        ' Invoke runs the action on the application's dispatcher thread and blocks until it has
        ' finished.
        My.Application.Dispatcher.Invoke(updateAction, Windows.Threading.DispatcherPriority.Normal)
    End Sub

    Public Property DoGoNext As DoGoNextCommand

    Private Sub WireupCommands()
        DoGoNext = New DoGoNextCommand(Me)
    End Sub

    ''' <summary>
    ''' The parent is set before WireupCommands, so the command is created from a panel that already
    ''' has its parent.
    ''' </summary>
    Public Sub New(DF As vmRemoteDisplay)
        MyParent = DF
        WireupCommands()
    End Sub

End Class
