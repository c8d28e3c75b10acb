' Defines four serializable data-contract classes: a contestant record with personal details,
' timing values and nested lists; a checkpoint split; a name/value pair; and a grouping of three
' event lists. ContestantObject holds arrays of CheckpointObject and KeyPairObject, and
' mFrontPageResultObject holds three arrays of EventObject. Every class follows one pattern: a
' private backing field per data member and a public property that the DataContractSerializer
' reads and writes. Each data-member setter assigns the value and raises PropertyChanged only when
' the value differs from the stored one. ExtensionData keeps members this side does not declare,
' so they survive a read-then-write round trip. The classes only store values and send change
' notifications, so paired values such as a time string and its TimeSpan must be kept consistent
' by the caller.
Option Strict On
Option Explicit On


Namespace wsResults
    
    ''' <summary>
    ''' Contestant record. The explicit Name in DataContractAttribute fixes the contract name, so
    ''' renaming the VB class does not change the serialized element name, but changing that Name or
    ''' Namespace breaks matching with the other endpoint. The DebuggerStepThrough attribute makes
    ''' the debugger step over these accessors instead of into them, so breakpoints inside them may
    ''' not behave as expected.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ContestantObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class ContestantObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds unknown members captured by the DataContractSerializer through
        ''' IExtensibleDataObject. NonSerialized keeps it out of field-based formatters used because
        ''' of SerializableAttribute, so only contract serialization preserves that data.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets field-based deserialization accept payloads that lack this member;
        ''' the field then keeps its default value (Nothing for strings and arrays, 0 for Integer,
        ''' TimeSpan.Zero for TimeSpan) instead of causing an error.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AffiliationField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BibNumberField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CategoryField As String
        
        ''' <summary>
        ''' Array of per-checkpoint splits. It stays Nothing when the payload has no checkpoints, so
        ''' readers must check for Nothing as well as for an empty array.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CheckpointsField() As CheckpointObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ContestantStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DistanceField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventIDField As Integer
        
        ''' <summary>
        ''' Free-form name/value pairs beyond the fixed members. Nothing here enforces unique
        ''' KeyName values, so lookups must decide how to handle repeated keys.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ExtraDataField() As KeyPairObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FirstNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FullNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private GunResultField As String
        
        ''' <summary>
        ''' Stored separately from the GunResult string. Setting one does not update the other, so
        ''' the two can disagree unless the producer fills both.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private GunResultTimespanField As System.TimeSpan
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LapCorrectionField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LapDistanceField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastCheckpointIndexField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastCheckpointNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastCheckpointTimeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastCheckpointTimespanField As System.TimeSpan
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MatResultField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MatResultTimespanField As System.TimeSpan
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MiddelNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PhoneNoField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PlaceField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TotalDistanceField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TotalDistanceStringField As String
        
        ''' <summary>
        ''' Browsable(false) hides this from property grids and designers. Unlike the data members,
        ''' its setter has no equality check and raises no PropertyChanged, because the serializer
        ''' sets it as plumbing rather than as observable state.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataMemberAttribute with no Name uses the property name as the wire name. With no Order
        ''' set, members are serialized in alphabetical order, which matches the declaration order
        ''' used here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Affiliation() As String
            Get
                Return Me.AffiliationField
            End Get
            Set
                ' Strings are compared by reference, not by content. For example, if the field
                ' holds "Ann" and the value is String.Concat("A", "nn"), the two are distinct
                ' instances, so the event fires even though the text is the same. Assigning
                ' Nothing over Nothing raises nothing; assigning Nothing over a value raises the
                ' event.
                If (Object.ReferenceEquals(Me.AffiliationField, value) <> true) Then
                    Me.AffiliationField = value
                    Me.RaisePropertyChanged("Affiliation")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Integer members use Equals, which compares values rather than references, so repeating
        ''' the same number is ignored.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property BibNumber() As Integer
            Get
                Return Me.BibNumberField
            End Get
            Set
                ' For example, setting BibNumber to 42 twice raises PropertyChanged once: the
                ' second call finds 42.Equals(42) true and returns without assigning.
                If (Me.BibNumberField.Equals(value) <> true) Then
                    Me.BibNumberField = value
                    Me.RaisePropertyChanged("BibNumber")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Category() As String
            Get
                Return Me.CategoryField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CategoryField, value) <> true) Then
                    Me.CategoryField = value
                    Me.RaisePropertyChanged("Category")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Because the check is by reference, replacing an element inside the existing array
        ''' (Checkpoints(0) = x) raises no PropertyChanged. To notify listeners, assign a new array
        ''' instance.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Checkpoints() As CheckpointObject()
            Get
                Return Me.CheckpointsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CheckpointsField, value) <> true) Then
                    Me.CheckpointsField = value
                    Me.RaisePropertyChanged("Checkpoints")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ContestantState() As String
            Get
                Return Me.ContestantStateField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ContestantStateField, value) <> true) Then
                    Me.ContestantStateField = value
                    Me.RaisePropertyChanged("ContestantState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Distance() As String
            Get
                Return Me.DistanceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DistanceField, value) <> true) Then
                    Me.DistanceField = value
                    Me.RaisePropertyChanged("Distance")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Email() As String
            Get
                Return Me.EmailField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EmailField, value) <> true) Then
                    Me.EmailField = value
                    Me.RaisePropertyChanged("Email")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EventID() As Integer
            Get
                Return Me.EventIDField
            End Get
            Set
                If (Me.EventIDField.Equals(value) <> true) Then
                    Me.EventIDField = value
                    Me.RaisePropertyChanged("EventID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Same reference rule as Checkpoints: changing items in place is silent, and only
        ''' assigning a different array fires the event.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ExtraData() As KeyPairObject()
            Get
                Return Me.ExtraDataField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ExtraDataField, value) <> true) Then
                    Me.ExtraDataField = value
                    Me.RaisePropertyChanged("ExtraData")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FirstName() As String
            Get
                Return Me.FirstNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FirstNameField, value) <> true) Then
                    Me.FirstNameField = value
                    Me.RaisePropertyChanged("FirstName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FullName() As String
            Get
                Return Me.FullNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FullNameField, value) <> true) Then
                    Me.FullNameField = value
                    Me.RaisePropertyChanged("FullName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Text form of the gun-based result. It has no link to GunResultTimespan, and no parsing
        ''' or formatting happens here, so binding to one does not reflect changes made to the
        ''' other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property GunResult() As String
            Get
                Return Me.GunResultField
            End Get
            Set
                If (Object.ReferenceEquals(Me.GunResultField, value) <> true) Then
                    Me.GunResultField = value
                    Me.RaisePropertyChanged("GunResult")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property GunResultTimespan() As System.TimeSpan
            Get
                Return Me.GunResultTimespanField
            End Get
            Set
                ' TimeSpan.Equals compares ticks. For example, if the field holds
                ' TimeSpan.FromSeconds(90), assigning TimeSpan.FromMinutes(1.5) is equal, so no
                ' event is raised.
                If (Me.GunResultTimespanField.Equals(value) <> true) Then
                    Me.GunResultTimespanField = value
                    Me.RaisePropertyChanged("GunResultTimespan")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LapCorrection() As Integer
            Get
                Return Me.LapCorrectionField
            End Get
            Set
                If (Me.LapCorrectionField.Equals(value) <> true) Then
                    Me.LapCorrectionField = value
                    Me.RaisePropertyChanged("LapCorrection")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LapDistance() As Integer
            Get
                Return Me.LapDistanceField
            End Get
            Set
                If (Me.LapDistanceField.Equals(value) <> true) Then
                    Me.LapDistanceField = value
                    Me.RaisePropertyChanged("LapDistance")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' No range check is made against the Checkpoints array. A value of 0 can mean either a
        ''' real first index or an absent member, because 0 is also the default.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastCheckpointIndex() As Integer
            Get
                Return Me.LastCheckpointIndexField
            End Get
            Set
                If (Me.LastCheckpointIndexField.Equals(value) <> true) Then
                    Me.LastCheckpointIndexField = value
                    Me.RaisePropertyChanged("LastCheckpointIndex")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastCheckpointName() As String
            Get
                Return Me.LastCheckpointNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LastCheckpointNameField, value) <> true) Then
                    Me.LastCheckpointNameField = value
                    Me.RaisePropertyChanged("LastCheckpointName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastCheckpointTime() As String
            Get
                Return Me.LastCheckpointTimeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LastCheckpointTimeField, value) <> true) Then
                    Me.LastCheckpointTimeField = value
                    Me.RaisePropertyChanged("LastCheckpointTime")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Independent of LastCheckpointTime and LastCheckpointName. The three are separate members
        ''' that this class does not derive from Checkpoints, so a consumer must not assume they
        ''' match the last array entry.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastCheckpointTimespan() As System.TimeSpan
            Get
                Return Me.LastCheckpointTimespanField
            End Get
            Set
                If (Me.LastCheckpointTimespanField.Equals(value) <> true) Then
                    Me.LastCheckpointTimespanField = value
                    Me.RaisePropertyChanged("LastCheckpointTimespan")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastName() As String
            Get
                Return Me.LastNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LastNameField, value) <> true) Then
                    Me.LastNameField = value
                    Me.RaisePropertyChanged("LastName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MatResult() As String
            Get
                Return Me.MatResultField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MatResultField, value) <> true) Then
                    Me.MatResultField = value
                    Me.RaisePropertyChanged("MatResult")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MatResultTimespan() As System.TimeSpan
            Get
                Return Me.MatResultTimespanField
            End Get
            Set
                If (Me.MatResultTimespanField.Equals(value) <> true) Then
                    Me.MatResultTimespanField = value
                    Me.RaisePropertyChanged("MatResultTimespan")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The property name is also the serialized member name, so correcting its spelling would
        ''' change the wire name and stop it from matching the other endpoint.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property MiddelName() As String
            Get
                Return Me.MiddelNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MiddelNameField, value) <> true) Then
                    Me.MiddelNameField = value
                    Me.RaisePropertyChanged("MiddelName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property PhoneNo() As String
            Get
                Return Me.PhoneNoField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PhoneNoField, value) <> true) Then
                    Me.PhoneNoField = value
                    Me.RaisePropertyChanged("PhoneNo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Place() As Integer
            Get
                Return Me.PlaceField
            End Get
            Set
                If (Me.PlaceField.Equals(value) <> true) Then
                    Me.PlaceField = value
                    Me.RaisePropertyChanged("Place")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Integer counterpart of TotalDistanceString. Neither one is computed from the other here,
        ''' so both must be set by whoever fills the object.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TotalDistance() As Integer
            Get
                Return Me.TotalDistanceField
            End Get
            Set
                If (Me.TotalDistanceField.Equals(value) <> true) Then
                    Me.TotalDistanceField = value
                    Me.RaisePropertyChanged("TotalDistance")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TotalDistanceString() As String
            Get
                Return Me.TotalDistanceStringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TotalDistanceStringField, value) <> true) Then
                    Me.TotalDistanceStringField = value
                    Me.RaisePropertyChanged("TotalDistanceString")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' PropertyChanged is raised synchronously on the thread that calls the setter, after the
        ''' backing field has been updated, so handlers that read the property see the new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' VB's RaiseEvent does nothing when no handler is attached, so no null check is needed.
        ''' During contract deserialization, setters run on a freshly created instance that has no
        ''' subscribers yet, so those calls go unobserved. Protected access lets derived classes
        ''' raise notifications for their own members.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One checkpoint split within a contestant's Checkpoints array. Each timing value comes as a
    ''' display string plus a TimeSpan, and the two forms are stored independently.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CheckpointObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class CheckpointObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CheckpointNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CheckpointResultField As String
        
        ''' <summary>
        ''' Name spelled as it appears on the wire; renaming the property would change the
        ''' serialized member name.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CummulativeStringField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CummulativeTimespanField As System.TimeSpan
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LapTimeStringField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LapTimespanField As System.TimeSpan
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CheckpointName() As String
            Get
                Return Me.CheckpointNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CheckpointNameField, value) <> true) Then
                    Me.CheckpointNameField = value
                    Me.RaisePropertyChanged("CheckpointName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CheckpointResult() As String
            Get
                Return Me.CheckpointResultField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CheckpointResultField, value) <> true) Then
                    Me.CheckpointResultField = value
                    Me.RaisePropertyChanged("CheckpointResult")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CummulativeString() As String
            Get
                Return Me.CummulativeStringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CummulativeStringField, value) <> true) Then
                    Me.CummulativeStringField = value
                    Me.RaisePropertyChanged("CummulativeString")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Uses value equality on ticks, so assigning the same duration again raises nothing. It is
        ''' not derived from LapTimespan values; whoever fills the object must supply it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CummulativeTimespan() As System.TimeSpan
            Get
                Return Me.CummulativeTimespanField
            End Get
            Set
                If (Me.CummulativeTimespanField.Equals(value) <> true) Then
                    Me.CummulativeTimespanField = value
                    Me.RaisePropertyChanged("CummulativeTimespan")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LapTimeString() As String
            Get
                Return Me.LapTimeStringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LapTimeStringField, value) <> true) Then
                    Me.LapTimeStringField = value
                    Me.RaisePropertyChanged("LapTimeString")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Per-lap duration, separate from CummulativeTimespan. Nothing here checks that cumulative
        ''' values across the array equal the running sum of these laps.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LapTimespan() As System.TimeSpan
            Get
                Return Me.LapTimespanField
            End Get
            Set
                If (Me.LapTimespanField.Equals(value) <> true) Then
                    Me.LapTimespanField = value
                    Me.RaisePropertyChanged("LapTimespan")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same notification helper as in ContestantObject; each class carries its own copy because
        ''' they share no base class beyond Object.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' A name/value pair used for ContestantObject.ExtraData. Both parts are strings, so any typed
    ''' value must be converted by the caller, and either part may be Nothing when missing from the
    ''' payload.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="KeyPairObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class KeyPairObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeyNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeyValueField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property KeyName() As String
            Get
                Return Me.KeyNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.KeyNameField, value) <> true) Then
                    Me.KeyNameField = value
                    Me.RaisePropertyChanged("KeyName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Compared by reference like the other strings, so an equal but separately built string
        ''' still raises PropertyChanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property KeyValue() As String
            Get
                Return Me.KeyValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.KeyValueField, value) <> true) Then
                    Me.KeyValueField = value
                    Me.RaisePropertyChanged("KeyValue")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Groups three lists of EventObject under one contract. It only stores the arrays and does not
    ''' filter or sort them, so which events fall into which list is decided by the code that fills
    ''' it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mFrontPageResultObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS"),  _
     System.SerializableAttribute()>  _
    Public Class mFrontPageResultObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Each of the three arrays defaults to Nothing when absent from the payload, so a reader
        ''' must handle Nothing separately from an empty list.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ComingEventsField() As EventObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastEventsField() As EventObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TodayEventsField() As EventObject
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Assigning a new array raises PropertyChanged for this member only; editing elements of
        ''' the current array in place raises nothing, and the other two lists are unaffected.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ComingEvents() As EventObject()
            Get
                Return Me.ComingEventsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ComingEventsField, value) <> true) Then
                    Me.ComingEventsField = value
                    Me.RaisePropertyChanged("ComingEvents")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastEvents() As EventObject()
            Get
                Return Me.LastEventsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LastEventsField, value) <> true) Then
                    Me.LastEventsField = value
                    Me.RaisePropertyChanged("LastEvents")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TodayEvents() As EventObject()
            Get
                Return Me.TodayEventsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TodayEventsField, value) <> true) Then
                    Me.TodayEventsField = value
                    Me.RaisePropertyChanged("TodayEvents")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners receive the property name as a string, matching the member names passed by the
        ''' setters above.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises the event with this instance as sender and the given property name in the event
        ''' arguments.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
