' Acts as the view model of a remote results display: it holds the event list, display panels
' (Screens), monitors, templates and clocks, and raises change notifications for them. A TCP
' live-stream reader feeds this data. The constructor wires everything in a fixed order. After
' that, a one-second DispatcherTimer calls DoCheck on every screen, and a 100 ms guard-dog timer
' reconnects when the stream goes quiet. Stream callbacks route contestant updates through
' ParseContestant into LiveView and Speaker panels, and route broadcasts into EventList and
' Clocks. Panel setups are saved to and loaded from JSON template files in a shared
' application-data folder.
Imports System.Threading
Imports System.Collections.ObjectModel
Imports Newtonsoft
Imports System.IO
Imports Microsoft.Win32

Public Class vmRemoteDisplay
    Inherits mBase


#Region "Properties"
    ''' <summary>
    ''' Window whose resources supply the contestant DataTemplates in LoadTemplate and SetContPlate.
    ''' The constructor sets it first because FillTypes ends by setting SelectedView, which already
    ''' looks resources up through it.
    ''' </summary>
    Public Property MyForm As MainWindow
    ''' <summary>
    ''' Ticks once a second on the UI thread and drives DoCheck on every screen; see
    ''' MyUpdateTimer_Tick for why it is stopped during a pass.
    ''' </summary>
    Private MyUpdateTimer As System.Windows.Threading.DispatcherTimer
    Private MyWebWizThread As Thread
    ''' <summary>
    ''' Live-stream reader. SetupLiveStream detaches its handlers, disconnects it and replaces it
    ''' with a fresh instance on every (re)connect. ResetConnection reads its Client socket to
    ''' decide whether that is needed.
    ''' </summary>
    Private MyTCPClient As TCPDataReader
    ''' <summary>
    ''' Kept in a field so the System.Threading.Timer stays referenced while this view model lives.
    ''' It calls evt_Guarddog every 100 ms on a thread-pool thread.
    ''' </summary>
    Private TimerGuarddog As System.Threading.Timer
    Private TimerGuarddogDelegate As System.Threading.TimerCallback
    ''' <summary>
    ''' Guard-dog ticks left before a reconnect. Every contestant, broadcast or keep-alive message
    ''' resets it to 110, which at 100 ms per tick is about 11 s of silence. After a reconnect it is
    ''' set to 300, giving about 30 s before the next attempt.
    ''' </summary>
    Private GuarddogCounter As Integer = 110
    Private _MyFonts As IEnumerable(Of String)
    Public LocalContestantsIndex As New Dictionary(Of Long, Long)
    Private _LocalContestantSearch As IEnumerable(Of mContestantObject)

    Private _MySettings As vmSettings
    Private _ErrorLog As String = ""
    Private _UpdateCount As Integer
    Private _Ping As Boolean
    ''' <summary>
    ''' EventList is also the SyncLock object in MyTCPClient_OnReceiveBroadcast, so replacing the
    ''' collection through the EventList setter changes which object that lock guards.
    ''' </summary>
    Private _EventList As New ObservableCollection(Of mEventObject)
    Private _SelectedEvent As mEventObject
    ''' <summary>
    ''' -1 stands for no selected event; the SelectedEvent setter keeps it equal to the selected
    ''' event's EventID.
    ''' </summary>
    Private _SelectedEventID As System.Int32 = -1
    ''' <summary>
    ''' Starts True, so ResetConnection restarts the iPico listener rather than the TCP stream until
    ''' this is set False.
    ''' </summary>
    Private _isLocalEvent As Boolean = True
    Private _LocalContestants As New List(Of mContestantObject)
    Private _SelectedPanel As mBase

    Private _SelectedScreen As panelMasterObject
    Private _Screens As New ObservableCollection(Of panelMasterObject)
    Private _ScreenTypes As New ObservableCollection(Of panelMasterObject)
    Private _SelectedScreenType As panelMasterObject
    Private _ListCategories As New ObservableCollection(Of String)
    Private _ListDistances As New ObservableCollection(Of String)
    Private _ListAffiliations As New ObservableCollection(Of String)
    Private _ListSortOn As New ObservableCollection(Of wsResults.ResultSortType)
    Private _ContestantViews As New List(Of mKeyPair)
    Private _SelectedView As mKeyPair
    Private _DemoContestant As mContestantObject
    Private _DemoContestants As New List(Of mContestantObject)
    Private _SelectedContestantView As System.Windows.DataTemplate
    Private _ContestantHeader As mContestantObject

    Private _MyMonitors As New ObservableCollection(Of mMonitorObject)
    Private _WindowsStates As New List(Of System.Windows.WindowState)
    Private _WindowStyles As New List(Of System.Windows.WindowStyle)
    Private _MyColors As List(Of ColorInfo)


    ''' <summary>
    ''' The constructor seeds a first entry here. MyTCPClient_OnReceiveBroadcast writes
    ''' CurrentClockTime into Clocks(0) and keeps per-distance clocks after it.
    ''' </summary>
    Private _Clocks As New ObservableCollection(Of KeyPairObject)
    Private _Log As String
    Private _iPicoConnection As mConnectionIPPortObject
    ''' <summary>
    ''' Upper bound on rows in each LiveView panel; ParseContestant drops the bottom row once an
    ''' insert goes past it.
    ''' </summary>
    Private _MaxLiveViewItems As Integer = 50
    Private _DisplayTemplates As New ObservableCollection(Of TemplateObject)
    Private _SelectedDisplayTemplate As TemplateObject

    ''' <summary>
    ''' Content of the main area; the constructor starts it on the event selection panel and
    ''' SetPanel("Main") replaces it.
    ''' </summary>
    Public Property SelectedPanel As mBase
        Get
            Return _SelectedPanel
        End Get
        Set(value As mBase)
            _SelectedPanel = value
            OnPropertyChanged("SelectedPanel")
        End Set
    End Property


    Public Property MySettings As vmSettings
        Get
            Return _MySettings
        End Get
        Set(value As vmSettings)
            _MySettings = value
            OnPropertyChanged("MySettings")
        End Set
    End Property

    ''' <summary>
    ''' Created in the constructor. ResetConnection and SetLocalConnection dereference it without a
    ''' check, so they rely on the constructor having reached that step.
    ''' </summary>
    Public Property iPicoConnection As mConnectionIPPortObject
        Get
            Return _iPicoConnection
        End Get
        Set(value As mConnectionIPPortObject)
            _iPicoConnection = value
            OnPropertyChanged("iPicoConnection")
        End Set
    End Property

    Public Property MyMonitors As ObservableCollection(Of mMonitorObject)
        Get
            Return _MyMonitors
        End Get
        Set(value As ObservableCollection(Of mMonitorObject))
            _MyMonitors = value
            OnPropertyChanged("MyMonitors")
        End Set
    End Property

    Public Property WindowsStates As List(Of System.Windows.WindowState)
        Get
            Return _WindowsStates
        End Get
        Set(value As List(Of System.Windows.WindowState))
            _WindowsStates = value
            OnPropertyChanged("WindowsStates")
        End Set
    End Property

    Public Property WindowStyles As List(Of System.Windows.WindowStyle)
        Get
            Return _WindowStyles
        End Get
        Set(value As List(Of System.Windows.WindowStyle))
            _WindowStyles = value
            OnPropertyChanged("WindowStyles")
        End Set
    End Property


    Public Property UpdateCount As Integer
        Get
            Return _UpdateCount
        End Get
        Set(value As Integer)
            _UpdateCount = value
            OnPropertyChanged("UpdateCount")
        End Set
    End Property

    Public Property ErrorLog As String
        Get
            Return _ErrorLog
        End Get
        Set(value As String)
            _ErrorLog = value
            OnPropertyChanged("ErrorLog")
        End Set
    End Property


    Public Property Ping As Boolean
        Get
            Return _Ping
        End Get
        Set(value As Boolean)
            _Ping = value
            OnPropertyChanged("Ping")
        End Set
    End Property

    Public Property Log As String
        Get
            Return _Log
        End Get
        Set(value As String)
            _Log = value
            OnPropertyChanged("Log")
        End Set
    End Property

    Public Property EventList As ObservableCollection(Of mEventObject)
        Get
            Return _EventList
        End Get
        Set(value As ObservableCollection(Of mEventObject))
            _EventList = value
            OnPropertyChanged("EventList")
        End Set
    End Property


    ' Property with updating another property
    ' 160224 added so that livestream gets only updates for this particular event
    Public Property SelectedEvent As mEventObject
        Get
            Return _SelectedEvent
        End Get
        Set(value As mEventObject)
            _SelectedEvent = value
            If _SelectedEvent Is Nothing Then
                SelectedEventID = -1
            Else
                SelectedEventID = _SelectedEvent.EventID
            End If

            OnPropertyChanged("SelectedEvent")

        End Set
    End Property

    ''' <summary>
    ''' Setting this directly leaves SelectedEvent unchanged; the contestant filter in
    ''' MyTCPClient_OnReceiveContestant reads SelectedEvent.EventID, not this value.
    ''' </summary>
    Public Property SelectedEventID As Int32
        Get
            Return _SelectedEventID
        End Get
        Set(value As Int32)
            _SelectedEventID = value
            OnPropertyChanged("SelectedEventID")
        End Set
    End Property



    ''' <summary>
    ''' Chooses the branch in ResetConnection: True restarts the iPico listener, False rebuilds the
    ''' TCP stream only when its socket is down.
    ''' </summary>
    Public Property isLocalEvent As Boolean
        Get
            Return _isLocalEvent
        End Get
        Set(value As Boolean)
            _isLocalEvent = value
            OnPropertyChanged("isLocalEvent")
        End Set
    End Property




    Public Property SelectedScreen As panelMasterObject
        Get
            Return Me._SelectedScreen
        End Get
        Set(ByVal value As panelMasterObject)
            _SelectedScreen = value
            OnPropertyChanged("SelectedScreen")
        End Set
    End Property

    Public Property Screens As ObservableCollection(Of panelMasterObject)
        Get
            Return _Screens
        End Get
        Set(value As ObservableCollection(Of panelMasterObject))
            _Screens = value
            OnPropertyChanged("Screens")
        End Set
    End Property

    Public Property ScreenTypes As ObservableCollection(Of panelMasterObject)
        Get
            Return _ScreenTypes
        End Get
        Set(value As ObservableCollection(Of panelMasterObject))
            _ScreenTypes = value
            OnPropertyChanged("ScreenTypes")
        End Set
    End Property

    Public Property SelectedScreenType As panelMasterObject
        Get
            Return _SelectedScreenType
        End Get
        Set(value As panelMasterObject)
            _SelectedScreenType = value
            OnPropertyChanged("SelectedScreenType")
        End Set
    End Property


    Public Property ListCategories As ObservableCollection(Of String)
        Get
            Return _ListCategories
        End Get
        Set(value As ObservableCollection(Of String))
            _ListCategories = value
            OnPropertyChanged("ListCategories")
        End Set
    End Property


    Public Property ListDistances As ObservableCollection(Of String)
        Get
            Return _ListDistances
        End Get
        Set(value As ObservableCollection(Of String))
            _ListDistances = value
            OnPropertyChanged("ListDistances")
        End Set
    End Property


    Public Property ListAffiliations As ObservableCollection(Of String)
        Get
            Return _ListAffiliations
        End Get
        Set(value As ObservableCollection(Of String))
            _ListAffiliations = value
            OnPropertyChanged("ListAffiliations")
        End Set
    End Property

    Public Property ListSortOn As ObservableCollection(Of wsResults.ResultSortType)
        Get
            Return _ListSortOn
        End Get
        Set(value As ObservableCollection(Of wsResults.ResultSortType))
            _ListSortOn = value
            OnPropertyChanged("ListSortOn")
        End Set
    End Property

    Public Property ContestantViews As List(Of mKeyPair)
        Get
            Return _ContestantViews
        End Get
        Set(value As List(Of mKeyPair))
            _ContestantViews = value
            OnPropertyChanged("ContestantViews")
        End Set
    End Property

    ''' <summary>
    ''' After notifying, the setter calls SetContPlate, which resolves the matching DataTemplate and
    ''' hands this key to every entry in ScreenTypes. That needs MyForm and a filled ScreenTypes,
    ''' which is why FillTypes sets this last.
    ''' </summary>
    Public Property SelectedView As mKeyPair
        Get
            Return _SelectedView
        End Get
        Set(value As mKeyPair)
            _SelectedView = value
            OnPropertyChanged("SelectedView")
            SetContPlate()
        End Set
    End Property


    Public Property DemoContestant As mContestantObject
        Get
            Return _DemoContestant
        End Get
        Set(value As mContestantObject)
            _DemoContestant = value
            OnPropertyChanged("DemoContestant")
        End Set
    End Property

    Public Property DemoContestants As List(Of mContestantObject)
        Get
            Return _DemoContestants
        End Get
        Set(value As List(Of mContestantObject))
            _DemoContestants = value
            OnPropertyChanged("DemoContestants")
        End Set
    End Property

    Public Property ContestantHeader As mContestantObject
        Get
            Return _ContestantHeader
        End Get
        Set(value As mContestantObject)
            _ContestantHeader = value
            OnPropertyChanged("ContestantHeader")
        End Set
    End Property

    Public Property SelectedContestantView As System.Windows.DataTemplate
        Get
            Return _SelectedContestantView
        End Get
        Set(ByVal value As System.Windows.DataTemplate)
            _SelectedContestantView = value
            OnPropertyChanged("SelectedContestantView")
        End Set
    End Property


    Public Property Clocks As ObservableCollection(Of KeyPairObject)
        Get
            Return _Clocks
        End Get
        Set(ByVal value As ObservableCollection(Of KeyPairObject))
            _Clocks = value
            OnPropertyChanged("Clocks")

        End Set
    End Property

    Public Property MaxLiveViewItems As Integer
        Get
            Return _MaxLiveViewItems
        End Get
        Set(value As Integer)
            _MaxLiveViewItems = value
            OnPropertyChanged("MaxLiveViewItems")
        End Set
    End Property


    Public Property DisplayTemplates As ObservableCollection(Of TemplateObject)
        Get
            Return _DisplayTemplates
        End Get
        Set(ByVal value As ObservableCollection(Of TemplateObject))
            _DisplayTemplates = value
            OnPropertyChanged("DisplayTemplates")
        End Set
    End Property


    Public Property SelectedDisplayTemplate As TemplateObject
        Get
            Return _SelectedDisplayTemplate
        End Get
        Set(ByVal value As TemplateObject)
            _SelectedDisplayTemplate = value
            OnPropertyChanged("SelectedDisplayTemplate")
        End Set
    End Property

    Public Property MyColors As List(Of ColorInfo)
        Get
            Return _MyColors
        End Get
        Set(ByVal value As List(Of ColorInfo))
            _MyColors = value
            OnPropertyChanged("MyColors")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, its setter raises no PropertyChanged, so a new value reaches
    ''' bindings only if they read it again. FillTypes assigns it once.
    ''' </summary>
    Public Property MyFonts As IEnumerable(Of String)
        Get
            Return _MyFonts
        End Get
        Set(ByVal value As IEnumerable(Of String))
            _MyFonts = value
        End Set
    End Property

    Public Property LocalContestants As List(Of mContestantObject)
        Get
            Return _LocalContestants
        End Get
        Set(ByVal value As List(Of mContestantObject))
            _LocalContestants = value
            OnPropertyChanged("LocalContestants")
        End Set
    End Property


    Public Property LocalContestantSearch As IEnumerable(Of mContestantObject)
        Get
            Return _LocalContestantSearch
        End Get
        Set(ByVal value As IEnumerable(Of mContestantObject))
            _LocalContestantSearch = value
            OnPropertyChanged("LocalContestantSearch")
        End Set
    End Property



