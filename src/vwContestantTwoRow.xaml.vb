''' <summary>
''' Interaction logic for vwContestantTwoRow.xaml
''' </summary>
Public Class vwContestantTwoRow

End Class
