''' <summary>
''' Looks up vendors for payment and records payments. ProcessPayment adds the paid amount to the
''' vendor's balance, where a negative balance is treated as due. It then calls SavePayment, which
''' inserts the payment row and returns the vendor's highest payment Seq_ID as the receipt.
''' </summary>
Public Class clsPayments

    Public Shared Function LastNameSearch(LastName As String) As String
        Return ToText(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName, Balance FROM Vendors WHERE UPPER(LastName) LIKE UPPER(@p0) ORDER BY LastName", LastName & "%"))
    End Function

    Public Shared Function GetAllPaymentsDue() As String
        ' Only negative balances count as due.
        Return ToText(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName, Balance FROM Vendors WHERE Balance < 0 ORDER BY Vendor_ID"))
    End Function

    Public Shared Function ProcessPayment(Vendor_ID As String, VendorName As String, Paid_Amount As String, PaidMode As String, InstrumentNo As String, UserID As String, DeviceID As String) As String
        ' Paying 25 on a balance of -25 leaves 0, which removes the vendor from GetAllPaymentsDue.
        Execute("UPDATE Vendors SET Balance = Balance + @p0 WHERE Vendor_ID = @p1", CDec(Paid_Amount), CInt(Vendor_ID))
        Return SavePayment(Vendor_ID, VendorName, Paid_Amount, PaidMode, InstrumentNo, "", 0, 0, UserID, DeviceID)
    End Function

    Public Shared Function SavePayment(Vendor_ID As String, VendorName As String, Amount As Decimal, PaidMode As String, InstrumentNo As String, Reference As String, RentalChargeId As Integer, Quantity As Integer, UserId As String, DeviceId As String) As String
        Execute("INSERT INTO Payments (Vendor_ID, VendorName, Amount, PaidMode, InstrumentNo, Reference, RentalChargeId, Quantity, UserId, DeviceId, PaidOn) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", CInt(Vendor_ID), VendorName, Amount, PaidMode, InstrumentNo, Reference, RentalChargeId, Quantity, CInt(UserId), DeviceId, Now)
        ' The vendor's MAX(Seq_ID) is read after the insert and returned as this payment's ID.
        Return ToText(GetTable("SELECT MAX(Seq_ID) FROM Payments WHERE Vendor_ID = @p0", CInt(Vendor_ID)))
    End Function

End Class
