' One always-executable command that ignores its parameter and calls ManuallyAddHost on the
' settings object it was constructed with.
Partial Public Class vmSettings
    Inherits mBase

#Region "Commands"
    Public Class DoAddManualHostCommand
        Inherits mBaseCommand

        Public Property MyData As vmSettings

        Public Sub New(sVM As vmSettings)
            MyData = sVM
        End Sub

        Public Overrides Function CanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Public Overrides Sub Execute(parameter As Object)
            MyData.ManuallyAddHost()
        End Sub
    End Class

#End Region
End Class
