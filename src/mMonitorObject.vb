' Wraps a Windows Forms Screen with a short display name and a primary flag, so monitors can be
' listed by name. The constructor fills all three from the Screen, and ToString appends " (P)" to
' the primary screen's name.
Imports System.Windows.Forms

Public Class mMonitorObject
    Inherits mBase

    Private _MyMonitor As Screen
    Public Property MyMonitor() As Screen
        Get
            Return _MyMonitor
        End Get
        Set(ByVal value As Screen)
            _MyMonitor = value
            OnPropertyChanged("MyMonitor")
        End Set
    End Property

    Private _isPrimary As Boolean = False
    Public Property isPrimary() As Boolean
        Get
            Return _isPrimary
        End Get
        Set(ByVal value As Boolean)
            _isPrimary = value
            OnPropertyChanged("isPrimary")
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property


    Sub New(cs As Screen)
        _MyMonitor = cs
        _isPrimary = cs.Primary
        ' The name is the text after the last backslash: "\\.\DISPLAY2" gives "DISPLAY2". With no
        ' backslash, InStrRev returns 0 and the whole device name is kept.
        _Name = Mid(cs.DeviceName, InStrRev(cs.DeviceName, "\", , CompareMethod.Text) + 1)
    End Sub
    Public Overrides Function ToString() As String
        Dim sTmp As String = _Name
        If isPrimary Then sTmp &= " (P)"
        Return sTmp
    End Function
End Class
