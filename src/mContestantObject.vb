' Holds one contestant's result row for a display, with identity, times, state, checkpoints and
' column widths, and raises change notifications through OnPropertyChanged so bound views refresh.
' Several read-only or fallback values come from other fields: LastCheckpointName and
' LastCheckpointTime depend on ContestantState, BibNumberString and PlaceString fall back to their
' numbers, and FlagIcon depends on Affiliation, so those source setters also notify the derived
' names. Data arrives through the constructors, from either web-service or plain ContestantObject
' sources, and is refreshed later by the Merge overloads or one field at a time via
' SetCurrentProperty followed by FillCurrentProperty. Clone gives a copy with its own checkpoint
' collection.
Imports Newtonsoft.Json

Public Class mContestantObject
  Inherits mBase

#Region "GUI models"

  ''' <summary>
  ''' Set by every constructor; unlike MyMasterPanel, it raises no change notification.
  ''' </summary>
  Public Property MyMaster As vmRemoteDisplay
  Public Property MyMasterPanel As panelMasterObject
    Get
      Return _MyMasterPanel
    End Get
    Set(value As panelMasterObject)
      _MyMasterPanel = value
      OnPropertyChanged("MyMasterPanel")
    End Set
  End Property
  ''' <summary>
  ''' The attribute applies to the _LastCheckpointIndex field declared just below it.
  ''' </summary>
  <JsonIgnore>
  Dim _LastCheckpointIndex As Integer
  ''' <summary>
  ''' The property name chosen by SetCurrentProperty, read later by FillCurrentProperty.
  ''' </summary>
  Dim Selectedproperty As String
  Dim _Place As Integer
  Dim _BibNumber As Integer
  Dim _FirstName As String
  Dim _LastName As String
  Dim _MiddleName As String
  Dim _FullName As String
  Dim _Affiliation As String
  Dim _Category As String
  Dim _Distance As String
  Dim _GunResult As String
  Dim _MatResult As String
  Dim _LastCheckpointName As String
  Dim _LastCheckpointTime As String
  ''' <summary>
  ''' Starts as Normal, so a contestant built without a state shows its real last checkpoint name
  ''' and time.
  ''' </summary>
  Dim _ContestantState As ContestantState = ContestantState.Normal
  Dim _Checkpoints As ObjectModel.ObservableCollection(Of mCheckpointObject)
  ''' <summary>
  ''' None of the constructors copy an event id, so this stays -1 until EventID is set directly,
  ''' through FillCurrentProperty, or by Clone.
  ''' </summary>
  Dim _EventID As Integer = -1
  ''' <summary>
  ''' An empty text here means the getter shows the number instead; see BibNumberString and
  ''' PlaceString.
  ''' </summary>
  Dim _BibNumberString As String = ""
  Dim _PlaceString As String = ""
  Dim _MyParent As panelMasterObject
  Dim _MyMasterPanel As panelMasterObject
  ''' <summary>
  ''' Default column widths for the layout properties at the end of the class; Bib and Place start
  ''' narrower than the rest.
  ''' </summary>
  Dim _colwdBib As Double = 20, _colwdPlace As Double = 20
  Dim _colwdAffiliation As Double = 100, _colwdCategory As Double = 100
  Dim _colwdLastCheckpointName As Double = 100, _colwdLastCheckpointTime As Double = 100
  Dim _colwdTotDistance As Double = 100, _colwdDistance As Double = 100
  Dim _colwdGunResult As Double = 100, _colwdMatResult As Double = 100
  Dim _colwdMiddleName As Double = 100
  Dim _colwdFlag As Double = 30


  Dim _TotalDistance As Integer
  Dim _TotalDistanceString As String
  Dim _FlagIcon As String
  Dim _IsNetto As Boolean = False

  ''' <summary>
  ''' Also notifies PlaceString, whose getter falls back to Place while no custom text is set.
  ''' </summary>
  Public Property Place As Integer
    Get
      Return _Place
    End Get
    Set(value As Integer)
      _Place = value
      OnPropertyChanged("Place")
      OnPropertyChanged("PlaceString")
    End Set
  End Property
  Public Property EventID As Integer
    Get
      Return _EventID
    End Get
    Set(value As Integer)
      _EventID = value
      OnPropertyChanged("EventID")
    End Set
  End Property
  ''' <summary>
  ''' Also notifies BibNumberString, which shows this number while its own text is empty.
  ''' </summary>
  Public Property BibNumber As Integer
    Get
      Return _BibNumber
    End Get
    Set(value As Integer)

      _BibNumber = value
      OnPropertyChanged("BibNumber")
      OnPropertyChanged("BibNumberString")
    End Set
  End Property
  Public Property FirstName As String
    Get
      Return _FirstName
    End Get
    Set(value As String)
      _FirstName = value
      OnPropertyChanged("FirstName")
    End Set
  End Property
  Public Property LastName As String
    Get
      Return _LastName
    End Get
    Set(value As String)
      _LastName = value
      OnPropertyChanged("LastName")
    End Set
  End Property
  Public Property MiddleName As String
    Get
      Return _MiddleName
    End Get
    Set(value As String)
      _MiddleName = value
      OnPropertyChanged("MiddleName")
    End Set
  End Property
  Public Property FullName As String
    Get
      Return _FullName
    End Get
    Set(value As String)
      _FullName = value
      OnPropertyChanged("FullName")
    End Set
  End Property
  ''' <summary>
  ''' Recomputed on every read by checking files on disk, so it has no setter; Affiliation's setter
  ''' raises its notification instead.
  ''' </summary>
  Public ReadOnly Property FlagIcon As String
    Get
      Return GetFlagFile()
    End Get

  End Property

  Public Property Affiliation As String
    Get
      Return _Affiliation
    End Get
    Set(value As String)
      _Affiliation = value
      OnPropertyChanged("Affiliation")
      OnPropertyChanged("FlagIcon")
    End Set
  End Property
  Public Property Category As String
    Get
      Return _Category
    End Get
    Set(value As String)
      _Category = value
      OnPropertyChanged("Category")
    End Set
  End Property
  Public Property Distance As String
    Get
      Return _Distance
    End Get
    Set(value As String)
      _Distance = value
      OnPropertyChanged("Distance")
    End Set
  End Property
  Public Property GunResult As String
    Get
      Return _GunResult
    End Get
    Set(value As String)
      _GunResult = value
      OnPropertyChanged("GunResult")
    End Set
  End Property
  Public Property MatResult As String
    Get
      Return _MatResult
    End Get
    Set(value As String)
      _MatResult = value
      OnPropertyChanged("MatResult")
    End Set
  End Property
  ''' <summary>
  ''' A DNF, DNS or DQ state hides the stored name and returns the state's code, e.g. DNF returns
  ''' "DNF" whatever was last set.
  ''' </summary>
  Public Property LastCheckpointName As String
    Get
      Select Case ContestantState
        Case ContestantState.DNF
          Return "DNF"
        Case ContestantState.DNS
          Return "DNS"
        Case ContestantState.DQ
          Return "DQ"
        Case Else
          Return _LastCheckpointName
      End Select
    End Get
    Set(value As String)
      _LastCheckpointName = value
      OnPropertyChanged("LastCheckpointName")
    End Set
  End Property
  ''' <summary>
  ''' Same state override as LastCheckpointName, applied to the stored time text.
  ''' </summary>
  Public Property LastCheckpointTime As String
    Get
      Select Case ContestantState
        Case ContestantState.DNF
          Return "DNF"
        Case ContestantState.DNS
          Return "DNS"
        Case ContestantState.DQ
          Return "DQ"
        Case Else
          Return _LastCheckpointTime
      End Select
    End Get
    Set(value As String)
      _LastCheckpointTime = value
      OnPropertyChanged("LastCheckpointTime")
    End Set
  End Property
  ''' <summary>
  ''' Also notifies both last-checkpoint properties, because their getters depend on the state.
  ''' </summary>
  Public Property ContestantState As ContestantState
    Get
      Return _ContestantState
    End Get
    Set(value As ContestantState)
      _ContestantState = value
      OnPropertyChanged("ContestantState")
      OnPropertyChanged("LastCheckpointName")
      OnPropertyChanged("LastCheckpointTime")
    End Set
  End Property
  Public Property Checkpoints As ObjectModel.ObservableCollection(Of mCheckpointObject)
    Get
      Return _Checkpoints
    End Get
    Set(value As ObjectModel.ObservableCollection(Of mCheckpointObject))
      _Checkpoints = value
      OnPropertyChanged("Checkpoints")

    End Set
  End Property

  ''' <summary>
  ''' With BibNumber 42 and no custom text this returns "42". Once a text such as "42A" is set, it
  ''' wins even if BibNumber changes later.
  ''' </summary>
  Public Property BibNumberString As String
    Get
      If _BibNumberString = "" Then
        Return BibNumber
      Else
        Return _BibNumberString
      End If

    End Get
    Set(value As String)
      _BibNumberString = value
      OnPropertyChanged("BibNumberString")
    End Set
  End Property
  ''' <summary>
  ''' Works like BibNumberString: Place 3 with empty text returns "3".
  ''' </summary>
  Public Property PlaceString As String
    Get
      If _PlaceString = "" Then
        Return Place
      Else
        Return _PlaceString
      End If

    End Get
    Set(value As String)
      _PlaceString = value
      OnPropertyChanged("PlaceString")
    End Set
  End Property
  Public Property TotalDistance As Integer
    Get
      Return _TotalDistance
    End Get
    Set(value As Integer)
      _TotalDistance = value
      OnPropertyChanged("TotalDistance")
    End Set
  End Property
  Public Property TotalDistanceString As String
    Get
      Return _TotalDistanceString
    End Get
    Set(value As String)
      _TotalDistanceString = value
      OnPropertyChanged("TotalDistanceString")

    End Set
  End Property
  Public Property IsNetto As Boolean
    Get
      Return _IsNetto
    End Get
    Set(value As Boolean)
      _IsNetto = value
      OnPropertyChanged("IsNetto")
    End Set
  End Property


  ''' <summary>
  ''' Raises no change notification, unlike the other data properties.
  ''' </summary>
  Public Property LastCheckpointIndex As Integer
    Get
      Return _LastCheckpointIndex
    End Get
    Set(value As Integer)
      _LastCheckpointIndex = value
    End Set
  End Property
  ''' <summary>
  ''' Copies data fields and checkpoints. MyMasterPanel and the column widths keep their defaults in
  ''' the new object.
  ''' </summary>
  Public Function Clone() As mContestantObject
    Dim No As New mContestantObject(Me.MyMaster)
    No.BibNumber = Me.BibNumber
    No.Affiliation = Me.Affiliation
    No.Category = Me.Category
    No.ContestantState = Me.ContestantState
    No.Distance = Me.Distance
    No.FirstName = Me.FirstName
    No.FullName = Me.FullName
    No.GunResult = Me.GunResult
    ' The raw fields are copied, not the getters, so a DNF contestant's real checkpoint name is
    ' kept instead of the text "DNF".
    No.LastCheckpointName = Me._LastCheckpointName
    No.LastCheckpointTime = Me._LastCheckpointTime
    No.LastName = Me.LastName
    No.MatResult = Me.MatResult
    No.MiddleName = Me.MiddleName
    No.Place = Me.Place
    No.EventID = Me.EventID
    ' The getter's fallback is copied as text. Place 5 with empty PlaceString gives the clone "5"
    ' as fixed text, which no longer follows later Place changes.
    No.PlaceString = Me.PlaceString
    No.BibNumberString = Me.BibNumberString
    No.TotalDistance = Me.TotalDistance
    No.TotalDistanceString = Me.TotalDistanceString
    No.ContestantState = Me.ContestantState
    No.IsNetto = Me.IsNetto
    ' A new collection is built, so adding or removing items in the clone leaves the original list
    ' as it is. Each item comes from mCheckpointObject.Clone.
    No.Checkpoints = New ObjectModel.ObservableCollection(Of mCheckpointObject)
    For Each oCheckpoint In Me.Checkpoints
      No.Checkpoints.Add(oCheckpoint.Clone)
    Next
    No.LastCheckpointIndex = Me.LastCheckpointIndex
    Return No
  End Function
  ''' <summary>
  ''' Refreshes this row from another instance in place, so bound views keep the same object. Place,
  ''' PlaceString, EventID and TotalDistance are not copied.
  ''' </summary>
  Public Sub Merge(cs As mContestantObject)

    Me.BibNumber = cs.BibNumber
    ' The text of the number replaces any custom bib text, e.g. 42 becomes "42".
    Me.BibNumberString = cs.BibNumber
    Me.FirstName = cs.FirstName
    Me.LastName = cs.LastName
    Me.MiddleName = cs.MiddleName
    Me.FullName = cs.FullName
    Me.Affiliation = cs.Affiliation
    Me.Category = cs.Category
    Me.Distance = cs.Distance

    Me.GunResult = cs.GunResult
    Me.MatResult = cs.MatResult
    Me.IsNetto = cs.IsNetto
    Dim iIndex As Integer
    ' Checkpoints are merged by position. If cs has fewer, the index lookup throws, the catch ends
    ' the loop, and the remaining checkpoints keep their old values.
    Try
      For Each oCheckpoint In Me.Checkpoints
        oCheckpoint.Merge(cs.Checkpoints(iIndex))
        iIndex += 1
      Next
    Catch ex As Exception

    End Try
    Me.LastCheckpointIndex = cs.LastCheckpointIndex
    ' Raw fields again, so state codes are not written in as checkpoint names. The state is copied
    ' afterwards, and its setter notifies the displayed values.
    Me.LastCheckpointName = cs._LastCheckpointName
    Me.LastCheckpointTime = cs._LastCheckpointTime
    Me.ContestantState = cs.ContestantState
    Me.TotalDistanceString = cs.TotalDistanceString


  End Sub
  ''' <summary>
  ''' Refreshes this row from a ContestantObject. It expects Checkpoints to exist already, because
  ''' it clears that list below.
  ''' </summary>
  Public Sub Merge(cs As ContestantObject)
    Me.BibNumber = cs.BibNumber
    Me.BibNumberString = cs.BibNumber
    Me.FirstName = cs.FirstName
    Me.LastName = cs.LastName
    Me.MiddleName = cs.MiddelName
    Me.FullName = cs.FullName
    Me.Affiliation = cs.Affiliation
    Me.Category = cs.Category
    Me.Distance = cs.Distance

    ' Case-insensitive, so "dnf" gives DNF. Any other text, including an empty one, gives Normal.
    Select Case cs.ContestantState.ToUpper
      Case "DQ"
        Me.ContestantState = ContestantState.DQ
      Case "DNF"
        Me.ContestantState = ContestantState.DNF
      Case "DNS"
        Me.ContestantState = ContestantState.DNS
      Case Else
        Me.ContestantState = ContestantState.Normal
    End Select
    Me.GunResult = cs.GunResult
    Me.MatResult = cs.MatResult
    ' Netto is true only when the first incoming checkpoint is named exactly "Start". Without an
    ' incoming list, IsNetto keeps its previous value.
    If cs.Checkpoints IsNot Nothing Then
      Me.IsNetto = False
      If cs.Checkpoints.Count = 0 Then
        Me.IsNetto = False
      ElseIf cs.Checkpoints(0).CheckpointName = "Start" Then
        Me.IsNetto = True
      Else
        Me.IsNetto = False
      End If
    End If
    ' The list is rebuilt rather than merged by position, so its count always follows cs, and
    ' is empty when cs has no list.
    Me.Checkpoints.Clear()

    If cs.Checkpoints IsNot Nothing Then
      For Each oCheckpoint In cs.Checkpoints
        Dim No As New mCheckpointObject(oCheckpoint)
        Me.Checkpoints.Add(No)
      Next
    End If
    Me.LastCheckpointIndex = cs.LastCheckpointIndex
    Me.LastCheckpointName = cs.LastCheckpointName
    Me.LastCheckpointTime = cs.LastCheckpointTime
    Me.TotalDistanceString = cs.TotalDistanceString
  End Sub

  ''' <summary>
  ''' First half of a two-step update: pick the property name here, then call FillCurrentProperty
  ''' with the value.
  ''' </summary>
  Public Sub SetCurrentProperty(prop As String)
    Selectedproperty = prop
  End Sub
  ''' <summary>
  ''' Writes a text value into the property chosen by SetCurrentProperty. Names not listed here,
  ''' including an unset one, change nothing.
  ''' </summary>
  Public Sub FillCurrentProperty(value As String)
    Select Case Selectedproperty
      Case "BibNumber"
        ' The text is converted to Integer implicitly, so a non-numeric value throws. The same
        ' applies to TotalDistance and EventID.
        BibNumber = value
      Case "ContestantState"
        ' Case-insensitive like Merge; unrecognised text resets the state to Normal.
        Select Case value.ToUpper
          Case "DQ"
            ContestantState = ContestantState.DQ
          Case "DNF"
            ContestantState = ContestantState.DNF
          Case "DNS"
            ContestantState = ContestantState.DNS
          Case Else
            ContestantState = ContestantState.Normal
        End Select

      Case "Category"
        Category = value
      Case "Affiliation"
        Affiliation = value
      Case "TotalDistance"
        TotalDistance = value
      Case "TotalDistanceString"
        TotalDistanceString = value
      Case "Distance"
        Distance = value
      Case "LastCheckpointName"
        LastCheckpointName = value
      Case "LastCheckpointTime"
        LastCheckpointTime = value
      Case "GunResult"
        GunResult = value
      Case "MatResult"
        MatResult = value
      Case "FirstName"
        FirstName = value
      Case "MiddleName"
        MiddleName = value
      Case "LastName"
        LastName = value
      Case "FullName"
        FullName = value
      Case "EventID"
        EventID = value
    End Select
  End Sub
  ''' <summary>
  ''' Looks in a fixed Flags folder under the common application data folder for a file named after
  ''' the affiliation. It tries .gif, then .png, then .jpg, and returns Nothing when none exists.
  ''' </summary>
  Private Function GetFlagFile() As String
    Dim sFlagFile As String = Nothing
    Dim sFlagFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\pelviRiaWizRemoteDisplayV2\Flags\"
    If IO.File.Exists(sFlagFolder & Me._Affiliation & ".gif") Then
      sFlagFile = sFlagFolder & Me._Affiliation & ".gif"
    ElseIf IO.File.Exists(sFlagFolder & Me._Affiliation & ".png") Then
      sFlagFile = sFlagFolder & Me._Affiliation & ".png"
    ElseIf IO.File.Exists(sFlagFolder & Me._Affiliation & ".jpg") Then
      sFlagFile = sFlagFolder & Me._Affiliation & ".jpg"
    End If
    Return sFlagFile
  End Function
  ''' <summary>
  ''' Builds "[d] h:mm:ss" text. 1:02:03.400 rounds to 1:02:04 and gives "1:02:04". Under an hour,
  ''' 0:04:09 gives "04:09". One day, 3 h 5 min 7 s gives "1d 03:05:07", with the hours padded to
  ''' two digits.
  ''' </summary>
  Public Function FormatResult(ResultTimespan As TimeSpan) As String
    Dim sRunTime As String = ""
    sRunTime = ""

    'Milliseconds are rounded up to next second
    If ResultTimespan.Milliseconds > 0 Then
      ' Only the seconds part moves up; the milliseconds stay, but they are never shown.
      ResultTimespan = ResultTimespan.Add(New TimeSpan(0, 0, 1))
    End If
    If ResultTimespan.Days = 0 Then
      If ResultTimespan.Hours > 0 Then
        sRunTime = CStr(ResultTimespan.Hours) & ":"
      End If
    Else
      sRunTime = CStr(ResultTimespan.Days) & "d " & Make2(CStr(ResultTimespan.Hours)) & ":"
    End If
    sRunTime = sRunTime & Make2(CStr(ResultTimespan.Minutes)) & ":" & Make2(CStr(ResultTimespan.Seconds))
    Return sRunTime
  End Function
  ''' <summary>
  ''' Returns a dot and one digit of tenths only when NoMilsec is 1, and empty text otherwise. For
  ''' example, 450 pads to "450" and gives ".4", while 45 pads to "045" and gives ".0".
  ''' </summary>
  Private Function GetMiliSeconds(Milli As Integer, Optional NoMilsec As Integer = 0) As String
    Dim sMilli As String = Make3(CStr(Milli))
    If NoMilsec = 1 Then
      sMilli = "." & Mid(sMilli, 1, 1)
    Else
      sMilli = ""
    End If
    Return sMilli
  End Function
  ''' <summary>
  ''' Left-pads with zeros to at least three characters, e.g. "7" becomes "007". Longer input is
  ''' returned unchanged.
  ''' </summary>
  Private Function Make3(sIn As String) As String
    Dim sOut As String = sIn
    Do While Len(sOut) < 3
      sOut = "0" & sOut
    Loop
    Return sOut
  End Function
  ''' <summary>
  ''' Adds at most one leading zero, enough for the minute, second and hour parts, which are below
  ''' 60; e.g. "5" becomes "05".
  ''' </summary>
  Private Function Make2(sIn As String) As String
    Dim sOut As String = sIn
    If Len(sOut) < 2 Then
      sOut = "0" & sOut
    End If
    Return sOut
  End Function

