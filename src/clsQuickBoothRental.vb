''' <summary>
''' Supports quick booth rentals: it lists market days and parts, finds free booths for a day,
''' rechecks one booth, and saves a rental together with its payment. Save_QBOR books the
''' quick-daily vendor from Settings when no vendor ID is given, and it records the booth and item
''' charges as one payment.
''' </summary>
Public Class clsQuickBoothRental

    Public Shared Function GetMarketDaysAndParts() As String
        ' Market days and parts are separated by "#", for example "day1|day2#1;North|2;South".
        Return clsVendorDirectory.VD_MarketDays() & "#" & ToText(GetTable("SELECT PartId, PartName FROM Parts ORDER BY PartId"))
    End Function

    Public Shared Function GetNextMarketDay() As String
        Return ToText(GetTable("SELECT MIN(MarketDay) FROM MarketDays WHERE MarketDay >= @p0", Today))
    End Function

    Public Shared Function ListAvailableBooths(MarketDay As String, BoothNumber As String, PartName As String, BoothNotIn As String) As String
        Dim Booths = GetTable("SELECT b.BoothNumber, p.PartName, b.Charge FROM Booths b JOIN Parts p ON p.PartId = b.PartId WHERE UPPER(b.BoothNumber) LIKE UPPER(@p1) AND UPPER(p.PartName) LIKE UPPER(@p2) AND NOT EXISTS (SELECT 1 FROM BoothRentals r WHERE r.BoothNumber = b.BoothNumber AND r.RentalDate = @p0) ORDER BY b.BoothNumber", CDate(MarketDay), BoothNumber & "%", PartName & "%")
        ' Select() returns an array, so rows can be removed from the table while looping. Booths
        ' named in the comma-separated BoothNotIn are dropped.
        For Each Booth In Booths.Select()
            If BoothNotIn.Split(","c).Contains(Booth(0)) Then Booths.Rows.Remove(Booth)
        Next
        Return ToText(Booths)
    End Function

    Public Shared Function RecheckBoothAvailablity(BoothNumber As String, RentalDate As String) As String
        ' Returns "-1" when the booth or the market day does not exist, "1" when the booth is free
        ' that day, and "0" when it is already rented.
        If ToText(GetTable("SELECT 1 FROM Booths, MarketDays WHERE BoothNumber = @p0 AND MarketDay = @p1", BoothNumber, CDate(RentalDate))) = "" Then Return "-1"
        Return If(ToText(GetTable("SELECT 1 FROM BoothRentals WHERE BoothNumber = @p0 AND RentalDate = @p1", BoothNumber, CDate(RentalDate))) = "", "1", "0")
    End Function

    Public Shared Function Save_QBOR(VendorId As String, VendorName As String, RentalDate As String, PCName As String, UserId As String,
                                     BoothNumber As String, BoothCharge As String, RentalChargeId As String, Quantity As String, ItemCharge As String,
                                     ModeOfPayment As String, ChequeNumber As String, Reference As String) As String
        ' Val("") is 0, so an empty vendor ID switches to the quick-daily vendor.
        If Val(VendorId) = 0 Then VendorId = QuickDailyVendorId()
        Execute("INSERT INTO BoothRentals (Vendor_ID, BoothNumber, RentalDate, Charge, Status, UserId, PCName) VALUES (@p0, @p1, @p2, @p3, 'Booked', @p4, @p5)", CInt(VendorId), BoothNumber, CDate(RentalDate), Val(BoothCharge), CInt(UserId), PCName)
        ' The payment is the booth charge plus the item charge, for example 20 + 10 = 30.
        Return clsPayments.SavePayment(VendorId, VendorName, Val(BoothCharge) + Val(ItemCharge), ModeOfPayment, ChequeNumber, Reference, Val(RentalChargeId), Val(Quantity), UserId, PCName)
    End Function

End Class
