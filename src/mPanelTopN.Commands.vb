' Commands for the top-N panel, each keeping the mPanelTopN it was constructed with and forwarding
' Execute to it. Besides the file, brush, colour, config, settings-panel, save and add-window
' commands, two commands move items between lists. One adds SelectedFromCategoryList to
' SelectedCategories, and the other removes SelectedFromSelectedCategoryList from it. Each of
' these is enabled only while its selection is set. Save needs a panel name and a distance that
' are not blank.
Imports System.Windows.Threading

Partial Public Class mPanelTopN
    Inherits panelMasterObject

#Region "Commands"
    Public Class DoSelectFileCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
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

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Same non-Nothing precondition before ClearBrush.
            MyData.ClearBrush(parameter.ToString)
        End Sub
    End Class

    Public Class DoSelectColorCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter's text is passed unchanged to SelectColorForBorder.
            MyData.SelectColorForBorder(parameter.ToString)
        End Sub
    End Class

    Public Class DoRemoveItemCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Enabled only while SelectedFromSelectedCategoryList holds an item, so through this
            ' command Remove is never handed Nothing.
            Dim tReturn As Boolean = True
            If MyData.SelectedFromSelectedCategoryList Is Nothing Then
                tReturn = False
            End If
            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Removes the chosen item from SelectedCategories; nothing in this command clears the
            ' selection property afterwards.
            MyData.SelectedCategories.Remove(MyData.SelectedFromSelectedCategoryList)
        End Sub
    End Class

    Public Class DoAddItemCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Mirrors the remove rule, but tests SelectedFromCategoryList, the selection in the
            ' source list.
            Dim tReturn As Boolean = True
            If MyData.SelectedFromCategoryList Is Nothing Then
                tReturn = False
            End If
            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Adds without checking whether the item is already in SelectedCategories, so
            ' executing twice with the same selection tries to add it twice.
            MyData.SelectedCategories.Add(MyData.SelectedFromCategoryList)
        End Sub
    End Class

    Public Class DoOpenConfigScreenCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelTopN
        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub
        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function
        Public Overrides Sub Execute(parameter As Object)
            Dim mnu As frmConfigWindow = New frmConfigWindow()
            ' Each run creates a new configuration window bound to this same top-N object.
            mnu.DataContext = MyData
            mnu.Show()
        End Sub
    End Class

    Public Class DoCloseSettinsPanelCommand
        Inherits mBaseCommand
        Public Property MyData As mPanelTopN
        Public Sub New(sVM As mPanelTopN)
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
        Public Property MyData As mPanelTopN
        Public Sub New(sVM As mPanelTopN)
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

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            ' Both checks can only turn the result off: PanelName "Top 5" with SelectedDistance ""
            ' gives False, and "Top 5" with "5K" gives True; Nothing or all-space values trim to
            ' blank as well.
            Dim tReturn As Boolean = True
            If Trim(MyData.PanelName) = "" Then
                tReturn = False
            End If
            If Trim(MyData.SelectedDistance) = "" Then
                tReturn = False
            End If

            Return tReturn
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' Execute does not repeat the name and distance checks before CreateScreen.
            MyData.CreateScreen()
        End Sub
    End Class

    Public Class DoAddWindowCommand
        Inherits mBaseCommand

        Public Property MyData As mPanelTopN

        Public Sub New(sVM As mPanelTopN)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            ' The parameter is ignored; AddWindow runs once.
            MyData.AddWindow()
        End Sub
    End Class
#End Region

End Class
