' Commands for the speaker panel, each keeping the mPanelSpeaker it was constructed with and
' forwarding Execute to one method on it: search, configuration window, opening and closing the
' settings panel, save, and add window. Every command here is always executable, and none of them
' reads the command parameter.
Imports System.Windows.Threading

Partial Public Class mPanelSpeaker
    Inherits panelMasterObject

#Region "Commands"
    Public Class DoGoSearchCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelSpeaker

        Public Sub New(sVM As mPanelSpeaker)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Always enabled, so no search input is checked here before DoSearch runs.
            MyData.DoSearch()
        End Sub
    End Class
    Public Class DoOpenConfigScreenCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelSpeaker
        Public Sub New(sVM As mPanelSpeaker)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            Dim mnu As frmConfigWindow = New frmConfigWindow()
            ' A new configuration window is created on each execution and bound to this same
            ' speaker object, so repeated runs open several windows.
            mnu.DataContext = MyData
            mnu.Show()
        End Sub
    End Class

    Public Class DoCloseSettinsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelSpeaker
        Public Sub New(sVM As mPanelSpeaker)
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
        Public Property MyData As mPanelSpeaker
        Public Sub New(sVM As mPanelSpeaker)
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

        Public Property MyData As mPanelSpeaker

        Public Sub New(sVM As mPanelSpeaker)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Always True: this panel's save sets no condition on a name or any other field before
            ' CreateScreen.
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.CreateScreen()
        End Sub
    End Class

    Public Class DoAddWindowCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelSpeaker

        Public Sub New(sVM As mPanelSpeaker)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter is ignored; AddWindow is called once per run.
            MyData.AddWindow()
        End Sub
    End Class
#End Region

End Class
