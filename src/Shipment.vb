Imports System.Runtime.InteropServices

''' <summary>
''' Shipment-level data read from one /TrackResponse/Shipment node; its Packages hold the
''' per-package data, and UpsTracking fills both through the Friend fields.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class Shipment
    ''' <summary>
    ''' The explicit values 0 to 2 let callers loop over [Enum].GetValues, as the example does; any
    ''' other integer cast to this type falls to Case Else.
    ''' </summary>
    Public Enum PackageDataTableOptions
        PackageData = 0
        ReRouteInformation = 1
        RTSInformation = 2
    End Enum

    'Public Methods
    Public Function GetPackageDataTable(ByVal PackageDataTableOption As PackageDataTableOptions) As DataTable
        Select Case PackageDataTableOption
            Case PackageDataTableOptions.PackageData
                ' Each builder gets the whole package array, and the package test expects one row
                ' per package from all three tables, even for packages with no reroute or return
                ' address, whose address columns are then empty.
                Return UpsTrackingTables.BuildPackageRows(_packages)
            Case PackageDataTableOptions.ReRouteInformation
                Return UpsTrackingTables.BuildReRouteRows(_packages)
            Case PackageDataTableOptions.RTSInformation
                Return UpsTrackingTables.BuildRtsRows(_packages)
            Case Else
                ' An unknown option gives a table with no columns and no rows, not an error.
                Return New DataTable
        End Select
    End Function

    'Public Properties
    Public ReadOnly Property ConsigneeInformation() As _AddressBase
        Get
            ' Filled from ShipTo/Address, while ShipperInformation comes from Shipper/Address.
            Return _consigneeInformation
        End Get
    End Property

    Public ReadOnly Property Packages() As Package()
        Get
            Return _packages
        End Get
    End Property

    Public ReadOnly Property PickUpDate() As String
        Get
            Return _pickUpDate
        End Get
    End Property

    ''' <summary>
    ''' Read from the shipment's own RescheduledDeliveryDate; each Package carries a separate one
    ''' read from its own node.
    ''' </summary>
    Public ReadOnly Property ReScheduledDeliveryDate() As String
        Get
            Return _reScheduledDeliveryDate
        End Get
    End Property

    Public ReadOnly Property ReScheduledDeliveryTime() As String
        Get
            Return _reScheduledDeliveryTime
        End Get
    End Property

    Public ReadOnly Property ScheduledDeliveryDate() As String
        Get
            Return _scheduledDeliveryDate
        End Get
    End Property

    Public ReadOnly Property ScheduledDeliveryTime() As String
        Get
            Return _scheduledDeliveryTime
        End Get
    End Property

    Public ReadOnly Property ShipmentIdentificationNumber() As String
        Get
            Return _shipmentIdentificationNumber
        End Get
    End Property

    ''' <summary>
    ''' The code and the value come from the first ReferenceNumber child only; further shipment
    ''' references are not read.
    ''' </summary>
    Public ReadOnly Property ShipmentReferenceNumberCode() As String
        Get
            Return _shipmentReferenceNumberCode
        End Get
    End Property

    Public ReadOnly Property ShipmentReferenceNumberValue() As String
        Get
            Return _shipmentReferenceNumberValue
        End Get
    End Property

    Public ReadOnly Property ShipmentServiceCode() As String
        Get
            Return _shipmentServiceCode
        End Get
    End Property

    Public ReadOnly Property ShipmentServiceDescription() As String
        Get
            Return _shipmentServiceDescription
        End Get
    End Property

    ''' <summary>
    ''' Val turns the reply's weight text into a number, so "12.5" becomes 12.5 and an absent weight
    ''' gives 0.
    ''' </summary>
    Public ReadOnly Property ShipmentWeight() As Double
        Get
            Return _shipmentWeight
        End Get
    End Property

    Public ReadOnly Property ShipmentWeightUnitOfMeasure() As String
        Get
            Return _shipmentWeightUnitOfMeasure
        End Get
    End Property

    Public ReadOnly Property ShipperInformation() As _AddressBase
        Get
            Return _shipperInformation
        End Get
    End Property

    'Friend Fields
    Friend _consigneeInformation As _AddressBase = New _AddressBase
    ''' <summary>
    ''' Starts empty rather than Nothing, so loops over Packages and the table builders work on a
    ''' Shipment that was never filled.
    ''' </summary>
    Friend _packages() As Package = {}
    Friend _pickUpDate As String = ""
    Friend _reScheduledDeliveryDate As String = ""
    Friend _reScheduledDeliveryTime As String = ""
    Friend _scheduledDeliveryDate As String = ""
    Friend _scheduledDeliveryTime As String = ""
    Friend _shipmentIdentificationNumber As String = ""
    Friend _shipmentReferenceNumberCode As String = ""
    Friend _shipmentReferenceNumberValue As String = ""
    Friend _shipmentServiceCode As String = ""
    Friend _shipmentServiceDescription As String = ""
    Friend _shipmentWeight As Double = 0
    Friend _shipmentWeightUnitOfMeasure As String = ""
    Friend _shipperInformation As _AddressBase = New _AddressBase
End Class
