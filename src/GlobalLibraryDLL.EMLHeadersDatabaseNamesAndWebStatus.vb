Partial Public Class GlobalLibraryDLL



    'field functions
    Public Shared Function IsThereAnXSenderHeaderInCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As Boolean

        ' Returns True only when an X-Sender header line appears before the first blank line. Null
        ' or empty text returns False.
        Dim ReturnFlag As Boolean = False

        If ReceivedEMLFileString = Nothing Then
            Return ReturnFlag
        End If

        If ReceivedEMLFileString = "" Then
            Return ReturnFlag
        End If

        ' Text with no carriage-return line-feed pair, such as a single line or a file using bare
        ' line feeds, is treated as having no headers.
        If ReceivedEMLFileString.IndexOf(vbNewLine) = -1 Then
            Return ReturnFlag
        End If

        ' Split takes characters, so vbNewLine is narrowed to its first character, a carriage
        ' return. Every piece after the first keeps a leading line feed, which the replace loop
        ' below removes.
        Dim TempStringArray() As String = ReceivedEMLFileString.Split(vbNewLine)
        Dim CounterVariable As Integer = 0

        If TempStringArray.Length > 0 Then

            For CounterVariable = 0 To TempStringArray.Length - 1
                If TempStringArray(CounterVariable) = Nothing Then
                    TempStringArray(CounterVariable) = ""
                End If
            Next

            For CounterVariable = 0 To (TempStringArray.Length - 1)
                ' Without this stripping, every piece after the first would start with a line
                ' feed. The blank line ending the headers would then not read as empty, and no
                ' header after the first line could match its prefix.
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbNewLine, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbCr, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbLf, "")
            Next

            Dim FoundEndOfHeadersFlag As Boolean = False
            Dim FoundNewLineFlag As Boolean = False
            For CounterVariable = 0 To (TempStringArray.Length - 1)
                If FoundEndOfHeadersFlag = False And FoundNewLineFlag = False Then
                    ' Comparing a String to Nothing is also true for an empty string, so this
                    ' branch catches the blank line that ends the header block. After it no
                    ' further line is examined.
                    If TempStringArray(CounterVariable) = Nothing Then
                        FoundNewLineFlag = True
                    Else
                        If TempStringArray(CounterVariable) = "" Then
                            FoundNewLineFlag = True
                        Else

                            ' The line must be longer than the nine-character name, so a bare
                            ' "X-Sender:" with no value does not count. The match ignores case but
                            ' needs the name at the very start, so indented continuation lines
                            ' never match.
                            If TempStringArray(CounterVariable).Length > 9 Then
                                If TempStringArray(CounterVariable).Substring(0, 9).ToLower = "x-sender:" Then
                                    ' Only the first match matters. The loop keeps running but
                                    ' skips every later line.
                                    FoundEndOfHeadersFlag = True
                                    ReturnFlag = True
                                End If
                            End If

                        End If
                    End If
                End If
            Next 'For CounterVariable = 0 To (TempStringArray.Length - 1)

        Else
            'no strings in the strings array
            Return ReturnFlag

        End If 'If TempStringArray.Length > 0 Then

        Return ReturnFlag
    End Function

    'field functions
    Public Shared Function IsThereAContentTypeHeaderInCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As Boolean

        ' Same scan as IsThereAnXSenderHeaderInCompleteEMLFileString, looking for Content-Type in
        ' the header block only.
        Dim ReturnFlag As Boolean = False

        If ReceivedEMLFileString = Nothing Then
            Return ReturnFlag
        End If

        If ReceivedEMLFileString = "" Then
            Return ReturnFlag
        End If

        If ReceivedEMLFileString.IndexOf(vbNewLine) = -1 Then
            Return ReturnFlag
        End If

        ' Splits on carriage returns only, as explained in
        ' IsThereAnXSenderHeaderInCompleteEMLFileString. The loop below strips the leftover line
        ' feeds.
        Dim TempStringArray() As String = ReceivedEMLFileString.Split(vbNewLine)
        Dim CounterVariable As Integer = 0

        If TempStringArray.Length > 0 Then

            For CounterVariable = 0 To TempStringArray.Length - 1
                If TempStringArray(CounterVariable) = Nothing Then
                    TempStringArray(CounterVariable) = ""
                End If
            Next

            For CounterVariable = 0 To (TempStringArray.Length - 1)
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbNewLine, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbCr, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbLf, "")
            Next

            Dim FoundEndOfHeadersFlag As Boolean = False
            Dim FoundNewLineFlag As Boolean = False
            For CounterVariable = 0 To (TempStringArray.Length - 1)
                If FoundEndOfHeadersFlag = False And FoundNewLineFlag = False Then
                    If TempStringArray(CounterVariable) = Nothing Then
                        FoundNewLineFlag = True
                    Else
                        If TempStringArray(CounterVariable) = "" Then
                            FoundNewLineFlag = True
                        Else

                            ' The line must be longer than the 13-character name, so
                            ' "Content-Type:" with nothing after it is not counted.
                            If TempStringArray(CounterVariable).Length > 13 Then
                                If TempStringArray(CounterVariable).Substring(0, 13).ToLower = "content-type:" Then
                                    FoundEndOfHeadersFlag = True
                                    ReturnFlag = True
                                End If
                            End If

                        End If
                    End If
                End If
            Next 'For CounterVariable = 0 To (TempStringArray.Length - 1)

        Else
            'no strings in the strings array
            Return ReturnFlag

        End If 'If TempStringArray.Length > 0 Then

        Return ReturnFlag
    End Function

    'field functions
    Public Shared Function GetReceivedFromRDNSFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        'NOTE: Will ONLY determine the received from rDNS name of microsoft esmtpsvc
        'RETURNS "" if the rDNS can not be determined.

        Dim ReturnValue As String = ""

        ' Null, empty, or text without a carriage-return line-feed pair returns "".
        If ReceivedEMLFileString = Nothing Then
            Return ReturnValue
        End If

        If ReceivedEMLFileString = "" Then
            Return ReturnValue
        End If

        If ReceivedEMLFileString.IndexOf(vbNewLine) = -1 Then
            Return ReturnValue
        End If

        Dim TempStringArray() As String = ReceivedEMLFileString.Split(vbNewLine)
        Dim CounterVariable As Integer = 0

        If TempStringArray.Length > 0 Then

            For CounterVariable = 0 To TempStringArray.Length - 1
                If TempStringArray(CounterVariable) = Nothing Then
                    TempStringArray(CounterVariable) = ""
                End If
            Next

            For CounterVariable = 0 To (TempStringArray.Length - 1)
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbNewLine, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbCr, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbLf, "")
            Next

            ' Only the first line of the file is examined. A Received header anywhere else is
            ' ignored.
            If TempStringArray(0) <> Nothing Then
                If TempStringArray(0) <> "" Then
                    If TempStringArray(0).Length > 14 Then
                        If TempStringArray(0).Substring(0, 14).ToLower = "received: from" Then
                            If TempStringArray(0).ToLower.IndexOf("with microsoft smtpsvc") <> -1 Then
                                ' The last character must be ";" with nothing after it, so a line
                                ' with trailing spaces fails.
                                If TempStringArray(0).Substring(TempStringArray(0).Length - 1, 1) = ";" Then

                                    'have ; on end, and is microsoft smtpsvc server at least the MS mail server support for this is hard wired right now

                                    'microsoft smtpsvc will have a ; at the end of the received: from line.
                                    'maybe other mail server do to, but only this one is supported for now.

                                    're-init temp string array
                                    TempStringArray = TempStringArray(0).Split(" ".ToCharArray)

                                    ' Splitting on single spaces means doubled spaces add empty
                                    ' tokens and change the count. Example: "Received: from host1
                                    ' (x) by host2 with Microsoft SMTPSVC;" gives nine tokens and
                                    ' returns "host1" from index 2.
                                    If TempStringArray.Length = 9 Or TempStringArray.Length = 11 Then

                                        'start support for relaying servers on other ports.

                                        If TempStringArray(2) <> Nothing Then
                                            If TempStringArray(2) <> "" Then
                                                ReturnValue = TempStringArray(2).Trim.ToLower
                                            Else
                                                'do nothing
                                                ReturnValue = ""
                                            End If
                                        Else
                                            'do nothing
                                            ReturnValue = ""
                                        End If

                                    Else
                                        'do nothing
                                        ReturnValue = ""
                                    End If

                                Else
                                    'do nothing
                                    ReturnValue = ""
                                End If
                            Else
                                'do nothing
                                ReturnValue = ""
                            End If
                        Else
                            'do nothing
                            ReturnValue = ""
                        End If
                    Else
                        'do nothing
                        ReturnValue = ""
                    End If
                Else
                    'do nothing
                    ReturnValue = ""
                End If
            Else
                'do nothing
                ReturnValue = ""
            End If

        Else
            'do nothing
            ReturnValue = ""
        End If 'If TempStringArray.Length > 0 Then

        Return ReturnValue
    End Function

    'field functions
    Public Shared Function GetPrimaryContentTransferEncodingFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String
        ' Returns "" when there is no such header before the blank line, no carriage-return
        ' line-feed pair, or an empty value.
        Dim ReturnValue As String = ""

        If ReceivedEMLFileString = Nothing Then
            Return ReturnValue
        End If

        If ReceivedEMLFileString = "" Then
            Return ReturnValue
        End If

        If ReceivedEMLFileString.IndexOf(vbNewLine) = -1 Then
            Return ReturnValue
        End If

        Dim TempStringArray() As String = ReceivedEMLFileString.Split(vbNewLine)
        Dim CounterVariable As Integer = 0

        If TempStringArray.Length > 0 Then

            For CounterVariable = 0 To TempStringArray.Length - 1
                If TempStringArray(CounterVariable) = Nothing Then
                    TempStringArray(CounterVariable) = ""
                End If
            Next

            For CounterVariable = 0 To (TempStringArray.Length - 1)
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbNewLine, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbCr, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbLf, "")
            Next

            Dim FoundEndOfHeadersFlag As Boolean = False
            Dim FoundNewLineFlag As Boolean = False
            Dim PrimaryContentTransferEncoding As String = ""
            For CounterVariable = 0 To (TempStringArray.Length - 1)
                If FoundEndOfHeadersFlag = False And FoundNewLineFlag = False Then
                    If TempStringArray(CounterVariable) = Nothing Then
                        FoundNewLineFlag = True
                    Else
                        If TempStringArray(CounterVariable) = "" Then
                            FoundNewLineFlag = True
                        Else

                            ' Only the first such header in the top header block is read. Headers
                            ' after the first blank line are never seen.
                            If TempStringArray(CounterVariable).Length > 26 Then
                                If TempStringArray(CounterVariable).Substring(0, 26).ToLower = "content-transfer-encoding:" Then
                                    FoundEndOfHeadersFlag = True
                                    PrimaryContentTransferEncoding = ""
                                    ' Takes the value after the 26-character name, lowercased and
                                    ' trimmed. Example: "Content-Transfer-Encoding: Base64 ; x"
                                    ' gives "base64 ; x". Cutting at ";" leaves "base64 ", and
                                    ' cutting at the space leaves "base64".
                                    PrimaryContentTransferEncoding = TempStringArray(CounterVariable).Substring(26, (TempStringArray(CounterVariable).Length - 26)).ToLower.Trim

                                    If PrimaryContentTransferEncoding.IndexOf(";") <> -1 Then
                                        PrimaryContentTransferEncoding = PrimaryContentTransferEncoding.Substring(0, PrimaryContentTransferEncoding.IndexOf(";"))
                                    End If

                                    If PrimaryContentTransferEncoding.IndexOf(" ") <> -1 Then
                                        PrimaryContentTransferEncoding = PrimaryContentTransferEncoding.Substring(0, PrimaryContentTransferEncoding.IndexOf(" "))
                                    End If

                                    If PrimaryContentTransferEncoding.IndexOf(";") <> -1 Then
                                        PrimaryContentTransferEncoding = PrimaryContentTransferEncoding.Substring(0, PrimaryContentTransferEncoding.IndexOf(";"))
                                    End If

                                    If PrimaryContentTransferEncoding.IndexOf(" ") <> -1 Then
                                        PrimaryContentTransferEncoding = PrimaryContentTransferEncoding.Substring(0, PrimaryContentTransferEncoding.IndexOf(" "))
                                    End If

                                    If PrimaryContentTransferEncoding <> Nothing Then
                                        If PrimaryContentTransferEncoding <> "" Then
                                            ReturnValue = PrimaryContentTransferEncoding
                                        Else
                                            ReturnValue = ""
                                        End If
                                    Else
                                        ReturnValue = ""
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If
            Next 'For CounterVariable = 0 To (TempStringArray.Length - 1)

        Else
            'no strings in the strings array
            Return ReturnValue

        End If 'If TempStringArray.Length > 0 Then

        Return ReturnValue

    End Function

    'field functions
    Public Shared Function IsContentTransferEncodingValid(ByVal ReceivedContentTransferEncoding As String) As Boolean
        'NOTE: will NOT handle quoted pritable line returns which is =0D=0A of crlf or vbcrlf completley strip them out and treat them as dos line returns from now on.

        'base64 = boolean All strings of base64 always end on a byte boundary. 
        'The equals sign (=) is used as a pad character. No white space exists in base64 messages. However, a system can add white space (crlf) to a base64 message for readability. Such a system just ignores white space while doing the base64 decoding.
        'binary = Used most often for attachments. No limit to the line size. Requires 8 bit aware mail servers to deliver.
        'quoted-printable = If a system encounters an equals sign (=) in the text, it interprets anything following the equals sign's (=) first two hex digits as an 8 bit character.
        '7bit = Each line in the message is below 998 characters per line. Also, no 8 bit characters exist in the text.
        '8bit = Messages of this type can use all 8 bits of a byte, thereby allowing regular hex characters rather than just 7 bit characters. However, each line can have no more than 998 characters (just like in 7 bit encoded messages).

        Dim ReturnFlag As Boolean = False

        If ReceivedContentTransferEncoding = Nothing Then
            Return ReturnFlag
        End If

        If ReceivedContentTransferEncoding = "" Then
            Return ReturnFlag
        End If

        ' The comparison ignores case but is otherwise exact. Surrounding spaces or trailing
        ' parameters make it fail, so callers pass a trimmed bare value.
        ReceivedContentTransferEncoding = ReceivedContentTransferEncoding.ToLower


        ' Only these five names are accepted.
        If ReceivedContentTransferEncoding = ("7bit") Or ReceivedContentTransferEncoding = ("8bit") Or _
            ReceivedContentTransferEncoding = ("base64") Or ReceivedContentTransferEncoding = ("binary") Or _
            ReceivedContentTransferEncoding = ("quoted-printable") Then
            ReturnFlag = True
        Else
            ReturnFlag = False
        End If


        Return ReturnFlag
    End Function


    'field functions
    Public Shared Function IsThereAContentTransferEncodingHeaderInCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As Boolean

        ' Same scan as the other header checks. It is True only when the header appears before the
        ' first blank line and carries at least one character after the name.
        Dim ReturnFlag As Boolean = False

        If ReceivedEMLFileString = Nothing Then
            Return ReturnFlag
        End If

        If ReceivedEMLFileString = "" Then
            Return ReturnFlag
        End If

        If ReceivedEMLFileString.IndexOf(vbNewLine) = -1 Then
            Return ReturnFlag
        End If

        Dim TempStringArray() As String = ReceivedEMLFileString.Split(vbNewLine)
        Dim CounterVariable As Integer = 0

        If TempStringArray.Length > 0 Then

            For CounterVariable = 0 To TempStringArray.Length - 1
                If TempStringArray(CounterVariable) = Nothing Then
                    TempStringArray(CounterVariable) = ""
                End If
            Next

            For CounterVariable = 0 To (TempStringArray.Length - 1)
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbNewLine, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbCr, "")
                TempStringArray(CounterVariable) = Replace(TempStringArray(CounterVariable), vbLf, "")
            Next

            Dim FoundEndOfHeadersFlag As Boolean = False
            Dim FoundNewLineFlag As Boolean = False
            For CounterVariable = 0 To (TempStringArray.Length - 1)
                If FoundEndOfHeadersFlag = False And FoundNewLineFlag = False Then
                    If TempStringArray(CounterVariable) = Nothing Then
                        FoundNewLineFlag = True
                    Else
                        If TempStringArray(CounterVariable) = "" Then
                            FoundNewLineFlag = True
                        Else

                            If TempStringArray(CounterVariable).Length > 26 Then
                                If TempStringArray(CounterVariable).Substring(0, 26).ToLower = "content-transfer-encoding:" Then
                                    FoundEndOfHeadersFlag = True
                                    ReturnFlag = True
                                End If
                            End If

                        End If
                    End If
                End If
            Next 'For CounterVariable = 0 To (TempStringArray.Length - 1)

        Else
            'no strings in the strings array
            Return ReturnFlag

        End If 'If TempStringArray.Length > 0 Then

        Return ReturnFlag
    End Function

    'field functions
    Public Shared Function IsContentTypeValid(ByVal ReceivedContentType As String) As Boolean

        'NOTE: WARNING if be careful ie board wise this function may return true ONLY for file types that we are, are going to or want to support.

        'Shall I think unless you hwant to see content-type in the future you must actually put the file type you want to support in here 
        'the RFC actually says you do NOT have to register another content type it has a list in the RFC of accectable types.


        'EG for GIF image content-type is image/gif

        Dim ReturnFlag As Boolean = True


        If ReceivedContentType = Nothing Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        If ReceivedContentType = "" Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        ' After lowercasing, the character checks below only ever see lower-case letters.
        ReceivedContentType = ReceivedContentType.ToLower

        If ReceivedContentType.IndexOf("/") = -1 Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        ' Together with the end check and the two-part split below, this guarantees both halves
        ' are non-empty before Substring(0, 1) runs on them.
        If ReceivedContentType.Substring(0, 1) = "/" Then 'can not start with /
            ReturnFlag = False
            Return ReturnFlag
        End If

        If ReceivedContentType.Substring(ReceivedContentType.Length - 1, 1) = "/" Then 'can not end with /
            ReturnFlag = False
            Return ReturnFlag
        End If


        Dim TempStringArray() As String = ReceivedContentType.Split("/")
        Dim CounterVariable As Integer = 0

        ' Exactly one slash is allowed. "a/b/c" splits into three parts and fails.
        If TempStringArray.Length = 2 Then
            If TempStringArray(0) <> Nothing Then
                If TempStringArray(0) <> "" Then


                    If TempStringArray(1) <> Nothing Then
                        If TempStringArray(1) <> "" Then

                            If TempStringArray(0).Substring(0, 1) = "-" Then
                                ReturnFlag = False
                                ' Exit Function returns the function's own return value, which is
                                ' never assigned here and so is False. ReturnFlag is ignored on
                                ' this path, so every Exit Function in this method yields False
                                ' whatever ReturnFlag holds.
                                Exit Function
                            End If

                            If TempStringArray(0).Substring(TempStringArray(0).Length - 1, 1) = "-" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            ' The top-level type allows only characters
                            ' IsCharacterAnAlphaCharacter accepts, plus hyphen; digits are not
                            ' checked here. A bad character sets ReturnFlag to False, and although
                            ' the loop continues, nothing sets it back to True.
                            For CounterVariable = 0 To TempStringArray(0).Length - 1
                                If IsCharacterAnAlphaCharacter(TempStringArray(0).Substring(CounterVariable, 1)) = True Or TempStringArray(0).Substring(CounterVariable, 1) = "-" Then

                                Else
                                    ReturnFlag = False
                                End If
                            Next

                            If TempStringArray(1).Substring(0, 1) = "-" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(TempStringArray(1).Length - 1, 1) = "-" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(0, 1) = "_" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(TempStringArray(1).Length - 1, 1) = "_" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(0, 1) = "." Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(TempStringArray(1).Length - 1, 1) = "." Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(0, 1) = " " Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(TempStringArray(1).Length - 1, 1) = " " Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(0, 1) = "(" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            If TempStringArray(1).Substring(TempStringArray(1).Length - 1, 1) = "(" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            ' Unlike the other marks, ")" is rejected only at the start, so a
                            ' subtype may end with ")".
                            If TempStringArray(1).Substring(0, 1) = ")" Then
                                ReturnFlag = False
                                Exit Function
                            End If

                            ' The subtype also allows digits, underscore, dot, space and
                            ' parentheses. As with the type, one rejected character decides the
                            ' result.
                            For CounterVariable = 0 To TempStringArray(1).Length - 1
                                If IsCharacterAnAlphaCharacter(TempStringArray(1).Substring(CounterVariable, 1)) = True _
                                    Or IsCharacterANumericCharacter(TempStringArray(1).Substring(CounterVariable, 1)) = True _
                                Or TempStringArray(1).Substring(CounterVariable, 1) = "-" _
                                Or TempStringArray(1).Substring(CounterVariable, 1) = "_" _
                                Or TempStringArray(1).Substring(CounterVariable, 1) = "." _
                                Or TempStringArray(1).Substring(CounterVariable, 1) = " " _
                            Or TempStringArray(1).Substring(CounterVariable, 1) = "(" _
                            Or TempStringArray(1).Substring(CounterVariable, 1) = ")" Then
                                Else
                                    ReturnFlag = False
                                End If
                            Next

                        Else
                            ReturnFlag = False
                            Exit Function
                        End If
                    Else
                        ReturnFlag = False
                        Exit Function
                    End If

                Else
                    ReturnFlag = False
                    Exit Function
                End If
            Else
                ReturnFlag = False
                Exit Function
            End If
        Else
            ReturnFlag = False
            Exit Function
        End If

        Return ReturnFlag
    End Function

    'field functions
    Public Shared Function GetVersionInfoFromFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As String

        Dim ReturnString As String = ""

        If ReceivedFileFullServerFilePath = Nothing Then
            Return ReturnString
        End If

        If ReceivedFileFullServerFilePath = "" Then
            Return ReturnString
        End If

        If IsFilePathValid(ReceivedFileFullServerFilePath) = False Then
            'returns "" if file at file path is not valid
            Return ReturnString
        End If

        If DoesFileExistAtFullServerFilePath(ReceivedFileFullServerFilePath) = False Then
            'returns "" if file at server file path does not exist.
            Return ReturnString
        End If

        'file at server file-path exists so get and return file version.

        Try
            ' FileVersion is Nothing for a file without version information. Calling Trim on it
            ' then throws and the catch returns "", as does any other failure to read the file.
            Dim TempFileVersionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(ReceivedFileFullServerFilePath)
            If TempFileVersionInfo.FileVersion.Trim <> Nothing Then
                If TempFileVersionInfo.FileVersion.Trim <> "" Then
                    ReturnString = TempFileVersionInfo.FileVersion.Trim
                Else
                    ReturnString = ""
                End If
            Else
                ReturnString = ""
            End If
        Catch excep As Exception
            ReturnString = ""
        End Try

        Return ReturnString
    End Function

    'field functions
    Public Shared Function IsDatabaseTableNameValid(ByVal ReceivedTableName As String) As Boolean
        ' Starts True and is only ever lowered, so any failed check decides the result.
        Dim ReturnFlag As Boolean = True

        If ReceivedTableName = Nothing Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        If ReceivedTableName = "" Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        ' Names longer than 128 characters are rejected before any character is checked.
        If ReceivedTableName.Length > 128 Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        ' After lowercasing, upper-case a to z pass. Any other letter is absent from the list
        ' below and fails.
        ReceivedTableName = ReceivedTableName.ToLower()

        Dim ValidTableNameCharacters() As String = New String() {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z", "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", _
                                                  " ", "-", "_"}


        Dim ReceivedTableNameIsThereAZeroCounter As Integer = 0
        Dim ReceivedTableNameCharacterCounter As Integer = 0
        Dim ReceivedTableNameCharacterArrayCounter As Integer = 0

        For ReceivedTableNameCharacterCounter = 0 To (ReceivedTableName.Length - 1)
            ReceivedTableNameIsThereAZeroCounter = 0
            For ReceivedTableNameCharacterArrayCounter = 0 To (ValidTableNameCharacters.Length - 1)
                If ReceivedTableName.Substring(ReceivedTableNameCharacterCounter, 1) = ValidTableNameCharacters(ReceivedTableNameCharacterArrayCounter) Then
                    ReceivedTableNameIsThereAZeroCounter = -1
                End If
            Next
            ' A character not found in the list leaves the counter at 0. The flag only moves to
            ' False, so one bad character decides the result even though the loop continues.
            If ReceivedTableNameIsThereAZeroCounter = 0 Then
                ReturnFlag = False
            End If
        Next

        'start white space last condition
        If ReceivedTableName.Substring(0, 1) = " " Then
            'can not start with a white space
            ReturnFlag = False
        ElseIf ReceivedTableName.Substring(ReceivedTableName.Length - 1, 1) = " " Then
            'can not end with a white space
            ReturnFlag = False
        Else
            'do nothing
            'you are here so can NOT get the first character or last character to return a white space 
        End If

        ' The empty-string return above is what makes the Substring(0, 1) checks on the first and
        ' last character safe.
        Return ReturnFlag
    End Function

    'field functions
    Public Shared Function IsDatabaseColumnNameValid(ByVal ReceivedColumnName As String) As Boolean
        ' Same rules as IsDatabaseTableNameValid: up to 128 characters from a to z, digits, space,
        ' hyphen and underscore, with no leading or trailing space.
        Dim ReturnFlag As Boolean = True

        If ReceivedColumnName = Nothing Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        If ReceivedColumnName = "" Then
            ReturnFlag = False
            Return ReturnFlag
        End If

        If ReceivedColumnName.Length > 128 Then
            ReturnFlag = False
            Return ReturnFlag
        End If


        ReceivedColumnName = ReceivedColumnName.ToLower()

        'Allowing spaces for getting access database col names.

        Dim ValidColumnNameCharacters() As String = New String() {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z", "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", _
                                                  " ", "-", "_"}


        Dim ReceivedColumnNameIsThereAZeroCounter As Integer = 0
        Dim ReceivedColumnNameCharacterCounter As Integer = 0
        Dim ReceivedColumnNameCharacterArrayCounter As Integer = 0

        For ReceivedColumnNameCharacterCounter = 0 To (ReceivedColumnName.Length - 1)
            ReceivedColumnNameIsThereAZeroCounter = 0
            For ReceivedColumnNameCharacterArrayCounter = 0 To (ValidColumnNameCharacters.Length - 1)
                If ReceivedColumnName.Substring(ReceivedColumnNameCharacterCounter, 1) = ValidColumnNameCharacters(ReceivedColumnNameCharacterArrayCounter) Then
                    ReceivedColumnNameIsThereAZeroCounter = -1
                End If
            Next
            If ReceivedColumnNameIsThereAZeroCounter = 0 Then
                ReturnFlag = False
            End If
        Next

        'start white space last condition
        If ReceivedColumnName.Substring(0, 1) = " " Then
            'can not start with a white space
            ReturnFlag = False
        ElseIf ReceivedColumnName.Substring(ReceivedColumnName.Length - 1, 1) = " " Then
            'can not end with a white space
            ReturnFlag = False
        Else
            'do nothing
            'you are here so can NOT get the first character or last character to return a white space 
        End If

        Return ReturnFlag
    End Function

    'field functions
    Public Shared Function GetHTTPWebResponseStatusCodeForHTTPWebRequestURL(ByVal ReceivedURL As String) As Integer
        'Default for no valid response is 0
        Dim HTTPStatusCodeAsIntegerValue As Integer = 0


        If ReceivedURL = Nothing Then
            Return HTTPStatusCodeAsIntegerValue
        End If

        If ReceivedURL = "" Then
            Return HTTPStatusCodeAsIntegerValue
        End If

        ' Empty or invalid URLs return 0, never 500, so callers can tell rejected input apart from
        ' a failed request.
        If IsURLValid(ReceivedURL) = False Then
            Return HTTPStatusCodeAsIntegerValue
        End If


        'get status code here
        Try
            'HTTP request
            Dim TempHttpWebRequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(ReceivedURL), System.Net.HttpWebRequest)

            ' Timeout is in milliseconds and covers waiting for GetResponse. A server slower than
            ' this counts as a failure and yields 500.
            TempHttpWebRequest.Timeout = 10000 '10 seconds
            TempHttpWebRequest.Accept = "*/*"
            ' The Connection setter throws for values containing "keep-alive" or "close". This
            ' value has no hyphen, so it is accepted, and persistence is set by KeepAlive on the
            ' next line. Writing "keep-alive" here would send every call to the catch and report
            ' 500.
            TempHttpWebRequest.Connection = "KeepAlive"
            TempHttpWebRequest.KeepAlive = True
            TempHttpWebRequest.UserAgent = "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT 6.1; WOW64; Trident/5.0)"

            Try
                ' GetResponse raises an exception for error statuses such as 404, as well as for
                ' timeouts and network failures. An error status comes back as its own code, read
                ' from the exception's response; the other failures come back as 500. Redirects
                ' are followed by default, so the code reported is that of the final response.
                Dim TempHttpWebResponse As System.Net.HttpWebResponse = CType(TempHttpWebRequest.GetResponse(), System.Net.HttpWebResponse)
                ' StatusCode is an enumeration whose values are the numeric HTTP codes, so an OK
                ' response becomes 200.
                HTTPStatusCodeAsIntegerValue = CInt(TempHttpWebResponse.StatusCode)
                TempHttpWebResponse.Close()
            Catch excep As System.Net.WebException When excep.Response IsNot Nothing
                HTTPStatusCodeAsIntegerValue = CInt(CType(excep.Response, System.Net.HttpWebResponse).StatusCode)
                excep.Response.Close()
            Catch excep As Exception
                HTTPStatusCodeAsIntegerValue = 500
            End Try
        Catch excep As Exception
            ' The outer catch covers failures while creating or configuring the request. For
            ' example, a URL whose scheme does not produce an HttpWebRequest makes the cast throw.
            ' These also yield 500.
            HTTPStatusCodeAsIntegerValue = 500
        End Try

        Return HTTPStatusCodeAsIntegerValue
    End Function

End Class
