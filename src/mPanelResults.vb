' Holds the settings and live rows of one results board panel and feeds the windows that show it.
' Each call to DoCheck moves the highlighted row one step down Contestants. Every RefreshTime
' calls, it rebuilds Contestants either from the results web service or from the parent's local
' contestant list, and stamps each row with the panel's column widths. ContestantHeader is a
' contestant object whose text fields hold column titles, and SetColLength keeps its widths equal
' to the rows' widths. Commands built in WireupCommands lead to SelectFile, SelectColorForBorder,
' ClearBrush and the panel open and close methods, which update the brush and color properties. A
' panel comes either from the vmRemoteDisplay constructor, or from the parameterless JSON
' constructor followed by InitJSON, which restores what the JSON reader leaves unset.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class mPanelResults
    Inherits panelMasterObject

    ''' <summary>
    ''' Background stretch modes, with the values of System.Windows.Media.Stretch; they double as
    ''' the indexes of ImageStrechList.
    ''' </summary>
    Public Enum ImageStretch
        None = 0
        Fill = 1
        Uniform = 2
        UniformToFill = 3
    End Enum

    ''' <summary>
    ''' Distance filter. It is sent as stored to the web service, compared for equality with each
    ''' local contestant's Distance, and used as the first part of ListHeader.
    ''' </summary>
    Dim _SelectedDistance As String
    Public Property SelectedDistance() As String
        Get
            Return _SelectedDistance
        End Get
        Set(ByVal value As String)
            _SelectedDistance = value
            OnPropertyChanged("SelectedDistance")
        End Set
    End Property

    ''' <summary>
    ''' Category filter. ListHeader shows the value All as Overall. The value is trimmed before it
    ''' goes to the web service, and the local branch of DoCheck does not filter on it.
    ''' </summary>
    Dim _SelectedCategory As String
    Public Property SelectedCategory() As String
        Get
            Return _SelectedCategory
        End Get
        Set(ByVal value As String)
            _SelectedCategory = value
            OnPropertyChanged("SelectedCategory")
        End Set
    End Property

    ''' <summary>
    ''' Affiliation filter. It is trimmed before it goes to the web service and is not applied to
    ''' local results. ListHeader leaves it out when it is All.
    ''' </summary>
    Dim _SelectedAffiliation As String
    Public Property SelectedAffiliation() As String
        Get
            Return _SelectedAffiliation
        End Get
        Set(ByVal value As String)
            _SelectedAffiliation = value
            OnPropertyChanged("SelectedAffiliation")
        End Set
    End Property
    ''' <summary>
    ''' Builds the caption from the trimmed filters. For example, distance 10K, category All and
    ''' affiliation Club give "10K - Overall - Club", while category M40 with affiliation All gives
    ''' "10K - M40".
    ''' </summary>
    Public ReadOnly Property ListHeader() As String
        Get
            Dim tmp As String = Trim(SelectedDistance)
            If Trim(SelectedCategory) = "All" Then
                tmp &= " - Overall"
            Else
                tmp &= " - " & Trim(SelectedCategory)
            End If
            If Trim(SelectedAffiliation) <> "All" Then
                tmp &= " - " & Trim(SelectedAffiliation)
            End If

            Return tmp
        End Get
    End Property

    ''' <summary>
    ''' Number of DoCheck calls between reloads of Contestants. DoCheck copies it into
    ''' RefreshCounter after each reload, so with the default of 10 the list is rebuilt on every
    ''' tenth call.
    ''' </summary>
    Dim _RefreshTime As Integer = 10
    Public Property RefreshTime() As Integer
        Get
            Return _RefreshTime
        End Get
        Set(ByVal value As Integer)
            _RefreshTime = value
            OnPropertyChanged("RefreshTime")
        End Set
    End Property

    ''' <summary>
    ''' Sort order passed to the results service. For local events, DoCheck maps OnMatResult and
    ''' OnBib to their own orderings and maps any other value to the gun-result ordering.
    ''' </summary>
    Dim _SortOn As wsResults.ResultSortType = wsResults.ResultSortType.OnGunResult
    Public Property SortOn() As wsResults.ResultSortType
        Get
            Return _SortOn
        End Get
        Set(ByVal value As wsResults.ResultSortType)
            _SortOn = value
            OnPropertyChanged("SortOn")
        End Set
    End Property

    ''' <summary>
    ''' Rows shown on the board. They are not saved to JSON. DoCheck clears and refills this same
    ''' collection instead of assigning a new one, so bindings keep the instance they hold.
    ''' </summary>
    Dim _Contestants As New ObservableCollection(Of mContestantObject)
    <JsonIgnoreAttribute>
    Public Property Contestants As ObservableCollection(Of mContestantObject)
        Get
            Return _Contestants
        End Get
        Set(ByVal value As ObservableCollection(Of mContestantObject))
            _Contestants = value
            OnPropertyChanged("Contestants")
        End Set
    End Property

    ''' <summary>
    ''' Row currently highlighted. DoCheck sets it to Contestants(SelectedContestantIndex) on each
    ''' call, or to Nothing when the list is empty.
    ''' </summary>
    Dim _SelectedContestant As mContestantObject
    ''' <summary>
    ''' Position of the highlight, or -1 when there are no rows. Unlike SelectedContestant, it is
    ''' not marked JsonIgnore.
    ''' </summary>
    Dim _SelectedContestantIndex As Integer = 0
    <JsonIgnoreAttribute>
    Public Property SelectedContestant As mContestantObject
        Get
            Return _SelectedContestant
        End Get
        Set(ByVal value As mContestantObject)
            _SelectedContestant = value
            OnPropertyChanged("SelectedContestant")
        End Set
    End Property

    Public Property SelectedContestantIndex As Integer
        Get
            Return _SelectedContestantIndex
        End Get
        Set(value As Integer)
            _SelectedContestantIndex = value
            OnPropertyChanged("SelectedContestantIndex")
        End Set
    End Property

    ''' <summary>
    ''' Header row: an mContestantObject whose text fields carry column titles. Both the display
    ''' constructor and InitJSON recreate it, so it is not saved.
    ''' </summary>
    <JsonIgnoreAttribute>
    Public Property ContestantHeader As mContestantObject
        Get
            Return _ContestantHeader
        End Get
        Set(value As mContestantObject)
            _ContestantHeader = value
            OnPropertyChanged("ContestantHeader")
        End Set
    End Property

    ''' <summary>
    ''' Drops by one on each DoCheck call, and a reload happens once it reaches zero or below. It
    ''' starts at 0, so the first call drops it to -1 and loads at once.
    ''' </summary>
    Dim _RefreshCounter As Integer
    Public Property RefreshCounter() As Integer
        Get
            Return _RefreshCounter
        End Get
        Set(ByVal value As Integer)
            _RefreshCounter = value
            OnPropertyChanged("RefreshCounter")
        End Set
    End Property

    ''' <summary>
    ''' Collapsed while DoCheck rebuilds the list from the web service, then set back to Visible
    ''' after either branch.
    ''' </summary>
    Dim _GridVisibility As Visibility = Visibility.Visible
    Public Property GridVisibility() As Visibility
        Get
            Return _GridVisibility
        End Get
        Set(ByVal value As Visibility)
            _GridVisibility = value
            OnPropertyChanged("GridVisibility")
        End Set
    End Property

    Dim _isConfigPanelExpanded As Boolean = False
    Public Property isConfigPanelExpanded() As Boolean
        Get
            Return _isConfigPanelExpanded
        End Get
        Set(ByVal value As Boolean)
            _isConfigPanelExpanded = value
            OnPropertyChanged("isConfigPanelExpanded")
        End Set
    End Property

    ''' <summary>
    ''' Set to True on the copies that CreateScreen adds to the parent's Screens. Clone copies it.
    ''' </summary>
    Dim _isCreated As Boolean = False
    Public Property isCreated() As Boolean
        Get
            Return _isCreated
        End Get
        Set(ByVal value As Boolean)
            _isCreated = value
            OnPropertyChanged("isCreated")
        End Set
    End Property

    Dim _MyForm As frmPanelResults

    ''' <summary>
    ''' Applies one column width to the header row and to every current row so the titles and the
    ''' data columns line up. An unknown column name, or a header that is Nothing, changes nothing.
    ''' Rows created by a later reload take their widths from the panel's colwd values in DoCheck.
    ''' </summary>
    Public Overrides Sub SetColLength(ColName As String, Length As Double)
        If ContestantHeader Is Nothing = False Then
            Select Case ColName
                Case "colwdFlag"
                    ContestantHeader.colwdFlag = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdFlag = Length
                    Next
                Case "colwdPlace"
                    ContestantHeader.colwdPlace = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdPlace = Length
                    Next
                Case "colwdBib"
                    ContestantHeader.colwdBib = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdBib = Length
                    Next
                Case "colwdAffiliation"
                    ContestantHeader.colwdAffiliation = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdAffiliation = Length
                    Next
                Case "colwdCategory"
                    ContestantHeader.colwdCategory = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdCategory = Length
                    Next
                Case "colwdLastCheckpointName"
                    ContestantHeader.colwdLastCheckpointName = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdLastCheckpointName = Length
                    Next
                Case "colwdLastCheckpointTime"
                    ContestantHeader.colwdLastCheckpointTime = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdLastCheckpointTime = Length
                    Next
                Case "colwdTotDistance"
                    ContestantHeader.colwdTotDistance = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdTotDistance = Length
                    Next
                Case "colwdDistance"
                    ContestantHeader.colwdDistance = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdDistance = Length
                    Next
                Case "colwdGunResult"
                    ContestantHeader.colwdGunResult = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdGunResult = Length
                    Next
                Case "colwdMatResult"
                    ContestantHeader.colwdMatResult = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdMatResult = Length
                    Next
                Case "colwdMiddleName"
                    ContestantHeader.colwdMiddleName = Length
                    For Each tmpEnt In Contestants
                        tmpEnt.colwdMiddleName = Length
                    Next
            End Select
        End If
    End Sub

    Dim _ContestantHeader As mContestantObject
    ''' <summary>
    ''' Saves a copy of this panel into the parent's Screens, marked as created. The copy is made
    ''' through Clone, so it gets its own header row and commands but shares brushes and the stretch
    ''' list with this panel.
    ''' </summary>
    Private Sub CreateScreen()
        Dim tmpnc As mPanelResults = Me.Clone
        tmpnc.isCreated = True
        MyParent.Screens.Add(tmpnc)
    End Sub

    ''' <summary>
    ''' Opens a new results window bound to this panel. wndLeft and wndTop are offsets inside the
    ''' chosen monitor's working area: wndLeft 100 on a working area that starts at 1920 puts the
    ''' window at 2020. The window is kept in MyScreens, which Clone copies.
    ''' </summary>
    Private Sub AddWindow()
        Dim tmpWnd As New frmPanelResults
        tmpWnd.Left = wndLeft + SelectedMonitor.MyMonitor.WorkingArea.Left
        tmpWnd.Top = wndTop + SelectedMonitor.MyMonitor.WorkingArea.Top
        tmpWnd.DataContext = Me
        MyScreens.Add(tmpWnd)
        tmpWnd.Show()
    End Sub

    ''' <summary>
    ''' Used by the JSON reader. It only builds the stretch list; the commands, the header row and
    ''' the brush rebuild come from InitJSON, which must run after deserialization and before the
    ''' panel is used.
    ''' </summary>
    <JsonConstructor>
    Public Sub New()
        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", ImageStretch.None))
        ImageStrechList.Add(New mKeyPair("Fill", ImageStretch.Fill))
        ImageStrechList.Add(New mKeyPair("Uniform", ImageStretch.Uniform))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", ImageStretch.UniformToFill))
    End Sub

    ''' <summary>
    ''' Creates a new panel for the given display. The header row is built after MyBase.New(Df) and
    ''' reads MyParent. The stretch list must exist before its first entry, None, becomes the
    ''' default selection.
    ''' </summary>
    Public Sub New(Df As vmRemoteDisplay)
        MyBase.New(Df)

        PanelTypeName = "Results"

        MyMasterPanel = Me

        Call WireupCommands()

        ' The starting brushes come from application resources, which replace the field defaults
        ' further down.
        _MyBackgroundBrush = CType(My.Application.Resources("MainBackgroundBrush"), LinearGradientBrush)
        _MyBorderBursh = CType(My.Application.Resources("MainBorderBrush"), SolidColorBrush)
        _MyBorderThickness = My.Application.Resources("MainBorderThickness")
        ' Header labels. The leading space in " Name" is part of the title as it is shown.
        ContestantHeader = New mContestantObject(MyParent)
        ContestantHeader.MyMasterPanel = Me
        ContestantHeader.BibNumberString = "Bib"
        ContestantHeader.PlaceString = "Pl."
        ContestantHeader.FullName = " Name"
        ContestantHeader.Affiliation = "Affiliation"
        ContestantHeader.Category = "Category"
        ContestantHeader.Distance = "Distance"
        ContestantHeader.GunResult = "Gunresult"
        ContestantHeader.LastCheckpointName = "Checkpoint"
        ContestantHeader.LastCheckpointTime = "Result"
        ContestantHeader.TotalDistanceString = "Tot. Dist."

        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", ImageStretch.None))
        ImageStrechList.Add(New mKeyPair("Fill", ImageStretch.Fill))
        ImageStrechList.Add(New mKeyPair("Uniform", ImageStretch.Uniform))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", ImageStretch.UniformToFill))
        SelectedBackgroundStretch = ImageStrechList(0)
    End Sub

    ''' <summary>
    ''' Completes a panel made by the JSON constructor: it rewires the commands, rebuilds the header
    ''' row and the stretch list, and restores the background brush, which is not serialized.
    ''' </summary>
    Public Overrides Sub InitJSON(DF As vmRemoteDisplay)
        InitJSONmaster(DF)

        PanelTypeName = "Results"

        MyMasterPanel = Me

        Call WireupCommands()

        ContestantHeader = New mContestantObject(MyParent)
        ContestantHeader.MyMasterPanel = Me
        ContestantHeader.BibNumberString = "Bib"
        ContestantHeader.PlaceString = "Pl."
        ContestantHeader.FullName = " Name"
        ContestantHeader.Affiliation = "Affiliation"
        ContestantHeader.Category = "Category"
        ContestantHeader.Distance = "Distance"
        ContestantHeader.GunResult = "Gunresult"
        ContestantHeader.LastCheckpointName = "Checkpoint"
        ContestantHeader.LastCheckpointTime = "Result"
        ContestantHeader.TotalDistanceString = "Tot. Dist."

        ImageStrechList = New List(Of mKeyPair)
        ImageStrechList.Add(New mKeyPair("None", ImageStretch.None))
        ImageStrechList.Add(New mKeyPair("Fill", ImageStretch.Fill))
        ImageStrechList.Add(New mKeyPair("Uniform", ImageStretch.Uniform))
        ImageStrechList.Add(New mKeyPair("Uniform to Fill", ImageStretch.UniformToFill))

        ' The deserialized selection is a separate object, so it is swapped for the list entry at
        ' its KeyValue. This works because the ImageStretch values 0 to 3 match the list
        ' positions: a saved Uniform (2) maps to ImageStrechList(2).
        If SelectedBackgroundStretch Is Nothing = False Then
            SelectedBackgroundStretch = ImageStrechList(SelectedBackgroundStretch.KeyValue)
        End If
        ' MyBackgroundBrush is not serialized. It is rebuilt here only when the saved image file
        ' exists. Otherwise it keeps whatever value it had after deserialization.
        ' A GIF is shown by its own element, so it clears the brush as choosing it does.
        If File.Exists(Trim(BackgroundImageFile)) Then
            If Path.GetExtension(BackgroundImageFile).ToUpper = ".GIF" Then MyBackgroundBrush = Nothing Else MyBackgroundBrush = New ImageBrush(New BitmapImage(New Uri(BackgroundImageFile)))
        End If

        ' Called last, after the header row has been recreated above.
        ResetColWidthsForJSON()
    End Sub

    ''' <summary>
    ''' Called repeatedly. Each call advances the highlight and, when RefreshCounter runs out,
    ''' reloads the rows and restarts the countdown. Because it is an Async Sub, it returns to its
    ''' caller at the Await, and callers cannot wait for a reload to finish.
    ''' </summary>
    Public Overrides Async Sub DoCheck()
        RefreshCounter -= 1
        If Contestants.Count > 0 Then
            ' When nothing is selected, the highlight restarts at the first row.
            If SelectedContestant Is Nothing Then
                SelectedContestantIndex = 0
            Else
                ' The highlight wraps from the last row back to the first, also when a reload
                ' made the list shorter than the index. Selecting happens before any reload, so on
                ' a reload tick the highlighted row is from the list being replaced.
                If SelectedContestantIndex >= Contestants.Count - 1 Then
                    ' With 3 rows the index runs 0, 1, 2, 0. If a reload shortened the list from 5
                    ' rows to 3 while the index was 4, the next call also restarts at 0.
                    SelectedContestantIndex = 0
                Else
                    SelectedContestantIndex += 1
                End If
            End If
            SelectedContestant = Contestants(SelectedContestantIndex)
        Else
            ' An empty list leaves no highlight, and -1 marks that state.
            SelectedContestantIndex = -1
            SelectedContestant = Nothing
        End If

        Dim s As mContestantObject = SelectedContestant
        If RefreshCounter <= 0 Then

            ' Remote events query the results service with all three filters. Local events sort
            ' the parent's LocalContestants in memory.
            If MyParent.isLocalEvent = False Then
                Dim rc As New wsResults.MyResultWebserviceClient
                Try
                    ' Category and affiliation are trimmed here; distance is passed as stored.
                    ' Nothing is cleared until the awaited call returns, so the old rows stay in
                    ' the collection while it runs.
                    Dim tmp As wsResults.ContestantObject() = Await rc.GetResultsAsync(MyParent.SelectedEventID, SortOn, SelectedDistance, Trim(SelectedCategory), Trim(SelectedAffiliation))
                    GridVisibility = Visibility.Collapsed
                    ' The same collection is refilled, and each row gets the panel's column widths
                    ' so it lines up with the header.
                    Contestants.Clear()
                    For Each tmpent In tmp

                        Dim tmpco As New mContestantObject(MyParent, Me, tmpent)
                        tmpco.colwdAffiliation = colwdAffiliation
                        tmpco.colwdCategory = colwdCategory
                        tmpco.colwdDistance = colwdDistance
                        tmpco.colwdGunResult = colwdGunResult
                        tmpco.colwdLastCheckpointName = colwdLastCheckpointName
                        tmpco.colwdLastCheckpointTime = colwdLastCheckpointTime
                        tmpco.colwdMatResult = colwdMatResult
                        tmpco.colwdMiddleName = colwdMiddleName
                        tmpco.colwdPlace = colwdPlace
                        tmpco.colwdTotDistance = colwdTotDistance
                        tmpco.colwdBib = colwdBib
                        tmpco.colwdFlag = colwdFlag
                        Contestants.Add(tmpco)
                    Next
                    ' Close ends the client normally after a successful read.
                    rc.Close()
                Catch ex As Exception
                    ' Any failure aborts the client, and the exception goes no further.
                    ' Contestants keeps whatever it held when the exception occurred, and the next
                    ' reload waits another RefreshTime calls.
                    rc.Abort()
                End Try
            Else
                Dim tmpCont As IEnumerable(Of mContestantObject)
                ' The local ranking puts the furthest checkpoint first, then the lower result,
                ' then the earlier checkpoint time. For example, a runner at checkpoint 4 with
                ' 1:20 outranks one at checkpoint 3 with 1:10. Only distance filters the local
                ' list.
                Select Case SortOn
                    Case wsResults.ResultSortType.OnMatResult
                        tmpCont = (From x In MyParent.LocalContestants Where x.Distance = SelectedDistance Order By x.LastCheckpointIndex Descending, x.MatResult, x.LastCheckpointTime Select x)
                    Case wsResults.ResultSortType.OnBib
                        ' Bib order ignores progress entirely, yet the places below are still
                        ' numbered 1, 2, 3 in that order.
                        tmpCont = (From x In MyParent.LocalContestants Where x.Distance = SelectedDistance Order By x.BibNumber Select x)
                    Case Else
                        tmpCont = (From x In MyParent.LocalContestants Where x.Distance = SelectedDistance Order By x.LastCheckpointIndex Descending, x.GunResult, x.LastCheckpointTime Select x)
                End Select

                ' Places are numbered by position after sorting, starting at 1. They are set on
                ' the object returned by Clone, not on the entry in LocalContestants.
                Dim tmpctr As Integer = 1
                Contestants.Clear()
                For Each tmpentlist In tmpCont
                    Dim tmpent As mContestantObject = tmpentlist.Clone
                    tmpent.Place = tmpctr
                    tmpent.PlaceString = tmpctr
                    ' The copy is attached to this panel as its master, as the header row is.
                    tmpent.MyMasterPanel = Me
                    tmpent.colwdAffiliation = colwdAffiliation
                    tmpent.colwdCategory = colwdCategory
                    tmpent.colwdDistance = colwdDistance
                    tmpent.colwdGunResult = colwdGunResult
                    tmpent.colwdLastCheckpointName = colwdLastCheckpointName
                    tmpent.colwdLastCheckpointTime = colwdLastCheckpointTime
                    tmpent.colwdMatResult = colwdMatResult
                    tmpent.colwdMiddleName = colwdMiddleName
                    tmpent.colwdPlace = colwdPlace
                    tmpent.colwdTotDistance = colwdTotDistance
                    tmpent.colwdBib = colwdBib
                    tmpent.colwdFlag = colwdFlag
                    Contestants.Add(tmpent)
                    tmpctr += 1
                Next
            End If

            ' Reached after either branch, including a failed service call.
            GridVisibility = Visibility.Visible

            ' Restarts the countdown. A RefreshTime of 0 or less makes every call reload.
            RefreshCounter = RefreshTime
        End If
    End Sub

    ''' <summary>
    ''' Builds a new panel through the display constructor, so the copy gets fresh commands and a
    ''' header row, then copies the settings. Brushes and the stretch list are reference
    ''' assignments, so they are shared with this panel. The windows in MyScreens are added one by
    ''' one to the copy's MyScreens. Contestants and the selection are not copied.
    ''' </summary>
    Public Function Clone() As mPanelResults

        Dim newmObj As New mPanelResults(MyParent)

        newmObj.PanelName = PanelName
        newmObj.SelectedAffiliation = SelectedAffiliation
        newmObj.SelectedCategory = SelectedCategory
        newmObj.SelectedDistance = SelectedDistance
        newmObj.RefreshTime = RefreshTime
        newmObj.SortOn = SortOn
        newmObj.SelectedContestantView = SelectedContestantView
        newmObj.isConfigPanelExpanded = isConfigPanelExpanded
        newmObj.isCreated = isCreated
        newmObj.FontSize = FontSize
        newmObj.PlaceColumnVisibile = PlaceColumnVisibile
        newmObj.BibColumnVisibile = BibColumnVisibile
        newmObj.FirstNameColumnVisibile = FirstNameColumnVisibile
        newmObj.MiddleNameColumnVisibile = MiddleNameColumnVisibile
        newmObj.LastNameColumnVisibile = LastNameColumnVisibile
        newmObj.FullNameColumnVisibile = FullNameColumnVisibile
        newmObj.AffiliationColumnVisibile = AffiliationColumnVisibile
        newmObj.CategoryColumnVisibile = CategoryColumnVisibile
        newmObj.GunResultColumnVisibile = GunResultColumnVisibile
        newmObj.MatResultColumnVisibile = MatResultColumnVisibile
        newmObj.LastCheckpointNameColumnVisibile = LastCheckpointNameColumnVisibile
        newmObj.LastCheckpointTimeColumnVisibile = LastCheckpointTimeColumnVisibile
        newmObj.CheckPointsColumnVisibile = CheckPointsColumnVisibile
        newmObj.TotDistanceColumnVisibile = TotDistanceColumnVisibile
        newmObj.DistanceColumnVisibile = DistanceColumnVisibile
        newmObj.FlagColumnVisibile = FlagColumnVisibile
        newmObj.ContestantHeaderVisible = ContestantHeaderVisible
        newmObj.DistanceHeaderVisible = DistanceHeaderVisible
        newmObj.SelectedMonitor = SelectedMonitor
        newmObj.wndHeight = wndHeight
        newmObj.wndLeft = wndLeft
        newmObj.wndTop = wndTop
        newmObj.wndWidth = wndWidth
        newmObj.WndStyle = WndStyle
        newmObj.Fullscreen = Fullscreen
        newmObj.SelectedContestantViewKey = SelectedContestantViewKey
        newmObj.SetContPlate()

        newmObj.MyBorderLeft = MyBorderLeft
        newmObj.MyBorderRight = MyBorderRight
        newmObj.MyBorderTop = MyBorderTop
        newmObj.MyBorderBottom = MyBorderBottom
        newmObj.SelectedBorderColor = SelectedBorderColor
        newmObj.MyBorderBursh = MyBorderBursh
        newmObj.SelectedFontColor = SelectedFontColor
        newmObj.MyFontBursh = MyFontBursh
        newmObj.SelectedFontStokeColor = SelectedFontStokeColor
        newmObj.MyFontStokeBursh = MyFontStokeBursh
        newmObj.MyFontStoke = MyFontStoke
        newmObj.MyFontSize = MyFontSize
        newmObj.MyFontFamily = MyFontFamily
        newmObj.MyFontBold = MyFontBold


        newmObj.SelectedBackgroundColor1 = SelectedBackgroundColor1
        newmObj.SelectedBackgroundColor2 = SelectedBackgroundColor2
        ' Setting MyDegrees rebuilds a gradient brush in the copy, so MyBackgroundBrush must be
        ' copied after it, or an image or solid background would be replaced by the gradient.
        newmObj.MyDegrees = MyDegrees
        newmObj.MyBackgroundBrush = MyBackgroundBrush
        newmObj.BackgroundImageFile = BackgroundImageFile
        newmObj.MyBGImage = MyBGImage
        newmObj.GifImageVisibility = GifImageVisibility
        newmObj.ImageStrechList = ImageStrechList
        newmObj.SelectedBackgroundStretch = SelectedBackgroundStretch

        For Each tmpWnd In MyScreens
            newmObj.MyScreens.Add(tmpWnd)
        Next


        Return newmObj

    End Function

    ''' <summary>
    ''' Expands the settings area by setting isConfigPanelExpanded; ClosePanel below collapses it
    ''' again.
    ''' </summary>
    Public Sub OpenPanel()
        isConfigPanelExpanded = True
    End Sub

    Private Sub ClosePanel()
        isConfigPanelExpanded = False
    End Sub


    ''' <summary>
    ''' Only the Background target is handled, and other targets are ignored. Clearing the brush
    ''' leaves BackgroundImageFile set, so InitJSON builds an image brush again on the next load if
    ''' that file still exists.
    ''' </summary>
    Private Sub ClearBrush(Target As String)
        Select Case Target
            Case "Background"
                MyBackgroundBrush = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Lets the user choose a background image, and only an existing file is taken. The extension
    ''' check uses ToUpper, so photo.gif also counts as a GIF. A GIF clears the brush and shows the
    ''' separate GIF element; any other file becomes an ImageBrush and hides that element.
    ''' </summary>
    Private Sub SelectFile(Target As String)

        Dim fd As New Microsoft.Win32.OpenFileDialog

        fd.Filter = "Image Files|*.jpg;*.png;*.gif|All Files|*.*"
        fd.ShowDialog()
        If File.Exists(fd.FileName) Then
            Select Case Target
                Case "Background"
                    BackgroundImageFile = fd.FileName
                    If Path.GetExtension(BackgroundImageFile).ToUpper = ".GIF" Then
                        MyBackgroundBrush = Nothing
                        GifImageVisibility = Visibility.Visible
                    Else
                        MyBackgroundBrush = New ImageBrush(New BitmapImage(New Uri(BackgroundImageFile)))
                        GifImageVisibility = Visibility.Hidden
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Opens the color picker and stores the color in the property named by Target, together with a
    ''' matching brush. An unknown target or a cancelled picker changes nothing. Besides the border,
    ''' it serves the font, stroke and background targets. Background gradients use both colors and
    ''' MyDegrees, so picking either gradient color rebuilds the whole brush.
    ''' </summary>
    Private Sub SelectColorForBorder(Target As String)
        Dim tmpColor As Color
        If ColorPickerWPF.ColorPickerWindow.ShowDialog(tmpColor) Then
            Select Case Target
                Case "Border"
                    SelectedBorderColor = tmpColor
                    MyBorderBursh = New SolidColorBrush(SelectedBorderColor)
                Case "Font"
                    SelectedFontColor = tmpColor
                    MyFontBursh = New SolidColorBrush(SelectedFontColor)
                Case "FontStoke"
                    SelectedFontStokeColor = tmpColor
                    MyFontStokeBursh = New SolidColorBrush(SelectedFontStokeColor)
                Case "Background1SCB" 'Solid color brush
                    SelectedBackgroundColor1 = tmpColor
                    MyBackgroundBrush = New SolidColorBrush(SelectedBackgroundColor1)
                Case "Background1LGB" 'Linear Gradient brush
                    SelectedBackgroundColor1 = tmpColor
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
                Case "Background2LGB" 'Linear Gradient brush
                    SelectedBackgroundColor2 = tmpColor
                    MyBackgroundBrush = New LinearGradientBrush(SelectedBackgroundColor1, SelectedBackgroundColor2, MyDegrees)
            End Select
        End If
    End Sub

#Region "Commands"
    <JsonIgnoreAttribute>
    Public Property DoSaveScreen As DoSaveScreenCommand

    <JsonIgnoreAttribute>
    Public Property DoAddWindow As DoAddWindowCommand


    <JsonIgnoreAttribute>
    Public Property DoOpenSettingsPanel As DoOpenSettingsPanelCommand

    <JsonIgnoreAttribute>
    Public Property DoCloseSettinsPanel As DoCloseSettinsPanelCommand

    <JsonIgnoreAttribute>
    Public Property DoOpenConfigScreen As DoOpenConfigScreenCommand

    <JsonIgnoreAttribute>
    Public Property DoSelectColor As DoSelectColorCommand

    <JsonIgnoreAttribute>
    Public Property DoClearBrush As DoClearBrushCommand

    <JsonIgnoreAttribute>
    Public Property DoSelectFile As DoSelectFileCommand

    ''' <summary>
    ''' Creates each command with this panel as its owner. Both the display constructor and InitJSON
    ''' call it, because the JSON constructor leaves the command properties empty and they are not
    ''' serialized.
    ''' </summary>
    Private Sub WireupCommands()
        DoOpenConfigScreen = New DoOpenConfigScreenCommand(Me)
        DoAddWindow = New DoAddWindowCommand(Me)
        DoSaveScreen = New DoSaveScreenCommand(Me)
        DoOpenSettingsPanel = New DoOpenSettingsPanelCommand(Me)
        DoCloseSettinsPanel = New DoCloseSettinsPanelCommand(Me)
        DoSelectColor = New DoSelectColorCommand(Me)
        DoClearBrush = New DoClearBrushCommand(Me)
        DoSelectFile = New DoSelectFileCommand(Me)
    End Sub