#Region "layout properties"
  ''' <summary>
  ''' Column widths, one per column, that the display can bind to. Each setter notifies under its
  ''' own name.
  ''' </summary>
  Public Property colwdPlace As Double
    Get
      Return _colwdPlace
    End Get
    Set(value As Double)
      _colwdPlace = value
      OnPropertyChanged("colwdPlace")
    End Set
  End Property
  Public Property colwdBib As Double
    Get
      Return _colwdBib
    End Get
    Set(value As Double)
      _colwdBib = value
      OnPropertyChanged("colwdBib")
    End Set
  End Property
  Public Property colwdAffiliation As Double
    Get
      Return _colwdAffiliation
    End Get
    Set(value As Double)
      _colwdAffiliation = value
      OnPropertyChanged("colwdAffiliation")
    End Set
  End Property
  Public Property colwdCategory As Double
    Get
      Return _colwdCategory
    End Get
    Set(value As Double)
      _colwdCategory = value
      OnPropertyChanged("colwdCategory")
    End Set
  End Property
  Public Property colwdLastCheckpointName As Double
    Get
      Return _colwdLastCheckpointName
    End Get
    Set(value As Double)
      _colwdLastCheckpointName = value
      OnPropertyChanged("colwdLastCheckpointName")
    End Set
  End Property
  Public Property colwdLastCheckpointTime As Double
    Get
      Return _colwdLastCheckpointTime
    End Get
    Set(value As Double)
      _colwdLastCheckpointTime = value
      OnPropertyChanged("colwdLastCheckpointTime")
    End Set
  End Property
  Public Property colwdTotDistance As Double
    Get
      Return _colwdTotDistance
    End Get
    Set(value As Double)
      _colwdTotDistance = value
      OnPropertyChanged("colwdTotDistance")
    End Set
  End Property
  Public Property colwdDistance As Double
    Get
      Return _colwdDistance
    End Get
    Set(value As Double)
      _colwdDistance = value
      OnPropertyChanged("colwdDistance")
    End Set
  End Property
  Public Property colwdMatResult As Double
    Get
      Return _colwdMatResult
    End Get
    Set(value As Double)
      _colwdMatResult = value
      OnPropertyChanged("colwdMatResult")
    End Set
  End Property
  Public Property colwdGunResult As Double
    Get
      Return _colwdGunResult
    End Get
    Set(value As Double)
      _colwdGunResult = value
      OnPropertyChanged("colwdGunResult")
    End Set
  End Property
  Public Property colwdMiddleName As Double
    Get
      Return _colwdMiddleName
    End Get
    Set(value As Double)
      _colwdMiddleName = value
      OnPropertyChanged("colwdMiddleName")
    End Set
  End Property
  Public Property colwdFlag As Double
    Get
      Return _colwdFlag
    End Get
    Set(value As Double)
      _colwdFlag = value
      OnPropertyChanged("colwdFlag")
    End Set
  End Property


