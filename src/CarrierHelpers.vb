Module CarrierHelpers


#Region "Private Constants"


    ''' <summary>
    ''' \d also matches non-ASCII Unicode digits because ECMAScript matching is not set.
    ''' </summary>
    Private Const gc_ZipPattern = "^(\d{5})(?x)$"                   ' validates for zip - ex 12345
    Private Const gc_Zip4Pattern = "^(\d{4})(?x)$"                  ' validates for zip4 - ex 1234
    Private Const gc_ZipPlusFourPattern = "^(\d{5})-(\d{4})(?x)$"   ' validates for zip plus four - ex 12345-1234
    ''' <summary>
    ''' Exactly nine digits with no separators, so "123-45-6789" fails.
    ''' </summary>
    Private Const gc_USSSN = "^(\d{9})(?x)$"                        ' validates for a SSN Format - ex 123456789
    ''' <summary>
    ''' Not anchored, so a match anywhere in the text counts. It is case-insensitive only because
    ''' callers pass IgnoreCase.
    ''' </summary>
    Private Const gc_Email_Address = "[A-Z0-9._%-]+@[A-Z0-9._%-]+\.[A-Z]{2,4}"
    Private Const gc_UPSAcct = "^(\d{10})(?x)$"                     ' validates for a ten digit number


