''' <summary>
''' Marks a property as a primary key, or not, through the Boolean given to its constructor.
''' </summary>
<AttributeUsage(AttributeTargets.[Property])> _
Public Class PrimaryKeyAttribute
    Inherits Attribute
    Private isPk_ As Boolean
    Public Sub New(isPk As Boolean)
        Me.isPk_ = isPk
    End Sub

    Public ReadOnly Property IsPk() As Boolean
        Get
            Return isPk_
        End Get
    End Property
End Class
