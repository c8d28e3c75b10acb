Imports System.Windows.Controls

''' <summary>
''' Interaction logic for frmPanelResults.xaml
''' </summary>
Public Class frmPanelResults
    Private Sub lbMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Me.lbMain.ScrollIntoView(Me.lbMain.SelectedItem)
    End Sub
End Class
