Imports System.Runtime.InteropServices

''' <summary>
''' Only the Value child of each package ReferenceNumber is read into this class; any Code beside it
''' is dropped.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class ReferenceNumber
    'Public Properties
    Public ReadOnly Property ReferenceNumberValue() As String
        Get
            Return _referenceNumberValue
        End Get
    End Property

    'Friend Fields
    Friend _referenceNumberValue As String = ""
End Class
