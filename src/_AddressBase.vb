' Holds one address as seven text fields that code in the same assembly fills through the Friend
' fields, while outside callers can only read them through matching read-only properties. Each
' field starts as an empty string, so a property returns "" rather than Nothing until something
' assigns it.
Imports System.Runtime.InteropServices

''' <summary>
''' AutoDual has a class interface generated, so COM clients can reach these properties through
''' early or late binding.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class _AddressBase

    ' private variables for the object properties
    Friend RawAddressLine1 As String = ""
    Friend RawAddressLine2 As String = ""
    Friend RawAddressLine3 As String = ""
    Friend RawCity As String = ""
    Friend RawStateProvince As String = ""
    Friend RawPostalCode As String = ""
    Friend RawCountryCode As String = ""


    ' PUBLIC PROPERTIES
    Public ReadOnly Property CountryCode() As String
        Get
            Return RawCountryCode
        End Get
    End Property

    Public ReadOnly Property PostalCode() As String
        Get
            Return RawPostalCode
        End Get
    End Property

    Public ReadOnly Property StateProvince() As String
        Get
            Return RawStateProvince
        End Get
    End Property

    Public ReadOnly Property City() As String
        Get
            Return RawCity
        End Get
    End Property

    Public ReadOnly Property AddressLine3() As String
        Get
            Return RawAddressLine3
        End Get
    End Property

    Public ReadOnly Property AddressLine2() As String
        Get
            Return RawAddressLine2
        End Get
    End Property

    Public ReadOnly Property AddressLine1() As String
        Get
            Return RawAddressLine1
        End Get
    End Property


End Class
