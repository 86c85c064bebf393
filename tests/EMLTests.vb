' Job L6: headers of a whole stored message (EML) through GlobalLibraryDLL.
Public Class EMLTests

    ''' <summary>
    ''' The exact text the header-block getter must return: every header line up to the blank line,
    ''' without the CRLF that ends the last one. The From address, the content type and the encoding
    ''' are in mixed case so the getters' lower-casing shows, and the Received line ends in ";" as
    ''' the Received getters require.
    ''' </summary>
    Private Const Headers As String = "Received: from mail.example.com ([192.168.0.10]) by relay.example.com with Microsoft SMTPSVC(6.0.3790.4675);" & vbCrLf &
        "From: ""John Doe"" <John.Doe@Example.com>" & vbCrLf &
        "Sender: Jane Roe <jane@example.com>" & vbCrLf &
        "X-Sender: robot@example.com" & vbCrLf &
        "Subject: Report" & vbCrLf &
        "Content-Type: Multipart/Mixed; boundary=abc" & vbCrLf &
        "Content-Transfer-Encoding: 7BIT"
    ''' <summary>
    ''' Headers, then the blank line, then a multipart body whose part carries its own Sender
    ''' header. Only the block before the first CRLF CRLF may be read, so that body header must not
    ''' change any result.
    ''' </summary>
    Private Const Message As String = Headers & vbCrLf & vbCrLf &
        "--abc" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Sender: body@example.com" & vbCrLf & vbCrLf & "Hello" & vbCrLf & "--abc--" & vbCrLf

    <Fact>
    Public Sub L6_ReadsTheHeadersOfAMessage()
        Assert.Equal(Headers, GlobalLibraryDLL.GetCompleteHeadersBlockFromCompleteEMLFileString(Message))
        ' The value holds a quoted display name before the angle-bracketed address; only the
        ' address comes back, lower-cased.
        Assert.Equal("john.doe@example.com", GlobalLibraryDLL.GetFromEmailAddressFromCompleteEMLFileString(Message))
        Assert.Equal("jane@example.com", GlobalLibraryDLL.GetSenderEmailAddressFromCompleteEMLFileString(Message))
        Assert.Equal("robot@example.com", GlobalLibraryDLL.GetXSenderEmailAddressFromCompleteEMLFileString(Message))
        Assert.Equal("multipart/mixed", GlobalLibraryDLL.GetPrimaryContentTypeFromCompleteEMLFileString(Message))
        Assert.Equal("7bit", GlobalLibraryDLL.GetPrimaryContentTransferEncodingFromCompleteEMLFileString(Message))
        ' The IP is taken from the square brackets and the reverse-DNS name from the word after
        ' "from", both on the first header line.
        Assert.Equal("192.168.0.10", GlobalLibraryDLL.GetReceivedFromIPAddressFromCompleteEMLFileString(Message))
        Assert.Equal("mail.example.com", GlobalLibraryDLL.GetReceivedFromRDNSFromCompleteEMLFileString(Message))
        ' All four presence checks are True here, while the same header names inside the body part
        ' play no part.
        Assert.True(GlobalLibraryDLL.IsThereASenderHeaderInCompleteEMLFileString(Message))
        Assert.True(GlobalLibraryDLL.IsThereAnXSenderHeaderInCompleteEMLFileString(Message))
        Assert.True(GlobalLibraryDLL.IsThereAContentTypeHeaderInCompleteEMLFileString(Message))
        Assert.True(GlobalLibraryDLL.IsThereAContentTransferEncodingHeaderInCompleteEMLFileString(Message))
    End Sub

    <Fact>
    Public Sub L6_OnlyTheTopHeaderBlockWithCRLFLinesIsRead()
        ' The blank line after Subject ends the header block at once, so every later line is body
        ' text: presence checks give False and getters give "".
        Dim BodyOnly As String = "Subject: x" & vbCrLf & vbCrLf & "Sender: a@example.com" & vbCrLf & "X-Sender: a@example.com" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf
        Assert.False(GlobalLibraryDLL.IsThereASenderHeaderInCompleteEMLFileString(BodyOnly))
        Assert.False(GlobalLibraryDLL.IsThereAnXSenderHeaderInCompleteEMLFileString(BodyOnly))
        Assert.False(GlobalLibraryDLL.IsThereAContentTypeHeaderInCompleteEMLFileString(BodyOnly))
        Assert.False(GlobalLibraryDLL.IsThereAContentTransferEncodingHeaderInCompleteEMLFileString(BodyOnly))
        Assert.Equal("", GlobalLibraryDLL.GetSenderEmailAddressFromCompleteEMLFileString(BodyOnly))
        Assert.Equal("", GlobalLibraryDLL.GetPrimaryContentTypeFromCompleteEMLFileString(BodyOnly))

        ' With every CRLF turned into a bare LF, no line counts as ended, so the message is read
        ' as having no headers at all, though its text is otherwise the same.
        Dim BareLF As String = Message.Replace(vbCrLf, vbLf)
        Assert.Equal("", GlobalLibraryDLL.GetFromEmailAddressFromCompleteEMLFileString(BareLF))
        Assert.Equal("", GlobalLibraryDLL.GetCompleteHeadersBlockFromCompleteEMLFileString(BareLF))
        Assert.False(GlobalLibraryDLL.IsThereASenderHeaderInCompleteEMLFileString(BareLF))
        ' A leading CRLF makes the first line empty, which ends the header block before any
        ' header, so the block is "".
        Assert.Equal("", GlobalLibraryDLL.GetCompleteHeadersBlockFromCompleteEMLFileString(vbCrLf & Message))
        ' Nothing as input gives "" rather than an exception.
        Assert.Equal("", GlobalLibraryDLL.GetFromEmailAddressFromCompleteEMLFileString(Nothing))
    End Sub

    <Fact>
    Public Sub L6_AddressAndValueRules()
        ' The first Sender header decides, even when it holds no address.
        Dim TwoSenders As String = "Sender: nobody" & vbCrLf & "Sender: a@example.com" & vbCrLf & vbCrLf
        ' Address and presence are judged apart: the getter gives "" for the address-less first
        ' Sender, yet the presence check is True.
        Assert.Equal("", GlobalLibraryDLL.GetSenderEmailAddressFromCompleteEMLFileString(TwoSenders))
        Assert.True(GlobalLibraryDLL.IsThereASenderHeaderInCompleteEMLFileString(TwoSenders))
        ' No blank line follows, yet the header is read, so one CRLF-ended line is enough. The
        ' name matches in any case, the tab and spaces around the value are trimmed, and the
        ' address is lower-cased.
        Assert.Equal("a@example.com", GlobalLibraryDLL.GetSenderEmailAddressFromCompleteEMLFileString("sender:" & vbTab & " A@Example.com " & vbCrLf))
        Assert.Equal("a@example.com", GlobalLibraryDLL.GetFromEmailAddressFromCompleteEMLFileString("FROM: A@Example.com" & vbCrLf))
        ' The primary type is the text before the first ";", trimmed, so the trailing space and
        ' the charset parameter are dropped.
        Assert.Equal("text/plain", GlobalLibraryDLL.GetPrimaryContentTypeFromCompleteEMLFileString("Content-Type: text/plain ;charset=x" & vbCrLf))
        ' The same rule holds for the encoding, with the value lower-cased.
        Assert.Equal("base64", GlobalLibraryDLL.GetPrimaryContentTransferEncodingFromCompleteEMLFileString("Content-Transfer-Encoding: Base64 ; x" & vbCrLf))
        ' The Received header counts only as the first line, ending in ";".
        Assert.Equal("", GlobalLibraryDLL.GetReceivedFromIPAddressFromCompleteEMLFileString("Subject: x" & vbCrLf & Message))
        ' A space after the final ";" means the line no longer ends in ";", so no name is read.
        Assert.Equal("", GlobalLibraryDLL.GetReceivedFromRDNSFromCompleteEMLFileString(Message.Replace("4675);", "4675); ")))
        ' A last octet of 300 is outside 0 to 255, so the bracketed text is not taken as an IPv4
        ' address.
        Assert.Equal("", GlobalLibraryDLL.GetReceivedFromIPAddressFromCompleteEMLFileString(Message.Replace("[192.168.0.10]", "[192.168.0.300]")))
    End Sub

End Class