#End Region
#End Region

#Region "WCF models"
#Region "Constructors"
  ''' <summary>
  ''' Starts with an empty checkpoint collection, so Clone and Merge can add to it.
  ''' </summary>
  Public Sub New(DF As vmRemoteDisplay)
    Me.MyMaster = DF
    Checkpoints = New ObjectModel.ObservableCollection(Of mCheckpointObject)


  End Sub
  ''' <summary>
  ''' Fills backing fields directly, so only MyMasterPanel and Checkpoints raise notifications.
  ''' Unlike the overload without a panel, it also copies LastCheckpointIndex.
  ''' </summary>
  Public Sub New(DF As vmRemoteDisplay, DM As panelMasterObject, cs As wsResults.ContestantObject)
    Me.MyMaster = DF
    Me.MyMasterPanel = DM

    Me._BibNumber = cs.BibNumber
    Me._Affiliation = cs.Affiliation
    Me._Category = cs.Category
    ' Exact, case-sensitive match; any other text falls back to Normal.
    If cs.ContestantState = "Normal" Then
      Me._ContestantState = ContestantState.Normal
    ElseIf cs.ContestantState = "DQ" Then
      Me._ContestantState = ContestantState.DQ
    ElseIf cs.ContestantState = "DNF" Then
      Me._ContestantState = ContestantState.DNF
    ElseIf cs.ContestantState = "DNS" Then
      Me._ContestantState = ContestantState.DNS
    Else
      Me._ContestantState = ContestantState.Normal
    End If
    Me._Distance = cs.Distance
    Me._FirstName = cs.FirstName
    Me._FullName = cs.FullName
    Me._GunResult = cs.GunResult
    Me._LastCheckpointName = cs.LastCheckpointName
    Me._LastCheckpointTime = cs.LastCheckpointTime
    Me._LastCheckpointIndex = cs.LastCheckpointIndex
    Me._LastName = cs.LastName
    Me._MatResult = cs.MatResult
    Me._MiddleName = cs.MiddelName
    Me._Place = cs.Place
    Me._TotalDistance = cs.TotalDistance
    Me._TotalDistanceString = cs.TotalDistanceString
    Me.Checkpoints = New ObjectModel.ObservableCollection(Of mCheckpointObject)
    ' A For Each over a missing list throws, so the service object must carry a checkpoint list,
    ' even an empty one.
    For Each oCheckpoint In cs.Checkpoints

      Me.Checkpoints.Add(New mCheckpointObject(oCheckpoint))
    Next

  End Sub
  ''' <summary>
  ''' Same copy as the panel overload, but MyMasterPanel and LastCheckpointIndex keep their
  ''' defaults.
  ''' </summary>
  Public Sub New(DF As vmRemoteDisplay, cs As wsResults.ContestantObject)
    Me.MyMaster = DF

    Me._BibNumber = cs.BibNumber
    Me._Affiliation = cs.Affiliation
    Me._Category = cs.Category
    ' The state text is matched exactly, and anything unknown means Normal.
    [Enum].TryParse(cs.ContestantState, Me._ContestantState)
    Me._Distance = cs.Distance
    Me._FirstName = cs.FirstName
    Me._FullName = cs.FullName
    Me._GunResult = cs.GunResult
    Me._LastCheckpointName = cs.LastCheckpointName
    Me._LastCheckpointTime = cs.LastCheckpointTime
    Me._LastName = cs.LastName
    Me._MatResult = cs.MatResult
    Me._MiddleName = cs.MiddelName
    Me._Place = cs.Place
    Me._TotalDistance = cs.TotalDistance
    Me._TotalDistanceString = cs.TotalDistanceString
    Me.Checkpoints = New ObjectModel.ObservableCollection(Of mCheckpointObject)
    ' As above, cs.Checkpoints must not be Nothing.
    For Each oCheckpoint In cs.Checkpoints

      Me.Checkpoints.Add(New mCheckpointObject(oCheckpoint))
    Next
  End Sub
  ''' <summary>
  ''' The collection has to exist before Merge runs, because Merge clears it and then refills it.
  ''' </summary>
  Public Sub New(DF As vmRemoteDisplay, cs As ContestantObject)
    Me.MyMaster = DF
    _Checkpoints = New ObjectModel.ObservableCollection(Of mCheckpointObject)

    Merge(cs)
  End Sub

#End Region

  ''' <summary>
  ''' Bib number and full name joined by one space; bib 17 gives "17 " followed by the name.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return Me.BibNumber & " " & Me.FullName
  End Function
#End Region


End Class
