Imports System.Runtime.InteropServices

''' <summary>
''' Inherits _AddressBase so that the activity's location address fills the base members directly,
''' which gives the detail table its address columns such as City.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class TrackingDetail
    Inherits _AddressBase

    'Public Properties
    Public ReadOnly Property EventDate() As String
        Get
            Return _eventDate
        End Get
    End Property

    Public ReadOnly Property EventStatusCode() As String
        Get
            Return _eventStatusCode
        End Get
    End Property

    Public ReadOnly Property EventStatusDescription() As String
        Get
            Return _eventStatusDescription
        End Get
    End Property

    ''' <summary>
    ''' The date and time keep the reply's text unparsed, e.g. "14:30:05".
    ''' </summary>
    Public ReadOnly Property EventTime() As String
        Get
            Return _eventTime
        End Get
    End Property

    'Friend Fields
    Friend _eventDate As String = ""
    Friend _eventStatusCode As String = ""
    Friend _eventStatusDescription As String = ""
    Friend _eventTime As String = ""
End Class
