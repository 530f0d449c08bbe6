''' <summary>
''' Answers vendor queries: today's rentals searched by vendor or by booth, a vendor's balance and
''' late fee, and the full vendor list taken from clsCheckIn's name search.
''' </summary>
Public Class ClsVendors

    Public Shared Function GetCheckInDetails(SearchValue As String, OptionToken As String) As String
        ' Option "1" searches by vendor ID converted to Integer; any other value matches the booth
        ' number as text.
        Dim ByVendor = OptionToken = "1"
        Return ToText(GetTable("SELECT r.BoothNumber, r.Vendor_ID, v.CompanyName, r.Status, r.CheckInTime, r.DeviceId FROM BoothRentals r JOIN Vendors v ON v.Vendor_ID = r.Vendor_ID WHERE r.RentalDate = @p1 AND " & If(ByVendor, "r.Vendor_ID", "r.BoothNumber") & " = @p0 ORDER BY r.BoothNumber", If(ByVendor, CObj(CInt(SearchValue)), SearchValue), Today))
    End Function

    Public Shared Function GetVendorBalanceDue(Vendor_ID As String) As String
        Dim Balance = ToText(GetTable("SELECT Balance FROM Vendors WHERE Vendor_ID = @p0", CInt(Vendor_ID)))
        ' An unknown vendor yields no rows, which is reported as the string "False" rather than an
        ' empty string.
        Return If(Balance = "", "False", Balance)
    End Function

    Public Shared Function IsLateFeeApplicable() As Boolean
        Return Val(ToText(GetTable("SELECT LateFee FROM Settings"))) > 0
    End Function

    Public Shared Function GetVendorLateFee(Vendor_ID As String) As String
        ' The cross join gives one row per Settings row, with fields joined by ":", so a late fee
        ' of 5 and a balance of -25 give 5 and 25 separated by a colon.
        Return ToText(GetTable("SELECT s.LateFee, -v.Balance FROM Settings s, Vendors v WHERE v.Vendor_ID = @p0", CInt(Vendor_ID))).Replace(";", ":")
    End Function

    Public Shared Function LoadAllVendors(SortOrder As String) As String
        Return clsCheckIn.GetVendorListForCheckIn("", SortOrder)
    End Function

End Class
