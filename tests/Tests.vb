'Calls the web methods of BTCheckIn against the schema loaded with tests/data.sql; each step builds on the one before.
Module Tests
    ''' <summary>
    ''' These count matching and mismatching checks, and Main returns 1 if any check failed.
    ''' </summary>
    Dim Passed, Failed As Integer

    Sub Check(Actual As Object, Expected As Object, <Runtime.CompilerServices.CallerLineNumber> Optional Line As Integer = 0)
        ' Both sides are compared as strings, so True matches "True" and an Integer 2 matches "2".
        If Convert.ToString(Actual) = Convert.ToString(Expected) Then
            Passed += 1
        Else
            Failed += 1
            Console.WriteLine("FAIL at line " & Line & ": expected [" & Convert.ToString(Expected) & "], got [" & Convert.ToString(Actual) & "]")
        End If
    End Sub

    Function Main() As Integer
        ' en-US culture fixes date and number formatting, so expected strings such as MM/dd/yyyy
        ' dates and $25.00 compare exactly.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim S As New BTCheckIn()
        Dim Day = Format(Today, "MM/dd/yyyy"), Week = Format(Today.AddDays(7), "MM/dd/yyyy")

        Check(S.ValidateLogin("clerk", "secret", "AA:01"), "-3")

        Check(S.Admin_RegisterDevice("BB:02", "Handheld2", "1", "0", "1", "0", "1", "0"), "1")
        ' A second registration of the same MAC returns "0" because ValidateDevice no longer
        ' reports it as unknown.
        Check(S.Admin_RegisterDevice("BB:02", "Again", "1", "1", "1", "1", "1", "1"), "0")
        Check(S.UpdateDeviceAccessModule("BB:02;Renamed;0;0;0;0;0;1"), "1")
        Check(S.GetDeviceModuleAccess(), "AA:01;Handheld1;1;1;0;0;1;0|BB:02;Renamed;0;0;0;0;0;1")

        Check(S.Admin_PublicIPUpdate("127.0.0.1", "8080", "Main", "sa", "pw"), True)
        Check(clsGeneral.ToText(clsGeneral.GetTable("SELECT PublicIP, PortNumber, SQLInstance FROM Settings")), "127.0.0.1;8080;Main")

        Check(S.GetMarketName(), "MobilRental Market")
        Check(S.GetMarketInfo("1"), "MobilRental Market;clerk;" & Day)
        Check(S.QuickDailyVendorId(), "99")

        Check(S.GetVendorForCheckIn("1"), "1;Ann;Baker;Fresh Bread;A1,A2")
        Check(S.GetVendorListForCheckIn("b", "1"), "3;Cid;Baxter;Cheese Co|1;Ann;Baker;Fresh Bread")
        ' Sort "1" orders by company name and "0" orders by vendor ID, so a different vendor comes
        ' first.
        Check(S.LoadAllVendors("1").Split("|"c)(0), "2;Bob;Adams;Apple Farm")
        Check(S.LoadAllVendors("0").Split("|"c)(0), "1;Ann;Baker;Fresh Bread")

        Check(S.CheckInVendor("1", "AA:01", "1"), "Checked In Booth(s): A1,A2")
        Check(S.CheckInVendor("B1", "AA:01", "2"), "Checked In Booth(s): B1")
        ' Like with * wildcards allows any check-in minute and any details for the second booth.
        Check(S.GetCheckInDetails("1", "1") Like "A1;1;Fresh Bread;Checked In;" & Day & " *;AA:01|A2;*", True)
        Check(S.GetCheckInDetails("B2", "2"), "B2;3;Cheese Co;Booked;;")

        ' Checking in booth A3 with 10 paid raises that vendor's balance to 10.00, which
        ' LastNameSearch then shows.
        Check(S.Coliseum_CheckInBooth("A3", "AA:01", "10", "1"), True)
        Check(S.LastNameSearch("ad"), "2;Bob;Adams;Apple Farm;10.00")
        Check(S.Coliseum_CheckInVendor("3", "AA:01", "0", "1"), True)
        ' A3 is no longer Booked, so a second check-in finds no rows and returns False without a
        ' payment.
        Check(S.Coliseum_CheckInBooth("A3", "AA:01", "10", "1"), False)

        Check(S.MarkAbsentee("1", "PC1", "A1", "Absent", Day), "1")
        Check(S.DeleteBookedBooths("1", "PC1", "A2", Day), "1")
        ' A1 keeps its Absent status, the deleted A2 shows Available, and A3 is checked in for
        ' vendor 2.
        Check(S.Booth_Status(Day, "1"), "A1;Absent;1|A2;Available;|A3;Checked In;2|A4;Available;")

        Check(S.GetVendorDue("1"), "Active:A1:$25.00:$5.00:$30.00:True")
        ' With LateFee set to 0, the same vendor's result drops the fee and its last flag becomes
        ' False.
        clsGeneral.Execute("UPDATE Settings SET LateFee = 0")
        Check(S.GetVendorDue("1"), "Active:A1:$25.00:$0.00:$25.00:False")

        Check(S.PaymentsDue(), "1;Ann;Baker;Fresh Bread;-25.00")
        Dim Receipt = S.MakeCashPayments("1", "Ann Baker", "25", 1, "", "1", "AA:01")
        ' The receipt is the new payment's Seq_ID, so the check only asks that it be positive.
        Check(Val(Receipt) > 0, True)
        Check(S.PaymentsDue(), "")

        Check(S.AllVendorWithBalance(), "2;Bob;Adams;Apple Farm;10.00|3;Cid;Baxter;Cheese Co;10.00")
        Check(S.InsertVendorNotes("3", "Late again", "clerk"), "1")
        Check(S.GetVendorNotes("3") Like "1;" & Day & " *;clerk;Late again", True)
        Check(S.DeleteVendorNotes("1"), "1")
        ' After its only note is deleted, vendor 3 has no notes and a second delete returns "0",
        ' so the joined text is "0".
        Check(S.GetVendorNotes("3") & S.DeleteVendorNotes("1"), "0")

        Check(S.GetMarketDetails(), Day & "|" & Week & "#1;North|2;South")
        Check(S.GetNextMarketDay(), Day)
        ' BoothNotIn excludes A2, and "nor" matches the North part case-insensitively.
        Check(S.ListAvailableBooths(Week, "", "nor", "A2"), "A1;North;20.00|A3;North;20.00|A4;North;20.00")
        Dim Rental = S.Save_QBOR("", "Walk In", Week, "PC1", "1", "A4", "20", "1", "2", "10", "Cash", "", "")
        ' With no vendor ID, the rental is booked to the quick-daily vendor 99.
        Check(S.Booth_Status(Week, "1"), "A1;Available;|A2;Available;|A3;Available;|A4;Booked;99")
        ' Saving A4 again for the same day is expected to return "0" because the booth is now
        ' rented.
        Check(S.Save_QBOR("", "Walk In", Week, "PC1", "1", "A4", "20", "", "", "", "Cash", "", ""), "0")

        Check(S.QOR_ItemsList(), "1;Table;5.00|2;Chair;2.00")
        ' The item sale is also a vendor-99 payment, so its Seq_ID is one more than the rental's.
        Check(Val(S.QOR_ItemSave("1", "Walk In", "PC1", "2", "3", "6", "Cash", "", "")), Val(Rental) + 1)

        Check(S.GetVendorData("1", "b"), "1;Ann;Baker;Fresh Bread;0.00|Bagels,Bread")

        Check(S.VendorDirectory_CompanySearch("FARM").DocumentElement.InnerText, "2BobAdamsApple Farm")
        Check(S.VendorDirectory_VendorsList("ba").DocumentElement.ChildNodes.Count, 2)
        Check(S.VendorDirectory_ProductsList("b").DocumentElement.InnerText, "BagelsBreadBrie")
        ' With no date, today's market day is used, and vendor 3 appears once for each booth
        ' rented that day.
        Check(S.VendorDirectory_SearchVendorByProduct("br", "").DocumentElement.InnerText, "3CidBaxterCheese CoB13CidBaxterCheese CoB21AnnBakerFresh BreadA1")
        Check(S.MarketDays(), Day & "|" & Week)
        Check(S.VendorDirectory_GetLatAndLong("A1"), "40.5,-73.9")

        Check(S.GetVendorForCheckIn("0"), "Please enter a valid Vendor ID")
        Check(S.GetVendorData("1x", ""), "Please enter a valid numeric Vendor ID")
        Check(S.GetVendorForCheckIn("7") & S.GetVendorData("7", ""), "No VendorNo Vendor")
        Check(S.MakeCashPayments("1", "Ann Baker", "", 1, "", "1", "AA:01"), "Please enter a valid Amount of Cash")
        Check(S.CheckInVendor("1", "AA:01", "3"), "No Vendor")
        Check(S.GetVendorDue("7"), "There are no Vendor in database by this ID")
        Check(S.CheckInVendor("2", "AA:01", "1"), "No Booths booked for this day")
        ' Z9 is not a booth, so the rental is refused with "-1".
        Check(S.Save_QBOR("", "Walk In", Week, "PC1", "1", "Z9", "20", "", "", "", "Cash", "", ""), "-1")

        Console.WriteLine(Passed & " passed, " & Failed & " failed")
        Return If(Failed = 0, 0, 1)
    End Function
End Module
