' Adds a Visible dependency property to a grid column definition: while it is False, the column's
' Width and MinWidth are coerced to zero so the column collapses, and setting it back to True lets
' WPF recompute them from their stored base values. The static constructor registers Visible with
' a change callback and overrides the Width and MinWidth metadata for this type to attach coercion
' callbacks, so each change of Visible re-runs both coercions and each reads the current Visible
' value.
Imports System.Windows
Imports System.Windows.Controls

Public Class ColumnDefinitionExtended
    Inherits ColumnDefinition

    Public Shared VisibleProperty As DependencyProperty

    Public Property Visible As Boolean
        Get
            Return CBool(Me.GetValue(VisibleProperty))
        End Get
        Set(value As Boolean)
            Me.SetValue(VisibleProperty, value)
        End Set
    End Property

    Shared Sub New()
        ' Visible defaults to True, so a new column keeps its normal width until it is hidden.
        VisibleProperty = DependencyProperty.Register("Visible", GetType(Boolean),
           GetType(ColumnDefinitionExtended), New PropertyMetadata(True, New PropertyChangedCallback(AddressOf OnVisibleChanged)))
        ColumnDefinition.WidthProperty.OverrideMetadata(GetType(ColumnDefinitionExtended),
           New FrameworkPropertyMetadata(New GridLength(1, GridUnitType.Star), Nothing, New CoerceValueCallback(AddressOf CoerceWidth)))
        ColumnDefinition.MinWidthProperty.OverrideMetadata(GetType(ColumnDefinitionExtended),
           New FrameworkPropertyMetadata(CDbl(0), Nothing, New CoerceValueCallback(AddressOf CoerceMinWidth)))
    End Sub

    Public Shared Sub SetVisible(obj As DependencyObject, nVisible As Boolean)
        obj.SetValue(VisibleProperty, nVisible)
    End Sub

    Public Shared Function GetVisible(obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(VisibleProperty))
    End Function

    Private Shared Sub OnVisibleChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Coercion otherwise runs only when Width or MinWidth themselves change, so both are
        ' forced here; without this, toggling Visible would have no effect on layout.
        obj.CoerceValue(ColumnDefinition.WidthProperty)
        obj.CoerceValue(ColumnDefinition.MinWidthProperty)
    End Sub

    Private Shared Function CoerceWidth(obj As DependencyObject, nValue As Object) As Object
        If Not CType(obj, ColumnDefinitionExtended).Visible Then
            Return New GridLength(0)
        End If
        Return nValue
    End Function

    Private Shared Function CoerceMinWidth(obj As DependencyObject, nValue As Object) As Object
        If Not CType(obj, ColumnDefinitionExtended).Visible Then
            ' MinWidth is zeroed as well, because a nonzero minimum would still hold the column
            ' open at zero Width.
            Return CDbl(0)
        End If
        Return nValue
    End Function

End Class
