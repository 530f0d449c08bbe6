''' <summary>
''' Answers vendor-directory searches by company, vendor name or product, returning XmlDocuments
''' built from query tables. It also returns text lists of upcoming market days and booth
''' coordinates.
''' </summary>
Public Class clsVendorDirectory

    Private Shared Function ToXml(Table As DataTable) As XmlDocument
        Dim Data As New DataSet
        ' GetTable returns a new table that belongs to no DataSet, so it can be added here. GetXml
        ' then writes each row as an element with one child per column.
        Data.Tables.Add(Table)
        Dim Document As New XmlDocument
        Document.LoadXml(Data.GetXml())
        Return Document
    End Function

    Public Shared Function VD_CompanySearch(CompanyName As String) As XmlDocument
        ' Company search matches the text anywhere in the name, unlike the prefix matches used
        ' elsewhere.
        Return ToXml(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName FROM Vendors WHERE UPPER(CompanyName) LIKE UPPER(@p0) ORDER BY CompanyName", "%" & CompanyName & "%"))
    End Function

    Public Shared Function VD_VendorsList(Vendor_Name As String) As XmlDocument
        Return ToXml(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName FROM Vendors WHERE UPPER(CompanyName) LIKE UPPER(@p0) OR UPPER(LastName) LIKE UPPER(@p0) ORDER BY CompanyName", Vendor_Name & "%"))
    End Function

    Public Shared Function VD_ProductsList(Product_Name As String) As XmlDocument
        Return ToXml(GetTable("SELECT DISTINCT Product_Name FROM Products WHERE UPPER(Product_Name) LIKE UPPER(@p0) ORDER BY Product_Name", Product_Name & "%"))
    End Function

    Public Shared Function VD_SearchVendorByProduct(Product_Name As String, FilterData As String) As XmlDocument
        ' Without a date the next market day is used. If none exists either, Date.MinValue is
        ' passed, so the LEFT JOIN leaves the booth numbers empty.
        If FilterData = "" Then FilterData = clsQuickBoothRental.GetNextMarketDay()
        Return ToXml(GetTable("SELECT DISTINCT v.Vendor_ID, v.FirstName, v.LastName, v.CompanyName, r.BoothNumber FROM Vendors v JOIN Products p ON p.Vendor_ID = v.Vendor_ID LEFT JOIN BoothRentals r ON r.Vendor_ID = v.Vendor_ID AND r.RentalDate = @p1 WHERE UPPER(p.Product_Name) LIKE UPPER(@p0) ORDER BY v.CompanyName, r.BoothNumber", Product_Name & "%", If(FilterData = "", Date.MinValue, CDate(FilterData))))
    End Function

    Public Shared Function VD_MarketDays() As String
        Return ToText(GetTable("SELECT MarketDay FROM MarketDays WHERE MarketDay >= @p0 ORDER BY MarketDay", Today))
    End Function

    Public Shared Function VD_GetLatAndLong(BoothNumber As String) As String
        ' Coordinates are returned as "lat,long", for example "40.5,-73.9".
        Return ToText(GetTable("SELECT Latitude, Longitude FROM Booths WHERE BoothNumber = @p0", BoothNumber)).Replace(";", ",")
    End Function

End Class
