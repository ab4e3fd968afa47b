''' <summary>
''' Sorts SeatInfo items by Maintenance in descending order: because y is compared to x, larger
''' values come first.
''' </summary>
Public Class SortSeatsByMaintenance
    Implements System.Collections.Generic.IComparer(Of Norverio.LicenseService.SeatInfo)

    Public Function Compare(ByVal x As SeatInfo, ByVal y As SeatInfo) As Integer _
            Implements System.Collections.Generic.IComparer(Of SeatInfo).Compare
        Return y.Maintenance.CompareTo(x.Maintenance)
    End Function
End Class
