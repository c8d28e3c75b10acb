Class MainWindow

    Public Sub New()
        InitializeComponent()
        ' The view model reads this window's resources (the contestant views) while it is built.
        DataContext = New vmRemoteDisplay(Me)
    End Sub

    ''' <summary>
    ''' The stream readers run foreground threads that only Disconnect stops, so closing the main
    ''' window ends the process.
    ''' </summary>
    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        End
    End Sub
End Class
