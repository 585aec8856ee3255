' Holds the working state of one transaction: request text built up in a StringBuilder, the
' response as an XmlDocument, an error flag, and an error code and message. The constructor gives
' every field a non-Nothing default. Most setters ignore Nothing and keep the earlier value, and
' the error strings are normalised as they are stored.
Imports System.Text
Imports System.Xml

Friend Class TransactionState
    Private _requestBuilder As StringBuilder
    Private _isError As Boolean
    Private _xmlResponse As XmlDocument
    Private _errorMessage As String
    Private _errorCode As String

    Public Sub New()
        _isError = False
        _requestBuilder = New StringBuilder()
        _xmlResponse = New XmlDocument()
        _errorMessage = ""
        _errorCode = ""
    End Sub

    Public Property TransactionErrorCode() As String
        Get
            Return _errorCode
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then
                ' Stored trimmed, so " 1501 " is kept as "1501"; a Nothing value leaves the
                ' earlier code in place.
                _errorCode = value.Trim()
            End If
        End Set
    End Property

    Public Property TransactionErrorMessage() As String
        Get
            Return _errorMessage
        End Get
        Set(ByVal value As String)
            If Not IsNothing(value) Then
                ' Stored trimmed and upper-cased, so " bad id " becomes "BAD ID".
                _errorMessage = value.Trim().ToUpper()
            End If
        End Set
    End Property

    Public Property XMLResponse() As XmlDocument
        Get
            Return _xmlResponse
        End Get
        Set(ByVal value As XmlDocument)
            ' A Nothing value is ignored, so the getter keeps returning the constructor's empty
            ' document or the last one assigned.
            If Not IsNothing(value) Then
                _xmlResponse = value
            End If
        End Set
    End Property

    Public Property IsError() As Boolean
        Get
            Return _isError
        End Get
        Set(ByVal value As Boolean)
            If Not IsNothing(value) Then
                _isError = value
            End If
        End Set
    End Property

    Public Property RequestBuilder() As StringBuilder
        Get
            Return _requestBuilder
        End Get
        Set(ByVal value As StringBuilder)
            ' This is the only setter here that accepts Nothing, so RequestBuilder can return
            ' Nothing once it is assigned Nothing.
            _requestBuilder = value
        End Set
    End Property
End Class
