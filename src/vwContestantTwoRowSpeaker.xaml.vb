''' <summary>
''' Interaction logic for vwContestantTwoRowSpeaker.xaml
''' </summary>
Public Class vwContestantTwoRowSpeaker

End Class
