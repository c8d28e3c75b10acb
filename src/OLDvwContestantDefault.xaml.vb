''' <summary>
''' Interaction logic for OLDvwContestantDefault.xaml
''' </summary>
Public Class OLDvwContestantDefault

End Class
