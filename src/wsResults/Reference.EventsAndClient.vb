' Defines the data contracts exchanged with a results web service, plus a WCF client proxy that
' calls that service. Each data class keeps its values in private fields. A setter stores a value
' and raises PropertyChanged only when the value differs from the stored one, so bound views
' refresh only on real changes. Members the serializer does not recognise are kept in
' ExtensionData and written back on the next serialization. The client adds no logic of its own:
' each call passes its arguments straight to the channel from ClientBase and returns the service
' reply. GetEventMeta answers with mEventMeta and GetResultsPaged with PagedResults.
Option Strict On
Option Explicit On


Namespace wsResults
    
    ''' <summary>
    ''' Holds one event's descriptive values. The serializer matches the Name and Namespace given in
    ''' DataContractAttribute, not the VB class name. Renaming the class is harmless, but changing
    ''' those two values would stop the contract matching the service.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EventObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class EventObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps this slot out of classic serialization under SerializableAttribute.
        ''' The data contract serializer fills and reads it only through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets classic deserialization accept data that lacks this field. A missing
        ''' field keeps its default value: False, Nothing or 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CacheInMemoryField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        ''' <summary>
        ''' EventDate and EventDateLong are stored separately. Setting one never changes the other,
        ''' so nothing here keeps them consistent.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventDateField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventDateLongField As Long
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventGUIDField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventLicIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventOrganiserField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MaxCheckpointsField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RegionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ShowOnWebsiteField As Boolean
        
        '''<summary>
        '''Gets or sets the additional data contained in the extension data slot during deserialization.
        '''</summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Returns whatever unknown members the last deserialization captured, or Nothing
                ' if the object was built locally.
                Return Me.extensionDataField
            End Get
            Set
                ' Unlike the data members, assigning here raises no PropertyChanged.
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CacheInMemory() As Boolean
            Get
                Return Me.CacheInMemoryField
            End Get
            Set
                ' Boolean values are compared by value. Setting True twice in a row raises the
                ' event once, on the first assignment only.
                If (Me.CacheInMemoryField.Equals(value) <> True) Then
                    Me.CacheInMemoryField = value
                    Me.RaisePropertyChanged("CacheInMemory")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                ' Strings are compared by reference, not by content. Assigning an equal string
                ' held in a different instance still counts as a change and raises the event.
                ' Assigning Nothing over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> True) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventDate() As Date
            Get
                Return Me.EventDateField
            End Get
            Set
                ' Skips the store and the notification when the new Date equals the current one.
                If (Me.EventDateField.Equals(value) <> True) Then
                    Me.EventDateField = value
                    Me.RaisePropertyChanged("EventDate")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventDateLong() As Long
            Get
                Return Me.EventDateLongField
            End Get
            Set
                ' Long values are compared by value, so re-assigning the same number is silent.
                If (Me.EventDateLongField.Equals(value) <> True) Then
                    Me.EventDateLongField = value
                    Me.RaisePropertyChanged("EventDateLong")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventGUID() As String
            Get
                Return Me.EventGUIDField
            End Get
            Set
                ' Stored as free text with no format check. Any string, including Nothing, is
                ' accepted.
                If (Object.ReferenceEquals(Me.EventGUIDField, value) <> True) Then
                    Me.EventGUIDField = value
                    Me.RaisePropertyChanged("EventGUID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventID() As Integer
            Get
                Return Me.EventIDField
            End Get
            Set
                ' Integer comparison. The first assignment of 0 to a fresh object is silent,
                ' because the field already holds 0.
                If (Me.EventIDField.Equals(value) <> True) Then
                    Me.EventIDField = value
                    Me.RaisePropertyChanged("EventID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventLicID() As Integer
            Get
                Return Me.EventLicIDField
            End Get
            Set
                If (Me.EventLicIDField.Equals(value) <> True) Then
                    Me.EventLicIDField = value
                    Me.RaisePropertyChanged("EventLicID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventName() As String
            Get
                Return Me.EventNameField
            End Get
            Set
                ' Same reference check as Description. An equal name held in a new instance raises
                ' PropertyChanged again.
                If (Object.ReferenceEquals(Me.EventNameField, value) <> True) Then
                    Me.EventNameField = value
                    Me.RaisePropertyChanged("EventName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventOrganiser() As String
            Get
                Return Me.EventOrganiserField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EventOrganiserField, value) <> True) Then
                    Me.EventOrganiserField = value
                    Me.RaisePropertyChanged("EventOrganiser")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MaxCheckpoints() As Integer
            Get
                Return Me.MaxCheckpointsField
            End Get
            Set
                ' No range check: zero or negative counts are stored and reported as given.
                If (Me.MaxCheckpointsField.Equals(value) <> True) Then
                    Me.MaxCheckpointsField = value
                    Me.RaisePropertyChanged("MaxCheckpoints")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Region() As String
            Get
                Return Me.RegionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RegionField, value) <> True) Then
                    Me.RegionField = value
                    Me.RaisePropertyChanged("Region")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ShowOnWebsite() As Boolean
            Get
                Return Me.ShowOnWebsiteField
            End Get
            Set
                ' Boolean value comparison, as in CacheInMemory.
                If (Me.ShowOnWebsiteField.Equals(value) <> True) Then
                    Me.ShowOnWebsiteField = value
                    Me.RaisePropertyChanged("ShowOnWebsite")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers attached here run synchronously, on whichever thread calls a setter.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so that derived classes can notify too. RaiseEvent does nothing when no
        ''' handler is attached, so setters work without listeners.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries three string lists for one event, plus that event's EventID.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mEventMeta", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class mEventMeta
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Arrays travel whole. The field holds whatever array instance the serializer or caller
        ''' supplies, and may be Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AffiliationsField() As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CategoriesField() As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DistancesField() As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventIDField As Integer
        
        '''<summary>
        '''Gets or sets the additional data contained in the extension data slot during deserialization.
        '''</summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Same extension slot as in EventObject: unknown members land here during
                ' deserialization.
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Affiliations() As String()
            Get
                Return Me.AffiliationsField
            End Get
            Set
                ' Arrays are compared by reference. Changing an element of the current array in
                ' place raises nothing. Assigning a new array, even one with identical contents,
                ' raises the event.
                If (Object.ReferenceEquals(Me.AffiliationsField, value) <> True) Then
                    Me.AffiliationsField = value
                    Me.RaisePropertyChanged("Affiliations")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Categories() As String()
            Get
                Return Me.CategoriesField
            End Get
            Set
                ' Same reference rule as Affiliations. To notify listeners after editing, assign a
                ' new array.
                If (Object.ReferenceEquals(Me.CategoriesField, value) <> True) Then
                    Me.CategoriesField = value
                    Me.RaisePropertyChanged("Categories")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Distances() As String()
            Get
                Return Me.DistancesField
            End Get
            Set
                ' Same reference rule. A Nothing value stays Nothing and is not replaced with an
                ' empty array.
                If (Object.ReferenceEquals(Me.DistancesField, value) <> True) Then
                    Me.DistancesField = value
                    Me.RaisePropertyChanged("Distances")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventID() As Integer
            Get
                Return Me.EventIDField
            End Get
            Set
                ' Integer value comparison.
                If (Me.EventIDField.Equals(value) <> True) Then
                    Me.EventIDField = value
                    Me.RaisePropertyChanged("EventID")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises the event with the property name exactly as passed. A misspelt name would leave
        ''' bindings on the real property stale.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds one page of contestant results, together with the page position reported by the
    ''' service.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PagedResults", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class PagedResults
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' CurrentPage and TotalPages are independent integers. Nothing checks that CurrentPage
        ''' lies between 1 and TotalPages.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CurrentPageField As Integer
        
        ''' <summary>
        ''' With no Name on its DataMember, the property name Resulst is the member name the
        ''' serializer matches. Renaming the property would leave this member unfilled.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResulstField() As ContestantObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TotalPagesField As Integer
        
        '''<summary>
        '''Gets or sets the additional data contained in the extension data slot during deserialization.
        '''</summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Extension slot, as in the other contracts.
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CurrentPage() As Integer
            Get
                Return Me.CurrentPageField
            End Get
            Set
                ' Integer comparison. For example, moving from page 2 to page 3 raises CurrentPage
                ' once.
                If (Me.CurrentPageField.Equals(value) <> True) Then
                    Me.CurrentPageField = value
                    Me.RaisePropertyChanged("CurrentPage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Resulst() As ContestantObject()
            Get
                Return Me.ResulstField
            End Get
            Set
                ' Reference comparison on the array, so only a new array instance raises
                ' PropertyChanged.
                If (Object.ReferenceEquals(Me.ResulstField, value) <> True) Then
                    Me.ResulstField = value
                    Me.RaisePropertyChanged("Resulst")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TotalPages() As Integer
            Get
                Return Me.TotalPagesField
            End Get
            Set
                ' Stores any integer, including 0 when no pages exist.
                If (Me.TotalPagesField.Equals(value) <> True) Then
                    Me.TotalPagesField = value
                    Me.RaisePropertyChanged("TotalPages")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Notifies under the name passed in, here one of CurrentPage, Resulst or TotalPages.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' A typed WCF proxy. ClientBase owns the channel and its open and close lifecycle, so callers
    ''' close or abort the client after use. Each method just forwards to that channel.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class MyResultWebserviceClient
        Inherits System.ServiceModel.ClientBase(Of RemoteDisplay.wsResults.IMyResultWebservice)
        Implements RemoteDisplay.wsResults.IMyResultWebservice
        
        ''' <summary>
        ''' Reads the endpoint for this contract from application configuration. ClientBase throws
        ''' if the configuration has no matching endpoint, or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks one named endpoint from configuration when several exist for the contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named endpoint's binding but sends calls to the given address string instead of
        ''' the configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the previous constructor, but takes an EndpointAddress already built by the
        ''' caller.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the proxy entirely in code, with no configuration file involved.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function Ping() As String Implements RemoteDisplay.wsResults.IMyResultWebservice.Ping
            ' Returns the service's reply unchanged. Communication failures surface as exceptions
            ' from the channel.
            Return MyBase.Channel.Ping
        End Function
        
        Public Function PingAsync() As System.Threading.Tasks.Task(Of String) Implements RemoteDisplay.wsResults.IMyResultWebservice.PingAsync
            ' Returns the channel's task directly. A failure shows up when the task is awaited,
            ' not when this method is called.
            Return MyBase.Channel.PingAsync
        End Function
        
        Public Function GetResults(ByVal EventID As Integer, ByVal SortOn As RemoteDisplay.wsResults.ResultSortType, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String) As RemoteDisplay.wsResults.ContestantObject() Implements RemoteDisplay.wsResults.IMyResultWebservice.GetResults
            ' The three filter strings are sent exactly as given. How Nothing or an empty filter
            ' is treated depends on the service. SortOn travels as the ResultSortType enum value.
            Return MyBase.Channel.GetResults(EventID, SortOn, Distance, Category, Affiliation)
        End Function
        
        Public Function GetResultsAsync(ByVal EventID As Integer, ByVal SortOn As RemoteDisplay.wsResults.ResultSortType, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String) As System.Threading.Tasks.Task(Of RemoteDisplay.wsResults.ContestantObject()) Implements RemoteDisplay.wsResults.IMyResultWebservice.GetResultsAsync
            ' The asynchronous twin of GetResults, with the same arguments.
            Return MyBase.Channel.GetResultsAsync(EventID, SortOn, Distance, Category, Affiliation)
        End Function
        
        Public Function GetFrontPageData(ByVal Region As String) As RemoteDisplay.wsResults.mFrontPageResultObject Implements RemoteDisplay.wsResults.IMyResultWebservice.GetFrontPageData
            ' Region is sent as given. Its value type matches the Region field of EventObject, but
            ' nothing here links the two.
            Return MyBase.Channel.GetFrontPageData(Region)
        End Function
        
        Public Function GetFrontPageDataAsync(ByVal Region As String) As System.Threading.Tasks.Task(Of RemoteDisplay.wsResults.mFrontPageResultObject) Implements RemoteDisplay.wsResults.IMyResultWebservice.GetFrontPageDataAsync
            ' Asynchronous form of GetFrontPageData.
            Return MyBase.Channel.GetFrontPageDataAsync(Region)
        End Function
        
        Public Function GetEventMeta(ByVal EventID As Integer) As RemoteDisplay.wsResults.mEventMeta Implements RemoteDisplay.wsResults.IMyResultWebservice.GetEventMeta
            ' Returns the service's mEventMeta. Its array members can feed the Distance, Category
            ' and Affiliation arguments of the results calls.
            Return MyBase.Channel.GetEventMeta(EventID)
        End Function
        
        Public Function GetEventMetaAsync(ByVal EventID As Integer) As System.Threading.Tasks.Task(Of RemoteDisplay.wsResults.mEventMeta) Implements RemoteDisplay.wsResults.IMyResultWebservice.GetEventMetaAsync
            ' Asynchronous form of GetEventMeta.
            Return MyBase.Channel.GetEventMetaAsync(EventID)
        End Function
        
        Public Function GetResultsPaged(ByVal EventID As Integer, ByVal SortOn As RemoteDisplay.wsResults.ResultSortType, ByVal Page As String, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String, ByVal Searchfor As String) As RemoteDisplay.wsResults.PagedResults Implements RemoteDisplay.wsResults.IMyResultWebservice.GetResultsPaged
            ' Page is sent as a String, while PagedResults reports CurrentPage as an Integer.
            ' Callers convert the page number themselves. Searchfor is an extra free-text argument
            ' that only this pair of calls takes.
            Return MyBase.Channel.GetResultsPaged(EventID, SortOn, Page, Distance, Category, Affiliation, Searchfor)
        End Function
        
        Public Function GetResultsPagedAsync(ByVal EventID As Integer, ByVal SortOn As RemoteDisplay.wsResults.ResultSortType, ByVal Page As String, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String, ByVal Searchfor As String) As System.Threading.Tasks.Task(Of RemoteDisplay.wsResults.PagedResults) Implements RemoteDisplay.wsResults.IMyResultWebservice.GetResultsPagedAsync
            ' Asynchronous form of GetResultsPaged, with identical arguments.
            Return MyBase.Channel.GetResultsPagedAsync(EventID, SortOn, Page, Distance, Category, Affiliation, Searchfor)
        End Function
        
        Public Function GetResultsBib(ByVal EventID As Integer, ByVal iBib As Integer) As RemoteDisplay.wsResults.ContestantObject Implements RemoteDisplay.wsResults.IMyResultWebservice.GetResultsBib
            ' Asks for a single contestant by EventID and bib number, and returns one
            ' ContestantObject rather than an array.
            Return MyBase.Channel.GetResultsBib(EventID, iBib)
        End Function
        
        Public Function GetResultsBibAsync(ByVal EventID As Integer, ByVal iBib As Integer) As System.Threading.Tasks.Task(Of RemoteDisplay.wsResults.ContestantObject) Implements RemoteDisplay.wsResults.IMyResultWebservice.GetResultsBibAsync
            ' Asynchronous form of GetResultsBib.
            Return MyBase.Channel.GetResultsBibAsync(EventID, iBib)
        End Function
    End Class
End Namespace
