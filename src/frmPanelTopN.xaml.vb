''' <summary>
''' Interaction logic for frmPanelTopN.xaml
''' </summary>
Public Class frmPanelTopN

End Class
