' Commands for the clock panel, each holding the mPanelClock it was constructed with and turning
' Execute into one call on that object. The file, brush and colour commands pass the command
' parameter on as a string, while the other commands ignore it. The config command opens a window
' bound to the panel, and the two settings-panel commands open or close the panel. Only the save
' command can report itself as not executable: it stays off until the panel has a name that is not
' blank.
Partial Public Class mPanelClock
    Inherits panelMasterObject

#Region "Commands"

    Public Class DoAddWindowCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelClock

        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter is ignored; each execution calls AddWindow once.
            MyData.AddWindow()
        End Sub
    End Class
    Public Class DoOpenConfigScreenCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelClock
        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            ' A new configuration window is created on every execution, so running the command
            ' twice gives two windows, both bound to this same panel object rather than to a copy
            ' of it.
            Dim mnu As frmConfigWindow = New frmConfigWindow()
            mnu.DataContext = MyData
            mnu.Show()
        End Sub
    End Class
    Public Class DoSelectFileCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelClock

        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' ToString is called on the parameter, so the caller must supply a value that is not
            ' Nothing; Nothing raises a NullReferenceException before SelectFile runs.
            MyData.SelectFile(parameter.ToString)
        End Sub
    End Class

    Public Class DoClearBrushCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelClock

        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Same precondition as file selection: a Nothing parameter throws before ClearBrush is
            ' reached.
            MyData.ClearBrush(parameter.ToString)
        End Sub
    End Class

    Public Class DoSelectColorCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelClock

        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.SelectColorForBorder(parameter.ToString)
        End Sub
    End Class

    Public Class DoSaveScreenCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelClock

        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Starts enabled and only the name check can switch it off; Trim turns Nothing, empty
            ' or all-space names into an empty string, so a PanelName of "   " disables saving
            ' while " Clock 1 " enables it.
            Dim tReturn As Boolean = True
            If Trim(MyData.PanelName) = "" Then
                tReturn = False
            End If


            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Execute does not repeat the name check, so calling it directly runs CreateScreen
            ' even when CanExecute would return False.
            MyData.CreateScreen()
        End Sub
    End Class

    Public Class DoCloseSettinsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelClock
        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            ' Closing and opening are separate commands with no state of their own, and neither
            ' checks whether the panel is already in the requested state.
            MyData.ClosePanel()
        End Sub
    End Class

    Public Class DoOpenSettingsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelClock
        Public Sub New(sVM As mPanelClock)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            MyData.OpenPanel()
        End Sub
    End Class


#End Region

End Class
