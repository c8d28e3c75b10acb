''' <summary>
''' Commands for the main screen, all of which act on MyData.MyParent rather than on the screen
''' object itself: loading test data, loading the selected display template, resetting the
''' connection and clearing live views. Only the template command can be disabled, and it stays off
''' until the parent has a display template selected.
''' </summary>
Public Class panelMainScreen
    Inherits mBase

#Region "Commands"
    Public Class DoAddTestLinesCommand
        Inherits mBaseCommand

        ''' <summary>
        ''' Every Execute in this class goes through MyData.MyParent, so MyParent must be set before
        ''' any command runs.
        ''' </summary>
        Public Property MyData As panelMainScreen

        Public Sub New(sVM As panelMainScreen)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.MyParent.LoadTestData()
        End Sub
    End Class
    Public Class DoLoadTemplateCommand
        Inherits mBaseCommand

        Public Property MyData As panelMainScreen

        Public Sub New(sVM As panelMainScreen)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Dim tReturn As Boolean = True
            ' With no display template selected on the parent, the command reports False, so
            ' LoadTemplate is not reached through a check-then-run caller.
            If MyData.MyParent.SelectedDisplayTemplate Is Nothing Then
                tReturn = False
            End If
            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.MyParent.LoadTemplate()
        End Sub
    End Class
    Public Class DoResetConnCommand
        Inherits mBaseCommand

        Public Property MyData As panelMainScreen

        Public Sub New(sVM As panelMainScreen)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Forwarded as is; the parameter is not used.
            MyData.MyParent.ResetConnection()
        End Sub
    End Class

    Public Class DoClearLiveViewCommand
        Inherits mBaseCommand

        Public Property MyData As panelMainScreen

        Public Sub New(sVM As panelMainScreen)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.MyParent.ClearLiveViews()
        End Sub
    End Class

#End Region

End Class
