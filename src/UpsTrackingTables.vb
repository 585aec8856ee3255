' Converts tracking data objects (shipments, packages, package activity details and a transaction
' response) into ADO.NET DataTables, one table per kind of data. Each Friend Build function gets
' an empty table from its matching private schema function, whose columns all come from
' CreateColumn. It then adds one row per input element, in input order, and passes date and time
' strings through GetDateFormatted and GetTimeFormatted. No state is kept between calls, and every
' call returns a new table. Given the same array, row n of the shipment, consignee and shipper
' tables describes the same shipment, and row n of the package, reroute and RTS tables describes
' the same package.
Option Strict On
Option Explicit On 
Module UpsTrackingTables

    ''' <summary>
    ''' Turns a six-character time into colon-separated pairs, for example "143005" becomes
    ''' "14:30:05". Nothing gives an empty string. Any other trimmed length is returned trimmed but
    ''' otherwise unchanged, so "1430" stays "1430".
    ''' </summary>
    Private Function GetTimeFormatted(ByVal etime As String) As String
        Dim retVal As String = String.Empty
        If IsNothing(etime) Then Return retVal
        ' Trimming comes before the length test, so padded input such as " 143005 " still counts
        ' as six characters and gets formatted.
        etime = etime.Trim
        If etime.Length = 6 Then
            ' The characters are not checked to be digits; any six characters are split into three
            ' pairs.
            retVal = String.Format("{0:S}:{1:S}:{2:S}", etime.Substring(0, 2), etime.Substring(2, 2), etime.Substring(4, 2))
        Else
            retVal = etime
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Rearranges an eight-character value read as four year characters, then two month characters,
    ''' then two day characters, into month/day/year. Written as positions, "ABCDEFGH" becomes
    ''' "EF/GH/ABCD". Nothing gives an empty string, and any other trimmed length is returned as is.
    ''' </summary>
    Private Function GetDateFormatted(ByVal edate As String) As String
        Dim retVal As String = String.Empty
        If IsNothing(edate) Then Return retVal
        edate = edate.Trim
        If edate.Length = 8 Then
            ' Substring(4, 2) and Substring(6, 2) move to the front and Substring(0, 4) goes last,
            ' which reverses the order of the parts in the input.
            retVal = String.Format("{0:S}/{1:S}/{2:S}", edate.Substring(4, 2), edate.Substring(6, 2), edate.Substring(0, 4))
        Else
            retVal = edate
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Builds the column definition shared by every schema in this module. dataType must be a full
    ''' type name such as "System.String" so that Type.GetType can resolve it from the core library.
    ''' </summary>
    Private Function CreateColumn(ByVal columnName As String, ByVal dataType As String) As DataColumn
        Dim ecolumn As New DataColumn
        ecolumn.DataType = System.Type.GetType(dataType)
        ecolumn.ColumnName = columnName
        ' Read-only columns still accept values while a row is detached, which is the state NewRow
        ' returns. The Build functions therefore set every value before Rows.Add, because setting
        ' a value after the row is attached would raise a ReadOnlyException.
        ecolumn.ReadOnly = True
        ' Non-unique columns let many rows hold the same value, such as several rows whose
        ' Reference2 is "".
        ecolumn.Unique = False
        ecolumn.AllowDBNull = True
        Return ecolumn
    End Function

    ''' <summary>
    ''' Column names here are the keys BuildShipmentRows uses when it indexes the row, so renaming
    ''' one needs the same change in both places.
    ''' </summary>
    Private Function GetShipmentSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Shipment Data")
        etable.Columns.Add(CreateColumn("PickUpDate", "System.String"))
        etable.Columns.Add(CreateColumn("ReScheduledDeliveryDate", "System.String"))
        etable.Columns.Add(CreateColumn("ReScheduledDeliveryTime", "System.String"))
        etable.Columns.Add(CreateColumn("ScheduledDeliveryDate", "System.String"))
        etable.Columns.Add(CreateColumn("ScheduledDeliveryTime", "System.String"))
        etable.Columns.Add(CreateColumn("ShipmentIdentificationNumber", "System.String"))
        etable.Columns.Add(CreateColumn("ShipmentReferenceNumberCode", "System.String"))
        etable.Columns.Add(CreateColumn("ShipmentReferenceNumberValue", "System.String"))
        etable.Columns.Add(CreateColumn("ShipmentServiceCode", "System.String"))
        etable.Columns.Add(CreateColumn("ShipmentServiceDescription", "System.String"))
        ' This is the only Double column in the shipment table. The value assigned from the
        ' shipment is converted to Double by the DataRow when it is stored.
        etable.Columns.Add(CreateColumn("ShipmentWeight", "System.Double"))
        etable.Columns.Add(CreateColumn("ShipmentWeightUnitOfMeasure", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Produces one row per shipment holding its schedule, identification, reference, service and
    ''' weight values. The array must not be Nothing, because its Length is read. An empty array
    ''' yields a table that has all its columns but no rows.
    ''' </summary>
    Friend Function BuildShipmentRows(ByVal eshipments() As Shipment) As DataTable
        Dim tboShipment As DataTable = GetShipmentSchema()
        For i As Integer = 0 To eshipments.Length - 1
            Dim rowShipment As DataRow = tboShipment.NewRow
            With eshipments(i)
                ' Pickup, scheduled and rescheduled dates and times are reformatted; every other
                ' field is copied as received.
                rowShipment("PickUpDate") = GetDateFormatted(.PickUpDate)
                rowShipment("ReScheduledDeliveryDate") = GetDateFormatted(.ReScheduledDeliveryDate)
                rowShipment("ReScheduledDeliveryTime") = GetTimeFormatted(.ReScheduledDeliveryTime)
                rowShipment("ScheduledDeliveryDate") = GetDateFormatted(.ScheduledDeliveryDate)
                rowShipment("ScheduledDeliveryTime") = GetTimeFormatted(.ScheduledDeliveryTime)
                rowShipment("ShipmentIdentificationNumber") = .ShipmentIdentificationNumber
                rowShipment("ShipmentReferenceNumberCode") = .ShipmentReferenceNumberCode
                rowShipment("ShipmentReferenceNumberValue") = .ShipmentReferenceNumberValue
                rowShipment("ShipmentServiceCode") = .ShipmentServiceCode
                rowShipment("ShipmentServiceDescription") = .ShipmentServiceDescription
                rowShipment("ShipmentWeight") = .ShipmentWeight
                rowShipment("ShipmentWeightUnitOfMeasure") = .ShipmentWeightUnitOfMeasure
                ' The row is attached only after all of its values have been set, because the
                ' columns are read-only once attached.
                tboShipment.Rows.Add(rowShipment)
            End With
        Next
        Return tboShipment
    End Function

    Private Function GetShipmentConsigneeSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Shipment Consignee Data")
        etable.Columns.Add(CreateColumn("ConsigneeAddressLine1", "System.String"))
        etable.Columns.Add(CreateColumn("ConsigneeAddressLine2", "System.String"))
        etable.Columns.Add(CreateColumn("ConsigneeAddressLine3", "System.String"))
        etable.Columns.Add(CreateColumn("ConsigneeCity", "System.String"))
        etable.Columns.Add(CreateColumn("ConsigneePostalCode", "System.String"))
        etable.Columns.Add(CreateColumn("ConsigneeStateProvince", "System.String"))
        etable.Columns.Add(CreateColumn("ConsigneeCountry", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Builds one consignee address row per shipment, taken from each shipment's
    ''' ConsigneeInformation, in the same order as the shipment array.
    ''' </summary>
    Friend Function BuildConsigneeRows(ByVal eshipments() As Shipment) As DataTable
        Dim tboConsignee As DataTable = GetShipmentConsigneeSchema()
        For i As Integer = 0 To eshipments.Length - 1
            Dim rowConsignee As DataRow = tboConsignee.NewRow
            With eshipments(i)
                rowConsignee("ConsigneeAddressLine1") = .ConsigneeInformation.AddressLine1
                rowConsignee("ConsigneeAddressLine2") = .ConsigneeInformation.AddressLine2
                rowConsignee("ConsigneeAddressLine3") = .ConsigneeInformation.AddressLine3
                rowConsignee("ConsigneeCity") = .ConsigneeInformation.City
                rowConsignee("ConsigneePostalCode") = .ConsigneeInformation.PostalCode
                rowConsignee("ConsigneeStateProvince") = .ConsigneeInformation.StateProvince
                ' The column is named ConsigneeCountry, but it is filled from CountryCode.
                rowConsignee("ConsigneeCountry") = .ConsigneeInformation.CountryCode
                tboConsignee.Rows.Add(rowConsignee)
            End With
        Next
        Return tboConsignee
    End Function

    ''' <summary>
    ''' This schema lists StateProvince before PostalCode, the reverse of the consignee schema, so
    ''' column positions differ between the two tables even though the fields match.
    ''' </summary>
    Private Function GetShipmentShipperSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Shipment Shipper Data")
        etable.Columns.Add(CreateColumn("ShipperAddressLine1", "System.String"))
        etable.Columns.Add(CreateColumn("ShipperAddressLine2", "System.String"))
        etable.Columns.Add(CreateColumn("ShipperAddressLine3", "System.String"))
        etable.Columns.Add(CreateColumn("ShipperCity", "System.String"))
        etable.Columns.Add(CreateColumn("ShipperStateProvince", "System.String"))
        etable.Columns.Add(CreateColumn("ShipperPostalCode", "System.String"))
        etable.Columns.Add(CreateColumn("ShipperCountry", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Mirrors BuildConsigneeRows but reads ShipperInformation, giving one shipper address row per
    ''' shipment.
    ''' </summary>
    Friend Function BuildShipperRows(ByVal eshipments() As Shipment) As DataTable
        Dim tboShipper As DataTable = GetShipmentShipperSchema()
        For i As Integer = 0 To eshipments.Length - 1
            Dim rowShipper As DataRow = tboShipper.NewRow
            With eshipments(i)
                rowShipper("ShipperAddressLine1") = .ShipperInformation.AddressLine1
                rowShipper("ShipperAddressLine2") = .ShipperInformation.AddressLine2
                rowShipper("ShipperAddressLine3") = .ShipperInformation.AddressLine3
                rowShipper("ShipperCity") = .ShipperInformation.City
                rowShipper("ShipperStateProvince") = .ShipperInformation.StateProvince
                rowShipper("ShipperPostalCode") = .ShipperInformation.PostalCode
                rowShipper("ShipperCountry") = .ShipperInformation.CountryCode
                tboShipper.Rows.Add(rowShipper)
            End With
        Next
        Return tboShipper
    End Function

    ''' <summary>
    ''' One row holds a single tracking event, pairing the location address with the event date,
    ''' time and status. EventDate and EventTime are strings, so they keep the formatted text rather
    ''' than a parsed value.
    ''' </summary>
    Private Function GetTrackingSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Package Detail Data")
        etable.Columns.Add(CreateColumn("AddressLine1", "System.String"))
        etable.Columns.Add(CreateColumn("AddressLine2", "System.String"))
        etable.Columns.Add(CreateColumn("AddressLine3", "System.String"))
        etable.Columns.Add(CreateColumn("City", "System.String"))
        etable.Columns.Add(CreateColumn("CountryCode", "System.String"))
        etable.Columns.Add(CreateColumn("EventDate", "System.String"))
        etable.Columns.Add(CreateColumn("EventStatusCode", "System.String"))
        etable.Columns.Add(CreateColumn("EventStatusDescription", "System.String"))
        etable.Columns.Add(CreateColumn("EventTime", "System.String"))
        etable.Columns.Add(CreateColumn("PostalCode", "System.String"))
        etable.Columns.Add(CreateColumn("StateProvince", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Takes a TrackingDetail array rather than shipments or packages, so its rows have no column
    ''' that links them to a package or shipment row.
    ''' </summary>
    Friend Function BuildPackageDetailRows(ByVal etrackingDetails() As TrackingDetail) As DataTable
        Dim tboTracking As DataTable = GetTrackingSchema()
        For i As Integer = 0 To etrackingDetails.Length - 1
            Dim rowTracking As DataRow = tboTracking.NewRow
            With etrackingDetails(i)
                rowTracking("AddressLine1") = .AddressLine1
                rowTracking("AddressLine2") = .AddressLine2
                rowTracking("AddressLine3") = .AddressLine3
                rowTracking("City") = .City
                rowTracking("CountryCode") = .CountryCode
                rowTracking("EventDate") = GetDateFormatted(.EventDate)
                rowTracking("EventStatusCode") = .EventStatusCode
                rowTracking("EventStatusDescription") = .EventStatusDescription
                rowTracking("EventTime") = GetTimeFormatted(.EventTime)
                rowTracking("PostalCode") = .PostalCode
                rowTracking("StateProvince") = .StateProvince
                tboTracking.Rows.Add(rowTracking)
            End With
        Next
        Return tboTracking
    End Function


    ''' <summary>
    ''' The three Boolean columns and Weight are the only columns that are not strings. Reference1
    ''' to Reference5 hold at most five reference values per package.
    ''' </summary>
    Private Function GetPackageSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Package Data")
        etable.Columns.Add(CreateColumn("DeliveryDate", "System.String"))
        etable.Columns.Add(CreateColumn("DeliveryLocation", "System.String"))
        etable.Columns.Add(CreateColumn("DeliverySignedForBy", "System.String"))
        etable.Columns.Add(CreateColumn("MessageCode", "System.String"))
        etable.Columns.Add(CreateColumn("MessageDescription", "System.String"))
        etable.Columns.Add(CreateColumn("Reference1", "System.String"))
        etable.Columns.Add(CreateColumn("Reference2", "System.String"))
        etable.Columns.Add(CreateColumn("Reference3", "System.String"))
        etable.Columns.Add(CreateColumn("Reference4", "System.String"))
        etable.Columns.Add(CreateColumn("Reference5", "System.String"))
        etable.Columns.Add(CreateColumn("ReScheduledDeliveryDate", "System.String"))
        etable.Columns.Add(CreateColumn("ReScheduledDeliveryTime", "System.String"))
        etable.Columns.Add(CreateColumn("TrackingNumber", "System.String"))
        etable.Columns.Add(CreateColumn("WasPackageDelivered", "System.Boolean"))
        etable.Columns.Add(CreateColumn("WasReRouteInformationFoundFlag", "System.Boolean"))
        etable.Columns.Add(CreateColumn("WasRTSInformationFoundFlag", "System.Boolean"))
        etable.Columns.Add(CreateColumn("Weight", "System.Double"))
        etable.Columns.Add(CreateColumn("WeightUnitOfMeasure", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Builds one row per package, reformatting its delivery and rescheduled dates and times. It
    ''' spreads the package's reference numbers across five fixed columns.
    ''' </summary>
    Friend Function BuildPackageRows(ByVal ePackages() As Package) As DataTable
        Dim tboPackage As DataTable = GetPackageSchema()
        For i As Integer = 0 To ePackages.Length - 1
            Dim rowPackage As DataRow = tboPackage.NewRow
            With ePackages(i)
                rowPackage("DeliveryDate") = GetDateFormatted(.DeliveryDate)
                rowPackage("DeliveryLocation") = .DeliveryLocation
                rowPackage("DeliverySignedForBy") = .DeliverySignedForBy
                rowPackage("MessageCode") = .MessageCode
                rowPackage("MessageDescription") = .MessageDescription
                ' The five reference columns start as empty strings, so a package with fewer than
                ' five references shows "" in the unused columns rather than DBNull.
                rowPackage("Reference1") = ""
                rowPackage("Reference2") = ""
                rowPackage("Reference3") = ""
                rowPackage("Reference4") = ""
                rowPackage("Reference5") = ""
                ' Reference number j goes into column Reference(j+1). Entries from the sixth
                ' onward match no Case, so they are skipped. For example, three references fill
                ' Reference1 to Reference3 and leave Reference4 and Reference5 as "", while seven
                ' references fill all five columns and drop the last two.
                For j As Integer = 0 To .PackageReferenceNumbers.Length - 1
                    Select Case j
                        Case 0
                            rowPackage("Reference1") = .PackageReferenceNumbers(j).ReferenceNumberValue
                        Case 1
                            rowPackage("Reference2") = .PackageReferenceNumbers(j).ReferenceNumberValue
                        Case 2
                            rowPackage("Reference3") = .PackageReferenceNumbers(j).ReferenceNumberValue
                        Case 3
                            rowPackage("Reference4") = .PackageReferenceNumbers(j).ReferenceNumberValue
                        Case 4
                            rowPackage("Reference5") = .PackageReferenceNumbers(j).ReferenceNumberValue
                    End Select
                Next
                ' Rescheduled values are formatted separately from DeliveryDate, so a package can
                ' show both dates.
                rowPackage("ReScheduledDeliveryDate") = GetDateFormatted(.ReScheduledDeliveryDate)
                rowPackage("ReScheduledDeliveryTime") = GetTimeFormatted(.ReScheduledDeliveryTime)
                rowPackage("TrackingNumber") = .TrackingNumber
                rowPackage("WasPackageDelivered") = .WasPackageDelivered
                rowPackage("WasReRouteInformationFoundFlag") = .WasReRouteInformationFoundFlag
                rowPackage("WasRTSInformationFoundFlag") = .WasRTSInformationFoundFlag
                rowPackage("Weight") = .Weight
                rowPackage("WeightUnitOfMeasure") = .WeightUnitOfMeasure

                ' Attached only after the reference loop, since every column, including the
                ' reference columns, becomes read-only once the row is in the table.
                tboPackage.Rows.Add(rowPackage)
            End With
        Next

        Return tboPackage
    End Function

    ''' <summary>
    ''' The column names match the package detail table's address columns, so the same address field
    ''' names appear in both tables.
    ''' </summary>
    Private Function GetPackageReRouteSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Package ReRoute Data")
        etable.Columns.Add(CreateColumn("AddressLine1", "System.String"))
        etable.Columns.Add(CreateColumn("AddressLine2", "System.String"))
        etable.Columns.Add(CreateColumn("AddressLine3", "System.String"))
        etable.Columns.Add(CreateColumn("City", "System.String"))
        etable.Columns.Add(CreateColumn("CountryCode", "System.String"))
        etable.Columns.Add(CreateColumn("PostalCode", "System.String"))
        etable.Columns.Add(CreateColumn("StateProvince", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Adds a row for every package, whatever WasReRouteInformationFoundFlag holds, which keeps row
    ''' n aligned with row n of BuildPackageRows when both are given the same array.
    ''' </summary>
    Friend Function BuildReRouteRows(ByVal ePackages() As Package) As DataTable
        Dim tboReRoute As DataTable = GetPackageReRouteSchema()
        For i As Integer = 0 To ePackages.Length - 1
            Dim rowReRoute As DataRow = tboReRoute.NewRow
            With ePackages(i)
                rowReRoute("AddressLine1") = .ReRouteInformation.AddressLine1
                rowReRoute("AddressLine2") = .ReRouteInformation.AddressLine2
                rowReRoute("AddressLine3") = .ReRouteInformation.AddressLine3
                rowReRoute("City") = .ReRouteInformation.City
                rowReRoute("CountryCode") = .ReRouteInformation.CountryCode
                rowReRoute("PostalCode") = .ReRouteInformation.PostalCode
                rowReRoute("StateProvince") = .ReRouteInformation.StateProvince
                tboReRoute.Rows.Add(rowReRoute)
            End With
        Next
        Return tboReRoute
    End Function
    ''' <summary>
    ''' This schema is the same as the reroute schema and differs only in the table name, so the two
    ''' tables can be told apart by TableName.
    ''' </summary>
    Private Function GetPackageRTSSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Package RTS Data")
        etable.Columns.Add(CreateColumn("AddressLine1", "System.String"))
        etable.Columns.Add(CreateColumn("AddressLine2", "System.String"))
        etable.Columns.Add(CreateColumn("AddressLine3", "System.String"))
        etable.Columns.Add(CreateColumn("City", "System.String"))
        etable.Columns.Add(CreateColumn("CountryCode", "System.String"))
        etable.Columns.Add(CreateColumn("PostalCode", "System.String"))
        etable.Columns.Add(CreateColumn("StateProvince", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Same shape as BuildReRouteRows but reads RTSInformation, giving one row per package in
    ''' package order, whatever WasRTSInformationFoundFlag holds.
    ''' </summary>
    Friend Function BuildRtsRows(ByVal ePackages() As Package) As DataTable
        Dim tboRTS As DataTable = GetPackageRTSSchema()
        For i As Integer = 0 To ePackages.Length - 1
            Dim rowRTS As DataRow = tboRTS.NewRow
            With ePackages(i)
                rowRTS("AddressLine1") = .RTSInformation.AddressLine1
                rowRTS("AddressLine2") = .RTSInformation.AddressLine2
                rowRTS("AddressLine3") = .RTSInformation.AddressLine3
                rowRTS("City") = .RTSInformation.City
                rowRTS("CountryCode") = .RTSInformation.CountryCode
                rowRTS("PostalCode") = .RTSInformation.PostalCode
                rowRTS("StateProvince") = .RTSInformation.StateProvince
                tboRTS.Rows.Add(rowRTS)
            End With
        Next
        Return tboRTS
    End Function

    ''' <summary>
    ''' The only Boolean column here, TransactionSuccessful, holds the outcome, and the three string
    ''' columns carry the response's error and warning text.
    ''' </summary>
    Private Function GetTransactionStatusSchema() As DataTable
        Dim etable As New DataTable("UPS Tracking - Transaction Status Data")
        etable.Columns.Add(CreateColumn("TransactionErrorCode", "System.String"))
        etable.Columns.Add(CreateColumn("TransactionErrorMessage", "System.String"))
        etable.Columns.Add(CreateColumn("TransactionSuccessful", "System.Boolean"))
        etable.Columns.Add(CreateColumn("TransactionWarningMessage", "System.String"))
        Return etable
    End Function

    ''' <summary>
    ''' Unlike the other builders, this one takes a single response and always returns a table with
    ''' exactly one row. That row copies the response's error code, error message, success flag and
    ''' warning message without any formatting.
    ''' </summary>
    Friend Function BuildTransactionStatusTable(ByVal etrackingResponse As TrackingResponse) As DataTable
        Dim tboTransaction As DataTable = GetTransactionStatusSchema()
        Dim rowTransaction As DataRow = tboTransaction.NewRow
        rowTransaction("TransactionErrorCode") = etrackingResponse.TransactionErrorCode
        rowTransaction("TransactionErrorMessage") = etrackingResponse.TransactionErrorMessage
        rowTransaction("TransactionSuccessful") = etrackingResponse.TransactionSuccessful
        rowTransaction("TransactionWarningMessage") = etrackingResponse.TransactionWarningMessage
        tboTransaction.Rows.Add(rowTransaction)
        Return tboTransaction
    End Function


End Module
