''' <summary>
''' One row of the list: the first column's text, the text of the other columns and a value.
''' </summary>
<Serializable()> Public Class MCListBoxItem

#Region "Members/Properties"

    Private _text As String = ""
    Private _subItems() As String
    Private _value As String

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property
    Public Property SubItems() As String()
        Get
            Return _subItems
        End Get
        Set(ByVal value() As String)
            _subItems = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

#End Region

End Class
