''' <summary>
''' Reports and changes one date's booth rentals: a status grid for one part, a status update on a
''' rental, and deletion of a rental.
''' </summary>
Public Class clsBoothStatus

    Public Shared Function Booth_Status(RentalDate As String, PartId As String) As String
        ' The LEFT JOIN keeps every booth of the part, and a booth with no rental that day shows
        ' "Available" with an empty vendor field.
        Return ToText(GetTable("SELECT b.BoothNumber, COALESCE(r.Status, 'Available'), r.Vendor_ID FROM Booths b LEFT JOIN BoothRentals r ON r.BoothNumber = b.BoothNumber AND r.RentalDate = @p0 WHERE b.PartId = @p1 ORDER BY b.BoothNumber", CDate(RentalDate), CInt(PartId)))
    End Function

    Public Shared Function MarkAbsentee(UserId As String, PCName As String, BoothNumber As String, Status As String, BoothDate As String) As String
        Return If(Execute("UPDATE BoothRentals SET Status = @p0, UserId = @p1, PCName = @p2 WHERE BoothNumber = @p3 AND RentalDate = @p4", Status, CInt(UserId), PCName, BoothNumber, CDate(BoothDate)) > 0, "1", "0")
    End Function

    Public Shared Function DeleteBookedBooths(UserId As String, PCName As String, BoothNumber As String, BoothDate As String) As String
        ' Returns "1" if at least one rental for that booth and date was removed.
        Return If(Execute("DELETE FROM BoothRentals WHERE BoothNumber = @p0 AND RentalDate = @p1", BoothNumber, CDate(BoothDate)) > 0, "1", "0")
    End Function

End Class
