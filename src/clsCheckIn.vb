''' <summary>
''' Checks vendors in for today by vendor ID or by booth number. CheckIn reads the rentals still
''' marked Booked for the key and then updates those rows to Checked In with the time and device.
''' Its table feeds either CheckInMessage, for a text reply, or ColiseumPayment, which may record a
''' payment for the first booth's vendor. The vendor lookup and name search supply the details shown
''' before check-in.
''' </summary>
Public Class clsCheckIn

    Public Shared Function GetVendorDetailsForCheckIN(Vendor_ID As String) As String
        Dim Vendor = ToText(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName FROM Vendors WHERE Vendor_ID = @p0", CInt(Vendor_ID)))
        ' A known vendor's fields and its comma-joined booths are separated by ";", so vendor 1
        ' with booths A1 and A2 ends in ";A1,A2".
        Return If(Vendor = "", "No Vendor", Vendor & ";" & ClsTransactions.GetAllBookedBooths(Vendor_ID))
    End Function

    Public Shared Function GetVendorListForCheckIn(VendorName As String, OrderingStatus As String) As String
        ' Matching is a case-insensitive prefix on company or last name, and an empty name matches
        ' every vendor. "1" sorts by company and any other value sorts by ID.
        Return ToText(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName FROM Vendors WHERE UPPER(CompanyName) LIKE UPPER(@p0) OR UPPER(LastName) LIKE UPPER(@p0) ORDER BY " & If(OrderingStatus = "1", "CompanyName", "Vendor_ID"), VendorName & "%"))
    End Function

    Private Shared Function CheckIn(Column As String, Value As Object, DeviceID As String) As DataTable
        Dim Where = " WHERE " & Column & " = @p0 AND RentalDate = @p1 AND Status = 'Booked'"
        ' The select must run first because after the update the rows no longer have Status Booked
        ' and would not be found.
        Dim Booked = GetTable("SELECT BoothNumber, Vendor_ID FROM BoothRentals" & Where & " ORDER BY BoothNumber", Value, Today)
        ' Both statements share the WHERE text and the @p0 and @p1 values, so the update targets
        ' the rows just read.
        Execute("UPDATE BoothRentals SET Status = 'Checked In', CheckInTime = @p2, DeviceId = @p3" & Where, Value, Today, Now, DeviceID)
        Return Booked
    End Function

    Private Shared Function CheckInMessage(Booked As DataTable) As String
        If Booked.Rows.Count = 0 Then Return "No Booths booked for this day"
        Return "Checked In Booth(s): " & String.Join(",", Booked.Rows.Cast(Of DataRow).Select(Function(Row) Row(0)))
    End Function

    Public Shared Function ProcessVendorCheckIN(Vendor_ID As String, DeviceID As String) As String
        Return CheckInMessage(CheckIn("Vendor_ID", CInt(Vendor_ID), DeviceID))
    End Function

    Public Shared Function ProcessBoothCheckIn(BoothNumber As String, DeviceID As String) As String
        Return CheckInMessage(CheckIn("BoothNumber", BoothNumber, DeviceID))
    End Function

    Private Shared Function ColiseumPayment(Booked As DataTable, DeviceId As String, PaymentAmount As String, UserId As String) As Boolean
        If Booked.Rows.Count = 0 Then Return False
        ' Column 1 of the first booked row is Vendor_ID. A zero or non-numeric amount skips the
        ' payment but still returns True.
        If Val(PaymentAmount) > 0 Then clsPayments.ProcessPayment(Booked.Rows(0)(1), "", PaymentAmount, 1, "0", UserId, DeviceId)
        Return True
    End Function

    Public Shared Function Coliseum_CheckInBooth(BoothNumber As String, DeviceId As String, PaymentAmount As String, UserId As String) As Boolean
        Return ColiseumPayment(CheckIn("BoothNumber", BoothNumber, DeviceId), DeviceId, PaymentAmount, UserId)
    End Function

    Public Shared Function Coliseum_CheckInVendor(VendorId As String, DeviceId As String, PaymentAmount As String, UserId As String) As Boolean
        Return ColiseumPayment(CheckIn("Vendor_ID", CInt(VendorId), DeviceId), DeviceId, PaymentAmount, UserId)
    End Function

End Class
