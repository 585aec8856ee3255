Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>
''' The library's one entry: Track sends UPS's Track request for one number and reads the reply
''' into a TrackingResponse.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class UpsTracking
    Public Property AccessLicenseNumber As String = ""
    Public Property UserId As String = ""
    Public Property Password As String = ""
    Public Property Url As String = "https://onlinetools.ups.com/ups.app/xml/Track"

    ''' <summary>
    ''' CarrierHelpers.Settings itself, shared by every sender of this library.
    ''' </summary>
    Public ReadOnly Property ProxySettings() As ProxySettings
        Get
            ' A value set through any instance changes it for every UpsTracking, and the proxy
            ' test relies on this when it configures one instance and tracks with another.
            Return CarrierHelpers.Settings
        End Get
    End Property

    'Public Methods
    Public Function Track(ByVal TrackingNumber As String) As TrackingResponse
        ' Each call gets a fresh TransactionState, which holds the request text, the reply and the
        ' error fields, so nothing carries over between calls.
        Dim state As New TransactionState
        ' EscapeXml rewrites the variable it is given, since the escaping test finds p&amp;w&lt;
        ' in the password that was sent; copying to locals leaves the properties unescaped.
        Dim license As String = AccessLicenseNumber
        Dim user As String = UserId
        Dim pass As String = Password
        EscapeXml(license)
        EscapeXml(user)
        EscapeXml(pass)
        EscapeXml(TrackingNumber)
        state.RequestBuilder.Append("<?xml version=""1.0""?><AccessRequest xml:lang=""en-US"">")
        state.RequestBuilder.Append("<AccessLicenseNumber>" & license & "</AccessLicenseNumber><UserId>" & user & "</UserId><Password>" & pass & "</Password>")
        state.RequestBuilder.Append("</AccessRequest><?xml version=""1.0""?><TrackRequest xml:lang=""en-US"">")
        state.RequestBuilder.Append("<Request><RequestAction>Track</RequestAction><RequestOption>activity</RequestOption></Request>")
        state.RequestBuilder.Append("<TrackingNumber>" & TrackingNumber & "</TrackingNumber></TrackRequest>")
        ' Stores the reply in state.XMLResponse; when the exchange fails, it also sets the
        ' transaction error, which the test for a dead URL sees as ERROR COMMUNICATING WITH UPS.
        PostToUps(state, Url)

        ' A failed exchange leaves an empty document, so nothing below is found in it.
        Dim reply As XmlDocument = state.XMLResponse
        Dim response As New TrackingResponse
        response._requestXml = state.RequestBuilder.ToString
        response._responseXml = reply.OuterXml
        ' Success requires the status code text to be exactly "1"; an empty document gives "" and
        ' so False.
        response._successful = Value(reply, "/TrackResponse/Response/ResponseStatusCode") = "1"
        ' Only the first warning's description is kept, and it stays apart from the error fields.
        response._warningMessage = Value(reply, "/TrackResponse/Response/Error[ErrorSeverity='Warning']/ErrorDescription")
        ' not(...) also matches an Error with no ErrorSeverity child, so such an Error counts as
        ' hard; only the first match is read.
        Dim hardError As XmlNode = reply.SelectSingleNode("/TrackResponse/Response/Error[not(ErrorSeverity='Warning')]")
        If hardError IsNot Nothing Then
            state.TransactionErrorCode = Value(hardError, "ErrorCode")
            state.TransactionErrorMessage = Value(hardError, "ErrorDescription")
        End If
        ' A hard Error in the reply replaces whatever PostToUps left; otherwise that value passes
        ' through, and the tests show "" after a good exchange.
        response._errorCode = state.TransactionErrorCode
        response._errorMessage = state.TransactionErrorMessage
        response._shipments = (From node As XmlNode In reply.SelectNodes("/TrackResponse/Shipment") Select ReadShipment(node)).ToArray
        Return response
    End Function

    'Private Methods
    Private Function ReadShipment(ByVal node As XmlNode) As Shipment
        Dim s As New Shipment
        ReadAddress(s._shipperInformation, node, "Shipper/Address")
        ReadAddress(s._consigneeInformation, node, "ShipTo/Address")
        ' Val reads the leading number of the text and ignores culture: "12.5" gives 12.5, and a
        ' missing weight gives 0.
        s._shipmentWeight = Val(Value(node, "ShipmentWeight/Weight"))
        s._shipmentWeightUnitOfMeasure = Value(node, "ShipmentWeight/UnitOfMeasurement/Code")
        s._shipmentServiceCode = Value(node, "Service/Code")
        s._shipmentServiceDescription = Value(node, "Service/Description")
        s._shipmentReferenceNumberCode = Value(node, "ReferenceNumber/Code")
        s._shipmentReferenceNumberValue = Value(node, "ReferenceNumber/Value")
        s._shipmentIdentificationNumber = Value(node, "ShipmentIdentificationNumber")
        s._pickUpDate = Value(node, "PickupDate")
        s._scheduledDeliveryDate = Value(node, "ScheduledDeliveryDate")
        s._scheduledDeliveryTime = Value(node, "ScheduledDeliveryTime")
        s._reScheduledDeliveryDate = Value(node, "RescheduledDeliveryDate")
        s._reScheduledDeliveryTime = Value(node, "RescheduledDeliveryTime")
        s._packages = (From p As XmlNode In node.SelectNodes("Package") Select ReadPackage(p)).ToArray
        Return s
    End Function

    Private Function ReadPackage(ByVal node As XmlNode) As Package
        Dim p As New Package
        p._trackingNumber = Value(node, "TrackingNumber")
        p._reScheduledDeliveryDate = Value(node, "RescheduledDeliveryDate")
        p._reScheduledDeliveryTime = Value(node, "RescheduledDeliveryTime")
        ReadAddress(p._reRouteInformation, node, "Reroute/Address")
        ' The flag records whether Reroute exists at all, because ReadAddress above leaves the
        ' address blank both when Reroute is missing and when it has no Address.
        p._wasReRouteInformationFoundFlag = node.SelectSingleNode("Reroute") IsNot Nothing
        ReadAddress(p._rtsInformation, node, "ReturnTo/Address")
        p._wasRTSInformationFoundFlag = node.SelectSingleNode("ReturnTo") IsNot Nothing
        p._messageCode = Value(node, "Message/Code")
        p._messageDescription = Value(node, "Message/Description")
        p._weight = Val(Value(node, "PackageWeight/Weight"))
        p._weightUnitOfMeasure = Value(node, "PackageWeight/UnitOfMeasurement/Code")
        p._packageReferenceNumbers = (From r As XmlNode In node.SelectNodes("ReferenceNumber")
                                      Select New ReferenceNumber With {._referenceNumberValue = Value(r, "Value")}).ToArray
        p._trackingDetails = (From a As XmlNode In node.SelectNodes("Activity") Select ReadTrackingDetail(a)).ToArray
        ' Delivery is the first Activity whose status type code is D; when there is none, delivery
        ' is Nothing and Value makes the three fields below empty.
        Dim delivery As XmlNode = node.SelectSingleNode("Activity[Status/StatusType/Code='D']")
        p._wasPackageDelivered = delivery IsNot Nothing
        p._deliveryDate = Value(delivery, "Date")
        p._deliveryLocation = Value(delivery, "ActivityLocation/Description")
        p._deliverySignedForBy = Value(delivery, "ActivityLocation/SignedForByName")
        Return p
    End Function

    Private Function ReadTrackingDetail(ByVal node As XmlNode) As TrackingDetail
        Dim d As New TrackingDetail
        ReadAddress(d, node, "ActivityLocation/Address")
        d._eventStatusCode = Value(node, "Status/StatusType/Code")
        d._eventStatusDescription = Value(node, "Status/StatusType/Description")
        d._eventDate = Value(node, "Date")
        d._eventTime = Value(node, "Time")
        Return d
    End Function

    Private Sub ReadAddress(ByVal address As _AddressBase, ByVal node As XmlNode, ByVal path As String)
        ' Every path is relative to node, and a missing part gives "" for that member, so an
        ' absent address comes out as all-empty strings.
        address.RawAddressLine1 = Value(node, path & "/AddressLine1")
        address.RawAddressLine2 = Value(node, path & "/AddressLine2")
        address.RawAddressLine3 = Value(node, path & "/AddressLine3")
        address.RawCity = Value(node, path & "/City")
        address.RawStateProvince = Value(node, path & "/StateProvinceCode")
        address.RawPostalCode = Value(node, path & "/PostalCode")
        address.RawCountryCode = Value(node, path & "/CountryCode")
    End Sub

    ''' <summary>
    ''' The text at path under node, or "" when node is Nothing or the path is absent.
    ''' </summary>
    Private Function Value(ByVal node As XmlNode, ByVal path As String) As String
        ' InnerText joins all the text beneath the first match, so a path to an element with
        ' children gives their text run together.
        Return If(node?.SelectSingleNode(path)?.InnerText, "")
    End Function
End Class
