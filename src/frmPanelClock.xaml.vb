''' <summary>
''' Interaction logic for frmPanelClock.xaml
''' </summary>
Public Class frmPanelClock

End Class
