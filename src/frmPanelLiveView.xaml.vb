''' <summary>
''' Interaction logic for frmPanelLiveView.xaml
''' </summary>
Public Class frmPanelLiveView

End Class
