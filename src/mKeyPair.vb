''' <summary>
''' Pairs a name with a string value, and both raise change notifications when set. ToString returns
''' only the name, so a list showing these objects displays the key and not the value.
''' </summary>
Public Class mKeyPair
    Inherits mBase

    Private _KeyName As String
    Public Property KeyName() As String
        Get
            Return _KeyName
        End Get
        Set(ByVal value As String)
            _KeyName = value
            OnPropertyChanged("KeyName")
        End Set
    End Property

    Private _KeyValue As String
    Public Property KeyValue() As String
        Get
            Return _KeyValue
        End Get
        Set(ByVal value As String)
            _KeyValue = value
            OnPropertyChanged("KeyValue")
        End Set
    End Property


    ''' <summary>
    ''' Sets the fields directly, without raising notifications.
    ''' </summary>
    Public Sub New(SName As String, sValue As String)
        _KeyName = SName
        _KeyValue = sValue
    End Sub
    Public Overrides Function ToString() As String
        Return KeyName
    End Function
End Class
