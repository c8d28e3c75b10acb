' Implements the speaker panel, which shows one distance's contestants as a filtered, ranked grid,
' plus a live feed of recent checkpoint passings. Contestants come either from the parent's local
' list or from a results web service. DoCheck fetches the web-service list into Contestants on a
' countdown, and DoSearch filters and sorts the active source into SearchResult and renumbers
' places. ParseLiveViewItem pushes single updates into LiveView and, when AutoUpdateGrid is on,
' merges them into the grid. After JSON deserialization, InitJSON must run, because only it and
' the Df constructor wire the commands and build the header row.
Imports ColorPickerWPF
Imports Newtonsoft.Json
Imports System.Collections.ObjectModel
Imports System.Linq.Dynamic
Imports RemoteDisplay.wsResults

Partial Public Class mPanelSpeaker
    Inherits panelMasterObject
    Private _SelectedDistance As String

    ''' <summary>
    ''' Changing the distance forces an immediate remote fetch: setting RefreshCounter to 1 makes
    ''' the following DoCheck decrement it to 0 and pass its threshold.
    ''' </summary>
    Public Property SelectedDistance() As String
        Get
            Return _SelectedDistance
        End Get
        Set(ByVal value As String)
            _SelectedDistance = value
            OnPropertyChanged("SelectedDistance")
            RefreshCounter = 1
            Call DoCheck()
        End Set
    End Property

    Private _SelectedCategory As String

    ''' <summary>
    ''' Category, affiliation and sort changes only re-filter data already held through DoSearch;
    ''' they do not start a new fetch.
    ''' </summary>
    Public Property SelectedCategory() As String
        Get
            Return _SelectedCategory
        End Get
        Set(ByVal value As String)
            _SelectedCategory = value
            OnPropertyChanged("SelectedCategory")
            Call DoSearch()
        End Set
    End Property

    Private _SelectedAffiliation As String

    Public Property SelectedAffiliation() As String
        Get
            Return _SelectedAffiliation
        End Get
        Set(ByVal value As String)
            _SelectedAffiliation = value
            OnPropertyChanged("SelectedAffiliation")
            Call DoSearch()
        End Set
    End Property

    ''' <summary>
    ''' Filled only by DoCheck from the web service, and used as the search source when the parent
    ''' is not a local event.
    ''' </summary>
    Private _Contestants As New ObservableCollection(Of mContestantObject)
    <JsonIgnore()>
    Public Property Contestants() As ObservableCollection(Of mContestantObject)
        Get
            Return _Contestants
        End Get
        Set(ByVal value As ObservableCollection(Of mContestantObject))
            _Contestants = value
            OnPropertyChanged("Contestants")
        End Set
    End Property

    Private _SelectedContestant As mContestantObject

    <JsonIgnore()>
    Public Property SelectedContestant() As mContestantObject
        Get
            Return _SelectedContestant
        End Get
        Set(ByVal value As mContestantObject)
            _SelectedContestant = value
            OnPropertyChanged("SelectedContestant")
        End Set
    End Property

    Private _SearchFor As String

    ''' <summary>
    ''' Setting this does not re-run the search; the next DoSearch call picks up the new text.
    ''' </summary>
    Public Property SearchFor() As String
        Get
            Return _SearchFor
        End Get
        Set(ByVal value As String)
            _SearchFor = value
            OnPropertyChanged("SearchFor")
        End Set
    End Property

    ''' <summary>
    ''' Number of DoCheck calls between remote fetches; with 10, nine calls only count down and the
    ''' tenth fetches.
    ''' </summary>
    Private _RefreshTime As Integer = 10

    Public Property RefreshTime() As Integer
        Get
            Return _RefreshTime
        End Get
        Set(ByVal value As Integer)
            _RefreshTime = value
            OnPropertyChanged("RefreshTime")
        End Set
    End Property

    Private _SortOn As ResultSortType = ResultSortType.OnGunResult

    Public Property SortOn() As ResultSortType
        Get
            Return _SortOn
        End Get
        Set(ByVal value As ResultSortType)
            _SortOn = value
            OnPropertyChanged("SortOn")
            Call DoSearch()
        End Set
    End Property

    Private _isConfigPanelExpanded As Boolean = False

    Public Property isConfigPanelExpanded() As Boolean
        Get
            Return _isConfigPanelExpanded
        End Get
        Set(ByVal value As Boolean)
            _isConfigPanelExpanded = value
            OnPropertyChanged("isConfigPanelExpanded")
        End Set
    End Property

    Private _isCreated As Boolean = False

    Public Property isCreated() As Boolean
        Get
            Return _isCreated
        End Get
        Set(ByVal value As Boolean)
            _isCreated = value
            OnPropertyChanged("isCreated")
        End Set
    End Property

    ''' <summary>
    ''' Row of column captions built in the constructors; SetColLength also stores shared column
    ''' widths on it.
    ''' </summary>
    Private _ContestantHeader As mContestantObject

    <JsonIgnore()>
    Public Property ContestantHeader() As mContestantObject
        Get
            Return _ContestantHeader
        End Get
        Set(ByVal value As mContestantObject)
            _ContestantHeader = value
            OnPropertyChanged("ContestantHeader")
        End Set
    End Property

    ''' <summary>
    ''' Holds the query built in DoSearch rather than a materialized list, so each enumeration
    ''' re-runs the filter and sort against the current source collection.
    ''' </summary>
    Private _SearchResult As IEnumerable(Of mContestantObject)

    <JsonIgnore()>
    Public Property SearchResult() As IEnumerable(Of mContestantObject)
        Get
            Return _SearchResult
        End Get
        Set(ByVal value As IEnumerable(Of mContestantObject))
            _SearchResult = value
            OnPropertyChanged("SearchResult")
        End Set
    End Property

    ''' <summary>
    ''' Most recent passings for the selected distance, newest first, capped at the parent's
    ''' MaxLiveViewItems.
    ''' </summary>
    Private _LiveView As New ObservableCollection(Of mContestantObject)
    <JsonIgnore()>
    Public Property LiveView() As ObservableCollection(Of mContestantObject)
        Get
            Return _LiveView
        End Get
        Set(ByVal value As ObservableCollection(Of mContestantObject))
            _LiveView = value
            OnPropertyChanged("LiveView")
        End Set
    End Property

    ''' <summary>
    ''' Countdown toward the next fetch; it raises PropertyChanged so the remaining count can be
    ''' bound.
    ''' </summary>
    Private _RefreshCounter As Integer

    Public Property RefreshCounter() As Integer
        Get
            Return _RefreshCounter
        End Get
        Set(ByVal value As Integer)
            _RefreshCounter = value
            OnPropertyChanged("RefreshCounter")
        End Set
    End Property

    Private _AutoUpdateGrid As Boolean = True

    Public Property AutoUpdateGrid() As Boolean
        Get
            Return _AutoUpdateGrid
        End Get
        Set(ByVal value As Boolean)
            _AutoUpdateGrid = value
            OnPropertyChanged("AutoUpdateGrid")
        End Set
    End Property

    ''' <summary>
    ''' Stores one column width on the header and on every contestant in the parent's
    ''' LocalContestants, so all rows line up. Column names without a matching case are ignored, and
    ''' nothing changes while ContestantHeader is Nothing.
    ''' </summary>
    Public Overrides Sub SetColLength(ColName As String, Length As Double)
        If Not ContestantHeader Is Nothing Then
            Select Case ColName
                Case "colwdFlag"
                    ContestantHeader.colwdFlag = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdFlag = Length
                    Next
                Case "colwdPlace"
                    ContestantHeader.colwdPlace = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdPlace = Length
                    Next
                Case "colwdBib"
                    ContestantHeader.colwdBib = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdBib = Length
                    Next
                Case "colwdAffiliation"
                    ContestantHeader.colwdAffiliation = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdAffiliation = Length
                    Next
                Case "colwdCategory"
                    ContestantHeader.colwdCategory = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdCategory = Length
                    Next
                Case "colwdLastCheckpointName"
                    ContestantHeader.colwdLastCheckpointName = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdLastCheckpointName = Length
                    Next
                Case "colwdLastCheckpointTime"
                    ContestantHeader.colwdLastCheckpointTime = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdLastCheckpointTime = Length
                    Next
                Case "colwdTotDistance"
                    ContestantHeader.colwdTotDistance = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdTotDistance = Length
                    Next
                Case "colwdDistance"
                    ContestantHeader.colwdDistance = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdDistance = Length
                    Next
                Case "colwdGunResult"
                    ContestantHeader.colwdGunResult = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdGunResult = Length
                    Next
                Case "colwdMatResult"
                    ContestantHeader.colwdMatResult = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdMatResult = Length
                    Next
                Case "colwdMiddleName"
                    ContestantHeader.colwdMiddleName = Length
                    For Each cs In MyParent.LocalContestants
                        cs.colwdMiddleName = Length
                    Next
            End Select
        End If
    End Sub

    Public Sub DoSearch()
        If Not MyParent Is Nothing Then
            Dim sSearch As String
            Dim lValues As New List(Of Object)
            sSearch = "Distance=@0"
            lValues.Add(SelectedDistance)
            Dim sSort As String
            sSort = ""
            ' With a blank distance nothing runs, so SearchResult keeps its previous value, which
            ' may be Nothing.
            If Trim(SelectedDistance) <> "" Then
                Select Case SortOn
                    Case ResultSortType.OnMatResult
                        ' Contestants are grouped by state, then the furthest checkpoint comes
                        ' first, and within the same checkpoint the faster result ranks higher,
                        ' with the checkpoint time as tie-breaker.
                        sSort = "ContestantState, LastCheckpointIndex descending, MatResult, LastCheckpointTime"

                    Case ResultSortType.OnBib
                        sSort = "BibNumber"
                    Case Else
                        sSort = "ContestantState, LastCheckpointIndex descending, GunResult, LastCheckpointTime"

                End Select
                If SearchFor <> "" Then
                    If IsNumeric(SearchFor) Then
                        sSearch = sSearch & " And BibNumber=@" & lValues.Count
                        lValues.Add(CInt(SearchFor))
                    Else
                        sSearch = sSearch & " And FullName.ToLower().Contains(@" & lValues.Count & ")"
                        lValues.Add(SearchFor.ToLower)
                    End If
                End If


                ' "All" and an empty selection both mean no filter on this field.
                If SelectedCategory <> "" And SelectedCategory <> "All" Then
                    sSearch = sSearch & " And Category=@" & lValues.Count
                    lValues.Add(SelectedCategory)
                End If
                If SelectedAffiliation <> "" And SelectedAffiliation <> "All" Then
                    sSearch = sSearch & " And Affiliation=@" & lValues.Count
                    lValues.Add(SelectedAffiliation)
                End If

                ' Local events query the parent's shared LocalContestants; remote events query
                ' this panel's own downloaded Contestants.
                If MyParent.isLocalEvent Then
                    SearchResult = MyParent.LocalContestants.AsQueryable.Where(sSearch, lValues.ToArray()).OrderBy(sSort)
                Else
                    SearchResult = Contestants.AsQueryable.Where(sSearch, lValues.ToArray()).OrderBy(sSort)
                End If

                ' Enumerating the query here runs it and writes a 1-based Place onto each
                ' contestant object in sorted order. With three matches, places become 1, 2, 3,
                ' whichever sort is active.
                Dim iPlace As Integer
                iPlace = 1
                For Each cs In SearchResult
                    cs.Place = iPlace
                    cs.MyMasterPanel = Me
                    iPlace = iPlace + 1
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' The copy is flagged as created and handed to the parent's Screens collection.
    ''' </summary>
    Private Sub CreateScreen()
        Dim newScreen As mPanelSpeaker = Clone()
        newScreen.isCreated = True
        MyParent.Screens.Add(newScreen)
    End Sub

    ''' <summary>
    ''' wndLeft and wndTop are offsets within the selected monitor's working area. They are
    ''' converted to desktop coordinates by adding that area's origin, so a left of 100 on a monitor
    ''' starting at 1920 opens at 2020.
    ''' </summary>
    Private Sub AddWindow()
        Dim wnAPclientScreen As New frmPanelSpeaker
        wnAPclientScreen.Left = wndLeft + SelectedMonitor.MyMonitor.WorkingArea.Left
        wnAPclientScreen.Top = wndTop + SelectedMonitor.MyMonitor.WorkingArea.Top
        ' The window binds directly to this panel, so every window opened here shows the same live
        ' data.
        wnAPclientScreen.DataContext = Me
        MyScreens.Add(wnAPclientScreen)
        wnAPclientScreen.Show()
    End Sub

    Public Sub OpenPanel()
        isConfigPanelExpanded = True
    End Sub

    Private Sub ClosePanel()
        isConfigPanelExpanded = False
    End Sub

    ''' <summary>
    ''' Only passings on the selected distance are kept. The feed gets its own clone carrying this
    ''' panel's column widths so it lines up with the grid. Because exactly one item is inserted per
    ''' call, removing a single item from the end keeps the list at the cap.
    ''' </summary>
    Public Sub ParseLiveViewItem(cs As mContestantObject)
        If cs.Distance = SelectedDistance Then
            Dim csNew As mContestantObject
            csNew = cs.Clone
            csNew.MyMasterPanel = Me
            csNew.colwdAffiliation = colwdAffiliation
            csNew.colwdCategory = colwdCategory
            csNew.colwdDistance = colwdDistance
            csNew.colwdGunResult = colwdGunResult
            csNew.colwdLastCheckpointName = colwdLastCheckpointName
            csNew.colwdLastCheckpointTime = colwdLastCheckpointTime
            csNew.colwdMatResult = colwdMatResult
            csNew.colwdMiddleName = colwdMiddleName
            csNew.colwdPlace = colwdPlace
            csNew.colwdTotDistance = colwdTotDistance
            csNew.colwdBib = colwdBib
            csNew.colwdFlag = colwdFlag
            LiveView.Insert(0, csNew)
            If LiveView.Count > MyParent.MaxLiveViewItems Then
                LiveView.RemoveAt(LiveView.Count - 1)
            End If
            If AutoUpdateGrid Then
                ' The grid receives a separate clone, so merging into the grid row never shares an
                ' object with the LiveView entry.
                Call MergeLiveViewDataTogrid(cs.Clone)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the grid row with the same bib number, checking at most the first match. The search
    ''' is then re-run so the changed row moves to its new rank and places are renumbered. A bib not
    ''' already in the current results is not added.
    ''' </summary>
    Private Sub MergeLiveViewDataTogrid(cs As mContestantObject)
        Dim bFound As Boolean
        bFound = False

        For Each c In SearchResult
            If cs.BibNumber = c.BibNumber Then
                bFound = True
                c.Merge(cs)
                Exit For
            End If
        Next
        If bFound Then
            Call DoSearch()
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh panel through the Df constructor, so it starts with default filters, widths
    ''' and a new header. Only display and window settings are then copied over; the selected
    ''' distance, category, affiliation and search text are not. The window list is copied item by
    ''' item, so both panels refer to the same window objects. SetContPlate is called after
    ''' SelectedContestantViewKey is assigned, so it sees the copied key.
    ''' </summary>
    Public Function Clone() As mPanelSpeaker
        Dim nuScreen As New mPanelSpeaker(MyParent)
        nuScreen.PanelName = PanelName
        nuScreen.SelectedContestantView = SelectedContestantView
        nuScreen.isConfigPanelExpanded = isConfigPanelExpanded
        nuScreen.isCreated = isCreated
        nuScreen.FontSize = FontSize
        nuScreen.PlaceColumnVisibile = PlaceColumnVisibile
        nuScreen.BibColumnVisibile = BibColumnVisibile
        nuScreen.FirstNameColumnVisibile = FirstNameColumnVisibile
        nuScreen.MiddleNameColumnVisibile = MiddleNameColumnVisibile
        nuScreen.LastNameColumnVisibile = LastNameColumnVisibile
        nuScreen.FullNameColumnVisibile = FullNameColumnVisibile
        nuScreen.AffiliationColumnVisibile = AffiliationColumnVisibile
        nuScreen.CategoryColumnVisibile = CategoryColumnVisibile
        nuScreen.GunResultColumnVisibile = GunResultColumnVisibile
        nuScreen.MatResultColumnVisibile = MatResultColumnVisibile
        nuScreen.LastCheckpointNameColumnVisibile = LastCheckpointNameColumnVisibile
        nuScreen.LastCheckpointTimeColumnVisibile = LastCheckpointTimeColumnVisibile
        nuScreen.CheckPointsColumnVisibile = CheckPointsColumnVisibile
        nuScreen.TotDistanceColumnVisibile = TotDistanceColumnVisibile
        nuScreen.DistanceColumnVisibile = DistanceColumnVisibile
        nuScreen.FlagColumnVisibile = FlagColumnVisibile
        nuScreen.ContestantHeaderVisible = ContestantHeaderVisible
        nuScreen.DistanceHeaderVisible = DistanceHeaderVisible
        nuScreen.SelectedMonitor = SelectedMonitor
        nuScreen.wndHeight = wndHeight
        nuScreen.wndLeft = wndLeft
        nuScreen.wndTop = wndTop
        nuScreen.wndWidth = wndWidth
        nuScreen.WndStyle = WndStyle
        nuScreen.Fullscreen = Fullscreen
        nuScreen.SelectedContestantViewKey = SelectedContestantViewKey
        nuScreen.SetContPlate()
        For Each screen In MyScreens
            nuScreen.MyScreens.Add(screen)
        Next
        Return nuScreen
    End Function

    ''' <summary>
    ''' The command objects are excluded from JSON and are rebuilt by WireupCommands after creation
    ''' or deserialization.
    ''' </summary>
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
    Public Property DoGoSearch As DoGoSearchCommand

    ''' <summary>
    ''' Each command receives this panel as its target; both initialization paths call this before
    ''' anything can bind to the commands.
    ''' </summary>
    Private Sub WireupCommands()
        DoAddWindow = New DoAddWindowCommand(Me)
        DoSaveScreen = New DoSaveScreenCommand(Me)
        DoOpenSettingsPanel = New DoOpenSettingsPanelCommand(Me)
        DoCloseSettinsPanel = New DoCloseSettinsPanelCommand(Me)
        DoOpenConfigScreen = New DoOpenConfigScreenCommand(Me)
        DoGoSearch = New DoGoSearchCommand(Me)
    End Sub

    ''' <summary>
    ''' Used only by the JSON deserializer; it leaves commands and the header unset until InitJSON
    ''' is called.
    ''' </summary>
    <JsonConstructor>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Order matters here: the header and commands must exist before SelectedDistance is set,
    ''' because its setter triggers DoCheck and the searches. Whenever the parent has at least one
    ''' distance, the first category and affiliation entries are assumed to exist as well. A parent
    ''' without distances leaves the selections empty, so the final DoSearch does nothing.
    ''' </summary>
    Public Sub New(Df As vmRemoteDisplay)
        MyBase.New(Df)
        MyMasterPanel = Me
        Me.PanelTypeName = "Speaker"
        WireupCommands()
        Me.ContestantHeader = New mContestantObject(MyParent)
        Me.ContestantHeader.MyMasterPanel = Me
        Me.ContestantHeader.BibNumberString = "Bib"
        Me.ContestantHeader.PlaceString = "Pl."
        Me.ContestantHeader.FullName = "Name"
        Me.ContestantHeader.Affiliation = "Affiliation"
        Me.ContestantHeader.Category = "Category"
        Me.ContestantHeader.Distance = "Distance"
        Me.ContestantHeader.GunResult = "Gunresult"
        Me.ContestantHeader.LastCheckpointName = "Checkpoint"
        Me.ContestantHeader.LastCheckpointTime = "Result"
        Me.ContestantHeader.TotalDistanceString = "Tot. Dist."
        If Not MyParent.ListDistances Is Nothing Then
            If MyParent.ListDistances.Count > 0 Then
                SelectedDistance = MyParent.ListDistances.Item(0)
                SelectedCategory = MyParent.ListCategories.Item(0)
                SelectedAffiliation = MyParent.ListAffiliations.Item(0)
            End If
        End If
        SortOn = ResultSortType.OnGunResult
        FontSize = 25
        colwdPlace = 30
        colwdBib = 80
        colwdAffiliation = 100

        colwdLastCheckpointTime = 120
        colwdMatResult = 120
        colwdFlag = 60
        FlagColumnVisibile = True

        LastCheckpointTimeColumnVisibile = True
        LastCheckpointNameColumnVisibile = True
        colwdCategory = 100

        DoSearch()
    End Sub

    ''' <summary>
    ''' Repeats the Df constructor's setup on a deserialized panel. The first distance, category and
    ''' affiliation, the gun-result sort, the font size and the listed column widths are reassigned
    ''' here, replacing whatever values the deserializer put in those properties.
    ''' </summary>
    Public Overrides Sub InitJSON(DF As vmRemoteDisplay)
        MyBase.InitJSONmaster(DF)
        MyMasterPanel = Me
        Me.PanelTypeName = "Speaker"
        WireupCommands()
        Me.ContestantHeader = New mContestantObject(MyParent)
        Me.ContestantHeader.MyMasterPanel = Me
        Me.ContestantHeader.BibNumberString = "Bib"
        Me.ContestantHeader.PlaceString = "Pl."
        Me.ContestantHeader.FullName = "Name"
        Me.ContestantHeader.Affiliation = "Affiliation"
        Me.ContestantHeader.Category = "Category"
        Me.ContestantHeader.Distance = "Distance"
        Me.ContestantHeader.GunResult = "Gunresult"
        Me.ContestantHeader.LastCheckpointName = "Checkpoint"
        Me.ContestantHeader.LastCheckpointTime = "Result"
        Me.ContestantHeader.TotalDistanceString = "Tot. Dist."
        If Not MyParent.ListDistances Is Nothing Then
            If MyParent.ListDistances.Count > 0 Then
                SelectedDistance = MyParent.ListDistances.Item(0)
                SelectedCategory = MyParent.ListCategories.Item(0)
                SelectedAffiliation = MyParent.ListAffiliations.Item(0)
            End If
        End If
        SortOn = ResultSortType.OnGunResult
        FontSize = 25
        colwdPlace = 30
        colwdBib = 80
        colwdAffiliation = 100

        colwdLastCheckpointTime = 120
        colwdMatResult = 120
        colwdFlag = 60
        FlagColumnVisibile = True

        LastCheckpointTimeColumnVisibile = True
        LastCheckpointNameColumnVisibile = True
        colwdCategory = 100

        DoSearch()
    End Sub


    ''' <summary>
    ''' Each call counts down once, and only when the counter reaches zero or below does it reset to
    ''' RefreshTime and query the web service. Contestants is cleared only after the awaited call
    ''' returns, so the previous list stays in place while the request is pending. If the call
    ''' throws, the client is aborted and the old list is kept. DoSearch runs in both cases.
    ''' </summary>
    Public Overrides Async Sub DoCheck()
        RefreshCounter = RefreshCounter - 1
        If RefreshCounter <= 0 Then
            RefreshCounter = RefreshTime
            Dim client As New wsResults.MyResultWebserviceClient
            Try
                Dim result() As wsResults.ContestantObject = Await client.GetResultsAsync(MyParent.SelectedEventID, SortOn, SelectedDistance, Trim(SelectedCategory), Trim(SelectedAffiliation))
                Contestants.Clear()
                For Each cs In result
                    ' Each downloaded record is wrapped for this panel and given the panel's
                    ' current column widths, so fresh rows match the header layout.
                    Dim csLocal As New mContestantObject(MyParent, Me, cs)
                    csLocal.colwdAffiliation = colwdAffiliation
                    csLocal.colwdCategory = colwdCategory
                    csLocal.colwdDistance = colwdDistance
                    csLocal.colwdGunResult = colwdGunResult
                    csLocal.colwdLastCheckpointName = colwdLastCheckpointName
                    csLocal.colwdLastCheckpointTime = colwdLastCheckpointTime
                    csLocal.colwdMatResult = colwdMatResult
                    csLocal.colwdMiddleName = colwdMiddleName
                    csLocal.colwdPlace = colwdPlace
                    csLocal.colwdTotDistance = colwdTotDistance
                    csLocal.colwdBib = colwdBib
                    csLocal.colwdFlag = colwdFlag
                    csLocal.MyMasterPanel = Me
                    Contestants.Add(csLocal)
                Next
                client.Close()
            Catch ex As Exception
                client.Abort()
            End Try
            DoSearch()
        End If
    End Sub

End Class
