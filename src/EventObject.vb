' Holds a serialisable event record, made of event metadata plus a list of race progression
' entries. It provides methods to deep-copy the record, overwrite it from another instance, and
' build SQL text that updates or inserts its row in an Events table. Clone and Merge copy RaceInfo
' by cloning each entry, so two instances never share entries. The SQL builders write values
' directly as literals: strings have their single quotes doubled by dbr, and dates are wrapped by
' FormatSQLDate.
Option Compare Text
Imports System.Runtime.Serialization

<DataContract()> Public Class EventObject
    <DataMember()> Public Property EventID As Integer
    <DataMember()> Public Property EventName As String
    ''' <summary>
    ''' toSQLUpdate turns this value into a date with New Date(ticks), while toSQLCreate uses
    ''' EventDate instead.
    ''' </summary>
    <DataMember()> Public Property EventDateLong As Long
    <DataMember()> Public Property EventDate As Date
    <DataMember()> Public Property EventLicID As Integer
    <DataMember()> Public Property MaxCheckpoints As Integer
    <DataMember()> Public Property EventGUID As String
    <DataMember()> Public Property ShowOnWebsite As Boolean = False
    <DataMember()> Public Property CacheInMemory As Boolean = False
    <DataMember()> Public Property Region As String
    <DataMember()> Public Property Description As String
    <DataMember()> Public Property EventOrganiser As String
    <DataMember()> Public Property RaceInfo As List(Of RaceProgressionObject)
    <DataMember()> Public Property CurrentClockTime As Long

    Public Function Clone() As EventObject
        Dim d As New EventObject
        d.EventDate = EventDate
        d.EventID = EventID
        d.EventName = EventName
        d.EventDateLong = EventDateLong
        d.EventGUID = EventGUID
        d.ShowOnWebsite = ShowOnWebsite
        d.Region = Region
        d.Description = Description
        d.EventOrganiser = EventOrganiser
        d.CacheInMemory = CacheInMemory
        d.MaxCheckpoints = MaxCheckpoints
        d.EventLicID = EventLicID

        ' A new list is built so the copy shares neither the list nor its entries; RaceInfo must
        ' not be Nothing, because the loop reads it directly.
        d.RaceInfo = New List(Of RaceProgressionObject)

        For Each oInfo In RaceInfo
            d.RaceInfo.Add(oInfo.Clone)
        Next
        d.CurrentClockTime = Me.CurrentClockTime
        Return d
    End Function

    ''' <summary>
    ''' Every field except EventID and EventGUID is overwritten, so the record keeps its identity.
    ''' RaceInfo is replaced only when the incoming list has entries; if it is Nothing or empty, the
    ''' current list is kept.
    ''' </summary>
    Public Sub Merge(ByVal cs As EventObject)
        EventDateLong = cs.EventDateLong
        EventDate = cs.EventDate
        EventName = cs.EventName
        ShowOnWebsite = cs.ShowOnWebsite
        Region = cs.Region
        Description = cs.Description
        EventOrganiser = cs.EventOrganiser
        CacheInMemory = cs.CacheInMemory
        MaxCheckpoints = cs.MaxCheckpoints
        EventLicID = cs.EventLicID
        If Not cs.RaceInfo Is Nothing AndAlso cs.RaceInfo.Count > 0 Then
            If RaceInfo Is Nothing Then RaceInfo = New List(Of RaceProgressionObject)
            ' Clearing and refilling happen under a lock on the list itself, so other code that
            ' locks the same list never sees it half rebuilt.
            SyncLock RaceInfo
                If RaceInfo Is Nothing Then
                    RaceInfo = New List(Of RaceProgressionObject)
                Else
                    RaceInfo.Clear()
                End If
                For Each oInfo In cs.RaceInfo
                    RaceInfo.Add(oInfo.Clone)
                Next
            End SyncLock
        End If
        ' Zero is treated as "no value". For example, a current value of 5000 and an incoming 0
        ' keep 5000, while an incoming 6000 replaces it.
        If Not CurrentClockTime = cs.CurrentClockTime AndAlso Not cs.CurrentClockTime = 0 Then
            CurrentClockTime = cs.CurrentClockTime
        End If
    End Sub

    Public Function toSQLUpdate() As String

        Dim sCache As String = "0"
        If CacheInMemory = True Then sCache = "1"
        Dim sSQL As String = "UPDATE Events" & " SET EventName='" & dbr(EventName) & "', EventDate=" & FormatSQLDate(New Date(Me.EventDateLong)) & ", "
        If ShowOnWebsite = True Then
            sSQL = sSQL & "ShowOnWebsite=1, "
        Else
            sSQL = sSQL & "ShowOnWebsite=0, "
        End If
        ' LicID is written only when it is positive; with 0 or a negative value, the column keeps
        ' its stored value.
        If EventLicID > 0 Then
            sSQL = sSQL & "LicID=" & EventLicID & ", "
        End If
        Dim sFields As String = "Region='" & dbr(Region) & "', CacheInMemory=" & sCache & ", Description='" & dbr(Description) & "' "

        sSQL = sSQL & sFields
        ' The row is matched by EventGUID, not by EventID.
        sSQL = sSQL & "WHERE EventGUID='" & dbr(Me.EventGUID) & "';"
        Return sSQL
    End Function
    Public Function toSQLCreate() As String
        ' The ten column names must stay in the same order as the values appended below; unlike
        ' the update, this statement includes EventOrganiser and EventID.
        Dim sSQL As String = "INSERT INTO Events" & " (EventName, EventDate, EventGUID, ShowOnWebsite, CacheInMemory, Region, Description, EventOrganiser, EventID, LicID) VALUES ("
        sSQL = sSQL & "'" & dbr(Me.EventName) & "', " & FormatSQLDate(Me.EventDate) & ", '" & dbr(Me.EventGUID) & "', "

        If ShowOnWebsite = True Then
            sSQL = sSQL & "1, "
        Else
            sSQL = sSQL & "0, "
        End If
        If CacheInMemory = True Then
            sSQL = sSQL & "1, "
        Else
            sSQL = sSQL & "0, "
        End If

        sSQL = sSQL & "'" & dbr(Region) & "', '" & dbr(Description) & "', '" & dbr(EventOrganiser) & "', " & EventID & ", " & EventLicID & ");"

        Return sSQL
    End Function

    Private Function FormatSQLDate(ByVal dateInput As Date) As String
        ' The hour is not padded but the minute is, and seconds are dropped. For example, 9 hours
        ' 7 minutes becomes "9:07".
        Return "CONVERT(DATETIME, '" & Format(dateInput, "yyyy-MM-dd") & " " & dateInput.Hour & ":" & Make2(dateInput.Minute) & "', 102)"
    End Function
    ''' <summary>
    ''' The integer minute is converted to a string implicitly and left-padded to two characters, so
    ''' "7" becomes "07"; longer input is returned unchanged.
    ''' </summary>
    Private Function Make2(ByVal strInput As String) As String
        Dim strOutput As String = strInput
        Do While Len(strOutput) < 2
            strOutput = "0" & strOutput
        Loop
        Return strOutput
    End Function
    Private Function dbr(ByVal sIn As String) As String
        ' Each single quote is doubled so the string stays inside its SQL literal, e.g. it's
        ' becomes it''s.
        Return Replace(sIn, "'", "''")

    End Function
End Class