#End Region

#Region "Localmode"

    ''' <summary>
    ''' Feeds two made-up finishers through ParseContestant. They land in LiveView screens already
    ''' in Screens whose filters accept "10km" and "Finish", and in every Speaker screen; other
    ''' screens and screens added later get nothing.
    ''' </summary>
    Public Sub LoadTestData()
        Dim lCont As New List(Of mContestantObject)
        Dim oCont As New mContestantObject(Me)

        oCont.BibNumber = 101
        oCont.FirstName = "Dagobert"
        oCont.LastName = "Duck"
        oCont.FullName = "Dagobert Duck"
        oCont.Affiliation = "NED"
        oCont.Category = "M65"
        oCont.Distance = "10km"
        oCont.GunResult = "1:12:21"
        oCont.MatResult = "1:11:12"
        oCont.Place = 89
        oCont.PlaceString = 89
        oCont.LastCheckpointName = "Finish"
        oCont.LastCheckpointTime = "1:12:21"
        oCont.Checkpoints = New ObservableCollection(Of mCheckpointObject)
        Dim oCP As New mCheckpointObject("Start", "0:00:09")
        oCont.Checkpoints.Add(oCP)
        oCP = New mCheckpointObject("Finish", "1:12:21")
        oCont.Checkpoints.Add(oCP)
        ' Speaker panels receive this very object while LiveView panels get clones, so the second
        ' contestant is built as a new instance, leaving the first one intact.
        ParseContestant(oCont)

        oCont = New mContestantObject(Me)
        oCont.BibNumber = 102
        oCont.FirstName = "Donald"
        oCont.LastName = "Duck"
        oCont.FullName = "Donald Duck"
        oCont.Affiliation = "USA"
        oCont.Category = "M40"
        oCont.Distance = "10km"
        oCont.GunResult = "0:55:54"
        oCont.MatResult = "0:55:21"
        oCont.Place = 54
        oCont.PlaceString = 54
        oCont.LastCheckpointName = "Finish"
        oCont.LastCheckpointTime = "0:55:54"
        oCont.Checkpoints = New ObservableCollection(Of mCheckpointObject)
        oCP = New mCheckpointObject("Start", "0:00:33")
        oCont.Checkpoints.Add(oCP)
        oCP = New mCheckpointObject("Finish", "0:55:54")
        oCont.Checkpoints.Add(oCP)
        ParseContestant(oCont)



    End Sub

#End Region

#Region "Templates"

    ''' <summary>
    ''' Turns the selected template file into a live panel. It reads the file as UTF-8 and picks the
    ''' panel class by searching the raw text for a compact "PanelTypeName":"..." pair. It then
    ''' deserializes the text with Newtonsoft.Json, re-points the view key, monitor and filter
    ''' choices at the shared lists here, and appends the panel to Screens. Only LiveView, Results,
    ''' Speaker, TopN and Clock are recognised; any other text adds nothing.
    ''' </summary>
    Public Sub LoadTemplate()
        ' Will load the selected template in the screen.

        Dim sTemplateText As String = ""

        If Not SelectedDisplayTemplate Is Nothing Then
            ' A missing selection, a missing file or a read error all leave sTemplateText empty,
            ' and the method then ends without adding a screen.
            If IO.File.Exists(SelectedDisplayTemplate.TemplateFile) Then
                Try
                    Dim sr =
                        New StreamReader(SelectedDisplayTemplate.TemplateFile, System.Text.Encoding.UTF8)
                    sTemplateText = sr.ReadToEnd()
                    sr.Close()
                Catch ex As Exception
                    ' Not : Ignore error and return empty string
                End Try
            End If
        End If

        If Not sTemplateText = "" Then
            ' We have an template, lets try to idenitfy the template type
            ' Liveview
            Dim oCurrentTemplate As System.Windows.DataTemplate

            Dim iCL As Integer = 0
            Dim bFound As Boolean = False
            ' The monitor name is taken from the raw text, not from the deserialized panel; it is
            ' "" when the key is absent.
            Dim sDetectedMonitor As String = GetMonitorFromJSON(sTemplateText)

            ' The match is literal, with no space after the colon. SerializeObject in SaveTemplate
            ' and the strings in CreateTemplates both produce that form; a hand-edited file with
            ' spaces falls through every branch.
            If sTemplateText.Contains("""PanelTypeName"":""LiveView""") Then
                ' InitJSON(Me) links the deserialized panel to this view model before its
                ' selections are set below.
                Dim o = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mPanelLiveView)(sTemplateText)
                o.InitJSON(Me)

                ' Unknown keys fall back to viewContestantDefault. TryFindResource returns Nothing
                ' when the key is not among the window's resources, and TryCast does the same for
                ' a resource that is not a DataTemplate.
                Select Case o.SelectedContestantViewKey.KeyValue
                    Case "viewContestantCompact"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantCompact"), System.Windows.DataTemplate)
                    Case "viewContestantTwoRow"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantTwoRow"), System.Windows.DataTemplate)
                    Case Else
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantDefault"), System.Windows.DataTemplate)
                End Select

                o.SelectedContestantView = oCurrentTemplate

                ' Set the correct View
                ' Find the correct view.
                For Each kp In ContestantViews
                    If kp.KeyValue = o.SelectedContestantViewKey.KeyValue Then
                        Exit For
                    End If
                    iCL += 1
                Next
                o.SelectedContestantViewKey = ContestantViews(iCL)

                ' Select the correct monitor
                iCL = 0
                bFound = False

                ' Exact name match against the current monitors. A saved name that no monitor
                ' carries sends the panel to MyMonitors(0), so at least one monitor must be
                ' listed.
                For Each mon In MyMonitors
                    If mon.Name = sDetectedMonitor Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next
                If Not bFound Then
                    o.SelectedMonitor = MyMonitors(0)
                Else
                    o.SelectedMonitor = MyMonitors(iCL)
                End If

                Screens.Add(o)
            ElseIf sTemplateText.Contains("""PanelTypeName"":""Results""") Then ' Results
                ' Results panels repeat the LiveView steps, then also re-point the distance,
                ' category and affiliation choices.
                Dim o = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mPanelResults)(sTemplateText)
                o.InitJSON(Me)
                Select Case o.SelectedContestantViewKey.KeyValue
                    Case "viewContestantCompact"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantCompact"), System.Windows.DataTemplate)
                    Case "viewContestantTwoRow"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantTwoRow"), System.Windows.DataTemplate)
                    Case Else
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantDefault"), System.Windows.DataTemplate)
                End Select


                o.SelectedContestantView = oCurrentTemplate

                ' Set the correct View
                ' Find the correct view.
                For Each kp In ContestantViews
                    If kp.KeyValue = o.SelectedContestantViewKey.KeyValue Then
                        Exit For
                    End If
                    iCL += 1
                Next
                o.SelectedContestantViewKey = ContestantViews(iCL)
                ' Select the correct monitor
                iCL = 0
                bFound = False

                For Each mon In MyMonitors
                    If mon.Name = sDetectedMonitor Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next
                If Not bFound Then
                    o.SelectedMonitor = MyMonitors(0)
                Else
                    o.SelectedMonitor = MyMonitors(iCL)
                End If

                ' Select the correct options
                iCL = 0
                bFound = False

                ' Replaces the saved distance with the equal entry from ListDistances, or with the
                ' list's first entry when the saved one is not listed. For example, a saved "10km"
                ' against a list without it becomes whatever ListDistances(0) holds. The fallback
                ' needs the list to be non-empty.
                For Each sP In ListDistances
                    If sP = o.SelectedDistance Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedDistance = ListDistances(iCL)
                Else
                    o.SelectedDistance = ListDistances(0)
                End If


                iCL = 0
                bFound = False

                ' Same rule for the category, with ListCategories(0) as the fallback.
                For Each sP In ListCategories
                    If sP = o.SelectedCategory Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedCategory = ListCategories(iCL)
                Else
                    o.SelectedCategory = ListCategories(0)
                End If

                iCL = 0
                bFound = False

                ' Affiliation follows the same rule, with ListAffiliations(0) as the fallback.
                For Each sP In ListAffiliations
                    If sP = o.SelectedAffiliation Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedAffiliation = ListAffiliations(iCL)
                Else
                    o.SelectedAffiliation = ListAffiliations(0)
                End If
                Screens.Add(o)
            ElseIf sTemplateText.Contains("""PanelTypeName"":""Speaker""") Then ' Speakers
                ' Speaker panels go through the same steps as Results.
                Dim o = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mPanelSpeaker)(sTemplateText)
                o.InitJSON(Me)
                Select Case o.SelectedContestantViewKey.KeyValue
                    Case "viewContestantCompact"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantCompact"), System.Windows.DataTemplate)
                    Case "viewContestantTwoRow"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantTwoRow"), System.Windows.DataTemplate)
                    Case Else
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantDefault"), System.Windows.DataTemplate)
                End Select


                o.SelectedContestantView = oCurrentTemplate

                ' Set the correct View
                ' Find the correct view.
                For Each kp In ContestantViews
                    If kp.KeyValue = o.SelectedContestantViewKey.KeyValue Then
                        Exit For
                    End If
                    iCL += 1
                Next
                o.SelectedContestantViewKey = ContestantViews(iCL)
                ' Select the correct monitor
                iCL = 0
                bFound = False

                For Each mon In MyMonitors
                    If mon.Name = sDetectedMonitor Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next


                If Not bFound Then
                    o.SelectedMonitor = MyMonitors(0)
                Else
                    o.SelectedMonitor = MyMonitors(iCL)
                End If

                iCL = 0
                bFound = False

                For Each sP In ListDistances
                    If sP = o.SelectedDistance Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedDistance = ListDistances(iCL)
                Else
                    o.SelectedDistance = ListDistances(0)
                End If


                iCL = 0
                bFound = False

                For Each sP In ListCategories
                    If sP = o.SelectedCategory Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedCategory = ListCategories(iCL)
                Else
                    o.SelectedCategory = ListCategories(0)
                End If

                iCL = 0
                bFound = False

                For Each sP In ListAffiliations
                    If sP = o.SelectedAffiliation Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedAffiliation = ListAffiliations(iCL)
                Else
                    o.SelectedAffiliation = ListAffiliations(0)
                End If

                Screens.Add(o)

            ElseIf sTemplateText.Contains("""PanelTypeName"":""TopN""") Then ' TopN
                ' TopN panels go through the same steps as Results.
                Dim o = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mPanelTopN)(sTemplateText)
                o.InitJSON(Me)
                ' Set the correct view
                Select Case o.SelectedContestantViewKey.KeyValue
                    Case "viewContestantCompact"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantCompact"), System.Windows.DataTemplate)
                    Case "viewContestantTwoRow"
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantTwoRow"), System.Windows.DataTemplate)
                    Case Else
                        oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantDefault"), System.Windows.DataTemplate)
                End Select
                o.SelectedContestantView = oCurrentTemplate

                ' Set the correct View
                ' Find the correct view.
                For Each kp In ContestantViews
                    If kp.KeyValue = o.SelectedContestantViewKey.KeyValue Then
                        Exit For
                    End If
                    iCL += 1
                Next
                o.SelectedContestantViewKey = ContestantViews(iCL)
                ' Select the correct monitor
                iCL = 0
                bFound = False

                For Each mon In MyMonitors
                    If mon.Name = sDetectedMonitor Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next
                If Not bFound Then
                    o.SelectedMonitor = MyMonitors(0)
                Else
                    o.SelectedMonitor = MyMonitors(iCL)
                End If

                ' Select the correct options
                iCL = 0
                bFound = False

                For Each sP In ListDistances
                    If sP = o.SelectedDistance Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedDistance = ListDistances(iCL)
                Else
                    o.SelectedDistance = ListDistances(0)
                End If


                iCL = 0
                bFound = False

                For Each sP In ListCategories
                    If sP = o.SelectedCategory Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedCategory = ListCategories(iCL)
                Else
                    o.SelectedCategory = ListCategories(0)
                End If

                iCL = 0
                bFound = False

                For Each sP In ListAffiliations
                    If sP = o.SelectedAffiliation Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next

                If bFound Then
                    o.SelectedAffiliation = ListAffiliations(iCL)
                Else
                    o.SelectedAffiliation = ListAffiliations(0)
                End If

                Screens.Add(o)

            ElseIf sTemplateText.Contains("""PanelTypeName"":""Clock""") Then
                ' Clock is always fullscreen.
                Dim o = Newtonsoft.Json.JsonConvert.DeserializeObject(Of mPanelClock)(sTemplateText)
                o.InitJSON(Me)

                ' Clock panels have no contestant view or filters to re-point; only the monitor is
                ' resolved, with the same first-monitor fallback.
                iCL = 0
                bFound = False

                For Each mon In MyMonitors
                    If mon.Name = sDetectedMonitor Then
                        bFound = True
                        Exit For
                    End If
                    iCL += 1
                Next
                If Not bFound Then
                    o.SelectedMonitor = MyMonitors(0)
                Else
                    o.SelectedMonitor = MyMonitors(iCL)
                End If
                Screens.Add(o)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Pulls the monitor name from raw JSON text. It splits on commas, takes the first piece
    ''' mentioning SelectedMonitorName, strips quotes and closing braces, and returns what follows
    ''' the first colon. For example, "SelectedMonitorName":"DISPLAY2" becomes
    ''' SelectedMonitorName:DISPLAY2 and yields DISPLAY2. A JSON null yields the text null, and a
    ''' missing key yields "". Anything in a name after a comma or colon is lost.
    ''' </summary>
    Private Function GetMonitorFromJSON(ByVal sJSON As String) As String
        Dim sMonitor As String = ""
        ' Get the monitor from the json template
        For Each sPiece In sJSON.Split(","c)
            If sPiece.Contains("SelectedMonitorName") Then
                Dim sStuff() As String = sPiece.Replace("""", "").Replace("}", "").Split(":"c)
                sMonitor = sStuff(1)
                Exit For
            End If
        Next
        Return sMonitor
    End Function

    ''' <summary>
    ''' Saves a panel's setup as a template file named by the user. The InputBox is pre-filled with
    ''' the panel's name, and a cancelled or blank answer writes nothing and skips the list refresh.
    ''' The file goes to the same Templates folder, with the same .txt extension, that
    ''' LoadtTemplates lists, so it shows up there under the typed name.
    ''' </summary>
    Public Sub SaveTemplate(cs As panelMasterObject)

        ' find out if we need a new templatefile or change existing.
        Dim sTemplateName As String = InputBox("Please enter a disciptive name for this template:" & vbCrLf & "For instance ""Liveview 1080p fullscreen""", "New template name", cs.PanelName)
        ' For example, the name "Live big" gives
        ' CommonApplicationData\ApplicationName\Templates\Live big.txt. The typed text is used
        ' as-is, so characters not allowed in file names make the write below fail into its error
        ' message.
        Dim sTemplateFullFileName As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MySettings.ApplicationName & "\Templates\" & sTemplateName & ".txt"

        Dim bAllowWrite As Boolean = False
        Dim sJSON As String = ""

        ' Appending a space before Trim makes the test true for any non-blank name; only an empty
        ' or all-blank answer is rejected.
        If Not Trim(sTemplateName & " ") = "" Then
            ' Template exists alread? Check with User
            If File.Exists(sTemplateFullFileName) Then
                ' Replacing deletes the old file first; if the delete throws, bAllowWrite stays
                ' False and nothing is written.
                If MsgBox("That template name is already in use, would ou like to replace it?", vbYesNo + vbCritical + vbQuestion, "Template name exists") = vbYes Then
                    Try
                        Kill(sTemplateFullFileName)
                        bAllowWrite = True
                    Catch ex As Exception
                    End Try
                End If
            Else
                bAllowWrite = True
            End If

            If bAllowWrite Then
                ' Default Newtonsoft.Json settings produce the compact text that LoadTemplate's
                ' PanelTypeName checks rely on.
                sJSON = GetJSONfromScreen(cs)

                ' Write to file
                Try
                    ' StreamWriter writes UTF-8 by default, matching the UTF-8 reader in
                    ' LoadTemplate.
                    Using writer As New StreamWriter(sTemplateFullFileName)
                        writer.Write(sJSON)
                        writer.Flush()
                        writer.Close()
                    End Using
                Catch ex As Exception
                    MsgBox("Error saving template:" & vbCrLf & ex.Message)
                End Try
            End If

            ' Runs whenever a name was given, even if the user declined to overwrite or the write
            ' failed, so the list matches the folder.
            LoadtTemplates()
        End If
    End Sub

    ''' <summary>
    ''' SerializeObject uses the panel's runtime type, so properties of a LiveView panel such as
    ''' DistanceFilter are written too.
    ''' </summary>
    Private Function GetJSONfromScreen(cs As panelMasterObject) As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(cs)
    End Function

#End Region
#Region "Methods"
    ''' <summary>
    ''' In local mode the iPico listener is restarted. Otherwise the stream is rebuilt only when the
    ''' socket is not connected (or there is none after a failed connect), so an open connection is
    ''' left alone.
    ''' </summary>
    Public Sub ResetConnection()
        ' Resets the connections and reset the UI if neccecary
        If isLocalEvent Then
            iPicoConnection.StartListening()
        Else
            ' MyTCPClient itself must exist here; the constructor's SetupLiveStream call creates
            ' it.
            If MyTCPClient.Client Is Nothing OrElse Not MyTCPClient.Client.Connected Then
                SetupLiveStream()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Empties the live lists of LiveView and Speaker screens only. The CType casts rely on
    ''' PanelTypeName agreeing with the panel's actual class.
    ''' </summary>
    Public Sub ClearLiveViews()
        For Each cs In Screens
            If cs.PanelTypeName = "LiveView" Then
                CType(cs, mPanelLiveView).Contestants.Clear()
            End If
            If cs.PanelTypeName = "Speaker" Then
                CType(cs, mPanelSpeaker).LiveView.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switches to a local source. After flagging local mode, it gives the iPico connection the
    ''' chosen address and selects a synthetic event whose EventID -99 also lands in SelectedEventID
    ''' through the SelectedEvent setter.
    ''' </summary>
    Public Sub SetLocalConnection(cs As mConnectionIPAdresses)
        ' Set this panel in Localstream mode
        isLocalEvent = True

        iPicoConnection.ActiveIPObject = cs

        ' Set the Selected event that we are dealing with an localevent
        SelectedEvent = New mEventObject(Me, -99, "local", Now.Ticks, "")

        ' Set the Livestream pointer so that other parts of the code know what the "server" ip is.
        ' this is so that known core functioning don't get broken.
        ' See also: Settings, About screen and Menu.
        MySettings.LivestreamIP = cs.IPAddress
        ' LivestreamIP must be set before this call, since SetupLiveStream reads it for the new
        ' reader's server and its Connect call.
        SetupLiveStream()
        SetPanel("Main")
    End Sub

    ''' <summary>
    ''' Fans one contestant update out to the open screens. Each matching LiveView screen gets its
    ''' own clone, stamped with that screen's column widths and net-time flag and inserted at the
    ''' top. Each Speaker screen receives the original object through ParseLiveViewItem, and other
    ''' screen types ignore it. Stream updates arrive here on the UI thread through the dispatcher.
    ''' </summary>
    Public Sub ParseContestant(cs As mContestantObject)
        ' here we should put the contestant in it's right LiveView

        For Each oScreen In Screens
            If oScreen.PanelTypeName = "LiveView" Then

                Dim oPanel = CType(oScreen, mPanelLiveView)
                If Not oPanel Is Nothing Then

                    ' An empty filter accepts everything, and both filters must pass. For example,
                    ' DistanceFilter "10km" with CheckpointFilter "" keeps every 10km update,
                    ' whatever its checkpoint.
                    If oPanel.DistanceFilter = "" Or oPanel.DistanceFilter = cs.Distance Then
                        If oPanel.CheckpointFilter = "" Or oPanel.CheckpointFilter = cs.LastCheckpointName Then
                            ' Cloned so each LiveView can carry its own widths and finish time
                            ' without touching the object the Speaker screens receive.
                            Dim oCont = cs.Clone

                            ' Adjust the template
                            Dim MasterTemplate As mPanelLiveView = oScreen

                            oCont.MyMasterPanel = oScreen
                            oCont.colwdAffiliation = MasterTemplate.colwdAffiliation
                            oCont.colwdCategory = MasterTemplate.colwdCategory
                            oCont.colwdDistance = MasterTemplate.colwdDistance
                            oCont.colwdGunResult = MasterTemplate.colwdGunResult
                            oCont.colwdLastCheckpointName = MasterTemplate.colwdLastCheckpointName
                            oCont.colwdLastCheckpointTime = MasterTemplate.colwdLastCheckpointTime
                            oCont.colwdMatResult = MasterTemplate.colwdMatResult
                            oCont.colwdMiddleName = MasterTemplate.colwdMiddleName
                            oCont.colwdPlace = MasterTemplate.colwdPlace
                            oCont.colwdTotDistance = MasterTemplate.colwdTotDistance
                            oCont.colwdBib = MasterTemplate.colwdBib
                            oCont.colwdFlag = MasterTemplate.colwdFlag
                            oCont.IsNetto = MasterTemplate.IsNetto

                            ' Net-time panels show a finisher's mat result instead of the gun
                            ' time. For example, gun 0:55:54 and mat 0:55:21 at "Finish" show
                            ' 0:55:21; any other checkpoint keeps its own time.
                            If oCont.IsNetto Then
                                If oCont.LastCheckpointName = "Finish" Then
                                    oCont.LastCheckpointTime = oCont.MatResult
                                End If
                            End If

                            ' Newest first. When an insert pushes the count past MaxLiveViewItems,
                            ' the bottom row goes, so with the default 50 a 51st insert removes
                            ' the oldest and leaves 50. Only one row is removed per insert.
                            oPanel.Contestants.Insert(0, oCont)

                            If oPanel.Contestants.Count > MaxLiveViewItems Then
                                oPanel.Contestants.RemoveAt(oPanel.Contestants.Count - 1)
                            End If
                        End If
                    End If
                End If
            ElseIf oScreen.PanelTypeName = "Speaker" Then
                Dim oPanel = CType(oScreen, mPanelSpeaker)
                If Not oPanel Is Nothing Then
                    oPanel.ParseLiveViewItem(cs)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only "Main" is handled; any other name leaves SelectedPanel as it is. Each call builds a new
    ''' main screen.
    ''' </summary>
    Public Sub SetPanel(PanelName As String)
        Select Case PanelName
            Case "Main"
                SelectedPanel = New panelMainScreen(Me)
        End Select
    End Sub


    ''' <summary>
    ''' One-time setup of pick lists and sample data: a prototype per panel type, sort options,
    ''' window states and styles, a header row, sample contestants and the three contestant views.
    ''' It uses DummyMasterPanel, so the constructor creates that first, and it ends by setting
    ''' SelectedView, which needs ScreenTypes and ContestantViews already filled.
    ''' </summary>
    Private Sub FillTypes()
        ScreenTypes.Add(New mPanelLiveView(Me))
        ScreenTypes.Add(New mPanelTopN(Me))
        ScreenTypes.Add(New mPanelResults(Me))
        ScreenTypes.Add(New mPanelSpeaker(Me))
        ScreenTypes.Add(New mPanelClock(Me))

        ListSortOn.Add(wsResults.ResultSortType.OnGunResult)
        ListSortOn.Add(wsResults.ResultSortType.OnMatResult)
        ListSortOn.Add(wsResults.ResultSortType.OnBib)

        WindowsStates.Add(System.Windows.WindowState.Maximized)
        WindowsStates.Add(System.Windows.WindowState.Normal)
        WindowStyles.Add(System.Windows.WindowStyle.SingleBorderWindow)
        WindowStyles.Add(System.Windows.WindowStyle.None)

        ' Header row: a contestant object whose fields carry the column captions instead of data.
        ContestantHeader = New mContestantObject(Me)
        ContestantHeader.BibNumberString = "Bib"
        ContestantHeader.PlaceString = "Pl."
        ContestantHeader.FullName = "Name"
        ContestantHeader.Affiliation = "Affiliation"
        ContestantHeader.Category = "Category"
        ContestantHeader.Distance = "Distance"
        ContestantHeader.GunResult = "Gunresult"
        ContestantHeader.LastCheckpointName = "Checkpoint"
        ContestantHeader.LastCheckpointTime = "Result"
        ContestantHeader.TotalDistanceString = "Tot. Dist"
        ContestantHeader.MyMasterPanel = DummyMasterPanel

        ' FontFamily.Families is read once here, but OrderBy and Select are deferred, so the name
        ' sort runs again each time MyFonts is enumerated.
        MyFonts = System.Drawing.FontFamily.Families.OrderBy(Function(xF) xF.Name).Select(Function(xF) xF.Name)

        Dim oCont As New mContestantObject(Me)
        oCont.Affiliation = "BEL"
        oCont.BibNumber = 184
        oCont.Category = "Man40"
        oCont.ContestantState = ContestantState.Normal
        oCont.Distance = "10Km"
        oCont.FirstName = "Jan"
        oCont.FullName = "Jan Van Berg"
        oCont.GunResult = "0:59:48"
        oCont.LastCheckpointName = "10Km"
        oCont.LastCheckpointTime = "0:59:48"
        oCont.LastName = "Berg"
        oCont.MatResult = "0:58:12"
        oCont.MiddleName = "Van"
        oCont.TotalDistance = "10000"
        oCont.TotalDistanceString = "10 km"
        oCont.Place = 5
        oCont.MyMasterPanel = DummyMasterPanel

        DemoContestants.Add(oCont)

        oCont = New mContestantObject(Me)
        oCont.Affiliation = "TUR"
        oCont.BibNumber = 206

        oCont.Category = "Man35"
        oCont.ContestantState = ContestantState.Normal
        oCont.Distance = "10Km"
        oCont.FirstName = "Emre"

        oCont.FullName = "Emre Kaya"
        oCont.GunResult = "1:01:01"
        oCont.LastCheckpointName = "10Km"
        oCont.LastCheckpointTime = "1:01:01"
        oCont.LastName = "Kaya"
        oCont.MatResult = "1:00:05"
        oCont.MiddleName = ""
        oCont.Place = 5
        oCont.TotalDistance = "10000"
        oCont.TotalDistanceString = "10 km"
        oCont.MyMasterPanel = DummyMasterPanel
        DemoContestants.Add(oCont)


        DemoContestant = New mContestantObject(Me)
        DemoContestant.Affiliation = "NLD"
        DemoContestant.BibNumber = 105

        DemoContestant.Category = "Man40"
        DemoContestant.ContestantState = ContestantState.Normal
        DemoContestant.Distance = "10Km"
        DemoContestant.FirstName = "Bram"

        DemoContestant.FullName = "Bram Jansen"
        DemoContestant.GunResult = "1:04:31"
        DemoContestant.LastCheckpointName = "9Km"
        DemoContestant.LastCheckpointTime = "1:04:31"
        DemoContestant.LastName = "Jansen"
        DemoContestant.MatResult = "1:02.45"
        DemoContestant.MiddleName = ""
        DemoContestant.Place = 237
        DemoContestant.TotalDistance = "9000"
        DemoContestant.TotalDistanceString = "9.000 m"
        DemoContestant.MyMasterPanel = DummyMasterPanel
        ' DemoContestant is both the single sample and the third entry of DemoContestants, so
        ' edits to it show in both.
        DemoContestants.Add(DemoContestant)


        ' KeyValue doubles as the DataTemplate's resource key. SetContPlate and LoadTemplate look
        ' templates up by it, and LoadTemplate expects saved keys to be one of these three.
        ContestantViews.Add(New mKeyPair("Default", "viewContestantDefault"))
        ContestantViews.Add(New mKeyPair("Compact", "viewContestantCompact"))
        ContestantViews.Add(New mKeyPair("Two Rows", "viewContestantTwoRow"))

        SelectedView = ContestantViews(0)

    End Sub

    ''' <summary>
    ''' Resolves SelectedView.KeyValue to a DataTemplate from MyForm's resources, with unknown keys
    ''' falling back to the default view. If the lookup gives Nothing, neither
    ''' SelectedContestantView nor the screen types change. Only the prototypes in ScreenTypes
    ''' receive the key; panels already in Screens keep theirs.
    ''' </summary>
    Private Sub SetContPlate()
        '' First determin which one is selected
        Dim oCurrentTemplate As System.Windows.DataTemplate
        Select Case SelectedView.KeyValue
            Case "viewContestantDefault"
                oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantDefault"), System.Windows.DataTemplate)
            Case "viewContestantCompact"
                oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantCompact"), System.Windows.DataTemplate)
            Case "viewContestantTwoRow"
                oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantTwoRow"), System.Windows.DataTemplate)
            Case Else
                oCurrentTemplate = TryCast(MyForm.TryFindResource("viewContestantDefault"), System.Windows.DataTemplate)
                ' invalid value
        End Select
        If Not oCurrentTemplate Is Nothing Then
            SelectedContestantView = oCurrentTemplate

            '' Now distribute
            For Each oSc In ScreenTypes
                oSc.SelectedContestantViewKey = SelectedView
            Next

        End If
    End Sub


    ''' <summary>
    ''' Rebuilds MyMonitors from the current Windows Forms screen list; LoadTemplate falls back to
    ''' MyMonitors(0), so it assumes this leaves at least one entry.
    ''' </summary>
    Public Sub GetMonitors()
        ' Gets a list of monitors that are hooked up
        MyMonitors.Clear()
        Dim s As System.Windows.Forms.Screen
        ' Get a list of all the screens
        For Each s In System.Windows.Forms.Screen.AllScreens
            ' create a monitor object from that screen
            MyMonitors.Add(New mMonitorObject(s))
        Next
    End Sub


    ''' <summary>
    ''' Appends a time-stamped line to Log on the UI thread. Invoke waits until the dispatcher has
    ''' run the append. Any exception, including one from a missing Application.Current, is
    ''' swallowed, so logging never throws. Milliseconds go through Make2: 7 ms is written 07, while
    ''' 123 ms stays 123.
    ''' </summary>
    Public Sub LogIt(Message As String)
        Try
            System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                     Log += vbCrLf & Now.ToLongTimeString & "." & Make2(Now.Millisecond) & vbTab & Message

                                                                 End Sub, Windows.Threading.DispatcherPriority.Normal)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Joins subject and body with a line break and indents the body's later lines with a tab. For
    ''' example, subject "S" and body "a" CRLF "b" give "S" CRLF "a" CRLF TAB "b". An empty body
    ''' returns the subject alone.
    ''' </summary>
    Private Function ParseInfoMessage(ByVal sSubject As String, ByVal sBody As String) As String
        Dim sOut As String = sSubject
        If Not sBody = "" Then
            sOut = sSubject & vbCrLf & Replace(sBody, vbCrLf, vbCrLf & vbTab)
        End If
        Return sOut
    End Function
    ''' <summary>
    ''' Left-pads with zeros to at least two characters: "7" becomes "07", and longer text is
    ''' returned unchanged.
    ''' </summary>
    Private Function Make2(ByVal sIn As String) As String
        Dim sOut As String = sIn
        While sOut.Length < 2
            sOut = "0" & sOut
        End While
        Return sOut
    End Function

    Private Sub MyTCPClient_DumpData(Message As String)

    End Sub

    ''' <summary>
    ''' Handles the reader's OnReveiceContestant event. Each update is wrapped in a new
    ''' mContestantObject and pushed through ParseContestant on the UI thread. There is one
    ''' synchronous Invoke per contestant, so the calling thread waits until every panel has taken
    ''' it.
    ''' </summary>
    Private Sub MyTCPClient_OnReceiveContestant(UpdatePack As StreamUpdateContestantObject)
        ' Any contestant packet shows the stream is alive and resets the guard dog.
        GuarddogCounter = 110

        ' If we are online, we use only updates of selected event.
        If Not UpdatePack Is Nothing Then
            ' Updates pass when they belong to the selected event, or when they carry -99, which
            ' is the EventID SetLocalConnection gives the local event. Before an event is
            ' selected only the local event's updates pass.
            If (SelectedEvent IsNot Nothing AndAlso UpdatePack.EventID = SelectedEvent.EventID) Or UpdatePack.EventID = -99 Then
                If Not UpdatePack.ContestantUpdates Is Nothing AndAlso UpdatePack.ContestantUpdates.Count > 0 Then
                    For Each cont In UpdatePack.ContestantUpdates
                        Dim oNewCont As New mContestantObject(Me, cont)
                        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                                 ParseContestant(oNewCont)
                                                                             End Sub, Windows.Threading.DispatcherPriority.Normal)
                    Next

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Merges announced events into EventList, keyed on EventGUID, and updates Clocks for the
    ''' selected event. New events are added through a synchronous dispatcher call while EventList
    ''' is locked, so two broadcasts handled at once cannot both add the same GUID.
    ''' </summary>
    Private Sub MyTCPClient_OnReceiveBroadcast(UpdatePack As StreamUpdateObject)
        GuarddogCounter = 110
        If Not UpdatePack Is Nothing Then
            If Not UpdatePack.CurrentEvents Is Nothing Then
                For Each cEVT In UpdatePack.CurrentEvents
                    Dim bFound As Boolean = False
                    SyncLock EventList
                        For Each cEL In EventList
                            If cEL.EventGUID = cEVT.EventGUID Then
                                ' do not insert a second time
                                bFound = True
                                Exit For
                            End If
                        Next

                        If Not bFound Then
                            Dim oNewEvent As New mEventObject(Me, cEVT.EventID, cEVT.EventName, cEVT.EventDateLong, cEVT.EventGUID)
                            System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                                     EventList.Add(oNewEvent)
                                                                                 End Sub, Windows.Threading.DispatcherPriority.Normal)

                        End If
                    End SyncLock
                    ' Only the selected event's broadcast touches Clocks; this comparison uses
                    ' EventID, while EventList deduplicates by GUID.
                    If Not SelectedEvent Is Nothing AndAlso SelectedEvent.EventID = cEVT.EventID Then
                        SyncLock Clocks
                            ' If De udated timer is for the first one, than add that to the list of distances
                            If Not cEVT.CurrentClockTime.ToString = Clocks(0).KeyValue Then
                                Clocks(0).KeyValue = cEVT.CurrentClockTime.ToString
                            End If
                            ' Each race clock is matched to Clocks entries by distance name: a
                            ' changed value is written, and an unknown distance is appended. For
                            ' example, "10km" at 3600 updates an existing "10km" entry holding
                            ' 3590, and "5km" not yet listed becomes a new entry. Every entry
                            ' sharing the name is updated, since the inner loop does not stop at
                            ' the first match.
                            For Each newRP In cEVT.RaceInfo
                                ' if found on the list, update or add at end (outside of finding)
                                bFound = False
                                For Each dsc In Clocks
                                    If dsc.KeyName = newRP.Distance Then
                                        If Not CType(dsc.KeyValue, Double) = newRP.Clock Then
                                            dsc.KeyValue = newRP.Clock
                                        End If
                                        bFound = True
                                    End If
                                Next
                                If Not bFound Then
                                    Clocks.Add(New KeyPairObject(newRP.Distance, newRP.Clock))
                                End If
                            Next
                        End SyncLock
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keep-alives carry no data; they only reset the guard dog.
    ''' </summary>
    Private Sub MyTCPClient_OnReceiveKeepAlive()
        GuarddogCounter = 110
    End Sub

    Private Sub MyTCPClient_OnInfo(Message As String)
        LogIt(Message)
    End Sub

    ''' <summary>
    ''' Subject and body are merged by ParseInfoMessage before logging.
    ''' </summary>
    Private Sub MyTCPClient_OnError(Message As String, Body As String)
        LogIt(ParseInfoMessage(Message, Body))
    End Sub

    Private Sub UpdatePing()
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                 Ping = Not Ping

                                                             End Sub, Windows.Threading.DispatcherPriority.Normal)
    End Sub

    ''' <summary>
    ''' The timer is stopped while DoCheck runs on every screen and started again afterwards, so the
    ''' next tick comes one full second after a pass ends, however long the pass took. DoCheck must
    ''' not add or remove screens, since Screens is being enumerated.
    ''' </summary>
    Private Sub MyUpdateTimer_Tick(sender As Object, e As EventArgs)

        ' We need to check if the data needs to change for either timings or new people.
        MyUpdateTimer.Stop()
        For Each cp In Screens
            cp.DoCheck()
        Next
        MyUpdateTimer.Start()
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread every 100 ms. Counting down from 110, about 11 s without stream
    ''' traffic reach zero. The counter is then set to 300, giving the new connection about 30 s
    ''' before the next reconnect, and SetupLiveStream runs on this timer thread.
    ''' </summary>
    Private Sub evt_Guarddog()
        GuarddogCounter -= 1
        If GuarddogCounter <= 0 Then
            GuarddogCounter = 300
            LogIt("Guarddog has detected a loss of connection and has initiated a reconnect.")
            SetupLiveStream()
        End If
    End Sub

    Private Sub WireUpCommands()

    End Sub

#End Region

#Region "New Livestream logic" ' Introduced in version 1.0


#Region "Properties"

#End Region
#Region "Methods"
#End Region

#Region "Variables"
    ''' <summary>
    ''' Brush and colour are separate properties: setting SelectedFontColor does not rebuild
    ''' MyFontBursh, nor the reverse, and the same holds for the stroke pair.
    ''' </summary>
    Public Property MyFontBursh As System.Windows.Media.Brush
        Get
            Return _MyFontBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyFontBursh = value
            OnPropertyChanged("MyFontBursh")
        End Set
    End Property

    Public Property SelectedFontColor As System.Windows.Media.Color
        Get
            Return _SelectedFontColor
        End Get
        Set(value As System.Windows.Media.Color)
            _SelectedFontColor = value
            OnPropertyChanged("SelectedFontColor")
        End Set
    End Property

    Public Property MyFontStokeBursh As System.Windows.Media.Brush
        Get
            Return _MyFontStokeBursh
        End Get
        Set(value As System.Windows.Media.Brush)
            _MyFontStokeBursh = value
            OnPropertyChanged("MyFontStokeBursh")
        End Set
    End Property

    Public Property SelectedFontStokeColor As System.Windows.Media.Color
        Get
            Return _SelectedFontStokeColor
        End Get
        Set(value As System.Windows.Media.Color)
            _SelectedFontStokeColor = value
            OnPropertyChanged("SelectedFontStokeColor")
        End Set
    End Property

    Public Property MyFontStoke As Double
        Get
            Return _MyFontStoke
        End Get
        Set(value As Double)
            _MyFontStoke = value
            OnPropertyChanged("MyFontStoke")
        End Set
    End Property

    Public Property MyFontSize As Double
        Get
            Return _MyFontSize
        End Get
        Set(value As Double)
            _MyFontSize = value
            OnPropertyChanged("MyFontSize")
        End Set
    End Property

    Public Property MyFontFamily As String
        Get
            Return _MyFontFamily
        End Get
        Set(value As String)
            _MyFontFamily = value
            OnPropertyChanged("MyFontFamily")
        End Set
    End Property

    Public Property MyFontBold As Boolean
        Get
            Return _MyFontBold
        End Get
        Set(value As Boolean)
            _MyFontBold = value
            OnPropertyChanged("MyFontBold")
        End Set
    End Property

    ''' <summary>
    ''' These backing fields are declared after their properties, but their initializers still run
    ''' when the object is constructed, before the body of New. The starting values are red text, a
    ''' white stroke of 1, size 100, the Segoe UI family and no bold.
    ''' </summary>
    Private _MyFontBursh As System.Windows.Media.Brush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
    Private _SelectedFontColor As System.Windows.Media.Color = System.Windows.Media.Colors.Red
    Private _MyFontStokeBursh As System.Windows.Media.Brush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
    Private _SelectedFontStokeColor As System.Windows.Media.Color = System.Windows.Media.Colors.White
    Private _MyFontStoke As Double = 1
    Private _MyFontSize As Double = 100
    Private _MyFontFamily As String = "Segoe UI"
    Private _MyFontBold As Boolean = False


