''' <summary>
''' Interaction logic for vwContestantDefault.xaml
''' </summary>
Public Class vwContestantDefault

End Class
