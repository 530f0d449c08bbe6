''' <summary>
''' Holds the data-access helpers the other classes call, plus device, user, settings and vendor
''' lookups. Command opens a new connection from the MobilRental connection string and binds the
''' arguments by position as p0, p1 and so on. GetTable and Execute each run one statement and then
''' dispose the command and its connection. ToText flattens a table into text with "|" between rows
''' and ";" between fields, the format that callers split, re-join or test for emptiness.
''' </summary>
Public Class clsGeneral

    Private Shared Function Command(Sql As String, Values() As Object) As DbCommand
        Dim Setting = ConfigurationManager.ConnectionStrings("MobilRental")
        Dim Connection = DbProviderFactories.GetFactory(Setting.ProviderName).CreateConnection()
        Connection.ConnectionString = Setting.ConnectionString
        Connection.Open()
        Dim Cmd = Connection.CreateCommand()
        Cmd.CommandText = Sql
        ' Parameter names follow argument order, so the SQL must use @p0 for the first value, @p1
        ' for the second, and so on.
        For i = 0 To Values.Length - 1
            Dim Parameter = Cmd.CreateParameter()
            Parameter.ParameterName = "p" & i
            ' A Nothing argument is sent as DBNull, so the provider receives SQL NULL.
            Parameter.Value = If(Values(i), DBNull.Value)
            Cmd.Parameters.Add(Parameter)
        Next
        Return Cmd
    End Function

    Public Shared Function GetTable(Sql As String, ParamArray Values() As Object) As DataTable
        ' Connection is in the Using block so it is closed as well, because disposing a command
        ' does not close its connection.
        Using Cmd = Command(Sql, Values), Connection = Cmd.Connection
            Dim Table As New DataTable
            Table.Load(Cmd.ExecuteReader())
            Return Table
        End Using
    End Function

    Public Shared Function Execute(Sql As String, ParamArray Values() As Object) As Integer
        Using Cmd = Command(Sql, Values), Connection = Cmd.Connection
            Return Cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Function ToText(Table As DataTable) As String
        ' Two rows (1, A) and (2, B) give "1;A|2;B". An empty table gives an empty string, which
        ' callers read as "not found".
        Return String.Join("|", Table.Rows.Cast(Of DataRow).Select(Function(Row) String.Join(";", Row.ItemArray.Select(AddressOf FieldText))))
    End Function

    Private Shared Function FieldText(Value As Object) As String
        ' Dates at midnight print as MM/dd/yyyy and other dates add HH:mm. DBNull becomes an empty
        ' string through Convert.ToString.
        If TypeOf Value Is Date Then Return Format(Value, If(Value.TimeOfDay.Ticks = 0, "MM/dd/yyyy", "MM/dd/yyyy HH:mm"))
        Return Convert.ToString(Value)
    End Function

    Public Shared Function GetAppExpiryDate() As Integer
        Dim Expiry = GetTable("SELECT AppExpiryDate FROM Settings").Rows(0)(0)
        ' Returns 1 when the first Settings row's expiry is missing or already past, otherwise 0.
        Return If(IsDBNull(Expiry) OrElse Expiry < Today, 1, 0)
    End Function

    Public Shared Function ValidateDevice(DeviceId As String) As String
        ' An empty ID gives "-2" and an unknown ID gives "-1"; otherwise the device name is
        ' returned.
        If String.IsNullOrEmpty(DeviceId) Then Return "-2"
        Dim DeviceName = ToText(GetTable("SELECT DeviceName FROM Devices WHERE MACAddress = @p0", DeviceId))
        Return If(DeviceName = "", "-1", DeviceName)
    End Function

    Public Shared Function DeviceModuleSettings(DeviceName As String) As String
        Return ToText(GetTable("SELECT CheckIn, Payments, QBR, QOR, BoothStatus, OMRReports FROM Devices WHERE DeviceName = @p0", DeviceName)).Replace(";", ",")
    End Function

    Public Shared Function ValidateUserLogin(UserName As String, Password As String, DeviceId As String) As String
        Dim UserId = ToText(GetTable("SELECT UserId FROM Users WHERE UserName = @p0 AND Password = @p1", UserName, Password))
        ' An unmatched name or password yields "0".
        Return If(UserId = "", "0", UserId)
    End Function

    Public Shared Sub LogEntry(Message As String, FilePath As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FilePath))
        IO.File.AppendAllText(FilePath, Format(Now, "MM/dd/yyyy HH:mm:ss") & " " & Message & vbCrLf)
    End Sub

    Public Shared Function GetDeviceModuleAccess() As String
        Return ToText(GetTable("SELECT MACAddress, DeviceName, CheckIn, Payments, QBR, QOR, BoothStatus, OMRReports FROM Devices ORDER BY MACAddress"))
    End Function

    Private Shared Function DeviceValues(Fields() As String) As Object()
        ' The first two fields, MAC address and name, stay text and the rest become integers, so a
        ' non-numeric flag throws.
        Return Fields.Select(Function(Field, i) If(i < 2, Field, CObj(CInt(Field)))).ToArray()
    End Function

    Public Shared Function UpdateDeviceAccessModule(UpdateString As String) As Integer
        Dim Updated = 0
        For Each Device In UpdateString.Split("|"c)
            ' Each "|"-separated record is "MAC;Name" followed by six flags, in
            ' GetDeviceModuleAccess's column order. The result counts the rows updated.
            Updated += Execute("UPDATE Devices SET DeviceName = @p1, CheckIn = @p2, Payments = @p3, QBR = @p4, QOR = @p5, BoothStatus = @p6, OMRReports = @p7 WHERE MACAddress = @p0", DeviceValues(Device.Split(";"c)))
        Next
        Return Updated
    End Function

    Public Shared Function RegisterDevice(MACAddress As String, DeviceName As String, CheckIn As String, Payments As String, QBR As String, QOR As String, BoothStatus As String, OMRReports As String) As String
        ' Only a MAC address that ValidateDevice reports as unknown ("-1") is inserted, so a known
        ' or empty address returns "0".
        If ValidateDevice(MACAddress) <> "-1" Then Return "0"
        ' The INSERT names no columns, so the eight values must follow the Devices column order.
        Execute("INSERT INTO Devices VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", DeviceValues({MACAddress, DeviceName, CheckIn, Payments, QBR, QOR, BoothStatus, OMRReports}))
        Return "1"
    End Function

    Public Shared Function PublicIP_Update(PublicIP As String, PortNumber As String, SQLInstance As String, SQLLogin As String, SQLPassword As String) As Boolean
        Return Execute("UPDATE Settings SET PublicIP = @p0, PortNumber = @p1, SQLInstance = @p2, SQLLogin = @p3, SQLPassword = @p4", PublicIP, PortNumber, SQLInstance, SQLLogin, SQLPassword) > 0
    End Function

    Public Shared Function ValidateVendorID(Vendor_ID As String) As String
        Dim Active = ToText(GetTable("SELECT Active FROM Vendors WHERE Vendor_ID = @p0", CInt(Vendor_ID)))
        ' Active must read exactly "1" to give "Active"; any other stored value gives "Inactive".
        Return If(Active = "", "No Vendor", If(Active = "1", "Active", "Inactive"))
    End Function

    Public Shared Function QuickDailyVendorId() As String
        Return ToText(GetTable("SELECT QuickDailyVendorId FROM Settings"))
    End Function

    Public Shared Function GetVendorDataForKiosk(Vendor_ID As String, Product As String) As String
        Dim Vendor = ToText(GetTable("SELECT Vendor_ID, FirstName, LastName, CompanyName, Balance FROM Vendors WHERE Vendor_ID = @p0", CInt(Vendor_ID)))
        If Vendor = "" Then Return "No Vendor"
        ' The vendor row and its matching products, joined by commas, are separated by "|".
        Return Vendor & "|" & ToText(GetTable("SELECT Product_Name FROM Products WHERE Vendor_ID = @p0 AND UPPER(Product_Name) LIKE UPPER(@p1) ORDER BY Product_Name", CInt(Vendor_ID), Product & "%")).Replace("|", ",")
    End Function

    Public Shared Function GetMarketInfo(UserId As String) As String
        ' Returns market name, user name and next market day separated by ";", and an unknown user
        ' leaves the middle part empty.
        Return FetchMarketName() & ";" & ToText(GetTable("SELECT UserName FROM Users WHERE UserId = @p0", CInt(UserId))) & ";" & clsQuickBoothRental.GetNextMarketDay()
    End Function

    Public Shared Function FetchMarketName() As String
        Return ToText(GetTable("SELECT MarketName FROM Settings"))
    End Function

End Class
