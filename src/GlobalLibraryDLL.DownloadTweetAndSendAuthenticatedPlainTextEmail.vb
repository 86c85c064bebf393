' Holds three independent shared functions: one downloads a URL into a new file on the server, one
' turns the text of a tweet into HTML with links, and one sends a plain text email through an SMTP
' server that needs a login. Each checks its arguments with nested If blocks in a fixed order. The
' first check that fails sets the result to False or to an empty string, and nothing further is
' done. They rely on validation and encoding helpers of this class, such as IsURLValid,
' IsFilePathValid, DoesFileExistAtFullServerFilePath, IsEmailAddressValid and CompleteHTMLEncode,
' and share no fields. The email function sets the process-wide SmtpMail.SmtpServer and does so
' only inside a lock.
Partial Public Class GlobalLibraryDLL


    ''' <summary>
    ''' Fetches ReceivedURL with a single HttpWebRequest and reads the whole body into one in-memory
    ''' buffer. Once the read ends, it writes the bytes to a file that must not already exist, at
    ''' directory &amp; "\" &amp; filename. It returns True only when that file has been created and
    ''' written. A null or empty argument, a failed validation, a missing directory, an existing
    ''' file, a response other than 200 "OK", or a caught exception all give False. Basic
    ''' credentials are attached only when both username and password are non-empty.
    ''' </summary>
    Public Shared Function DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E(ByVal ReceivedURL As String, ByVal ReceivedDirectoryFullServerFilePath As String, ByVal ReceivedFilename As String, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        ' Assigning Nothing to a Boolean function result gives False. The explicit False below
        ' repeats it, so any path that never reaches the True assignment returns False.
        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = Nothing

        '12 OCT 2016
        'Test for the situation where the file already exists: this function was never intended to overwrite existing files.
        'Test for invalid input parameters

        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False

        ' With String operands, VB compares Nothing as equal to "", so both a null URL and an
        ' empty URL fail this test. The "" test on the next line only repeats it. The same holds
        ' for each "<> Nothing" string test in this file.
        If ReceivedURL <> Nothing Then
            If ReceivedURL <> "" Then
                ' From here on, each check must pass in turn. The first one that fails lands in
                ' its own Else branch, which sets False before any network or disk work starts.
                If IsURLValid(ReceivedURL) = True Then
                    If ReceivedDirectoryFullServerFilePath <> Nothing Then
                        If ReceivedDirectoryFullServerFilePath <> "" Then
                            If IsFilePathValid(ReceivedDirectoryFullServerFilePath) = True Then
                                ' The target directory must already exist. The function never
                                ' creates it, so a missing directory gives False rather than an
                                ' error.
                                If DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath) = True Then
                                    If ReceivedFilename <> Nothing Then
                                        If ReceivedFilename <> "" Then
                                            If IsFilenameValid(ReceivedFilename) = True Then
                                                ' This existence test, and opening the file with
                                                ' CreateNew, keep the function from overwriting a
                                                ' file. The path is joined with a
                                                ' backslash here and again when the file is opened,
                                                ' so both must be built the same way or the test and
                                                ' the write would address different files.
                                                If DoesFileExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath & "\" & ReceivedFilename) = False Then

                                                    ' The response and stream are declared outside the
                                                    ' Try blocks so that the Catch handlers further down
                                                    ' can close them.
                                                    Dim WebRequest As System.Net.HttpWebRequest
                                                    Dim WebResponse As System.Net.HttpWebResponse = Nothing
                                                    Dim Stream As System.IO.Stream = Nothing

                                                    'Make Web Request
                                                    Try

                                                        'Setup Web Request
                                                        WebRequest = Net.HttpWebRequest.Create(ReceivedURL)
                                                        ' Timeout is in milliseconds, so 30000 gives the
                                                        ' GetResponse call 30 seconds. Reads from the
                                                        ' response stream fall under the request's separate
                                                        ' read/write timeout, not this value.
                                                        WebRequest.Timeout = 30000

                                                        'Authentication (HTTP Basic)
                                                        '(If Relevant)
                                                        If ReceivedUsername IsNot Nothing Then
                                                            ' Credentials are set only when the username and the
                                                            ' password are both non-null and non-empty. If
                                                            ' either is missing, the request goes out
                                                            ' anonymously and no error is raised.
                                                            If ReceivedUsername <> "" Then
                                                                If ReceivedPassword IsNot Nothing Then
                                                                    If ReceivedPassword <> "" Then
                                                                        ' NetworkCredential lets the framework answer the
                                                                        ' server's authentication challenge with these
                                                                        ' values. PreAuthenticate lets it send the
                                                                        ' authorization header on later requests to the same
                                                                        ' resource without waiting for a new challenge.
                                                                        WebRequest.PreAuthenticate = True
                                                                        WebRequest.Credentials = New Net.NetworkCredential(ReceivedUsername, ReceivedPassword)
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        WebRequest.Accept = "*/*"
                                                        WebRequest.Connection = "KeepAlive"
                                                        WebRequest.KeepAlive = True
                                                        ' The request sends a fixed browser-style user agent
                                                        ' string, so the server sees a desktop browser
                                                        ' rather than the framework's default client.
                                                        WebRequest.UserAgent = "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT 6.1; WOW64; Trident/5.0)"

                                                        'Execute Web Request
                                                        Dim StatusCode As Integer = Nothing
                                                        ' StatusCode starts as 0, because Integer Nothing is
                                                        ' 0. It only becomes 200 when GetResponse returns
                                                        ' normally.
                                                        Dim StatusDescription As String = ""
                                                        Try
                                                            ' GetResponse throws a WebException for 4xx and 5xx
                                                            ' statuses and for timeouts. Those cases go to the
                                                            ' Catch below and never reach the status test as
                                                            ' real codes.
                                                            WebResponse = WebRequest.GetResponse()
                                                            StatusCode = WebResponse.StatusCode
                                                            StatusDescription = WebResponse.StatusDescription.ToString
                                                        Catch ex As Exception
                                                            ' 500 here only marks the failure so that the 200
                                                            ' test fails. WebResponse stays Nothing in this
                                                            ' case, which is why the non-200 branch checks it
                                                            ' before closing.
                                                            StatusCode = 500
                                                            StatusDescription = "error"
                                                            DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                                        End Try

                                                        'Acquire contents if WebResponse is OK
                                                        If StatusCode = 200 Then
                                                            ' Both the numeric code and the reason phrase must
                                                            ' match. The phrase is compared case-insensitively,
                                                            ' so "OK" and "ok" pass. A server that answers 200
                                                            ' with any other phrase gets the response closed and
                                                            ' a result of False.
                                                            If StatusDescription.ToString.ToLower = "ok" Then

                                                                'Write contents to file.
                                                                'Get response stream.
                                                                Try
                                                                    ' Everything from getting the stream to the final
                                                                    ' Close sits in this Try. An exception while reading
                                                                    ' or allocating lands in the Catch below and gives
                                                                    ' False.
                                                                    Stream = WebResponse.GetResponseStream

                                                                    ' 1073741824 is 2^30 bytes, the largest body this
                                                                    ' function keeps. Anything past it is not read.
                                                                    Dim MaxDownload As Integer = 1073741824  '1GB
                                                                    ' In VB, Dim A(n) creates n + 1 elements, so the
                                                                    ' buffer is 1073741825 bytes. It is allocated in
                                                                    ' full on every call before any data is read,
                                                                    ' whatever the size of the file.
                                                                    Dim TotalDownloadArray(MaxDownload) As Byte

                                                                    ' DownloadByteCount is the room left in the buffer,
                                                                    ' and BytesDownloadedIntoCurrentArray is the write
                                                                    ' offset. Their sum stays at MaxDownload, so each
                                                                    ' Read's offset plus count fits within the array.
                                                                    Dim DownloadByteCount As Integer = MaxDownload
                                                                    Dim BytesDownloadedIntoCurrentArray As Integer = 0
                                                                    Dim CountBytesDownloadedIntoCurrentArray As Integer = 0
                                                                    Dim MaximumZeroReadPause As Integer = 0
                                                                    ' The loop stops when the buffer's quota is used up
                                                                    ' or after 300 zero-byte reads in a row. Stream.Read
                                                                    ' returns 0 at the end of the stream, so even a
                                                                    ' finished download goes through 300 zero reads at
                                                                    ' 100 ms each, about 30 seconds, before the loop
                                                                    ' exits.
                                                                    While (DownloadByteCount > 0) And (MaximumZeroReadPause < 300)
                                                                        ' Read may return fewer bytes than asked. Each call
                                                                        ' appends at the current offset. For example, reads
                                                                        ' of 4096 and then 904 bytes leave the offset at
                                                                        ' 5000 and the remaining count at 1073741824 - 5000.
                                                                        CountBytesDownloadedIntoCurrentArray = Stream.Read(TotalDownloadArray, BytesDownloadedIntoCurrentArray, DownloadByteCount)
                                                                        BytesDownloadedIntoCurrentArray += CountBytesDownloadedIntoCurrentArray
                                                                        DownloadByteCount -= CountBytesDownloadedIntoCurrentArray
                                                                        ' A zero read adds to the pause counter and sleeps
                                                                        ' for 100 ms. Any read that returns data resets the
                                                                        ' counter, so only 300 consecutive empty reads end
                                                                        ' the loop early.
                                                                        If CountBytesDownloadedIntoCurrentArray = 0 Then
                                                                            MaximumZeroReadPause += 1
                                                                            System.Threading.Thread.Sleep(100)
                                                                        Else
                                                                            MaximumZeroReadPause = 0
                                                                        End If
                                                                    End While


                                                                    'Write Array to File. 
                                                                    Dim OutboundFileStream As System.IO.FileStream
                                                                    ' This inner Try covers only creating and writing
                                                                    ' the file. Read failures are handled by the
                                                                    ' enclosing Catch.
                                                                    Try
                                                                        ' FileMode.CreateNew throws if the file already
                                                                        ' exists. A file that appears after the existence
                                                                        ' check above therefore makes the write fail and the
                                                                        ' result False, rather than being overwritten.
                                                                        OutboundFileStream = New System.IO.FileStream((ReceivedDirectoryFullServerFilePath & "\" & ReceivedFilename), System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)
                                                                        ' Only the bytes actually received are written, from
                                                                        ' index 0 up to the count read. An empty body
                                                                        ' produces a zero-length file after the zero-read
                                                                        ' wait.
                                                                        OutboundFileStream.Write(TotalDownloadArray, 0, BytesDownloadedIntoCurrentArray)
                                                                        OutboundFileStream.Close()
                                                                        ' True is set only after the file has been written
                                                                        ' and closed without an exception.
                                                                        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = True
                                                                    Catch ex As Exception
                                                                        OutboundFileStream.Close()
                                                                        Stream.Close()
                                                                        WebResponse.Close()
                                                                        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                                                    End Try


                                                                    'Standard WebResponse finish-off code.
                                                                    OutboundFileStream.Close()
                                                                    ' The response stream and the response are closed
                                                                    ' after the file step so that the connection is
                                                                    ' released, whether the write succeeded or failed.
                                                                    Stream.Close()
                                                                    WebResponse.Close()

                                                                Catch ex As Exception

                                                                    ' This Catch is reached when getting the response
                                                                    ' stream, allocating the buffer or reading from the
                                                                    ' stream throws. It releases the response and
                                                                    ' returns False.
                                                                    Stream.Close()
                                                                    WebResponse.Close()
                                                                    DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False

                                                                End Try
                                                            Else
                                                                ' The server returned code 200 but a reason phrase
                                                                ' other than "ok". The response is released and no
                                                                ' file is created.
                                                                WebResponse.Close()
                                                                DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                                            End If
                                                        Else
                                                            ' WebResponse is Nothing when GetResponse threw, so
                                                            ' it is closed only if a response actually arrived.
                                                            If WebResponse IsNot Nothing Then WebResponse.Close()
                                                            DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                                        End If
                                                    Catch ex As Exception
                                                        'Error accessing webservice or saving to file (IO exception or permissions).
                                                        Stream.Close()
                                                        WebResponse.Close()
                                                        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                                    End Try
                                                Else
                                                    ' A file already exists at the target path. Existing
                                                    ' files are never replaced, and the function returns
                                                    ' False without making a request.
                                                    DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                                End If
                                            Else
                                                DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                            End If
                                        Else
                                            DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                        End If
                                    Else
                                        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                    End If
                                Else
                                    ' The directory path passed validation, but no directory
                                    ' exists there.
                                    DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                                End If
                            Else
                                DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                            End If
                        Else
                            DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                        End If
                    Else
                        DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                    End If
                Else
                    DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
                End If
            Else
                DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
            End If
        Else
            ' A null or empty URL.
            DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E = False
        End If


    End Function


  ''' <summary>
  ''' Builds an HTML fragment from tweet text by splitting it on spaces and handling each non-empty
  ''' word. A word that IsURLValid accepts becomes a link to itself. A word starting with # becomes
  ''' a search link for the tag, and a word starting with @ becomes a link to that account page. Any
  ''' other word is passed through CompleteHTMLEncode. Words are joined with single spaces, so runs
  ''' of spaces collapse. A null or empty tweet, or any exception, returns "".
  ''' </summary>
  Public Shared Function ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B(ByVal ReceivedTweetString As String, ByVal ReceivedNewWindowFlag As Boolean) As String

    'Description: This function converts Twitter tweets to HTML for display on web pages.
    'Urls are converted to hyperlinks.
    'Replies in @ form are converted to hyperlinks to Twitter account pages.
    'Starting a tweet with a @ converts that tweet to a reply on the twitter webpage. You don normally need to reply with the in-reply-to system.
    '#commands are converted to search balls.
    'Colons, Semicolons, other punctuation can be left standing after the #command and @reply phrases since these do not form part of Twitter commands. Twitter strictly only allows a-z,0-9,_ underscore after a # or @ command.
    '26SEP2015

    ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B = ""
    ' The output is built up in ReturnString and copied to the function result only at the end, so
    ' every exit path returns either the finished fragment or "".
    Dim ReturnString As String = ""

    'Prerequisite tests
    If ReceivedTweetString <> Nothing Then
      If ReceivedTweetString <> "" Then
        If Not IsDBNull(ReceivedNewWindowFlag) Then


          'Add a space to the start of the tweet (makes text detection in the next step easier on the flow.)
          ReceivedTweetString = " " & ReceivedTweetString

          'Separate tweet into individual spaced words (string array).
          Try
            ' Only the space character separates words. Tabs and line breaks stay inside a word.
            ' For example, " hi  #x" splits into "", "hi", "" and "#x". The leading space added
            ' above always gives an empty first element, and that element is skipped.
            Dim TweetWordsArray() As String = ReceivedTweetString.Split(" ".ToCharArray)
            If TweetWordsArray IsNot Nothing Then
              If TweetWordsArray.Length > 0 Then

                'Test each string value to see if it is a hashtag, URL or not.
                Dim ArrayCounter As Integer = 0
                ' Every element is visited in order, and empty ones are dropped. Because of that,
                ' a separating space is added only before the second and later words that produce
                ' output.
                For ArrayCounter = 0 To (TweetWordsArray.Length - 1)
                  If TweetWordsArray(ArrayCounter) <> Nothing Then
                    If TweetWordsArray(ArrayCounter) <> "" Then
                      'Add space between hashtags/URLs if this is not the first hashtag/URL.
                      If ReturnString <> "" Then ReturnString = ReturnString & " "

                      ' The word is non-empty here, so Substring(0, 1) cannot fail. Inside this
                      ' branch the URL test is made first, so a word that starts with # or @ but
                      ' passes IsURLValid is linked as a URL.
                      If TweetWordsArray(ArrayCounter).Substring(0, 1) = "#" Or TweetWordsArray(ArrayCounter).Substring(0, 1) = "@" Or IsURLValid(TweetWordsArray(ArrayCounter)) = True Then

                        Dim ActiveHTMLSectionString As String = ""

                        'Hyperlink a valid URL.
                        If IsURLValid(TweetWordsArray(ArrayCounter)) = True Then
                          ' HtmlEncode turns a double quote into &quot;, so the word cannot close
                          ' the href attribute early.
                          ActiveHTMLSectionString = ActiveHTMLSectionString & "<A href=""" & System.Web.HttpUtility.HtmlEncode(TweetWordsArray(ArrayCounter)) & """"
                          ' When ReceivedNewWindowFlag is True, each kind of link gets
                          ' target="_blank", so it opens in a new browser window or tab.
                          If ReceivedNewWindowFlag = True Then ActiveHTMLSectionString = ActiveHTMLSectionString & " target=""_blank"""
                          ' The visible link text goes through the class's CompleteHTMLEncode,
                          ' while the href above uses HttpUtility.HtmlEncode.
                          ActiveHTMLSectionString = ActiveHTMLSectionString & ">" & CompleteHTMLEncode(TweetWordsArray(ArrayCounter)) & "</A>"

                          'Hyperlink a valid # command.
                        ElseIf TweetWordsArray(ArrayCounter).Substring(0, 1) = "#" Then
                          Dim SearchHashCommandString As String = ""
                          ' Drops the leading #. A word that is only "#" leaves an empty string,
                          ' and that still produces a link with an empty tag.
                          Dim SearchHashCommandRemainingUnprocessedString As String = TweetWordsArray(ArrayCounter).Substring(1, (TweetWordsArray(ArrayCounter).Length - 1))
                          Dim SearchHashCommandEndDetected As Boolean = False
                          ' Takes characters from the front while IsCharacterAnAlphaCharacter or
                          ' IsCharacterANumericCharacter accepts them, or while they are
                          ' underscores. It stops at the first other character or at the end of
                          ' the word. For example, "#vb.net:" gives the tag "vb" and leaves
                          ' ".net:" unprocessed.
                          While SearchHashCommandEndDetected = False
                            If SearchHashCommandRemainingUnprocessedString <> "" Then
                              If IsCharacterAnAlphaCharacter(SearchHashCommandRemainingUnprocessedString.Substring(0, 1)) = True Or IsCharacterANumericCharacter(SearchHashCommandRemainingUnprocessedString.Substring(0, 1)) = True Or SearchHashCommandRemainingUnprocessedString.Substring(0, 1) = "_" Then
                                SearchHashCommandString = SearchHashCommandString & SearchHashCommandRemainingUnprocessedString.Substring(0, 1)
                                SearchHashCommandRemainingUnprocessedString = SearchHashCommandRemainingUnprocessedString.Substring(1, (SearchHashCommandRemainingUnprocessedString.Length - 1))
                              Else
                                SearchHashCommandEndDetected = True
                                ' %23 is the percent-encoded #, so the link searches for the tag
                                ' itself. The tag goes into the URL unencoded, which works only
                                ' because it holds nothing but the characters accepted above.
                                SearchHashCommandString = "<A href=""" & "http://twitter.com/search?q=%23" & SearchHashCommandString & """" & IIf(ReceivedNewWindowFlag = True, " target=""_blank""", "") & ">#" & SearchHashCommandString & "</A>"
                              End If
                            Else
                              SearchHashCommandEndDetected = True
                              ' This is the same link as above, built when the whole word was
                              ' consumed. For example, "#abc" gives a link to the search for
                              ' %23abc with the text "#abc" and nothing after it.
                              SearchHashCommandString = "<A href=""" & "http://twitter.com/search?q=%23" & SearchHashCommandString & """" & IIf(ReceivedNewWindowFlag = True, " target=""_blank""", "") & ">#" & SearchHashCommandString & "</A>"
                            End If
                          End While
                          ' The link is followed by the encoded leftover characters. For
                          ' "#vb.net:" that is the "vb" tag link followed by
                          ' CompleteHTMLEncode(".net:"), with no space between them.
                          ActiveHTMLSectionString = SearchHashCommandString & CompleteHTMLEncode(SearchHashCommandRemainingUnprocessedString)

                        ElseIf TweetWordsArray(ArrayCounter).Substring(0, 1) = "@" Then
                          'Hyperlink a valid @reply.
                          Dim PersonCommandString As String = ""
                          ' Drops the leading @. The name is then collected by the same character
                          ' loop as for tags.
                          Dim PersonCommandRemainingUnprocessedString As String = TweetWordsArray(ArrayCounter).Substring(1, (TweetWordsArray(ArrayCounter).Length - 1))
                          Dim PersonCommandEndDetected As Boolean = False
                          While PersonCommandEndDetected = False
                            If PersonCommandRemainingUnprocessedString <> "" Then
                              If IsCharacterAnAlphaCharacter(PersonCommandRemainingUnprocessedString.Substring(0, 1)) = True Or IsCharacterANumericCharacter(PersonCommandRemainingUnprocessedString.Substring(0, 1)) = True Or PersonCommandRemainingUnprocessedString.Substring(0, 1) = "_" Then
                                PersonCommandString = PersonCommandString & PersonCommandRemainingUnprocessedString.Substring(0, 1)
                                PersonCommandRemainingUnprocessedString = PersonCommandRemainingUnprocessedString.Substring(1, (PersonCommandRemainingUnprocessedString.Length - 1))
                              Else
                                PersonCommandEndDetected = True
                                PersonCommandString = "<A href=""" & "http://twitter.com/" & PersonCommandString & "/" & """" & IIf(ReceivedNewWindowFlag = True, " target=""_blank""", "") & ">@" & PersonCommandString & "</A>"
                              End If
                            Else
                              PersonCommandEndDetected = True
                              PersonCommandString = "<A href=""" & "http://twitter.com/" & PersonCommandString & "/" & """" & IIf(ReceivedNewWindowFlag = True, " target=""_blank""", "") & ">@" & PersonCommandString & "</A>"
                            End If
                          End While

                          ' The leftover punctuation after the name is encoded and appended
                          ' directly after the link.
                          ActiveHTMLSectionString = PersonCommandString & CompleteHTMLEncode(PersonCommandRemainingUnprocessedString)

                        Else
                          'Something has gone wrong. Return nothing.
                          ReturnString = ""

                        End If

                        'Add the active HTML section to the return string.
                        ReturnString = ReturnString & ActiveHTMLSectionString

                      Else
                        'Add the standard (unprocessed) text to the return string and HTML-Encode it.
                        ReturnString = ReturnString & CompleteHTMLEncode(TweetWordsArray(ArrayCounter))
                      End If
                    End If
                  End If
                Next

              Else
                ReturnString = ""
              End If
            Else
              ReturnString = ""
            End If
          Catch ex As Exception
            ' Any exception while processing discards the whole result and returns "". A partly
            ' built fragment is never returned.
            ReturnString = ""
          End Try
        Else
          ReturnString = ""
        End If
      Else
        ' An empty tweet gives an empty string rather than an error.
        ReturnString = ""
      End If
    Else
      ReturnString = ""
    End If

    ' This is the only place the function result is set, apart from its initial "".
    ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B = ReturnString

  End Function

    ''' <summary>
    ''' Sends one plain text message to a single recipient. Every argument is validated first, then
    ''' attachment files are checked, then the username and password. It then builds a
    ''' System.Web.Mail.MailMessage, adds the CDO authentication fields and the attachments, and
    ''' sends through the given server. It returns True only when SmtpMail.Send returns without
    ''' throwing. Any failed check, failed attachment or exception returns False, and no mail is
    ''' sent.
    ''' </summary>
    Public Shared Function SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As System.Collections.ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        'DESCRIPTION: This function sends a PLAIN TEXT email to a single recipient email address. It is more straightforward than the HTML function.

        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False

        'Validate all variables before continuing.
        If ReceivedToEmailAddress <> Nothing Then
            ' The recipient address is required and must pass IsEmailAddressValid.
            If ReceivedToEmailAddress <> "" Then
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' A null display name rejects the call. An empty one is allowed and means the
                    ' bare address is used.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' Or evaluates both sides. That is harmless here because the null case was
                        ' excluded above, and a name that is either valid or "" passes.
                        If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                ' The Reply-To address must be non-null but may be
                                                ' "". An empty address means no Reply-To header is
                                                ' added.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    If IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            If IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                                ' The subject may be empty but not null. An empty
                                                                ' subject leaves the message's Subject unset.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' The body is required. A null or empty body rejects
                                                                    ' the call.
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        If ReceivedMessageBodyString <> "" Then
                                                                            'Check that the importance is low, normal, high. If it is not, reject it.
                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Importance is trimmed and compared
                                                                                    ' case-insensitively, so " High " passes. Any other
                                                                                    ' word rejects the whole call instead of falling
                                                                                    ' back to a default.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            ' The server address is only checked for being
                                                                                            ' non-empty. Whether it is reachable is discovered
                                                                                            ' only when Send runs.
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                'Test file path arguments, filename and file existence.
                                                                                                Dim VBMailAttachmentsTestPassed As Boolean = False
                                                                                                ' A Nothing attachment list means no attachments and
                                                                                                ' passes. A list that exists but is empty fails the
                                                                                                ' check, and the call returns False.
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                        Dim AttachmentCounter As Integer = 0
                                                                                                        Dim CurrentAttachmentIsAnError As Boolean = False
                                                                                                        ' Every entry is checked even after a failure, and
                                                                                                        ' the error flag is never cleared. One bad entry
                                                                                                        ' among several therefore fails the whole list.
                                                                                                        For AttachmentCounter = 0 To (ReceivedAttachmentsArrayList.Count - 1)
                                                                                                            If ReceivedAttachmentsArrayList(AttachmentCounter) <> Nothing Then
                                                                                                                If ReceivedAttachmentsArrayList(AttachmentCounter) <> "" Then
                                                                                                                    If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                        If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCounter))) = True Then
                                                                                                                            ' Each entry must be a valid path, end in a valid
                                                                                                                            ' filename, and name a file that exists now. The
                                                                                                                            ' same tests run again when the file is attached, so
                                                                                                                            ' a file removed in between also fails the send.
                                                                                                                            If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                'All tests passed. Do nothng.
                                                                                                                            Else
                                                                                                                                CurrentAttachmentIsAnError = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            CurrentAttachmentIsAnError = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        CurrentAttachmentIsAnError = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    CurrentAttachmentIsAnError = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                CurrentAttachmentIsAnError = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        If CurrentAttachmentIsAnError = True Then
                                                                                                            VBMailAttachmentsTestPassed = False
                                                                                                        Else
                                                                                                            VBMailAttachmentsTestPassed = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        VBMailAttachmentsTestPassed = False
                                                                                                    End If
                                                                                                Else
                                                                                                    VBMailAttachmentsTestPassed = True
                                                                                                End If
                                                                                                If VBMailAttachmentsTestPassed = True Then

                                                                                                    'Username and password check
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then
                                                                                                            ' Not binds tighter than And, so this passes only if
                                                                                                            ' none of space, tab, CRLF, CR or LF occur in the
                                                                                                            ' username. For example, "user name" is rejected and
                                                                                                            ' "user.name" is accepted.
                                                                                                            If Not ReceivedUsername.IndexOf(" ") <> -1 And Not ReceivedUsername.IndexOf(vbTab) <> -1 And Not ReceivedUsername.IndexOf(vbNewLine) <> -1 And Not ReceivedUsername.IndexOf(vbCr) <> -1 And Not ReceivedUsername.IndexOf(vbLf) <> -1 Then
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    ' The password only has to be non-empty. It has no
                                                                                                                    ' character restrictions.
                                                                                                                    If ReceivedPassword <> "" Then

                                                                                                                        ' Declared outside the Try, and created inside it,
                                                                                                                        ' so that the Catch covers any failure in building
                                                                                                                        ' the message.
                                                                                                                        Dim VBMailMessage As System.Web.Mail.MailMessage

                                                                                                                        'Setup email and send, returning result to web service.
                                                                                                                        Try

                                                                                                                            'Generate email object.
                                                                                                                            VBMailMessage = New System.Web.Mail.MailMessage

                                                                                                                            'Add recipients. If a drawee personal name is not here then just use the email address.
                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                ' A display name produces the "Name <address>" form.
                                                                                                                                ' Without one, the bare address is used. The From
                                                                                                                                ' address below is built the same way.
                                                                                                                                VBMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                VBMailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            'Add senders. 
                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                VBMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                VBMailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            'Add reply to addresses with users real names. You have to add the name part manually. (Old legacy system just inserts email).
                                                                                                                            'The VB mail component can only accept Reply To addresses as a heading added to the variuos headers.
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                                ' A Reply-To display name is used only together with
                                                                                                                                ' an address. A name given with an empty address is
                                                                                                                                ' ignored.
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    VBMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    VBMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            'Add subject (Only if the received message subject does not equal "Nothing" (even though that is what older Version of the code will do.)
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                ' Subject is set only for a non-empty value, so an
                                                                                                                                ' empty subject sends the message with no subject
                                                                                                                                ' set.
                                                                                                                                VBMailMessage.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            'Set body format - PLAIN TEXT.
                                                                                                                            VBMailMessage.BodyFormat = System.Web.Mail.MailFormat.Text

                                                                                                                            'Set priority.
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                ' Maps the importance word, already checked above,
                                                                                                                                ' to MailPriority. The Else that falls back to
                                                                                                                                ' Normal handles any other value.
                                                                                                                                VBMailMessage.Priority = Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                VBMailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                VBMailMessage.Priority = Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                'Set default as normal (if imortance is not one of these terms).
                                                                                                                                VBMailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            End If

                                                                                                                            'Add body, with new lines occuring as extra spacing.
                                                                                                                            VBMailMessage.Body = ControlChars.NewLine & ControlChars.NewLine & ReceivedMessageBodyString & ControlChars.NewLine & ControlChars.NewLine

                                                                                                                            'Add custom email fields for authentication.
                                                                                                                            VBMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                                                                                                                            ' These CDO configuration fields ask for SMTP
                                                                                                                            ' authentication. The value "1" selects basic
                                                                                                                            ' authentication, with the username and password
                                                                                                                            ' taken from the next two fields.
                                                                                                                            VBMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            VBMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                                            'Add attachments.
                                                                                                                            Dim VBMailAttachmentsSuccess As Boolean = False
                                                                                                                            ' This repeats the earlier attachment checks while
                                                                                                                            ' adding each file. An exception from the
                                                                                                                            ' MailAttachment constructor also marks the list as
                                                                                                                            ' failed, which blocks the send.
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                                    Dim AttachmentCounter As Integer = 0
                                                                                                                                    Dim CurrentAttachmentIsAnError As Boolean = False
                                                                                                                                    For AttachmentCounter = 0 To (ReceivedAttachmentsArrayList.Count - 1)
                                                                                                                                        If ReceivedAttachmentsArrayList(AttachmentCounter) <> Nothing Then
                                                                                                                                            If ReceivedAttachmentsArrayList(AttachmentCounter) <> "" Then
                                                                                                                                                If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCounter))) = True Then
                                                                                                                                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                                            ' Each attachment is added in its own Try, so one
                                                                                                                                                            ' failing file does not stop the loop. It still
                                                                                                                                                            ' stops the message from being sent.
                                                                                                                                                            Try
                                                                                                                                                                'All tests passed
                                                                                                                                                                VBMailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList(AttachmentCounter)))
                                                                                                                                                            Catch ex As Exception
                                                                                                                                                                CurrentAttachmentIsAnError = True
                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            CurrentAttachmentIsAnError = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        CurrentAttachmentIsAnError = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    CurrentAttachmentIsAnError = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                CurrentAttachmentIsAnError = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            CurrentAttachmentIsAnError = True
                                                                                                                                        End If
                                                                                                                                    Next
                                                                                                                                    If CurrentAttachmentIsAnError = True Then
                                                                                                                                        VBMailAttachmentsSuccess = False
                                                                                                                                    Else
                                                                                                                                        VBMailAttachmentsSuccess = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    VBMailAttachmentsSuccess = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                VBMailAttachmentsSuccess = True
                                                                                                                            End If
                                                                                                                            ' The message is sent only if every listed
                                                                                                                            ' attachment was added. It is never sent with some
                                                                                                                            ' of its files missing.
                                                                                                                            If VBMailAttachmentsSuccess = True Then

                                                                                                                                'Send email and return boolean.
                                                                                                                                Try
                                                                                                                                    ' SmtpMail.SmtpServer is Shared, so its value is
                                                                                                                                    ' process-wide. It is set right before Send, under a
                                                                                                                                    ' lock that every sender here takes, so that this
                                                                                                                                    ' message uses the server passed in.
                                                                                                                                    SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                                        System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                        System.Web.Mail.SmtpMail.Send(VBMailMessage)
                                                                                                                                    End SyncLock
                                                                                                                                    ' True is set only after Send returns. Any exception
                                                                                                                                    ' from the server, the connection or authentication
                                                                                                                                    ' is caught and gives False.
                                                                                                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = True
                                                                                                                                Catch ex As Exception
                                                                                                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                                                End Try

                                                                                                                            Else
                                                                                                                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                                            End If
                                                                                                                        Catch ex As Exception
                                                                                                                            ' Covers failures while building the message, such
                                                                                                                            ' as setting an address header, before the send step
                                                                                                                            ' is reached.
                                                                                                                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                                        End Try
                                                                                                                    Else
                                                                                                                        ' The password was empty.
                                                                                                                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' The username contained a space, tab or line break
                                                                                                                ' character.
                                                                                                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                    End If
                                                                                                Else
                                                                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                                End If
                                                                                            Else
                                                                                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                            End If
                                                                                        Else
                                                                                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                        End If
                                                                                    Else
                                                                                        ' The importance was not low, normal or high after
                                                                                        ' trimming and lower-casing.
                                                                                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                    End If
                                                                                Else
                                                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                                End If
                                                                            Else
                                                                                ' The body was null or empty.
                                                                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                            End If
                                                                        Else
                                                                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                        End If
                                                                    Else
                                                                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                    End If
                                                                Else
                                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                                End If
                                                            Else
                                                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                            End If
                                                        Else
                                                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                        End If
                                                    Else
                                                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                    End If
                                                Else
                                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                                End If
                                            Else
                                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                            End If
                                        Else
                                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                        End If
                                    Else
                                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                    End If
                                Else
                                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                                End If
                            Else
                                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                            End If
                        Else
                            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                        End If
                    Else
                        SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                    End If
                Else
                    SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                End If
            Else
                SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
            End If
        Else
            SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
        End If

    End Function


End Class
