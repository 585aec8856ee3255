Imports System.Runtime.InteropServices

''' <summary>
''' The caller's proxy, held by CarrierHelpers.Settings and read by every sender there. A
''' ProxyPort of 0 means none, so ProxyAddress must then carry any port itself.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class ProxySettings
    Public Property ProxyEnabled As Boolean = False
    Public Property ProxyAddress As String = ""
    Public Property ProxyPort As Integer = 0
    Public Property ProxyID As String = ""
    Public Property ProxyPassword As String = ""
    Public Property ProxyDomain As String = ""
End Class
