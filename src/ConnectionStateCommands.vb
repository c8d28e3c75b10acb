Partial Public Class mConnectionHostObject
    Inherits mBase

#Region "Commands"
    ''' <summary>
    ''' Always enabled and ignores its parameter; each run calls RecheckIPs on the host object given
    ''' to the constructor.
    ''' </summary>
    Public Class DoReTestCommand
        Inherits mBaseCommand

        ''' <summary>
        ''' Public and settable, so assigning another object redirects later runs, and Nothing here
        ''' makes Execute throw.
        ''' </summary>
        Public Property MyData As mConnectionHostObject

        Public Sub New(sVM As mConnectionHostObject)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.RecheckIPs()
        End Sub
    End Class

    ''' <summary>
    ''' Same shape as the re-test command, but Execute calls RemoveMe; no confirmation or state
    ''' check runs first.
    ''' </summary>
    Public Class DoRemoveManualHostCommand
        Inherits mBaseCommand

        Public Property MyData As mConnectionHostObject

        Public Sub New(sVM As mConnectionHostObject)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.RemoveMe()
        End Sub
    End Class
#End Region

End Class

Partial Public Class mConnectionIPAdresses
    Inherits mBase

#Region "Commands"
    ''' <summary>
    ''' Built for one address object; Execute calls SetAsActive on that object, whatever the
    ''' parameter.
    ''' </summary>
    Public Class DoSelectIPCommand
        Inherits mBaseCommand

        Public Property MyData As mConnectionIPAdresses

        Public Sub New(sVM As mConnectionIPAdresses)
            MyData = sVM
        End Sub

        ''' <summary>
        ''' Returning True means the RequerySuggested wiring in mBaseCommand never disables a bound
        ''' control.
        ''' </summary>
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.SetAsActive()
        End Sub
    End Class
#End Region

End Class
