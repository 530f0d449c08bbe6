Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Xml
Imports System.Xml.Xsl
Imports System.IO
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Collections.Specialized
Imports System.Web.Script.Services
Imports System
Imports System.Configuration.ConfigurationManager
Imports System.Web.Services.WebService

''' <summary>
''' Exposes vendor check-in, payments, booth rental, vendor notes and vendor-directory lookups as
''' web methods that script clients can call, answering with delimited strings, booleans or
''' XmlDocument objects. Most methods forward their arguments to a helper class (clsGeneral,
''' clsCheckIn, clsPayments, clsQuickBoothRental and others) and return its result unchanged. A few
''' first apply light input checks on IDs and amounts. ValidateLogin runs three checks in a fixed
''' order: license, then device, then user credentials, writing a month-named log entry for each
''' outcome. GetVendorDue builds a composite colon-separated balance reply from several helpers, and
''' Save_QBOR re-checks booth availability before it saves.
''' </summary>
<WebService(Namespace:="http://203.0.113.10/mobilrentaltest/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ScriptService()>
Public Class BTCheckIn
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Application settings; the "LogFile" entry is the root that every log path in this class is
    ''' appended to by plain concatenation, so it needs a trailing path separator for the combined
    ''' path to be valid.
    ''' </summary>
    Dim appSettings As NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
    Dim appSetting As ConnectionStringSettingsCollection = New ConnectionStringSettingsCollection

    <WebMethod()>
    Public Function ValidateLogin(ByVal UserName As String, ByVal Password As String, ByVal DeviceId As String) As String
        Dim Validation_Rtnval As String = String.Empty
        Dim DeviceRtnValue As String = String.Empty
        Dim DeviceAccess As String = String.Empty
        Dim LogFileName As String = String.Empty
        ' A value of 1 means the license has expired, and this check comes before any device or
        ' user lookup, so an expired install answers "-3" to every login.
        Dim RtnApp_Expired As Integer = clsGeneral.GetAppExpiryDate()
        If (RtnApp_Expired = 1) Then
            Return "-3" 'License expired
        End If

        DeviceRtnValue = clsGeneral.ValidateDevice(DeviceId)
        ' Module access is looked up from the device result before that result is checked, so this
        ' call also runs for "-1" and "-2"; its value is used only in the success reply.
        DeviceAccess = clsGeneral.DeviceModuleSettings(DeviceRtnValue)
        ' "-1" and "-2" both mean the device is unregistered or invalid; they go to the general
        ' log because there is no device value to name a per-device file, and they are returned to
        ' the caller unchanged.
        If DeviceRtnValue = "-1" Or DeviceRtnValue = "-2" Then
            'Un-registered or Invalid device
            LogFileName = "MobilRental Log\MRA_GENERAL_" & Format(Now, "MMM").ToUpper & ".txt"
            clsGeneral.LogEntry("LOGIN: Unregistered device login attempt.", appSettings("LogFile") & LogFileName)
            Return DeviceRtnValue
        End If
        ' "0" from the credential check means rejection; any other value counts as a successful
        ' login and is passed back to the client.
        Validation_Rtnval = clsGeneral.ValidateUserLogin(UserName, Password, DeviceId)
        If (Validation_Rtnval = "0") Then
            ' Per-device log file; for example, device value "7" in June writes to a file ending
            ' "_7_JUN.txt".
            LogFileName = "MobilRental Log\MRA_" & DeviceRtnValue & "_" & Format(Now, "MMM").ToUpper & ".txt"
            clsGeneral.LogEntry("LOGIN: " & UserName.ToUpper & " Login failed. Invalid user credentials.", appSettings("LogFile") & LogFileName)
            Return "0"
        Else
            LogFileName = "MobilRental Log\MRA_" & DeviceRtnValue & "_" & Format(Now, "MMM").ToUpper & ".txt"
            clsGeneral.LogEntry("LOGIN: " & UserName & " successfully logged in. Device: " & DeviceRtnValue, appSettings("LogFile") & LogFileName)
            ' The success reply has three semicolon-separated fields: the credential result, the
            ' device value and the module access text. A client splitting on ";" gets extra fields
            ' if any part contains a semicolon.
            Return Validation_Rtnval & ";" & DeviceRtnValue & ";" & DeviceAccess
        End If
    End Function

    <WebMethod()>
    Public Function GetDeviceModuleAccess() As String
        Dim AccessList As String = clsGeneral.GetDeviceModuleAccess()
        Return AccessList
    End Function

    <WebMethod()>
    Public Function UpdateDeviceAccessModule(ByVal UpdateString As String) As String
        Dim Rtnval As String = clsGeneral.UpdateDeviceAccessModule(UpdateString)
        Return Rtnval
    End Function


    <WebMethod()>
    Public Function Admin_PublicIPUpdate(ByVal PublicIP As String, ByVal PortNumber As String, ByVal SQLInstance As String, ByVal SQLLogin As String, ByVal SQLPassword As String) As Boolean
        Dim Rtnval As Boolean = clsGeneral.PublicIP_Update(PublicIP, PortNumber, SQLInstance, SQLLogin, SQLPassword)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function Admin_RegisterDevice(ByVal MACAddress As String, ByVal DeviceName As String, ByVal CheckInAccess_1_OR_0 As String, ByVal PaymentsAccess_1_OR_0 As String, ByVal QBRAccess_1_OR_0 As String, ByVal QORAccess_1_OR_0 As String, ByVal BoothStatusAccess_1_OR_0 As String, ByVal OMRReports_1_OR_0 As String) As String
        ' The access flags are forwarded as strings that the parameter names describe as "1" or
        ' "0"; none of them is checked here.
        Dim Rtnval As String = clsGeneral.RegisterDevice(MACAddress, DeviceName, CheckInAccess_1_OR_0, PaymentsAccess_1_OR_0, QBRAccess_1_OR_0, QORAccess_1_OR_0, BoothStatusAccess_1_OR_0, OMRReports_1_OR_0)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetVendorForCheckIn(Vendor_ID As String) As String
        Dim Rtnval As String
        ' Val reads only leading digits, so blank, "0" and "abc" all give 0 and get the first
        ' message. Only text with a numeric prefix, such as "12abc", reaches the IsNumeric test
        ' and gets the second message.
        If Val(Vendor_ID) = 0 Then
            Rtnval = "Please enter a valid Vendor ID"
        ElseIf IsNumeric(Vendor_ID) = False Then
            Rtnval = "Please enter a valid numeric Vendor ID"
        Else
            Rtnval = clsCheckIn.GetVendorDetailsForCheckIN(Vendor_ID)
        End If
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetVendorListForCheckIn(VendorName As String, OrderingStatus As String) As String
        Dim Rtnval = clsCheckIn.GetVendorListForCheckIn(VendorName, OrderingStatus)
        Return Rtnval
    End Function


    <WebMethod()>
    Public Function CheckInVendor(ByVal SearchValue As String, ByVal DeviceID As String, ByVal OptionToken As String) As String
        Dim Rtnval As String
        ' The string token is converted to a number for these Integer cases, so "1" and "01" both
        ' select vendor-ID check-in, and "2" selects booth check-in.
        Select Case OptionToken
            Case 1
                If Val(SearchValue) = 0 Then
                    Rtnval = "Please enter a valid Vendor ID"
                ElseIf IsNumeric(SearchValue) = False Then
                    Rtnval = "Please enter a valid numeric Vendor ID"
                Else
                    Rtnval = clsCheckIn.ProcessVendorCheckIN(SearchValue, DeviceID)
                End If
            Case 2
                ' Booth check-in skips the numeric checks, so the booth value reaches clsCheckIn
                ' exactly as entered.
                Rtnval = clsCheckIn.ProcessBoothCheckIn(SearchValue, DeviceID)
            Case Else
                Rtnval = "No Vendor"
        End Select
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetCheckInDetails(SearchValue As String, OptionToken As String) As String
        Dim Rtnval As String
        ' This is an exact string comparison, unlike the numeric match in CheckInVendor, so "01"
        ' skips the check. Only IsNumeric is tested here, so "0" is accepted.
        If OptionToken.Equals("1") Then
            If Not IsNumeric(SearchValue) Then
                Rtnval = "Please enter a valid numeric Vendor ID"
                Return Rtnval
            End If
        End If
        Rtnval = ClsVendors.GetCheckInDetails(SearchValue, OptionToken)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function Coliseum_CheckInBooth(ByVal BoothNumber As String, ByVal DeviceId As String, ByVal PaymentAmount As String, ByVal UserId As String) As Boolean
        ' The payment amount is forwarded as text; the boolean result comes straight from
        ' clsCheckIn.
        Dim Rtnval As Boolean = clsCheckIn.Coliseum_CheckInBooth(BoothNumber, DeviceId, PaymentAmount, UserId)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function Coliseum_CheckInVendor(ByVal VendorId As String, ByVal DeviceId As String, ByVal PaymentAmount As String, ByVal UserId As String) As Boolean
        Dim Rtnval As Boolean = clsCheckIn.Coliseum_CheckInVendor(VendorId, DeviceId, PaymentAmount, UserId)
        Return Rtnval
    End Function


    <WebMethod()>
    Public Function Booth_Status(ByVal RentalDate As String, ByVal PartId As String) As String
        Dim Rtnval = clsBoothStatus.Booth_Status(RentalDate, PartId)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function MarkAbsentee(ByVal UserId As String, ByVal PCName As String, ByVal BoothNumber As String, ByVal Status As String, ByVal BoothDate As String) As String
        Dim Rtnval = clsBoothStatus.MarkAbsentee(UserId, PCName, BoothNumber, Status, BoothDate)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function DeleteBookedBooths(ByVal UserId As String, ByVal PCName As String, ByVal BoothNumber As String, ByVal BoothDate As String) As String
        Dim Rtnval = clsBoothStatus.DeleteBookedBooths(UserId, PCName, BoothNumber, BoothDate)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function LastNameSearch(ByVal LastName As String) As String
        Dim Rtnval = clsPayments.LastNameSearch(LastName)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetVendorDue(ByVal Vendor_ID As String) As String
        Dim Rtnval As String
        Dim VendorDueResult As String = String.Empty
        Dim VendorDue As String = String.Empty
        Dim Vendor_Active As String = String.Empty
        Dim BoothResult As String = String.Empty
        Dim LateFeeDue As String = String.Empty

        Try
            ' Val <= 0 rejects blank, zero, negative and non-numeric text, but there is no
            ' IsNumeric test here, so "12abc" goes on to the helpers as the raw string.
            If Val(Vendor_ID) <= 0 Then
                Rtnval = "Invalid Customer code; Please enter a valid Customer code"
                Return Rtnval
            End If
            ' The vendor's active status becomes the first field of the reply.
            Vendor_Active = clsGeneral.ValidateVendorID(Vendor_ID)

            BoothResult = ClsTransactions.GetAllBookedBooths(Vendor_ID)
            ' An empty booth list is replaced by a message, so the second field is never blank.
            If String.IsNullOrEmpty(BoothResult) Then
                BoothResult = "No Booths booked for this day"
            End If

            VendorDue = ClsVendors.GetVendorBalanceDue(Vendor_ID)
            ' The balance helper signals an unknown vendor with the text "False"; a Nothing result
            ' is handled the same way.
            If VendorDue = "False" Or IsNothing(VendorDue) = True Then
                VendorDueResult = "There are no Vendor in database by this ID"
            Else
                ' The stored balance is negated, so a stored -25.5 becomes 25.5 owed, while a
                ' credit turns negative and cannot attract a late fee. The Double is assigned back
                ' into a String variable, so later uses read its text.
                VendorDue = CDbl(VendorDue) * (-1)
                Dim IsLateFeeApplicable As Boolean = ClsVendors.IsLateFeeApplicable()

                ' The late fee applies only when something is owed and the fee rule is on.
                ' GetVendorLateFee returns colon-separated text whose first part is the fee
                ' amount.
                If Val(VendorDue) > 0 And IsLateFeeApplicable = True Then
                    Dim Result = ClsVendors.GetVendorLateFee(Vendor_ID).Split(":")
                    LateFeeDue = Result(0)
                Else
                    LateFeeDue = "0.00"
                End If
                ' The reply has six colon-separated fields: active status, booths, balance, late
                ' fee, total and True/False for fee applicability. The balance and the total put
                ' negatives in parentheses. For example, 25.5 owed plus a 5 fee gives a total of
                ' 30.50 in currency format. A colon inside the booth text adds fields for a client
                ' that splits on ":".
                VendorDueResult = Vendor_Active + ":" + BoothResult + ":" + FormatCurrency(VendorDue, 2, TriState.UseDefault, TriState.True, TriState.UseDefault) + ":" + FormatCurrency(LateFeeDue, 2, TriState.True, TriState.UseDefault, TriState.UseDefault) +
                                    ":" + FormatCurrency(Val(VendorDue) + Val(LateFeeDue), 2, TriState.UseDefault, TriState.True, TriState.UseDefault) + ":" + CStr(IsLateFeeApplicable)
            End If

        Catch ex As Exception
            ' On any exception the error is written to the general monthly log and the client gets
            ' a fixed apology string, and every partial result is dropped.
            clsGeneral.LogEntry("VENDOR DUE: " & Vendor_ID & " " & ex.Message, appSettings("LogFile") & "MobilRental Log\MRA_GENERAL_" & Format(Now, "MMM").ToUpper & ".txt")
            VendorDueResult = "User inconvenience regretted !"
        End Try
        Rtnval = VendorDueResult
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function PaymentsDue() As String
        Dim Rtnval = clsPayments.GetAllPaymentsDue()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function AllVendorWithBalance() As String
        Dim Rtnval = ClsVendorNotes.GetAllVendorsWithBalance()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function DeleteVendorNotes(ByVal Seq_ID As String) As String
        Dim Rtnval As String = ClsVendorNotes.DeleteVendorNotes(Seq_ID)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function MakeCashPayments(ByVal Vendor_ID As String, ByVal VendorName As String, ByVal Paid_Amount As String, ByVal PaidMode As Integer, ByVal InstrumentNo As String, ByVal UserID As String, ByVal DeviceID As String) As String
        Dim Rtnval As String
        ' Val on the amount rejects blank, zero and non-numeric text, but a negative amount such
        ' as "-5" passes to ProcessPayment.
        If Val(Vendor_ID) = 0 Then
            Rtnval = "Please enter a valid Vendor ID"
        ElseIf Val(Paid_Amount) = 0 Then
            Rtnval = "Please enter a valid Amount of Cash"
        ElseIf IsNumeric(Vendor_ID) = False Then
            Rtnval = "Please enter a valid numeric Vendor ID"
        Else
            ' A blank instrument number is sent as "0", so payments without a cheque or reference
            ' still forward a value.
            If String.IsNullOrEmpty(InstrumentNo) Then
                InstrumentNo = "0"
            End If
            Rtnval = clsPayments.ProcessPayment(Vendor_ID, VendorName, Paid_Amount, PaidMode, InstrumentNo, UserID, DeviceID)
        End If
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function ListAvailableBooths(ByVal MarketDay As String, ByVal BoothNumber As String, ByVal PartName As String, ByVal BoothNotIn As String) As String
        Dim Rtnval = clsQuickBoothRental.ListAvailableBooths(MarketDay, BoothNumber, PartName, BoothNotIn)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetMarketDetails() As String
        Dim Rtnval = clsQuickBoothRental.GetMarketDaysAndParts()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetNextMarketDay() As String
        Dim Rtnval = clsQuickBoothRental.GetNextMarketDay()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function Save_QBOR(ByVal VendorId As String, ByVal VendorName As String, ByVal RentalDate As String, ByVal PCName As String, ByVal UserId As String,
                               ByVal BoothNumber As String, ByVal BoothCharge As String, ByVal RentalChargeId As String, ByVal Quantity As String, ByVal ItemCharge As String,
                               ByVal ModeOfPayment As String, ByVal ChequeNumber As String, ByVal Reference As String) As String

        Dim Rtnval As String
        Dim ReCheckBooth As String
        ' Availability is checked again just before saving; "0" and "-1" are returned as given.
        ' The save runs only on "1", and any other answer leaves Rtnval unassigned, so the method
        ' returns Nothing.
        ReCheckBooth = clsQuickBoothRental.RecheckBoothAvailablity(BoothNumber, RentalDate)
        If ReCheckBooth = "0" Then
            Rtnval = "0"
        ElseIf ReCheckBooth = "-1" Then
            Rtnval = "-1"
        ElseIf ReCheckBooth = "1" Then
            Rtnval = clsQuickBoothRental.Save_QBOR(VendorId, VendorName, RentalDate, PCName, UserId, BoothNumber, BoothCharge, RentalChargeId, Quantity,
                                        ItemCharge, ModeOfPayment, ChequeNumber, Reference)
        End If
        Return Rtnval
    End Function


    <WebMethod()>
    Public Function QOR_ItemsList() As String
        Dim Rtnval As String = clsQuickOtherItem.QOR_ItemsList()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function QOR_ItemSave(ByVal UserId As String, ByVal VendorName As String, ByVal PCName As String, ByVal RentalChargeId As String, ByVal Quantity As String,
                                 ByVal ItemCharge As String, ByVal ModeOfPayment As String, ByVal ChequeNumber As String, ByVal Reference As String) As String
        Dim Rtnval As String = clsQuickOtherItem.QOR_ItemSave(UserId, VendorName, PCName, RentalChargeId, Quantity, ItemCharge, ModeOfPayment, ChequeNumber, Reference)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function QuickDailyVendorId() As String
        Dim Rtnval As String = clsGeneral.QuickDailyVendorId()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetVendorData(ByVal Vendor_ID As String, ByVal Product As String) As String
        Dim Rtnval As String
        ' These checks run in the same order as in GetVendorForCheckIn; Product is forwarded
        ' without checks.
        If Val(Vendor_ID) = 0 Then
            Rtnval = "Please enter a valid Vendor ID"
        ElseIf IsNumeric(Vendor_ID) = False Then
            Rtnval = "Please enter a valid numeric Vendor ID"
        Else
            Rtnval = clsGeneral.GetVendorDataForKiosk(Vendor_ID, Product)
        End If
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetVendorNotes(ByVal Vendor_ID As String) As String
        Dim Rtnval As String = ClsVendorNotes.GetVendorNotes(Vendor_ID)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function InsertVendorNotes(ByVal Vendor_ID As String, ByVal VendorNotes As String, ByVal UserName As String) As String
        Dim Rtnval As String = ClsVendorNotes.InsertVendorNotes(Vendor_ID, VendorNotes, UserName)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetMarketInfo(UserId As String) As String
        Dim Rtnval As String = clsGeneral.GetMarketInfo(UserId)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function GetMarketName() As String
        Dim Rtnval As String = clsGeneral.FetchMarketName()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function LoadAllVendors(ByVal SortOrder As String) As String
        Dim Rtnval As String = ClsVendors.LoadAllVendors(SortOrder)
        Return Rtnval
    End Function

    ''For vendor Directory
    <WebMethod()>
    Public Function VendorDirectory_CompanySearch(ByVal CompanyName As String) As XmlDocument
        ' The vendor-directory searches return an XmlDocument from clsVendorDirectory rather than
        ' a string, so the web method sends the document as XML.
        Dim Rtnval = clsVendorDirectory.VD_CompanySearch(CompanyName)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function MarketDays() As String
        Dim Rtnval As String = clsVendorDirectory.VD_MarketDays()
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function VendorDirectory_SearchVendorByProduct(ByVal Product_Name As String, ByVal FilterData As String) As XmlDocument
        Dim Rtnval = clsVendorDirectory.VD_SearchVendorByProduct(Product_Name, FilterData)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function VendorDirectory_ProductsList(ByVal Product_Name As String) As XmlDocument
        Dim Rtnval = clsVendorDirectory.VD_ProductsList(Product_Name)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function VendorDirectory_VendorsList(ByVal Vendor_Name As String) As XmlDocument
        Dim Rtnval = clsVendorDirectory.VD_VendorsList(Vendor_Name)
        Return Rtnval
    End Function

    <WebMethod()>
    Public Function VendorDirectory_GetLatAndLong(ByVal BoothNumber As String) As String
        ' The booth number is forwarded without checks, and the coordinate text comes back exactly
        ' as clsVendorDirectory formats it.
        Dim Rtnval As String = clsVendorDirectory.VD_GetLatAndLong(BoothNumber)
        Return Rtnval
    End Function

End Class
