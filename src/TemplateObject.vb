' Two command classes tie a TemplateObject to user actions. Each keeps the object it was built
' with and is always executable. On Execute, one calls LoadMe on that object and the other calls
' RemoveMe, and both ignore the command parameter.
Partial Public Class TemplateObject
    Inherits mBase
#Region "Commands"

    Public Class DoLoadMeCommand
        Inherits mBaseCommand

        Public Property MyData As TemplateObject

        ''' <summary>
        ''' Execute reads MyData without a check, so this reference must be set before the command
        ''' runs.
        ''' </summary>
        Public Sub New(sVM As TemplateObject)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)

            MyData.LoadMe()
        End Sub
    End Class

    Public Class DoRemoveMeCommand
        Inherits mBaseCommand

        Public Property MyData As TemplateObject

        Public Sub New(sVM As TemplateObject)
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
