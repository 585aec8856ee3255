Imports UPSTrackingTool

''' <summary>
''' Starts the stand-in for UPS's Track service on a free 127.0.0.1 port with its shipped data.
''' </summary>
Public Class StandIn
    Implements IDisposable
    ''' <summary>
    ''' Port 0 lets TrackServer pick a free port; shipments.xml must sit in the test output
    ''' directory, and the expected values below come from it.
    ''' </summary>
    Public ReadOnly Server As New UpsTrackServer.TrackServer(0, IO.Path.Combine(AppContext.BaseDirectory, "shipments.xml"))

    ''' <summary>
    ''' xUnit builds one StandIn for the whole TrackTests class and disposes it after the last test,
    ''' so every test shares this running server.
    ''' </summary>
    Public Sub New()
        Server.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub
End Class

Public Class TrackTests
    Implements IClassFixture(Of StandIn)
    ''' <summary>
    ''' This is port 1 on loopback, where nothing is expected to listen, so a request sent directly
    ''' there fails to connect.
    ''' </summary>
    Private Const NobodyUrl As String = "http://127.0.0.1:1/ups.app/xml/Track"
    Private ReadOnly _standIn As StandIn

    Public Sub New(ByVal standIn As StandIn)
        _standIn = standIn
    End Sub

    ''' <summary>
    ''' The default account is the one the data file accepts, since the tests that use it expect
    ''' success; a wrong password draws code 250002.
    ''' </summary>
    Private Function Track(ByVal number As String, Optional ByVal password As String = "testpass", Optional ByVal url As String = Nothing) As TrackingResponse
        Dim tracking As New UpsTracking With {.AccessLicenseNumber = "TESTLICENSE", .UserId = "testuser", .Password = password,
            .Url = If(url, "http://127.0.0.1:" & _standIn.Server.Port & "/ups.app/xml/Track")}
        Return tracking.Track(number)
    End Function

    <Fact>
    Public Sub TwoPackageShipmentGivesStatusShipmentShipperAndConsigneeTables()
        ' A package's tracking number finds its whole shipment, whose identification number ends
        ' in 10 rather than 11.
        Dim response As TrackingResponse = Track("1Z0000000000000011")
        Dim status As DataRow = response.GetTransactionStatusDataTable().Rows(0)
        Assert.True(CBool(status("TransactionSuccessful")))
        Assert.Equal("", CStr(status("TransactionErrorCode")))
        Assert.Equal("", CStr(status("TransactionWarningMessage")))

        Dim shipment As DataTable = response.GetShipmentDataTable(TrackingResponse.ShipmentDataTableOptions.ShipmentData)
        Assert.Equal(1, shipment.Rows.Count)
        Assert.Equal("1Z0000000000000010", CStr(shipment.Rows(0)("ShipmentIdentificationNumber")))
        Assert.Equal("12/01/2026", CStr(shipment.Rows(0)("PickUpDate")))
        Assert.Equal("12/04/2026", CStr(shipment.Rows(0)("ScheduledDeliveryDate")))
        Assert.Equal("12:00:00", CStr(shipment.Rows(0)("ScheduledDeliveryTime")))
        Assert.Equal("", CStr(shipment.Rows(0)("ReScheduledDeliveryDate")))
        Assert.Equal(12.5, CDbl(shipment.Rows(0)("ShipmentWeight")))
        Assert.Equal("LBS", CStr(shipment.Rows(0)("ShipmentWeightUnitOfMeasure")))
        Assert.Equal("GROUND", CStr(shipment.Rows(0)("ShipmentServiceDescription")))
        Assert.Equal("PO-1001", CStr(shipment.Rows(0)("ShipmentReferenceNumberValue")))

        ' The address tables prefix their columns with Shipper or Consignee, and ConsigneeCountry
        ' holds the CountryCode.
        Dim shipper As DataRow = response.GetShipmentDataTable(TrackingResponse.ShipmentDataTableOptions.ShipperInformation).Rows(0)
        Assert.Equal("Dock 4", CStr(shipper("ShipperAddressLine2")))
        Assert.Equal("Atlanta", CStr(shipper("ShipperCity")))
        Assert.Equal("GA", CStr(shipper("ShipperStateProvince")))
        Dim consignee As DataRow = response.GetShipmentDataTable(TrackingResponse.ShipmentDataTableOptions.ConsigneeInformation).Rows(0)
        Assert.Equal("25 Oak Ave", CStr(consignee("ConsigneeAddressLine1")))
        Assert.Equal("80202", CStr(consignee("ConsigneePostalCode")))
        Assert.Equal("US", CStr(consignee("ConsigneeCountry")))
    End Sub

    <Fact>
    Public Sub PackageTablesGiveARowPerPackageWithDeliveryReferencesAndReRouteAndRtsRows()
        ' This time the shipment is tracked by its identification number.
        Dim shipment As Shipment = Track("1Z0000000000000010").Shipments(0)
        Dim packages As DataTable = shipment.GetPackageDataTable(Shipment.PackageDataTableOptions.PackageData)
        Assert.Equal({"1Z0000000000000011", "1Z0000000000000012"}, From row As DataRow In packages.Rows Select CStr(row("TrackingNumber")))
        Dim delivered As DataRow = packages.Rows(0)
        Assert.True(CBool(delivered("WasPackageDelivered")))
        Assert.Equal("12/03/2026", CStr(delivered("DeliveryDate")))
        Assert.Equal("FRONT DOOR", CStr(delivered("DeliveryLocation")))
        Assert.Equal("JONES", CStr(delivered("DeliverySignedForBy")))
        Assert.Equal(7.5, CDbl(delivered("Weight")))
        ' A package without references still has the ReferenceN columns, each holding "".
        Assert.Equal("", CStr(delivered("Reference1")))
        Dim referenced As DataRow = packages.Rows(1)
        Assert.False(CBool(referenced("WasPackageDelivered")))
        Assert.Equal({"R1", "R2", "R3", "R4", "R5"}, From n In {1, 2, 3, 4, 5} Select CStr(referenced("Reference" & n)))
        Assert.Equal("12/05/2026", CStr(referenced("ReScheduledDeliveryDate")))
        Assert.Equal("10:30:00", CStr(referenced("ReScheduledDeliveryTime")))
        Assert.Equal("ON TIME", CStr(referenced("MessageDescription")))
        Assert.False(CBool(referenced("WasReRouteInformationFoundFlag")))
        ' The reroute table has a row for each package even though this shipment has no Reroute,
        ' so the row count alone does not tell whether a reroute exists.
        Assert.Equal(2, shipment.GetPackageDataTable(Shipment.PackageDataTableOptions.ReRouteInformation).Rows.Count)
        Assert.Equal("", CStr(shipment.GetPackageDataTable(Shipment.PackageDataTableOptions.RTSInformation).Rows(1)("City")))

        ' This number's package carries both Reroute and ReturnTo, so both flags are set and both
        ' address tables hold data.
        Dim rerouted As Shipment = Track("1Z0000000000000021").Shipments(0)
        Dim flags As DataRow = rerouted.GetPackageDataTable(Shipment.PackageDataTableOptions.PackageData).Rows(0)
        Assert.True(CBool(flags("WasReRouteInformationFoundFlag")))
        Assert.True(CBool(flags("WasRTSInformationFoundFlag")))
        Assert.Equal("Boise", CStr(rerouted.GetPackageDataTable(Shipment.PackageDataTableOptions.ReRouteInformation).Rows(0)("City")))
        Assert.Equal("100 Main St", CStr(rerouted.GetPackageDataTable(Shipment.PackageDataTableOptions.RTSInformation).Rows(0)("AddressLine1")))
    End Sub

    <Fact>
    Public Sub DetailTableGivesARowPerActivityInOrder()
        Dim details As DataTable = Track("1Z0000000000000011").Shipments(0).Packages(0).GetTrackingDetailDataTable()
        ' The rows follow the Activity order of the reply, which puts the delivery first here.
        Assert.Equal({"D", "I", "P"}, From row As DataRow In details.Rows Select CStr(row("EventStatusCode")))
        Assert.Equal("DELIVERED", CStr(details.Rows(0)("EventStatusDescription")))
        Assert.Equal("12/03/2026", CStr(details.Rows(0)("EventDate")))
        Assert.Equal("14:30:05", CStr(details.Rows(0)("EventTime")))
        Assert.Equal("Denver", CStr(details.Rows(0)("City")))
    End Sub

    <Theory>
    <InlineData("1ZNOSUCHNUMBER", "testpass", "151018", "INVALID TRACKING NUMBER")>
    <InlineData("1Z0000000000000011", "wrong", "250002", "INVALID AUTHENTICATION INFORMATION")>
    Public Sub RefusedRequestIsNotSuccessfulWithCodeAndUpperCasedMessage(ByVal number As String, ByVal password As String, ByVal code As String, ByVal message As String)
        Dim response As TrackingResponse = Track(number, password)
        Assert.False(response.TransactionSuccessful)
        Assert.Equal(code, response.TransactionErrorCode)
        Assert.Equal(message, response.TransactionErrorMessage)
        ' A failure reply has no Shipment, so Shipments is empty rather than Nothing.
        Assert.Empty(response.Shipments)
    End Sub

    <Fact>
    Public Sub WarningComesBesideASuccess()
        Dim response As TrackingResponse = Track("1Z0000000000000021")
        Assert.True(response.TransactionSuccessful)
        Assert.Equal("Some tracking information is not available", response.TransactionWarningMessage)
        Assert.Equal("", response.TransactionErrorCode)
    End Sub

    <Fact>
    Public Sub NoServerAtUrlIsACommunicationError()
        ' No server answers, so the exchange fails, the reply document stays empty and the
        ' communication error is reported.
        Dim response As TrackingResponse = Track("1Z0000000000000011", url:=NobodyUrl)
        Assert.False(response.TransactionSuccessful)
        Assert.Equal("ERROR COMMUNICATING WITH UPS", response.TransactionErrorMessage)
    End Sub

    <Fact>
    Public Sub ProxySettingsCarryTheRequestToTheProxy()
        ' This instance is used only to reach the shared proxy settings; the Track helper builds
        ' another UpsTracking, which sees them.
        Dim tracking As New UpsTracking
        Try
            tracking.ProxySettings.ProxyEnabled = True
            tracking.ProxySettings.ProxyAddress = "127.0.0.1"
            tracking.ProxySettings.ProxyPort = _standIn.Server.Port
            Assert.True(Track("1Z0000000000000011", url:=NobodyUrl).TransactionSuccessful)
        Finally
            ' The settings outlive this test, so the proxy is turned off again for the other
            ' tests.
            tracking.ProxySettings.ProxyEnabled = False
        End Try
    End Sub

    <Fact>
    Public Sub EscapedAndNonAsciiValuesReachTheServer()
        Dim response As TrackingResponse = Track("1Z0000000000000011", "p&w<dé")
        Assert.Contains("<Password>p&amp;w&lt;dé</Password>", response.RequestXMLDoc)
        Assert.Equal("250002", response.TransactionErrorCode)
    End Sub
End Class
