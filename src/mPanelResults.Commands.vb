' Commands for the results panel, each keeping the mPanelResults it was constructed with and
' forwarding Execute to one method on it. The file, brush and colour commands pass the command
' parameter on as a string, while the others ignore it. The config command binds a new window to
' the same panel object. The save command is the only one that can be disabled: it needs a name, a
' distance, an affiliation and a category, all not blank.
Imports System.Windows.Threading

Partial Public Class mPanelResults
    Inherits panelMasterObject

#Region "Commands"
    Public Class DoSelectFileCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelResults

        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' ToString is called on the parameter, so it must not be Nothing or the call throws
            ' before SelectFile runs.
            MyData.SelectFile(parameter.ToString)
        End Sub
    End Class

    Public Class DoClearBrushCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelResults

        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.ClearBrush(parameter.ToString)
        End Sub
    End Class

    Public Class DoSelectColorCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelResults

        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.SelectColorForBorder(parameter.ToString)
        End Sub
    End Class

    Public Class DoOpenConfigScreenCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelResults
        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            Dim mnu As frmConfigWindow = New frmConfigWindow()
            ' A new window is created on every run, each one bound to this same results object.
            mnu.DataContext = MyData
            mnu.Show()

        End Sub
    End Class

    Public Class DoCloseSettinsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelResults
        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            ' No state is tracked here; the command forwards to ClosePanel each time it runs.
            MyData.ClosePanel()
        End Sub
    End Class

    Public Class DoOpenSettingsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelResults
        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            ' OpenPanel is called on every run without checking whether the panel is already open.
            MyData.OpenPanel()
        End Sub
    End Class


    Public Class DoSaveScreenCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelResults

        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' tReturn only ever moves from True to False, so the four checks act as an AND and
            ' their order does not matter: with PanelName "Finish", SelectedDistance "10K",
            ' SelectedAffiliation "" and SelectedCategory "Open", the third check alone makes the
            ' result False.
            Dim tReturn As Boolean = True
            If Trim(MyData.PanelName) = "" Then
                tReturn = False
            End If
            ' After Trim, a value of Nothing, empty text or only spaces all count as blank.
            If Trim(MyData.SelectedDistance) = "" Then
                tReturn = False
            End If
            If Trim(MyData.SelectedAffiliation) = "" Then
                tReturn = False
            End If
            If Trim(MyData.SelectedCategory) = "" Then
                tReturn = False
            End If


            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Execute does not re-run these four checks, so a direct call reaches CreateScreen
            ' even with blank fields.
            MyData.CreateScreen()
        End Sub
    End Class

    Public Class DoAddWindowCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelResults

        Public Sub New(sVM As mPanelResults)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter is ignored; AddWindow runs once per execution.
            MyData.AddWindow()
        End Sub
    End Class
#End Region

End Class
