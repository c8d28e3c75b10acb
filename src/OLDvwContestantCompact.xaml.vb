''' <summary>
''' Interaction logic for OLDvwContestantCompact.xaml
''' </summary>
Public Class OLDvwContestantCompact

End Class
