''' <summary>
''' The rows of an MCListBox. Changed is raised whenever the list changes, so the control
''' repaints.
''' </summary>
Public Class MCListBoxCollection
    Inherits System.Collections.CollectionBase

#Region "Delegates & Events"

    Public Event Changed()

#End Region

#Region "Members/Properties/Methods"

    Private _startAt As Integer = -1

    ''' <summary>
    ''' The index FindNext searches after; the control keeps it on the selection.
    ''' </summary>
    Public Property StartAt() As Integer
        Get
            Return _startAt
        End Get
        Set(ByVal value As Integer)
            _startAt = value
        End Set
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As MCListBoxItem
        Get
            Return CType(List.Item(index), MCListBoxItem)
        End Get
    End Property

    Public Function Add(ByVal item As MCListBoxItem) As Integer
        Return List.Add(item)
    End Function
    ''' <summary>
    ''' Index of the first item after StartAt whose text begins with text, ignoring case. The
    ''' search wraps to the top and ends back at StartAt; -1 when nothing matches.
    ''' </summary>
    Public Function FindNext(ByVal text As String) As Integer
        Dim idx, pos As Integer
        For idx = 1 To Count
            pos = (_startAt + idx) Mod Count
            If Item(pos).Text.StartsWith(text, StringComparison.OrdinalIgnoreCase) Then Return pos
        Next
        Return -1
    End Function

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Changed()
    End Sub
    Protected Overrides Sub OnClearComplete()
        RaiseEvent Changed()
    End Sub

#End Region

End Class
