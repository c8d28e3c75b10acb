''' <summary>
''' Interaction logic for frmConfigWindow.xaml
''' </summary>
Public Class frmConfigWindow

End Class
