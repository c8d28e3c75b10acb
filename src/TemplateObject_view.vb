' One part of a partial view-model class for a saved display template, bound to a parent
' vmRemoteDisplay that the constructor receives. The file path is built as the common application
' data folder, then the parent's ApplicationName, then Templates, then TemplateName plus ".txt".
' RemoveMe deletes that file and asks the parent to reload its list. LoadMe makes this template
' the parent's selection and then asks the parent to load it. Both actions are wrapped as command
' objects for binding.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class TemplateObject
    Inherits mBase

    Private Property MyParent As vmRemoteDisplay
    Public Property TemplateName As String
        Get
            Return _TemplateName
        End Get
        Set(value As String)
            _TemplateName = value
            OnPropertyChanged("TemplateName")
        End Set
    End Property
    Private _TemplateName As String
    Public ReadOnly Property TemplateFile As String
        Get
            ' For example, TemplateName "Main" yields
            ' "<CommonApplicationData>\<ApplicationName>\Templates\Main.txt".
            Dim TP As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MyParent.MySettings.ApplicationName & "\Templates\"
            Return TP & TemplateName & ".txt"
        End Get
    End Property
    Public Sub RemoveMe()
        Dim TP As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & MyParent.MySettings.ApplicationName & "\Templates\"
        Try
            Kill(TP & TemplateName & ".txt")
        Catch ex As Exception
            MsgBox("unable to remove template:" & vbCrLf & ex.Message)
        End Try
        ' The reload runs even when deletion failed, after the message box.
        MyParent.LoadtTemplates()
    End Sub
    Public Sub LoadMe()
        ' The selection is set first so the parent's LoadTemplate runs with this template
        ' selected.
        MyParent.SelectedDisplayTemplate = Me
        MyParent.LoadTemplate()
    End Sub
    Public Property DoRemoveMe() As DoRemoveMeCommand
    Public Property DoLoadMe() As DoLoadMeCommand

    Private Sub WireupCommands()
        DoRemoveMe = New DoRemoveMeCommand(Me)
        DoLoadMe = New DoLoadMeCommand(Me)
    End Sub
    Public Sub New(ByVal DF As vmRemoteDisplay)
        ' MyParent must be set before the path members or commands are used, since all of them go
        ' through it.
        MyParent = DF
        WireupCommands()
    End Sub
End Class
