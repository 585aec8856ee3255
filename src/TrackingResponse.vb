' Holds the result of one tracking transaction: a success flag, error code and message, warning
' text, the request and response XML, and the shipments returned. The Friend fields are filled by
' other code in the same assembly, and callers read them through the read-only properties. The two
' table methods pass either this whole instance or its shipments array to UpsTrackingTables
' builders to get a DataTable.
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual makes COM generate a dual class interface, so COM clients can reach these public
''' members by early or late binding.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class TrackingResponse
    Public Enum ShipmentDataTableOptions
        ShipmentData = 0
        ShipperInformation = 1
        ConsigneeInformation = 2
    End Enum

    'Public Methods
    Public Function GetTransactionStatusDataTable() As DataTable
        Return UpsTrackingTables.BuildTransactionStatusTable(Me)
    End Function

    ''' <summary>
    ''' Each named option maps to one builder over the same shipments array; any other numeric value
    ''' stored in the enum falls to Case Else and returns an empty DataTable instead of throwing.
    ''' </summary>
    Public Function GetShipmentDataTable(ByVal ShipmentDataTableOption As ShipmentDataTableOptions) As DataTable
        Select Case ShipmentDataTableOption
            Case ShipmentDataTableOptions.ShipmentData
                Return UpsTrackingTables.BuildShipmentRows(_shipments)
            Case ShipmentDataTableOptions.ShipperInformation
                Return UpsTrackingTables.BuildShipperRows(_shipments)
            Case ShipmentDataTableOptions.ConsigneeInformation
                Return UpsTrackingTables.BuildConsigneeRows(_shipments)
            Case Else
                Return New DataTable
        End Select
    End Function

    'Public Properties
    Public ReadOnly Property ResponseXMLDoc() As String
        Get
            Return _responseXml
        End Get
    End Property

    Public ReadOnly Property RequestXMLDoc() As String
        Get
            Return _requestXml
        End Get
    End Property

    Public ReadOnly Property TransactionErrorCode() As String
        Get
            Return _errorCode
        End Get
    End Property

    Public ReadOnly Property Shipments() As Shipment()
        Get
            Return _shipments
        End Get
    End Property

    Public ReadOnly Property TransactionWarningMessage() As String
        Get
            Return _warningMessage
        End Get
    End Property

    Public ReadOnly Property TransactionSuccessful() As Boolean
        Get
            Return _successful
        End Get
    End Property

    Public ReadOnly Property TransactionErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property

    'Friend Fields
    Friend _errorMessage As String = ""
    ''' <summary>
    ''' Starts False, so the response reads as unsuccessful until filling code sets it.
    ''' </summary>
    Friend _successful As Boolean = False
    Friend _warningMessage As String = ""
    ''' <summary>
    ''' Starts as a zero-length array rather than Nothing, so Shipments and the row builders see an
    ''' empty array until shipments are assigned.
    ''' </summary>
    Friend _shipments() As Shipment = {}
    Friend _errorCode As String = ""
    Friend _requestXml As String = ""
    Friend _responseXml As String = ""
End Class
