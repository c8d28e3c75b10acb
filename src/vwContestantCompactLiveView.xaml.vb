''' <summary>
''' Interaction logic for vwContestantCompactLiveView.xaml
''' </summary>
Public Class vwContestantCompactLiveView

End Class
