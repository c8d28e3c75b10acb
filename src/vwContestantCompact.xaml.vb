''' <summary>
''' Interaction logic for vwContestantCompact.xaml
''' </summary>
Public Class vwContestantCompact

End Class
