''' <summary>
''' Lists the booth numbers a vendor has rented for today, joined by commas.
''' </summary>
Public Class ClsTransactions

    Public Shared Function GetAllBookedBooths(Vendor_ID As String) As String
        Return ToText(GetTable("SELECT BoothNumber FROM BoothRentals WHERE Vendor_ID = @p0 AND RentalDate = @p1 ORDER BY BoothNumber", CInt(Vendor_ID), Today)).Replace("|", ",")
    End Function

End Class
