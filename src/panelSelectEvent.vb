' The command that moves on from event selection: it starts a separate thread to download the
' selected event's data.
Imports System.Threading
Imports System.Windows.Threading

Partial Public Class panelSelectEvent
    Inherits mBase

#Region "Commands"
    Public Class DoGoNextCommand
        Inherits mBaseCommand

        Public Property MyData As panelSelectEvent

        Public Sub New(sVM As panelSelectEvent)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Disabled when no event is selected or while a download is marked as running.
            Dim tReturn As Boolean = True
            If MyData.MyParent.SelectedEvent Is Nothing Then
                tReturn = False
            End If
            If MyData.isLoading Then
                tReturn = False
            End If
            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            Dim eventdownloadthread As Thread
            eventdownloadthread = New Thread(AddressOf MyData.threadprocDownloadData)
            ' Both flags are set before Start, so CanExecute already reports False while the
            ' thread runs and the thread sees isLocalEvent as False from its first line.
            MyData.isLoading = True
            MyData.MyParent.isLocalEvent = False
            eventdownloadthread.Start()
        End Sub
    End Class
#End Region

End Class
