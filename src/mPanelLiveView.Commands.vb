' Commands for the live-view panel, each wrapping the mPanelLiveView it was constructed with and
' forwarding Execute to one method on it. The file, brush and colour commands hand the command
' parameter on as a string, while the config, settings-panel, save and add-window commands ignore
' it. Every command here is always executable, including save, which sets no condition on a panel
' name.
Imports System.Windows.Threading

Partial Public Class mPanelLiveView
    Inherits panelMasterObject

#Region "Commands"
    Public Class DoSelectFileCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelLiveView

        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' ToString is called on the parameter, so it must not be Nothing; a Nothing parameter
            ' throws before SelectFile runs.
            MyData.SelectFile(parameter.ToString)
        End Sub
    End Class

    Public Class DoClearBrushCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelLiveView

        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Same non-Nothing precondition applies before ClearBrush is reached.
            MyData.ClearBrush(parameter.ToString)
        End Sub
    End Class

    Public Class DoSelectColorCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelLiveView

        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' SelectColorForBorder receives the parameter's text unchanged, and any object that is
            ' not Nothing can be passed because only its ToString result is used.
            MyData.SelectColorForBorder(parameter.ToString)
        End Sub
    End Class

    Public Class DoOpenConfigScreenCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelLiveView
        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            ' Each execution builds a fresh configuration window bound to this same panel object,
            ' so repeated runs give several windows sharing one set of data.
            Dim mnu As frmConfigWindow = New frmConfigWindow()
            mnu.DataContext = MyData
            mnu.Show()
        End Sub
    End Class

    Public Class DoCloseSettinsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelLiveView
        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            MyData.ClosePanel()
        End Sub
    End Class

    Public Class DoOpenSettingsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelLiveView
        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            MyData.OpenPanel()
        End Sub
    End Class

    Public Class DoSaveScreenCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelLiveView

        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Always True: saving this panel is not gated on a name or any other field, so
            ' CreateScreen can run with a blank PanelName.
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.CreateScreen()
        End Sub
    End Class

    Public Class DoAddWindowCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelLiveView

        Public Sub New(sVM As mPanelLiveView)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter is ignored; AddWindow is called once per execution.
            MyData.AddWindow()
        End Sub
    End Class
#End Region

End Class