#End Region

#Region "Backbround Colors and Images"
    ''' <summary>
    ''' Defaults that hold until a resource or a saved value applies. The display constructor
    ''' replaces the brush with the MainBackgroundBrush resource.
    ''' </summary>
    Dim _MyBackgroundBrush As Brush = New SolidColorBrush(Colors.Green)
    Dim _SelectedBackgroundColor1 As Color = Colors.Black
    Dim _SelectedBackgroundColor2 As Color = Colors.DarkGray
    Dim _MyDegrees As Double = 90
    Dim _BackgroundImageFile As String
    Dim _MyBGImage As Image
    ''' <summary>
    ''' Starts at Visibility.Visible, the enum's zero value, until a non-GIF image is chosen.
    ''' </summary>
    Dim _GifImageVisibility As Visibility
    Dim _ImageStrechList As List(Of mKeyPair)
    Dim _SelectedBackgroundStretch As mKeyPair

    ''' <summary>
    ''' Not serialized. InitJSON rebuilds it from BackgroundImageFile, the color picker and
    ''' MyDegrees rebuild it from colors, and ClearBrush sets it to Nothing.
    ''' </summary>
    <JsonIgnoreAttribute>
    Public Property MyBackgroundBrush As Brush
        Get
            Return _MyBackgroundBrush
        End Get
        Set(value As Brush)
            _MyBackgroundBrush = value
            OnPropertyChanged("MyBackgroundBrush")
        End Set
    End Property

    Public Property SelectedBackgroundColor1 As Color
        Get
            Return _SelectedBackgroundColor1
        End Get
        Set(value As Color)
            _SelectedBackgroundColor1 = value
            OnPropertyChanged("SelectedBackgroundColor1")
        End Set
    End Property

    Public Property SelectedBackgroundColor2 As Color
        Get
            Return _SelectedBackgroundColor2
        End Get
        Set(value As Color)
            _SelectedBackgroundColor2 = value
            OnPropertyChanged("SelectedBackgroundColor2")
        End Set
    End Property

    ''' <summary>
    ''' Gradient angle in degrees. Every assignment rebuilds the background as a linear gradient of
    ''' the two colors at this angle, replacing any image or solid brush. With the defaults, 90
    ''' gives Black at the top fading to DarkGray at the bottom.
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

    Public Property BackgroundImageFile As String
        Get
            Return _BackgroundImageFile
        End Get
        Set(value As String)
            _BackgroundImageFile = value
            OnPropertyChanged("BackgroundImageFile")
        End Set
    End Property

    Public Property MyBGImage As Image
        Get
            Return _MyBGImage
        End Get
        Set(value As Image)
            _MyBGImage = value
            OnPropertyChanged("MyBGImage")
        End Set
    End Property

    Public Property GifImageVisibility As Visibility
        Get
            Return _GifImageVisibility
        End Get
        Set(value As Visibility)
            _GifImageVisibility = value
            OnPropertyChanged("GifImageVisibility")
        End Set
    End Property

    ''' <summary>
    ''' Rebuilt by both constructors and by InitJSON instead of being saved. Entry positions match
    ''' the ImageStretch values.
    ''' </summary>
    <JsonIgnoreAttribute>
    Public Property ImageStrechList As List(Of mKeyPair)
        Get
            Return _ImageStrechList
        End Get
        Set(value As List(Of mKeyPair))
            _ImageStrechList = value
            OnPropertyChanged("ImageStrechList")
        End Set
    End Property

    ''' <summary>
    ''' Saved with the panel. InitJSON swaps the loaded object for the matching list entry.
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

#End Region

#Region "Border Colors and Fonts"
    ''' <summary>
    ''' Default border and font look, kept until the picker or saved values replace it.
    ''' </summary>
    Dim _MyBorderBursh As Brush = New SolidColorBrush(Colors.White)
    Dim _SelectedBorderColor As Color = Colors.White
    Dim _MyFontBursh As Brush = New SolidColorBrush(Colors.Red)
    Dim _SelectedFontColor As Color = Colors.Red
    Dim _MyFontStokeBursh As Brush = New SolidColorBrush(Colors.White)
    Dim _SelectedFontStokeColor As Color = Colors.White
    Dim _MyFontStoke As Double = 1
    Dim _MyFontSize As Double = 100
    Dim _MyFontFamily As String = "Segoe UI"
    Dim _MyFontBold As Boolean = False
    Dim _MyBorderThickness As Thickness = New Thickness(2)
    Dim _MyBorderLeft As Double = 1
    Dim _MyBorderRight As Double = 1
    Dim _MyBorderTop As Double = 1
    Dim _MyBorderBottom As Double = 1

    Public Property MyBorderBursh As Brush
        Get
            Return _MyBorderBursh
        End Get
        Set(value As Brush)
            _MyBorderBursh = value
            OnPropertyChanged("MyBorderBursh")
        End Set
    End Property

    Public Property SelectedBorderColor As Color
        Get
            Return _SelectedBorderColor
        End Get
        Set(value As Color)
            _SelectedBorderColor = value
            OnPropertyChanged("SelectedBorderColor")
        End Set
    End Property

    Public Property MyFontBursh As Brush
        Get
            Return _MyFontBursh
        End Get
        Set(value As Brush)
            _MyFontBursh = value
            OnPropertyChanged("MyFontBursh")
        End Set
    End Property

    Public Property SelectedFontColor As Color
        Get
            Return _SelectedFontColor
        End Get
        Set(value As Color)
            _SelectedFontColor = value
            OnPropertyChanged("SelectedFontColor")
        End Set
    End Property

    Public Property MyFontStokeBursh As Brush
        Get
            Return _MyFontStokeBursh
        End Get
        Set(value As Brush)
            _MyFontStokeBursh = value
            OnPropertyChanged("MyFontStokeBursh")
        End Set
    End Property

    Public Property SelectedFontStokeColor As Color
        Get
            Return _SelectedFontStokeColor
        End Get
        Set(value As Color)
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
    ''' Built fresh from the four side widths on every read: left 1, top 2, right 1 and bottom 3
    ''' give Thickness(1,2,1,3). Each side's setter also raises MyBorderThickness so bindings read
    ''' it again.
    ''' </summary>
    Public ReadOnly Property MyBorderThickness As Thickness
        Get
            Return New Thickness(MyBorderLeft, MyBorderTop, MyBorderRight, MyBorderBottom)
        End Get
    End Property

    Public Property MyBorderBottom As Double
        Set(ByVal value As Double)
            _MyBorderBottom = value
            OnPropertyChanged("MyBorderBottom")
            OnPropertyChanged("MyBorderThickness")
        End Set
        Get
            Return _MyBorderBottom
        End Get
    End Property

    Public Property MyBorderTop As Double
        Set(ByVal value As Double)
            _MyBorderTop = value
            OnPropertyChanged("MyBorderTop")
            OnPropertyChanged("MyBorderThickness")
        End Set
        Get
            Return _MyBorderTop
        End Get
    End Property

    Public Property MyBorderRight As Double
        Set(ByVal value As Double)
            _MyBorderRight = value
            OnPropertyChanged("MyBorderRight")
            OnPropertyChanged("MyBorderThickness")
        End Set
        Get
            Return _MyBorderRight
        End Get
    End Property

    Public Property MyBorderLeft As Double
        Set(ByVal value As Double)
            _MyBorderLeft = value
            OnPropertyChanged("MyBorderLeft")
            OnPropertyChanged("MyBorderThickness")
        End Set
        Get
            Return _MyBorderLeft
        End Get
    End Property


#End Region


End Class
