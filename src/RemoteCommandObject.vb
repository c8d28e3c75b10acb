' Serializable data contract describing a command aimed at a station, identified by its GUID, with
' a target and a string payload. Both constructors set Line to "EOF", and the parameterless one
' starts every other string as empty rather than Nothing.
Imports System.Runtime.Serialization

<DataContract>
Public Class RemoteCommandObject
    Private _StationGUID As String
    <DataMember>
    Public Property StationGUID() As String
        Get
            Return _StationGUID
        End Get
        Set(ByVal value As String)
            _StationGUID = value
        End Set
    End Property
    Private _Command As String
    <DataMember>
    Public Property Command() As String
        Get
            Return _Command
        End Get
        Set(ByVal value As String)
            _Command = value
        End Set
    End Property
    Private _Target As String
    <DataMember>
    Public Property Target() As String
        Get
            Return _Target
        End Get
        Set(ByVal value As String)
            _Target = value
        End Set
    End Property
    Private _Payload As String
    <DataMember>
    Public Property Payload() As String
        Get
            Return _Payload
        End Get
        Set(ByVal value As String)
            _Payload = value
        End Set
    End Property
    Private _Line As String
    <DataMember>
    Public Property Line() As String
        Get
            Return _Line
        End Get
        Set(ByVal value As String)
            _Line = value
        End Set
    End Property
    ''' <summary>
    ''' Empty strings rather than Nothing mean a default instance serializes each member with a
    ''' value; StreamUpdateObject builds one of these when no command is given.
    ''' </summary>
    Public Sub New()
        StationGUID = ""
        Command = ""
        Target = ""
        Payload = ""
        Line = "EOF"
    End Sub
    ''' <summary>
    ''' Line is not a parameter here either; it is set to "EOF" just like in the parameterless
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal sGUID As String, ByVal sCommand As String, ByVal sTarget As String, ByVal sPayload As String)
        Me.StationGUID = sGUID
        Me.Command = sCommand
        Me.Target = sTarget
        Me.Payload = sPayload
        Me.Line = "EOF"
    End Sub

End Class
