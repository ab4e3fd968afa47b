''' <summary>
''' Holds one license entry's seat count and maintenance date, parsed from ticks; text that fails to
''' parse is swallowed, leaving Date's default minimum value.
''' </summary>
Public Class SeatInfo

    Private _Seats As Integer = 0

    Private _Maintenance As Date

    Public Sub New(ByVal seats As Integer, ByVal maintenance As String)

        Me._Seats = seats
        Try
            Me._Maintenance = New Date(CLng(maintenance))
        Catch ex As Exception
        End Try

    End Sub

    Public ReadOnly Property Seats() As Integer
        Get
            Return Me._Seats
        End Get
    End Property

    Public ReadOnly Property Maintenance() As Date
        Get
            Return Me._Maintenance
        End Get
    End Property

End Class
