' Stand-in for the ColorPickerWPF library, which no package registry serves: a plain WPF dialog
' that lists the named colours and hands back the one the user picks.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class ColorPickerWindow
    Inherits Window

    Private ReadOnly ColorList As New ListBox

    Public Sub New()
        Title = "Select a colour"
        Width = 300
        Height = 400
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        For Each prop In GetType(Colors).GetProperties()
            Dim swatch As New StackPanel With {.Orientation = Orientation.Horizontal, .Tag = prop.GetValue(Nothing)}
            swatch.Children.Add(New Border With {.Width = 20, .Height = 14, .Background = New SolidColorBrush(CType(swatch.Tag, Color))})
            swatch.Children.Add(New TextBlock With {.Text = " " & prop.Name})
            ColorList.Items.Add(swatch)
        Next
        Dim ok As New Button With {.Content = "OK", .IsDefault = True}
        AddHandler ok.Click, Sub() DialogResult = ColorList.SelectedItem IsNot Nothing
        Dim cancel As New Button With {.Content = "Cancel", .IsCancel = True}
        Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
        buttons.Children.Add(ok)
        buttons.Children.Add(cancel)
        Dim root As New DockPanel
        DockPanel.SetDock(buttons, Dock.Bottom)
        root.Children.Add(buttons)
        root.Children.Add(ColorList)
        Content = root
    End Sub

    ''' <summary>
    ''' Shows the dialog; on OK the picked colour is written to color and True is returned.
    ''' </summary>
    Public Overloads Shared Function ShowDialog(ByRef color As Color) As Boolean
        Dim picker As New ColorPickerWindow
        If picker.ShowDialog() = True Then
            color = CType(CType(picker.ColorList.SelectedItem, StackPanel).Tag, Color)
            Return True
        End If
        Return False
    End Function
End Class