#End Region

    Private ss_RegEx As System.Text.RegularExpressions.Regex

    ''' <summary>
    ''' These are module-level, so every request from all three senders shares the same proxy and
    ''' timeout. 60000 ms is 60 seconds.
    ''' </summary>
    Friend Settings As ProxySettings = New ProxySettings
    Friend RequestTimeoutMs As Integer = 60000

    Friend Function FormatMonthYear(ByVal d As Date) As String
        If IsNothing(d) = True Then Return ""
        ' Month then four-digit year: month 3 gives "03" followed by the year, six characters in
        ' all.
        Return Format(d, "MMyyyy")
    End Function

    Friend Function FormatDateCompact(ByVal d As Date) As String
        If IsNothing(d) = True Then Return ""
        ' Eight characters, year first, so the strings sort in date order.
        Return Format(d, "yyyyMMdd")
    End Function

    ''Purpose - strip out all the non-digit characters from the phone number
    Friend Function ExtractDigits(ByVal PhoneNumber As String) As String
        ' Nothing gives "". Char.IsDigit accepts any Unicode decimal digit. "(12) 34-5" gives
        ' "12345".
        Dim CleanNum As String = ""
        If IsNothing(PhoneNumber) Then
            Return CleanNum
        End If
        For i As Integer = 0 To PhoneNumber.Length - 1
            If Char.IsDigit(PhoneNumber.Chars(i)) = True Then CleanNum += PhoneNumber.Chars(i)
        Next
        Return CleanNum
    End Function

    Friend Function IsTenDigits(ByVal Text As String) As Boolean
        ' The Regex calls in these helpers throw ArgumentNullException when Text is Nothing.
        Return System.Text.RegularExpressions.Regex.IsMatch(Text, gc_UPSAcct)
    End Function

    Friend Function ReturnValidEmail(ByVal Text As String) As String
        ' Returns only the matched part of the text, or "" when nothing matches.
        Return System.Text.RegularExpressions.Regex.Match(Text, gc_Email_Address, System.Text.RegularExpressions.RegexOptions.IgnoreCase).ToString
    End Function

    Friend Function ValidEmail(ByVal Text As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(Text, gc_Email_Address, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    Friend Function ReturnValidSSN(ByVal Text As String) As String
        Return System.Text.RegularExpressions.Regex.Match(Text, gc_USSSN).ToString
    End Function

    Friend Function ValidSSN(ByVal Text As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(Text, gc_USSSN)
    End Function

    Friend Function ReturnValidZipPlusFour(ByVal Text As String) As String
        Return System.Text.RegularExpressions.Regex.Match(Text, gc_ZipPlusFourPattern).ToString
    End Function

    Friend Function ValidZipPlusFour(ByVal Text As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(Text, gc_ZipPlusFourPattern)
    End Function

    Friend Function ValidZip(ByVal Text As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(Text, gc_ZipPattern)
    End Function

    Friend Function ReturnValidZip(ByVal Text As String) As String
        Return System.Text.RegularExpressions.Regex.Match(Text, gc_ZipPattern).ToString
    End Function

    Friend Function ReturnValidZip4(ByVal Text As String) As String
        Return System.Text.RegularExpressions.Regex.Match(Text, gc_Zip4Pattern).ToString
    End Function

    Friend Function ValidZip4(ByVal Text As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(Text, gc_Zip4Pattern)
    End Function

    Friend Sub GetFromUsps(ByVal Transaction As TransactionState)
        ' Does nothing if an earlier step already failed. The RequestBuilder text is the entire
        ' request URL, sent as a GET.
        If Transaction.IsError = False Then
            Try
                Dim URIRequest As System.Net.WebRequest = System.Net.WebRequest.Create(Transaction.RequestBuilder.ToString)
                Dim proxy As System.Net.WebProxy
                Dim credentials As System.Net.NetworkCredential

                ' Milliseconds. This covers both GetRequestStream and GetResponse.
                URIRequest.Timeout = RequestTimeoutMs

                'check for proxy
                If Settings.ProxyEnabled = True Then
                    ' With no domain set, the two-argument credential is used.
                    If Settings.ProxyDomain <> "" Then
                        credentials = New System.Net.NetworkCredential(Settings.ProxyID, Settings.ProxyPassword, Settings.ProxyDomain)
                    Else
                        credentials = New System.Net.NetworkCredential(Settings.ProxyID, Settings.ProxyPassword)
                    End If

                    ' Port 0 means none was given. The address-only constructor is then used, so
                    ' the address must carry any port itself.
                    If Settings.ProxyPort <> 0 Then
                        proxy = New System.Net.WebProxy(Settings.ProxyAddress, Settings.ProxyPort)
                    Else
                        proxy = New System.Net.WebProxy(Settings.ProxyAddress)
                    End If

                    proxy.Credentials = credentials
                    URIRequest.Proxy = proxy
                End If


                Using sr As System.IO.StreamReader = New System.IO.StreamReader(URIRequest.GetResponse().GetResponseStream())
                    ' The whole reply is read into memory before parsing. A reply that is not XML
                    ' throws into the Catch.
                    Transaction.XMLResponse.LoadXml(sr.ReadToEnd())
                End Using
            Catch ex As Exception
                ' Connection, timeout, HTTP error status and parse failures all end here.
                ' XMLResponse is replaced with an empty document so callers never read a partly
                ' loaded one. IsError then stops later sends.
                Transaction.IsError = True
                Transaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH USPS"
                Transaction.XMLResponse = New System.Xml.XmlDocument
            End Try
        End If
    End Sub

    Friend Sub PostToUps(ByVal Transaction As TransactionState, ByVal strURL As String)
        If Transaction.IsError = False Then
            Try
                Dim TransmissionHTTP As System.Net.WebRequest = System.Net.WebRequest.Create(strURL)
                Dim proxy As System.Net.WebProxy
                Dim credentials As System.Net.NetworkCredential
                Dim HTTPWriteData As System.IO.StreamWriter

                TransmissionHTTP.Timeout = RequestTimeoutMs

                'Set up the parameters of this connection
                TransmissionHTTP.Method = "POST"
                ' ContentLength must equal the bytes written below, which the StreamWriter encodes
                ' as UTF-8. Method, ContentLength and Proxy must all be set before GetRequestStream.
                TransmissionHTTP.ContentLength = System.Text.Encoding.UTF8.GetByteCount(Transaction.RequestBuilder.ToString)
                TransmissionHTTP.ContentType = "application/x-www-form-urlencoded"
                'check for proxy
                If Settings.ProxyEnabled = True Then
                    If Settings.ProxyDomain <> "" Then
                        credentials = New System.Net.NetworkCredential(Settings.ProxyID, Settings.ProxyPassword, Settings.ProxyDomain)
                    Else
                        credentials = New System.Net.NetworkCredential(Settings.ProxyID, Settings.ProxyPassword)
                    End If

                    If Settings.ProxyPort <> 0 Then
                        proxy = New System.Net.WebProxy(Settings.ProxyAddress, Settings.ProxyPort)
                    Else
                        proxy = New System.Net.WebProxy(Settings.ProxyAddress)
                    End If

                    proxy.Credentials = credentials
                    TransmissionHTTP.Proxy = proxy
                End If

                ' Write the data that is going to be posted to the server
                HTTPWriteData = New System.IO.StreamWriter(TransmissionHTTP.GetRequestStream())
                HTTPWriteData.Write(Transaction.RequestBuilder.ToString)
                ' Closing the writer flushes the body. This must happen before GetResponse, or the
                ' request is incomplete.
                HTTPWriteData.Close()

                ' Get the response information from the server into a stream reader.
                ' The response to the POSTing of this data should be in Requested Format (Default XML)
                Using sr As System.IO.StreamReader = New System.IO.StreamReader(TransmissionHTTP.GetResponse().GetResponseStream())
                    Transaction.XMLResponse.LoadXml(sr.ReadToEnd())
                End Using
            Catch ex As Exception
                Transaction.IsError = True
                Transaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH UPS"
                Transaction.XMLResponse = New System.Xml.XmlDocument
            End Try
        End If
    End Sub

    Friend Sub PostToDhl(ByVal Transaction As TransactionState, ByVal strURL As String)
        If Transaction.IsError = False Then
            Try
                Dim TransmissionHTTP As System.Net.WebRequest = System.Net.WebRequest.Create(strURL)
                Dim proxy As System.Net.WebProxy
                Dim credentials As System.Net.NetworkCredential
                Dim HTTPWriteData As System.IO.StreamWriter

                TransmissionHTTP.Timeout = RequestTimeoutMs

                'Set up the parameters of this connection
                TransmissionHTTP.Method = "POST"
                ' Same rules as PostToUps: set all properties before GetRequestStream, and the
                ' length must match the UTF-8 bytes written.
                TransmissionHTTP.ContentLength = System.Text.Encoding.UTF8.GetByteCount(Transaction.RequestBuilder.ToString)
                TransmissionHTTP.ContentType = "application/x-www-form-urlencoded"
                'check for proxy
                If Settings.ProxyEnabled = True Then
                    If Settings.ProxyDomain <> "" Then
                        credentials = New System.Net.NetworkCredential(Settings.ProxyID, Settings.ProxyPassword, Settings.ProxyDomain)
                    Else
                        credentials = New System.Net.NetworkCredential(Settings.ProxyID, Settings.ProxyPassword)
                    End If

                    If Settings.ProxyPort <> 0 Then
                        proxy = New System.Net.WebProxy(Settings.ProxyAddress, Settings.ProxyPort)
                    Else
                        proxy = New System.Net.WebProxy(Settings.ProxyAddress)
                    End If

                    proxy.Credentials = credentials
                    TransmissionHTTP.Proxy = proxy
                End If

                ' Write the data that is going to be posted to the server
                HTTPWriteData = New System.IO.StreamWriter(TransmissionHTTP.GetRequestStream())
                HTTPWriteData.Write(Transaction.RequestBuilder.ToString)
                HTTPWriteData.Close()

                ' Get the response information from the server into a stream reader.
                ' The response to the POSTing of this data should be in Requested Format (Default XML)
                Using sr As System.IO.StreamReader = New System.IO.StreamReader(TransmissionHTTP.GetResponse().GetResponseStream())
                    Transaction.XMLResponse.LoadXml(sr.ReadToEnd())
                End Using
            Catch ex As Exception
                Transaction.IsError = True
                Transaction.TransactionErrorMessage = "ERROR COMMUNICATING WITH DHL"
                Transaction.XMLResponse = New System.Xml.XmlDocument
            End Try
        End If
    End Sub

    Friend Function GetAssemblyVersion() As String
        Return System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductMinorPart
    End Function

    '' Replace XML to ASCII strings
    Friend Function UnescapeXml(ByVal strText As String) As String
        ' Only these five named entities are replaced; numeric references such as &#38; stay.
        ' "&amp;" goes last, so "&amp;lt;" ends as "&lt;".
        If IsNothing(strText) = True Then Return ""
        strText = strText.Replace("&lt;", "<")
        strText = strText.Replace("&gt;", ">")
        strText = strText.Replace("&apos;", "'")
        strText = strText.Replace("&quot;", Chr(34))
        strText = strText.Replace("&amp;", "&")
        Return strText
    End Function

    ''Purpose - Consolodate all the replacement for XML handling
    Friend Sub SanitizeText(ByRef strText As String)
        ' The & becomes a space so words stay apart, and < and > are dropped: "A&B<C>" gives "A
        ' BC". This changes the caller's variable. Nothing is left unchanged.
        If IsNothing(strText) Then Exit Sub
        strText = strText.Replace("&", " ")
        strText = strText.Replace("<", "")
        strText = strText.Replace(">", "")
    End Sub

    ''Purpose - Consolodate all the replacement for XML handling
    Friend Sub RemoveMarkupChars(ByRef strText As String)
        ' Same result as SanitizeText.
        If IsNothing(strText) Then Exit Sub
        strText = strText.Replace("&", " ")
        strText = strText.Replace("<", "")
        strText = strText.Replace(">", "")
    End Sub

    ''Purpose - Consolodate all the replacement for XML handling
    Friend Sub EscapeXml(ByRef strText As String)
        If IsNothing(strText) = True Then Exit Sub
        ' The & must go first, or later passes would escape the & of "&lt;" again. "a<b&c" gives
        ' "a&lt;b&amp;c".
        strText = strText.Replace("&", "&amp;")
        strText = strText.Replace("<", "&lt;")
        strText = strText.Replace(">", "&gt;")
        strText = strText.Replace("'", "&apos;")
        strText = strText.Replace(Chr(34), "&quot;")
    End Sub

End Module