#End Region

    ''' <summary>
    ''' Builds the view model in the order later steps need. MyForm comes first for resource
    ''' lookups, and the seeded Clocks(0) entry and MySettings come before anything that reads them.
    ''' DummyMasterPanel exists before FillTypes uses it, and the stream is set up before the
    ''' once-a-second check and the guard dog start.
    ''' </summary>
    Public Sub New(DF As MainWindow)
        MyForm = DF
        WireUpCommands()

        GetMonitors()

        ' Seeds Clocks(0), which MyTCPClient_OnReceiveBroadcast overwrites with CurrentClockTime
        ' and expects to exist.
        Clocks.Add(New KeyPairObject("iPico Controlled", 0))

        ' LoadtTemplates reads ApplicationName and SetupLiveStream reads LivestreamIP and
        ' LivestreamPort from here, so settings are created before both.
        MySettings = New vmSettings(Me)
        ' The probes read MySettings, so the saved hosts are tested only once it is set.
        For Each oHost In MySettings.ActiveHosts
            oHost.CheckIPs()
        Next

        SelectedPanel = New panelSelectEvent(Me)

        ' Must exist before FillTypes, which assigns it as master panel to the header row and
        ' every demo contestant.
        DummyMasterPanel = New mPanelLiveView(Me)


        '' Templates
        LoadtTemplates()
        FillTypes()

        iPicoConnection = New mConnectionIPPortObject(Me)

        ' First connection attempt happens here, before the guard dog starts counting; its counter
        ' starts at 110, so a stream that never answers is retried about 11 s later.
        SetupLiveStream()

        MyUpdateTimer = New System.Windows.Threading.DispatcherTimer
        MyUpdateTimer.Interval = New TimeSpan(0, 0, 1)
        AddHandler MyUpdateTimer.Tick, AddressOf MyUpdateTimer_Tick
        MyUpdateTimer.Start()
        ' Stream setup
        StartGuardDogThread()


    End Sub

    ''' <summary>
    ''' Replaces the stream reader. On the old one, each handler is detached in its own Try, so a
    ''' failure on one does not skip the others. It is then disconnected before the reference is
    ''' dropped, so events it may still raise no longer reach this view model. The new reader takes
    ''' server and port from MySettings, gets all five handlers, and connects. Callers are the
    ''' constructor, ResetConnection, SetLocalConnection and the guard-dog timer thread.
    ''' </summary>
    Private Sub SetupLiveStream()

        If Not Me.MyTCPClient Is Nothing Then
            Try
                RemoveHandler Me.MyTCPClient.OnError, AddressOf MyTCPClient_OnError
            Catch
            End Try
            Try
                RemoveHandler Me.MyTCPClient.OnInfo, AddressOf MyTCPClient_OnInfo
            Catch
            End Try
            Try
                RemoveHandler Me.MyTCPClient.OnReceiveBroadcast, AddressOf MyTCPClient_OnReceiveBroadcast
            Catch
            End Try
            Try
                RemoveHandler Me.MyTCPClient.OnReveiceContestant, AddressOf MyTCPClient_OnReceiveContestant
            Catch
            End Try
            Try
                RemoveHandler Me.MyTCPClient.OnReceiveKeepAlive, AddressOf MyTCPClient_OnReceiveKeepAlive
            Catch
            End Try
            Me.MyTCPClient.Disconnect()
            Try
                Me.MyTCPClient = Nothing
            Catch
            End Try

        End If

        Try
            Me.MyTCPClient = New TCPDataReader
            Me.MyTCPClient.Server = Me.MySettings.LivestreamIP
            Me.MyTCPClient.Port = Me.MySettings.LivestreamPort
            AddHandler Me.MyTCPClient.OnError, AddressOf MyTCPClient_OnError
            AddHandler Me.MyTCPClient.OnInfo, AddressOf MyTCPClient_OnInfo
            AddHandler Me.MyTCPClient.OnReceiveBroadcast, AddressOf MyTCPClient_OnReceiveBroadcast
            AddHandler Me.MyTCPClient.OnReveiceContestant, AddressOf MyTCPClient_OnReceiveContestant
            AddHandler Me.MyTCPClient.OnReceiveKeepAlive, AddressOf MyTCPClient_OnReceiveKeepAlive
        Catch ex As Exception
            LogIt(ParseInfoMessage("SetupLIveStream:: Unable to create TCP Server Object:", ex.Message))
        End Try

        Me.MyTCPClient.Connect(Me.MySettings.LivestreamIP, Me.MySettings.LivestreamPort)

    End Sub

    ''' <summary>
    ''' Uses a System.Threading.Timer with a 100 ms first delay and a 100 ms period rather than a
    ''' dedicated thread; the field keeps the callback delegate alongside the timer.
    ''' </summary>
    Private Sub StartGuardDogThread()
        LogIt("Starting Guarddog")

        TimerGuarddogDelegate = New TimerCallback(AddressOf evt_Guarddog)
        TimerGuarddog = New System.Threading.Timer(TimerGuarddogDelegate, Nothing, 100, 100)

    End Sub

    ''' <summary>
    ''' Ensures the shared Templates folder exists and lists its .txt files by name. Default
    ''' templates are written only when the folder is missing, so defaults the user deletes are not
    ''' restored while the folder exists. Each TemplateObject gets just its name, the file name
    ''' without .txt; for example, "DP2, Live, 1080p, Fullscreen.txt" lists as "DP2, Live, 1080p,
    ''' Fullscreen".
    ''' </summary>
    Public Sub LoadtTemplates()
        ' Checks if we have a templates directory, if not, we create it.

        ' Check if we should create directories

        Try
            If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MySettings.ApplicationName & "\Templates") Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MySettings.ApplicationName & "\Templates")
                ' Create templates
                CreateTemplates()
            End If
        Catch ex As Exception
            ' Not handled yet
        End Try

        ' Fill the list
        DisplayTemplates.Clear()
        For Each sFi In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MySettings.ApplicationName & "\Templates", "*.txt")
            ' Time to import
            Dim oT As New TemplateObject(Me)
            oT.TemplateName = Path.GetFileNameWithoutExtension(sFi)

            DisplayTemplates.Add(oT)
        Next
    End Sub

    ''' <summary>
    ''' Writes four starter templates: a Speaker panel for DISPLAY1, and LiveView, Results and TopN
    ''' panels for DISPLAY2. They are compact JSON that LoadTemplate's type checks recognise. Each
    ''' file is written in its own Try, so one failure does not stop the rest. A saved monitor name
    ''' takes effect only where a monitor with that exact name exists; otherwise LoadTemplate uses
    ''' the first monitor.
    ''' </summary>
    Private Sub CreateTemplates()
        Dim sFullFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MySettings.ApplicationName & "\Templates\"
        Dim sFile As String = ""
        Dim sJson As String

        ' 1080p 1 screen
        ' Template Speaker
        sJson = "{""SelectedDistance"":""10km"",""SelectedCategory"":""All"",""SelectedAffiliation"":""All"",""SearchFor"":null,""RefreshTime"":10,""SortOn"":0,""isConfigPanelExpanded"":false,""isCreated"":true,""RefreshCounter"":7,""AutoUpdateGrid"":true,""PanelTypeName"":""Speaker"",""PanelName"":""DP1, Speaker, 1080p, Fullscreen"",""SelectedMonitorName"":""DISPLAY1"",""Fullscreen"":2,""EnableXY"":false,""wndTop"":0.0,""wndLeft"":0.0,""wndWidth"":800.0,""wndHeight"":600.0,""WndStyle"":0,""wndTopReal"":0.0,""wndLeftReal"":0.0,""SelectedContestantViewKey"":{""KeyName"":""Default"",""KeyValue"":""viewContestantDefault""},""FontSize"":25.0,""FontSizeHeader"":37.5,""FontSizeSmall"":17.5,""PlaceColumnVisibile"":true,""BibColumnVisibile"":true,""FirstNameColumnVisibile"":false,""MiddleNameColumnVisibile"":false,""LastNameColumnVisibile"":false,""FullNameColumnVisibile"":true,""AffiliationColumnVisibile"":true,""DistanceColumnVisibile"":false,""CategoryColumnVisibile"":true,""GunResultColumnVisibile"":false,""MatResultColumnVisibile"":false,""LastCheckpointNameColumnVisibile"":true,""LastCheckpointTimeColumnVisibile"":true,""CheckPointsColumnVisibile"":false,""TotDistanceColumnVisibile"":false,""FlagColumnVisibile"":true,""ContestantHeaderVisible"":true,""DistanceHeaderVisible"":true,""colwdPlace"":30.0,""colwdBib"":80.0,""colwdAffiliation"":100.0,""colwdCategory"":100.0,""colwdLastCheckpointName"":100.0,""colwdLastCheckpointTime"":120.0,""colwdTotDistance"":100.0,""colwdDistance"":100.0,""colwdMatResult"":120.0,""colwdGunResult"":100.0,""colwdMiddleName"":100.0,""colwdFlag"":60.0}"
        sFile = sFullFilePath & "DP1, Speaker, 1080p, Fullscreen.txt"
        Try
            Using writer As New StreamWriter(sFile)
                writer.Write(sJson)
                writer.Flush()
                writer.Close()
            End Using
        Catch ex As Exception
        End Try


        ' 1080p 2 screens
        'LiveView
        sJson = "{""isConfigPanelExpanded"":false,""isCreated"":true,""CheckpointFilter"":"""",""DistanceFilter"":"""",""IsNetto"":false,""PanelTypeName"":""LiveView"",""PanelName"":""DP2, Live, 1080p, Fullscreen"",""SelectedMonitorName"":""DISPLAY2"",""Fullscreen"":2,""EnableXY"":false,""wndTop"":353.0,""wndLeft"":2622.0,""wndWidth"":800.0,""wndHeight"":600.0,""WndStyle"":0,""wndTopReal"":706.0,""wndLeftReal"":5244.0,""SelectedContestantViewKey"":{""KeyName"":""Compact"",""KeyValue"":""viewContestantCompact""},""FontSize"":30.0,""FontSizeHeader"":45.0,""FontSizeSmall"":21.0,""PlaceColumnVisibile"":false,""BibColumnVisibile"":true,""FirstNameColumnVisibile"":false,""MiddleNameColumnVisibile"":false,""LastNameColumnVisibile"":false,""FullNameColumnVisibile"":true,""AffiliationColumnVisibile"":true,""DistanceColumnVisibile"":false,""CategoryColumnVisibile"":true,""GunResultColumnVisibile"":false,""MatResultColumnVisibile"":false,""LastCheckpointNameColumnVisibile"":true,""LastCheckpointTimeColumnVisibile"":true,""CheckPointsColumnVisibile"":false,""TotDistanceColumnVisibile"":false,""FlagColumnVisibile"":true,""ContestantHeaderVisible"":true,""DistanceHeaderVisible"":true,""colwdPlace"":20.0,""colwdBib"":120.0,""colwdAffiliation"":250.0,""colwdCategory"":250.0,""colwdLastCheckpointName"":250.0,""colwdLastCheckpointTime"":250.0,""colwdTotDistance"":250.0,""colwdDistance"":250.0,""colwdMatResult"":100.0,""colwdGunResult"":100.0,""colwdMiddleName"":100.0,""colwdFlag"":100.0}"
        sFile = sFullFilePath & "DP2, Live, 1080p, Fullscreen.txt"
        Try
            Using writer As New StreamWriter(sFile)
                writer.Write(sJson)
                writer.Flush()
                writer.Close()
            End Using
        Catch ex As Exception
        End Try


        ' 2 Screens on 1080p (canon G7 - led)
        ' Results
        sJson = "{""SelectedDistance"":""10km"",""SelectedCategory"":""All"",""SelectedAffiliation"":""All"",""ListHeader"":""10km - Overall"",""RefreshTime"":30,""SortOn"":0,""SelectedContestantIndex"":6,""RefreshCounter"":26,""isConfigPanelExpanded"":false,""isCreated"":true,""GridVisibility"":0,""PanelTypeName"":""Results"",""PanelName"":""DP2, Results, 1080p, Fullscreen"",""SelectedMonitorName"":""DISPLAY2"",""Fullscreen"":2,""EnableXY"":false,""wndTop"":353.0,""wndLeft"":2622.0,""wndWidth"":800.0,""wndHeight"":600.0,""WndStyle"":0,""wndTopReal"":706.0,""wndLeftReal"":5244.0,""SelectedContestantViewKey"":{""KeyName"":""Compact"",""KeyValue"":""viewContestantCompact""},""FontSize"":30.0,""FontSizeHeader"":45.0,""FontSizeSmall"":21.0,""PlaceColumnVisibile"":true,""BibColumnVisibile"":true,""FirstNameColumnVisibile"":false,""MiddleNameColumnVisibile"":false,""LastNameColumnVisibile"":false,""FullNameColumnVisibile"":true,""AffiliationColumnVisibile"":true,""DistanceColumnVisibile"":false,""CategoryColumnVisibile"":true,""GunResultColumnVisibile"":false,""MatResultColumnVisibile"":false,""LastCheckpointNameColumnVisibile"":true,""LastCheckpointTimeColumnVisibile"":true,""CheckPointsColumnVisibile"":false,""TotDistanceColumnVisibile"":false,""FlagColumnVisibile"":false,""ContestantHeaderVisible"":true,""DistanceHeaderVisible"":true,""colwdPlace"":120.0,""colwdBib"":120.0,""colwdAffiliation"":250.0,""colwdCategory"":250.0,""colwdLastCheckpointName"":250.0,""colwdLastCheckpointTime"":250.0,""colwdTotDistance"":250.0,""colwdDistance"":250.0,""colwdMatResult"":100.0,""colwdGunResult"":100.0,""colwdMiddleName"":100.0,""colwdFlag"":100.0}"
        sFile = sFullFilePath & "DP2, Results, 1080p, Fullscreen.txt"
        Try
            Using writer As New StreamWriter(sFile)
                writer.Write(sJson)
                writer.Flush()
                writer.Close()
            End Using
        Catch ex As Exception
        End Try

        ' TOPN
        sJson = "{""SelectedDistance"":""10km"",""SelectedCategory"":""All"",""ListHeader"":""10km - Overall"",""SelectedAffiliation"":null,""RefreshTime"":10,""SortOn"":0,""RefreshCounter"":2,""TopNCount"":10,""isConfigPanelExpanded"":false,""isCreated"":true,""bOverall"":true,""bAll"":false,""bSelected"":false,""SelectedCategories"":[""All"",""Mannen"",""Vrouwen""],""SelectedFromCategoryList"":null,""SelectedFromSelectedCategoryList"":null,""GridVisibility"":0,""PanelTypeName"":""TopN"",""PanelName"":""DP2, Top10, 1080p, Fullscreen"",""SelectedMonitorName"":""DISPLAY2"",""Fullscreen"":2,""EnableXY"":false,""wndTop"":353.0,""wndLeft"":2622.0,""wndWidth"":1934.0,""wndHeight"":1094.0,""WndStyle"":0,""wndTopReal"":706.0,""wndLeftReal"":5244.0,""SelectedContestantViewKey"":{""KeyName"":""Compact"",""KeyValue"":""viewContestantCompact""},""FontSize"":30.0,""FontSizeHeader"":45.0,""FontSizeSmall"":21.0,""PlaceColumnVisibile"":true,""BibColumnVisibile"":true,""FirstNameColumnVisibile"":false,""MiddleNameColumnVisibile"":false,""LastNameColumnVisibile"":false,""FullNameColumnVisibile"":true,""AffiliationColumnVisibile"":true,""DistanceColumnVisibile"":false,""CategoryColumnVisibile"":true,""GunResultColumnVisibile"":false,""MatResultColumnVisibile"":false,""LastCheckpointNameColumnVisibile"":true,""LastCheckpointTimeColumnVisibile"":true,""CheckPointsColumnVisibile"":false,""TotDistanceColumnVisibile"":false,""FlagColumnVisibile"":true,""ContestantHeaderVisible"":true,""DistanceHeaderVisible"":true,""colwdPlace"":120.0,""colwdBib"":120.0,""colwdAffiliation"":250.0,""colwdCategory"":250.0,""colwdLastCheckpointName"":250.0,""colwdLastCheckpointTime"":250.0,""colwdTotDistance"":250.0,""colwdDistance"":250.0,""colwdMatResult"":100.0,""colwdGunResult"":100.0,""colwdMiddleName"":100.0,""colwdFlag"":100.0}"
        sFile = sFullFilePath & "DP2, Top10, 1080p, Fullscreen.txt"
        Try
            Using writer As New StreamWriter(sFile)
                writer.Write(sJson)
                writer.Flush()
                writer.Close()
            End Using
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' LiveView panel kept outside Screens. ParseContestant and ClearLiveViews walk Screens only,
    ''' so the header and sample rows that point at it never receive or lose live data.
    ''' </summary>
    Public Property DummyMasterPanel As mPanelLiveView


#End Region
End Class
