Namespace Board.Haichi
    ''' <summary>
    ''' The 81 piece values of a setup, in Kyokumen's own square order.
    ''' </summary>
    Public MustInherit Class HaichiBase
        Private _masuArray(80) As Byte

        Public ReadOnly Property MasuArray As Byte()
            Get
                Return _masuArray
            End Get
        End Property

        Default Public Property Masu(col As Integer, row As Integer) As Byte
            Get
                Return _masuArray((row - 1) * 9 + (9 - col))
            End Get
            Protected Set(value As Byte)
                _masuArray((row - 1) * 9 + (9 - col)) = value
            End Set
        End Property
    End Class
End Namespace
