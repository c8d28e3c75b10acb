''' <summary>
''' Interaction logic for frmPanelSpeaker.xaml
''' </summary>
Public Class frmPanelSpeaker

End Class
