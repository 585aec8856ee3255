Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual exposes the members to COM clients through a generated dual interface; UpsTracking
''' fills the Friend fields while it reads a reply, so callers only see read-only values.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class Package
    'Public Methods
    Public Function GetTrackingDetailDataTable() As DataTable
        ' Hands the activity array to UpsTrackingTables; the detail test expects one row per
        ' activity, in the order of the reply.
        Return UpsTrackingTables.BuildPackageDetailRows(_trackingDetails)
    End Function

    'Public Properties
    Public ReadOnly Property DeliveryDate() As String
        Get
            Return _deliveryDate
        End Get
    End Property

    Public ReadOnly Property DeliveryLocation() As String
        Get
            Return _deliveryLocation
        End Get
    End Property

    Public ReadOnly Property DeliverySignedForBy() As String
        Get
            Return _deliverySignedForBy
        End Get
    End Property

    Public ReadOnly Property MessageCode() As String
        Get
            Return _messageCode
        End Get
    End Property

    Public ReadOnly Property MessageDescription() As String
        Get
            Return _messageDescription
        End Get
    End Property

    Public ReadOnly Property PackageReferenceNumbers() As ReferenceNumber()
        Get
            Return _packageReferenceNumbers
        End Get
    End Property

    ''' <summary>
    ''' Never Nothing, even when the reply has no Reroute, because the field starts as a new
    ''' address; RTSInformation is the same, so test WasReRouteInformationFoundFlag or
    ''' WasRTSInformationFoundFlag instead.
    ''' </summary>
    Public ReadOnly Property ReRouteInformation() As _AddressBase
        Get
            Return _reRouteInformation
        End Get
    End Property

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

    Public ReadOnly Property RTSInformation() As _AddressBase
        Get
            Return _rtsInformation
        End Get
    End Property

    Public ReadOnly Property TrackingDetails() As TrackingDetail()
        Get
            Return _trackingDetails
        End Get
    End Property

    Public ReadOnly Property TrackingNumber() As String
        Get
            Return _trackingNumber
        End Get
    End Property

    ''' <summary>
    ''' True when any Activity has status type code D; DeliveryDate, DeliveryLocation and
    ''' DeliverySignedForBy come from the first such Activity and stay empty otherwise.
    ''' </summary>
    Public ReadOnly Property WasPackageDelivered() As Boolean
        Get
            Return _wasPackageDelivered
        End Get
    End Property

    Public ReadOnly Property WasReRouteInformationFoundFlag() As Boolean
        Get
            Return _wasReRouteInformationFoundFlag
        End Get
    End Property

    Public ReadOnly Property WasRTSInformationFoundFlag() As Boolean
        Get
            Return _wasRTSInformationFoundFlag
        End Get
    End Property

    ''' <summary>
    ''' Parsed with Val, so a missing weight reads 0 and text such as "7.5" gives 7.5 whatever the
    ''' culture.
    ''' </summary>
    Public ReadOnly Property Weight() As Double
        Get
            Return _weight
        End Get
    End Property

    Public ReadOnly Property WeightUnitOfMeasure() As String
        Get
            Return _weightUnitOfMeasure
        End Get
    End Property

    'Friend Fields
    Friend _deliveryDate As String = ""
    ''' <summary>
    ''' The defaults keep every getter from returning Nothing on a Package that was never filled:
    ''' strings are empty, arrays have no elements and addresses are new _AddressBase objects.
    ''' </summary>
    Friend _deliveryLocation As String = ""
    Friend _deliverySignedForBy As String = ""
    Friend _messageCode As String = ""
    Friend _messageDescription As String = ""
    ''' <summary>
    ''' Holds every ReferenceNumber child in reply order; the package table test reads them as
    ''' Reference1 to Reference5.
    ''' </summary>
    Friend _packageReferenceNumbers() As ReferenceNumber = {}
    Friend _reRouteInformation As _AddressBase = New _AddressBase
    Friend _reScheduledDeliveryDate As String = ""
    Friend _reScheduledDeliveryTime As String = ""
    Friend _rtsInformation As _AddressBase = New _AddressBase
    Friend _trackingDetails() As TrackingDetail = {}
    Friend _trackingNumber As String = ""
    Friend _wasPackageDelivered As Boolean = False
    Friend _wasReRouteInformationFoundFlag As Boolean = False
    Friend _wasRTSInformationFoundFlag As Boolean = False
    Friend _weight As Double = 0
    Friend _weightUnitOfMeasure As String = ""
End Class
