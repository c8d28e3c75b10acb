' Commands declared on the abstract panel base and typed to panelMasterObject, so one class serves
' every derived panel. They create a template from the panel, set its window location, or refresh
' the monitor list and pick a monitor. All three are always executable.
Partial Public MustInherit Class panelMasterObject
    Inherits mBase
#Region "Commands"

    Public Class DoCreateTemplateCommand
        Inherits mBaseCommand

        Public Property MyData As panelMasterObject

        Public Sub New(sVM As panelMasterObject)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter is ignored; the panel builds the template from its own state.
            MyData.CreateTemplateFromMe()
        End Sub
    End Class
    Public Class DoSetWindowSizeCommand
        Inherits mBaseCommand

        Public Property MyData As panelMasterObject

        Public Sub New(sVM As panelMasterObject)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.SetWindowLoc()
        End Sub
    End Class
    Public Class DoRefreshMonitorsCommand
        Inherits mBaseCommand

        Public Property MyData As panelMasterObject

        Public Sub New(sVM As panelMasterObject)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Monitors are refreshed before the selection is made, so the first entry of the new
            ' list is chosen; index 0 needs at least one monitor in MyMonitors after GetMonitors,
            ' otherwise the lookup throws.
            MyData.MyParent.GetMonitors()
            MyData.SelectedMonitor = MyData.MyParent.MyMonitors(0)
        End Sub
    End Class
#End Region

End Class
