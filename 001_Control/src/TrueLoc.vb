''' <summary>
''' Bounds of one scroll bar part. X1 and Y1 are the left and top, X2 and Y2 the right and
''' bottom edges.
''' </summary>
Public Class TrueLoc

#Region "Members/Properties"

    Private _x1 As Integer
    Private _y1 As Integer
    Private _width As Integer
    Private _height As Integer

    Public Sub New()
    End Sub
    Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        _x1 = left
        _y1 = top
        _width = width
        _height = height
    End Sub

    Public ReadOnly Property X1() As Integer
        Get
            Return _x1
        End Get
    End Property
    Public ReadOnly Property Y1() As Integer
        Get
            Return _y1
        End Get
    End Property
    Public ReadOnly Property X2() As Integer
        Get
            Return _x1 + _width
        End Get
    End Property
    Public ReadOnly Property Y2() As Integer
        Get
            Return _y1 + _height
        End Get
    End Property
    Public ReadOnly Property Width() As Integer
        Get
            Return _width
        End Get
    End Property
    Public ReadOnly Property Height() As Integer
        Get
            Return _height
        End Get
    End Property

#End Region

End Class
