Partial Module CommandLineSMTP
    ''' <summary>
    ''' This reads and checks the command line, then sends one email. The order is: the two name
    ''' checks, the five fixed-position arguments, the message body (inline or from a file), the
    ''' optional arguments, username and password pairing, the duplicate search over the raw command
    ''' line, then server, To and From checks, and finally the send with one retry.
    ''' GlobalErrorLevelReturnCode is set to 1 on every failure path and to 0 only after a sender
    ''' reports success. Most failure paths also write the usage text to the console.
    ''' </summary>
    Private Sub DoCommandLineSMTP()
        ' The runtime splits the command line into this array and removes the quotes that group
        ' words, so the quoted argument "/subject:Weekly report" arrives as one element without
        ' quotes. Element 0 is the program path. The array is rewritten in place further down.
        ' Once the five required checks pass, elements 1 to 5 hold bare values rather than the
        ' typed arguments, and the sender calls read them from those slots.
        Dim arrCommandLineArgs() As String = Environment.GetCommandLineArgs()
        ' strReturnValue only carries the result of the two name checks: "commandlinesmtp.exe"
        ' means they passed and "" means they failed.
        Dim strReturnValue As String = ""

        ' Element 0 is the path the program was started with. It is accepted only when its
        ' trimmed, lowercased form ends in "commandlinesmtp" or "commandlinesmtp.exe". For
        ' example, with "C:\Tools\CommandLineSMTP.exe" the last 15 characters are
        ' "andlinesmtp.exe", so the first test fails and the 19-character test below matches.
        If arrCommandLineArgs(0).Length >= 15 Then
            ' The 15-character suffix matches a start without the extension, such as
            ' "...\CommandLineSMTP".
            If arrCommandLineArgs(0).ToString.Trim.ToLower.Substring(arrCommandLineArgs(0).ToString.Trim.Length - 15, 15) = "commandlinesmtp" Then
                ' The marker is not final yet. The process-name check below must also agree before
                ' any argument is read, so a path such as "D:\Bin\CommandLineSMTP" only gets past
                ' the first of the two checks here.
                strReturnValue = "commandlinesmtp.exe"
            ElseIf arrCommandLineArgs(0).Length >= 19 Then
                ' This is reached only when the path has at least 15 characters and the
                ' 15-character suffix did not match.
                If arrCommandLineArgs(0).ToString.Trim.ToLower.Substring(arrCommandLineArgs(0).ToString.Trim.Length - 19, 19) = "commandlinesmtp.exe" Then
                    ' ToLower is applied before the comparison, so "COMMANDLINESMTP.EXE" and
                    ' "CommandLineSMTP.exe" are both accepted. Only the spelling of the name
                    ' matters, not its letter case.
                    strReturnValue = "commandlinesmtp.exe"
                Else
                    ' A path of 19 or more characters that ends in neither form, such as
                    ' "C:\Tools\OtherMailer.exe", lands here and later leads to "File has been
                    ' renamed.".
                    strReturnValue = ""
                End If
            Else
                ' A path of 15 to 18 characters whose last 15 characters are not the bare name
                ' ends here. A 19-character suffix cannot be taken from a string that short, so no
                ' second Substring is tried.
                strReturnValue = ""
            End If
        Else
            ' A path shorter than 15 characters cannot hold either form of the name, so it fails
            ' without any Substring call. For example, "smtp.exe" has 8 characters.
            strReturnValue = ""
        End If

        'Check that Application hasn't been renamed.
        If strReturnValue.ToLower = "commandlinesmtp.exe" Then
            ' ProcessName carries no extension. This second check reads the running process rather
            ' than the typed path, and both checks must pass for strReturnValue to keep its value.
            If System.Diagnostics.Process.GetCurrentProcess.ProcessName.ToString.ToLower = "commandlinesmtp" Then
                ' The process name is lowercased before the comparison, so only its spelling
                ' matters. Both the typed path and the running process must carry the name for the
                ' marker to survive into the argument checks.
                strReturnValue = "commandlinesmtp.exe"
            Else
                ' The path passed but the running process has another name. The marker is cleared,
                ' and the run will end with "File has been renamed." and the usage text.
                strReturnValue = ""
            End If
        Else
            ' The path check already failed, so the process name is never read here and the marker
            ' stays empty.
            strReturnValue = ""
        End If

        ' Everything below runs only when both name checks passed. Otherwise the run ends with
        ' "File has been renamed." and the usage text.
        If strReturnValue.ToLower = "commandlinesmtp.exe" Then
            ' At least 6 entries are needed: the program path plus five fixed-position arguments.
            ' These are 1 "/smtpserver:", 2 "/to:", 3 "/from:", 4 "/subject:", and 5 "/message:"
            ' or "/messagefile:". Position matters: "/to:" given first is rejected as "Incorrect
            ' parameters." even when all five are present. Optional arguments start at index 6.
            If arrCommandLineArgs.Length >= 6 Then
                ' Visual Basic compares a Nothing string as if it were empty, so this test and the
                ' next reject the same values. The same pair of tests is repeated for every
                ' argument below.
                If arrCommandLineArgs(1) <> Nothing Then
                    ' An element that fails this test or the one above goes to the "Incorrect
                    ' parameters." branch that pairs with it near the end of the method, which
                    ' also writes the usage text.
                    If arrCommandLineArgs(1) <> "" Then

                        ' "/smtpserver:" is 12 characters, so "> 12" requires at least one
                        ' character of value. The prefix is matched on the lowercased argument,
                        ' but the value is cut from the trimmed original, so its case is kept. For
                        ' example, "/SMTPServer:Host1" gives "Host1".
                        If arrCommandLineArgs(1).ToString.Trim.Length > 12 Then
                            ' Substring(0, 12) cannot run past the end here, because the length
                            ' test above proved at least 13 characters. The prefix is compared on
                            ' the lowercased copy, so "/SMTPSERVER:" matches as well.
                            If arrCommandLineArgs(1).ToString.Trim.ToLower.Substring(0, 12) = "/smtpserver:" Then
                                ' From here on element 1 holds the bare server value, and the send
                                ' calls read it from this slot. Elements 2 to 5 are overwritten
                                ' the same way below. Trimming removes spaces before the prefix
                                ' and after the value, but a space right after the colon is kept,
                                ' so "/to: x" gives " x".
                                arrCommandLineArgs(1) = arrCommandLineArgs(1).ToString.Trim.Substring(12, arrCommandLineArgs(1).ToString.Trim.Length - 12)

                                ' Each required element is tested only after the one before it was
                                ' accepted and stripped. A problem in element 1 therefore hides
                                ' any problem in elements 2 to 5, and only one "Incorrect
                                ' parameters." is written.
                                If arrCommandLineArgs(2) <> Nothing Then
                                    If arrCommandLineArgs(2) <> "" Then

                                        ' "/to:" is 4 characters, so "> 4" requires at least one
                                        ' character of address. The address is validated only at
                                        ' the send stage, after all options and duplicates have
                                        ' been checked.
                                        If arrCommandLineArgs(2).ToString.Trim.Length > 4 Then
                                            ' The prefix must be exactly "/to:" in any letter
                                            ' case. "/to" without the colon, or any other word,
                                            ' fails here and ends as "Incorrect parameters.".
                                            If arrCommandLineArgs(2).ToString.Trim.ToLower.Substring(0, 4) = "/to:" Then
                                                ' The cut keeps every character from index 4 on. For
                                                ' the argument "/To:X" (5 characters) it takes
                                                ' Substring(4, 1), giving "X". The address is not
                                                ' checked at this point.
                                                arrCommandLineArgs(2) = arrCommandLineArgs(2).ToString.Trim.Substring(4, arrCommandLineArgs(2).ToString.Trim.Length - 4)

                                                If arrCommandLineArgs(3) <> Nothing Then
                                                    If arrCommandLineArgs(3) <> "" Then

                                                        ' "/from:" is 6 characters. As with To, the address
                                                        ' is validated only at the send stage.
                                                        If arrCommandLineArgs(3).ToString.Trim.Length > 6 Then
                                                            ' "/fromdisplayname:" given in this position does
                                                            ' not match, because its sixth character is "d"
                                                            ' rather than ":". The display name therefore cannot
                                                            ' stand in for the required From argument.
                                                            If arrCommandLineArgs(3).ToString.Trim.ToLower.Substring(0, 6) = "/from:" Then
                                                                ' For "/from:ab" (8 characters) the cut is
                                                                ' Substring(6, 2), giving "ab". Element 3 keeps this
                                                                ' bare value for the From check and for every sender
                                                                ' call.
                                                                arrCommandLineArgs(3) = arrCommandLineArgs(3).ToString.Trim.Substring(6, arrCommandLineArgs(3).ToString.Trim.Length - 6)

                                                                If arrCommandLineArgs(4) <> Nothing Then
                                                                    If arrCommandLineArgs(4) <> "" Then

                                                                        ' "/subject:" is 9 characters. Any text is accepted
                                                                        ' as the subject once it is non-empty. A quoted
                                                                        ' "/subject:" followed only by spaces trims down to
                                                                        ' 9 characters and fails here.
                                                                        If arrCommandLineArgs(4).ToString.Trim.Length > 9 Then
                                                                            ' Only the prefix is tested, so a subject that
                                                                            ' itself contains a slash or a colon is accepted as
                                                                            ' long as the argument starts with "/subject:".
                                                                            If arrCommandLineArgs(4).ToString.Trim.ToLower.Substring(0, 9) = "/subject:" Then
                                                                                ' Inner spaces survive, because only the ends of the
                                                                                ' whole argument are trimmed. The quoted argument
                                                                                ' "/subject:Weekly report" (22 characters) gives
                                                                                ' Substring(9, 13), which is "Weekly report".
                                                                                arrCommandLineArgs(4) = arrCommandLineArgs(4).ToString.Trim.Substring(9, arrCommandLineArgs(4).ToString.Trim.Length - 9)

                                                                                If arrCommandLineArgs(5) <> Nothing Then
                                                                                    If arrCommandLineArgs(5) <> "" Then

                                                                                        ' "/message:" is 9 characters and is tried first. An
                                                                                        ' argument that does not start with it but is longer
                                                                                        ' than 13 characters is then tried as
                                                                                        ' "/messagefile:", which is 13 characters.
                                                                                        If arrCommandLineArgs(5).ToString.Trim.Length > 9 Then
                                                                                            ' An argument starting with "/messagefile:" fails
                                                                                            ' this test, because its first nine characters are
                                                                                            ' "/messagef", so it moves on to the 13-character
                                                                                            ' test below.
                                                                                            If arrCommandLineArgs(5).ToString.Trim.ToLower.Substring(0, 9) = "/message:" Then
                                                                                                ' The inline body keeps its case. Inline text is
                                                                                                ' part of the command line, so the duplicate search
                                                                                                ' below also scans it.
                                                                                                arrCommandLineArgs(5) = arrCommandLineArgs(5).ToString.Trim.Substring(9, arrCommandLineArgs(5).ToString.Trim.Length - 9)

                                                                                            ElseIf arrCommandLineArgs(5).ToString.Trim.Length > 13 Then
                                                                                                ' For example, "/messagefile:body.txt" reaches this
                                                                                                ' test. An argument of 10 to 13 characters that does
                                                                                                ' not start with "/message:" skips it and ends with
                                                                                                ' "Incorrect parameters.".
                                                                                                If arrCommandLineArgs(5).ToString.Trim.ToLower.Substring(0, 13) = "/messagefile:" Then
                                                                                                    ' For "/messagefile:body.txt" (21 characters) the
                                                                                                    ' cut is Substring(13, 8), giving "body.txt". The
                                                                                                    ' path keeps its case and goes unchanged to the
                                                                                                    ' three file steps that follow.
                                                                                                    arrCommandLineArgs(5) = arrCommandLineArgs(5).ToString.Trim.Substring(13, arrCommandLineArgs(5).ToString.Trim.Length - 13)

                                                                                                    ' The order is path syntax, then existence, then
                                                                                                    ' reading. Element 5 holds the path only until the
                                                                                                    ' read below replaces it with the whole file text.
                                                                                                    If GlobalLibraryDLL.IsFilePathValid(arrCommandLineArgs(5)) Then
                                                                                                        ' Existence is tested only after the path passed the
                                                                                                        ' syntax check, so a malformed path is reported as
                                                                                                        ' "Invalid file path for Message File." rather than
                                                                                                        ' as a missing file.
                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(arrCommandLineArgs(5)) Then
                                                                                                            ' From here on, element 5 holds the body whether it
                                                                                                            ' came inline or from a file. File text is not on
                                                                                                            ' the command line, so the duplicate search never
                                                                                                            ' scans it.
                                                                                                            arrCommandLineArgs(5) = GlobalLibraryDLL.GetCompleteTextFileInStringFormatAtFullServerFilePath(arrCommandLineArgs(5))

                                                                                                            ' A file that exists but yields Nothing or "" ends
                                                                                                            ' here with "Empty file or read-error for Message
                                                                                                            ' File.".
                                                                                                            If arrCommandLineArgs(5) <> Nothing Then
                                                                                                                ' A non-empty body needs no action, so this branch
                                                                                                                ' is empty and element 5 keeps the text just read.
                                                                                                                If arrCommandLineArgs(5) <> "" Then
                                                                                                                Else
                                                                                                                    ' Element 5 is cleared so that the non-empty test
                                                                                                                    ' after the body parsing sees an already reported
                                                                                                                    ' failure and only sets the code and prints the
                                                                                                                    ' usage text.
                                                                                                                    arrCommandLineArgs(5) = ""
                                                                                                                    ' This message covers a file that exists but whose
                                                                                                                    ' reader returned an empty string.
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Empty file or read-error for Message File.")
                                                                                                                    ' The code set here is never changed to 0 later,
                                                                                                                    ' because the empty element 5 keeps the run away
                                                                                                                    ' from the send stage.
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' The reader returned Nothing rather than text.
                                                                                                                ' Element 5 is cleared, so the later test treats the
                                                                                                                ' failure as already reported.
                                                                                                                arrCommandLineArgs(5) = ""
                                                                                                                HandleCommandLineSMTPGeneralMessage("Empty file or read-error for Message File.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' The path was well formed but no file exists there.
                                                                                                            ' Without clearing element 5, the path text would
                                                                                                            ' stay in the slot and pass the non-empty test below
                                                                                                            ' as if it were the body.
                                                                                                            arrCommandLineArgs(5) = ""
                                                                                                            HandleCommandLineSMTPGeneralMessage("Missing Message File.")
                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' The path failed the syntax check. Element 5 is
                                                                                                        ' cleared for the same reason as for a missing file,
                                                                                                        ' so the path is never taken as the body.
                                                                                                        arrCommandLineArgs(5) = ""
                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid file path for Message File.")
                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                    End If

                                                                                                Else
                                                                                                    ' An argument longer than 13 characters that begins
                                                                                                    ' with neither "/message:" nor "/messagefile:", such
                                                                                                    ' as "/messagebody:xyz", ends here.
                                                                                                    arrCommandLineArgs(5) = ""
                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                End If

                                                                                            Else
                                                                                                ' For example, "/body:text" (10 characters) ends
                                                                                                ' here without ever being tried as a file path.
                                                                                                arrCommandLineArgs(5) = ""
                                                                                                HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                            End If

                                                                                            ' Every failure branch above clears element 5. An
                                                                                            ' empty element here therefore means a message was
                                                                                            ' already reported, and the Else branches of these
                                                                                            ' two tests only set the code and print the usage
                                                                                            ' text.
                                                                                            If arrCommandLineArgs(5) <> Nothing Then
                                                                                                ' Past this test, element 5 holds a non-empty body,
                                                                                                ' whether it was typed inline or read from a file,
                                                                                                ' and the optional arguments are parsed next.
                                                                                                If arrCommandLineArgs(5) <> "" Then

                                                                                                    'Defaults.
                                                                                                    Dim strFromDisplayName As String = ""
                                                                                                    ' These are the defaults: text format, no login, no
                                                                                                    ' attachments, SSL and NTLM off. Each is overwritten
                                                                                                    ' only by a matching optional argument.
                                                                                                    Dim strMessageFormat As String = "text"
                                                                                                    ' A non-empty username is what later selects the
                                                                                                    ' authenticated senders. An empty one selects the
                                                                                                    ' unauthenticated senders, which take no login.
                                                                                                    Dim strUsername As String = ""
                                                                                                    ' The password is paired with the username only
                                                                                                    ' after the loop. It is passed to the authenticated
                                                                                                    ' senders exactly as typed, with its case kept.
                                                                                                    Dim strPassword As String = ""
                                                                                                    ' The list holds attachment path strings in the
                                                                                                    ' order they were given. It is the only option here
                                                                                                    ' that can collect more than one value.
                                                                                                    Dim colAttachments As New System.Collections.ArrayList
                                                                                                    ' SSL and NTLM stay False unless a "/usessl:" or
                                                                                                    ' "/usentlm:" option turns them on. Together with
                                                                                                    ' the username and the format, they decide which
                                                                                                    ' sender is called.
                                                                                                    Dim blnUseSSL As Boolean = False
                                                                                                    Dim blnUseNTLM As Boolean = False
                                                                                                    ' This flag is shared by the whole loop and by the
                                                                                                    ' username and password pairing checks after it. It
                                                                                                    ' is tested again before sending.
                                                                                                    Dim blnInvalidOptionalParameterEncountered As Boolean = False

                                                                                                    'Loop through arguments.
                                                                                                    If arrCommandLineArgs.Length > 6 Then
                                                                                                        ' Each optional argument from index 6 onward is
                                                                                                        ' offered to all eight blocks in turn. At most one
                                                                                                        ' block can match, because every prefix ends in a
                                                                                                        ' colon and none begins another. A repeated optional
                                                                                                        ' option such as a second "/format:" just overwrites
                                                                                                        ' the first value in this loop; the duplicate search
                                                                                                        ' further down is what rejects it.
                                                                                                        For i As Integer = 6 To arrCommandLineArgs.Length - 1

                                                                                                            ' This flag is reset for every argument and records
                                                                                                            ' whether any block below matched it.
                                                                                                            ' blnInvalidOptionalParameterEncountered is declared
                                                                                                            ' outside the loop and stays True once set. After
                                                                                                            ' the first bad option, every later block and
                                                                                                            ' argument is skipped, so only one message is
                                                                                                            ' reported, although the loop still runs to the end.
                                                                                                            Dim blnNewParameterIdentified As Boolean = False

                                                                                                            'FromDisplayName.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    ' An empty optional argument, such as a quoted "",
                                                                                                                    ' is caught here by the first block and reported as
                                                                                                                    ' "Incorrect optional parameter.". The same test in
                                                                                                                    ' the later blocks never reports again, because the
                                                                                                                    ' flag is already set.
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        ' "/fromdisplayname:" is 17 characters, so "> 17"
                                                                                                                        ' requires at least one character of name. An
                                                                                                                        ' argument without this prefix passes through
                                                                                                                        ' untouched to the next block.
                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 17 Then
                                                                                                                            ' The prefix is compared on the lowercased copy, so
                                                                                                                            ' "/FromDisplayName:" matches. An argument whose
                                                                                                                            ' trimmed length is 17 or less skips this block and,
                                                                                                                            ' if no other block claims it, is reported as
                                                                                                                            ' unknown.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 17) = "/fromdisplayname:" Then
                                                                                                                                ' The name keeps its case and inner spaces, so the
                                                                                                                                ' quoted argument "/fromdisplayname:Sales Team"
                                                                                                                                ' gives "Sales Team". The quotes themselves never
                                                                                                                                ' reach this point.
                                                                                                                                strFromDisplayName = arrCommandLineArgs(i).ToString.Trim.Substring(17, arrCommandLineArgs(i).ToString.Trim.Length - 17)

                                                                                                                                If strFromDisplayName <> Nothing Then
                                                                                                                                    If strFromDisplayName <> "" Then
                                                                                                                                        ' Only the result of IsForenameSurnameValid decides.
                                                                                                                                        ' On False, the run stops with "Invalid From Display
                                                                                                                                        ' Name.".
                                                                                                                                        If GlobalLibraryDLL.IsForenameSurnameValid(strFromDisplayName) Then
                                                                                                                                            ' Marking the argument as identified keeps the
                                                                                                                                            ' unknown-parameter check after the eight blocks
                                                                                                                                            ' from firing for it.
                                                                                                                                            blnNewParameterIdentified = True
                                                                                                                                        Else
                                                                                                                                            ' The name is cleared, the shared flag and the code
                                                                                                                                            ' are set, and the message is written. Every option
                                                                                                                                            ' block follows this pattern on failure, and the
                                                                                                                                            ' flag then makes every later block and argument
                                                                                                                                            ' skip.
                                                                                                                                            strFromDisplayName = ""
                                                                                                                                            blnInvalidOptionalParameterEncountered = True
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid From Display Name.")
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        strFromDisplayName = ""
                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid From Display Name.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    strFromDisplayName = ""
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid From Display Name.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        ' An argument that is exactly "" reaches this branch
                                                                                                                        ' in the first block. The later blocks see the flag
                                                                                                                        ' and skip, so "Incorrect optional parameter." is
                                                                                                                        ' the only message written for it.
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' A Nothing argument is handled the same way as an
                                                                                                                    ' empty one and gets the same message.
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If


                                                                                                            'Format.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        ' "/format:" is 8 characters, so "/format:" alone
                                                                                                                        ' fails this test and ends as "Unknown optional
                                                                                                                        ' parameter." rather than "Invalid Message Format.".
                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 8 Then
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 8) = "/format:" Then
                                                                                                                                ' The value is stored trimmed, with its original case.
                                                                                                                                ' The check below lowercases it, so "HTML" and "Html"
                                                                                                                                ' are accepted, and the dispatch at the send stage
                                                                                                                                ' lowercases it again.
                                                                                                                                strMessageFormat = arrCommandLineArgs(i).ToString.Trim.Substring(8, arrCommandLineArgs(i).ToString.Trim.Length - 8).Trim

                                                                                                                                If strMessageFormat <> Nothing Then
                                                                                                                                    If strMessageFormat <> "" Then
                                                                                                                                        ' "/format:HTML" stores "HTML" and passes after
                                                                                                                                        ' ToLower. "/format:rtf" fails and reports "Invalid
                                                                                                                                        ' Message Format.".
                                                                                                                                        If strMessageFormat.ToString.Trim.ToLower = "text" Or strMessageFormat.ToString.Trim.ToLower = "html" Then
                                                                                                                                            ' Marking the argument as identified stops the
                                                                                                                                            ' unknown-parameter check after the blocks from
                                                                                                                                            ' reporting it.
                                                                                                                                            blnNewParameterIdentified = True
                                                                                                                                        Else
                                                                                                                                            ' The format is cleared here, and the reset after
                                                                                                                                            ' the loop sets it back to "text". The send stage is
                                                                                                                                            ' never reached on this path, because the flag
                                                                                                                                            ' blocks sending.
                                                                                                                                            strMessageFormat = ""
                                                                                                                                            blnInvalidOptionalParameterEncountered = True
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid Message Format.")
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        strMessageFormat = ""
                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid Message Format.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    strMessageFormat = ""
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid Message Format.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If


                                                                                                            'Username.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        ' "/username:" is 10 characters, so a bare prefix
                                                                                                                        ' with no value fails this length test and ends as
                                                                                                                        ' an unknown parameter, not as "Invalid Username.".
                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 10 Then
                                                                                                                            ' The prefix is compared on the lowercased copy, so
                                                                                                                            ' "/UserName:" also matches.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 10) = "/username:" Then
                                                                                                                                ' The username keeps its case. It must not contain a
                                                                                                                                ' space, tab, CR or LF; any other character is
                                                                                                                                ' accepted as typed.
                                                                                                                                strUsername = arrCommandLineArgs(i).ToString.Trim.Substring(10, arrCommandLineArgs(i).ToString.Trim.Length - 10)

                                                                                                                                If strUsername <> Nothing Then
                                                                                                                                    If strUsername <> "" Then
                                                                                                                                        'Need to check this for special and incorrect characters.
                                                                                                                                        If strUsername.IndexOf(" ") = -1 And strUsername.IndexOf(vbTab) = -1 And strUsername.IndexOf(vbCrLf) = -1 And strUsername.IndexOf(vbCr) = -1 And strUsername.IndexOf(vbLf) = -1 Then
                                                                                                                                            ' A username with no space, tab, CR or LF passes.
                                                                                                                                            ' For example, "/username:mailer01" stores
                                                                                                                                            ' "mailer01".
                                                                                                                                            blnNewParameterIdentified = True
                                                                                                                                        Else
                                                                                                                                            ' The quoted argument "/username:a b" keeps its
                                                                                                                                            ' inner space after trimming and fails here with
                                                                                                                                            ' "Invalid Username.".
                                                                                                                                            strUsername = ""
                                                                                                                                            blnInvalidOptionalParameterEncountered = True
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid Username.")
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        strUsername = ""
                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid Username.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    strUsername = ""
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid Username.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If

                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If

                                                                                                            'Password.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        ' "/password:" is also 10 characters, so a bare
                                                                                                                        ' "/password:" ends as an unknown parameter rather
                                                                                                                        ' than "Invalid Password.".
                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 10 Then
                                                                                                                            ' The prefix is matched on the lowercased copy,
                                                                                                                            ' while the value is cut from the trimmed original,
                                                                                                                            ' so the password keeps its case.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 10) = "/password:" Then
                                                                                                                                ' The password keeps its case. It may contain spaces
                                                                                                                                ' but not a tab, CR or LF.
                                                                                                                                strPassword = arrCommandLineArgs(i).ToString.Trim.Substring(10, arrCommandLineArgs(i).ToString.Trim.Length - 10)

                                                                                                                                If strPassword <> Nothing Then
                                                                                                                                    If strPassword <> "" Then
                                                                                                                                        'Need to check this for special and incorrect characters.
                                                                                                                                        If strPassword.IndexOf(vbTab) = -1 And strPassword.IndexOf(vbCrLf) = -1 And strPassword.IndexOf(vbCr) = -1 And strPassword.IndexOf(vbLf) = -1 Then
                                                                                                                                            ' A password given as one quoted argument, such as
                                                                                                                                            ' "/password:two words", passes, because spaces are
                                                                                                                                            ' not among the characters tested.
                                                                                                                                            blnNewParameterIdentified = True
                                                                                                                                        Else
                                                                                                                                            ' A tab or line break inside a quoted password value
                                                                                                                                            ' leads here and reports "Invalid Password.".
                                                                                                                                            strPassword = ""
                                                                                                                                            blnInvalidOptionalParameterEncountered = True
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid Password.")
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        strPassword = ""
                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid Password.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    strPassword = ""
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid Password.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If

                                                                                                            'Attachment.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        ' "/attachment:" is 12 characters, so "> 12"
                                                                                                                        ' requires at least one character of path. A bare
                                                                                                                        ' "/attachment:" ends as an unknown parameter.
                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 12 Then
                                                                                                                            ' The prefix is compared on the lowercased copy, so
                                                                                                                            ' "/Attachment:" matches too.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 12) = "/attachment:" Then
                                                                                                                                ' The path keeps its case and is used as typed.
                                                                                                                                ' Nothing here turns a relative path into a full one
                                                                                                                                ' before the library checks see it.
                                                                                                                                Dim strAttachment As String = arrCommandLineArgs(i).ToString.Trim.Substring(12, arrCommandLineArgs(i).ToString.Trim.Length - 12)

                                                                                                                                If strAttachment <> Nothing Then
                                                                                                                                    If strAttachment <> "" Then
                                                                                                                                        ' The order is path syntax, then the final file
                                                                                                                                        ' name, then existence. A bad file name is reported
                                                                                                                                        ' as "Missing Attachment file.", the same as a file
                                                                                                                                        ' that does not exist.
                                                                                                                                        If GlobalLibraryDLL.IsFilePathValid(strAttachment) Then
                                                                                                                                            ' Only the result of
                                                                                                                                            ' GetEndFilenameFromCompleteFilePath is passed to
                                                                                                                                            ' IsFilenameValid, so the name check sees that
                                                                                                                                            ' extracted part rather than the whole path.
                                                                                                                                            If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(strAttachment)) Then
                                                                                                                                                ' Existence is checked last. A path that failed
                                                                                                                                                ' either check above never reaches this call.
                                                                                                                                                If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(strAttachment) Then

                                                                                                                                                    ' "/attachment:" is left out of the duplicate
                                                                                                                                                    ' search, so the option may be repeated. Each
                                                                                                                                                    ' accepted path is appended in command-line order,
                                                                                                                                                    ' and the same path given twice is added twice. Only
                                                                                                                                                    ' the path string is stored here; the file is not
                                                                                                                                                    ' opened at this point.
                                                                                                                                                    colAttachments.Add(strAttachment)

                                                                                                                                                    ' The argument is marked as identified after the
                                                                                                                                                    ' path has been added to the list.
                                                                                                                                                    blnNewParameterIdentified = True
                                                                                                                                                Else
                                                                                                                                                    ' The path and file name were well formed, but no
                                                                                                                                                    ' file exists there.
                                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Missing Attachment file.")
                                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' The file name check failed. The wording is the
                                                                                                                                                ' same as for a missing file.
                                                                                                                                                blnInvalidOptionalParameterEncountered = True
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Missing Attachment file.")
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' The path failed the syntax check, so neither the
                                                                                                                                            ' file name nor existence is checked.
                                                                                                                                            blnInvalidOptionalParameterEncountered = True
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid file path for Attachment file.")
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid file path for Attachment file.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid file path for Attachment file.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If

                                                                                                            'Port.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 6 Then
                                                                                                                            ' The prefix is compared on the lowercased copy, so
                                                                                                                            ' "/PORT:" matches.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 6) = "/port:" Then
                                                                                                                                ' For "/port:587" the cut is Substring(6, 3), giving
                                                                                                                                ' "587". The value stays text for every check below
                                                                                                                                ' and becomes a number only through the fixed
                                                                                                                                ' mapping.
                                                                                                                                Dim strPort As String = arrCommandLineArgs(i).ToString.Trim.Substring(6, arrCommandLineArgs(i).ToString.Trim.Length - 6)

                                                                                                                                If strPort <> Nothing Then
                                                                                                                                    If strPort <> "" Then
                                                                                                                                        'Numeric digits.
                                                                                                                                        'Correct and valid ports.
                                                                                                                                        Dim blnPortNumberIsIncorrect As Boolean = False
                                                                                                                                        ' Each character is tested on its own, and any
                                                                                                                                        ' non-digit marks the port invalid. The loop still
                                                                                                                                        ' checks the rest, and "2a" ends as "Invalid Port
                                                                                                                                        ' Number.".
                                                                                                                                        For j As Integer = 0 To strPort.Length - 1
                                                                                                                                            ' Each character is passed on its own as a
                                                                                                                                            ' one-character string. The quoted value "5 87"
                                                                                                                                            ' fails here, because the space is not a digit.
                                                                                                                                            If GlobalLibraryDLL.IsCharacterANumericCharacter(strPort.Substring(j, 1)) = False Then
                                                                                                                                                ' The flag only goes from False to True, so one bad
                                                                                                                                                ' character anywhere in the value is enough to
                                                                                                                                                ' reject it.
                                                                                                                                                blnPortNumberIsIncorrect = True
                                                                                                                                            End If
                                                                                                                                        Next
                                                                                                                                        ' Only a value made entirely of digits goes on to
                                                                                                                                        ' the leading-zero test and the fixed list.
                                                                                                                                        If blnPortNumberIsIncorrect = False Then
                                                                                                                                            ' A leading zero is rejected even when every
                                                                                                                                            ' character is a digit, so "0587" is "Invalid Port
                                                                                                                                            ' Number.".
                                                                                                                                            If strPort.Substring(0, 1) <> "0" Then
                                                                                                                                                ' The port is compared as text against a fixed list:
                                                                                                                                                ' 25, 26, 443, 465, 587 and 2525. For example,
                                                                                                                                                ' "8080" passes the digit checks but is "Unsupported
                                                                                                                                                ' Port Number.". The accepted number goes into the
                                                                                                                                                ' module-level GlobalCommandLineSMTPPortNumber, not
                                                                                                                                                ' a local.
                                                                                                                                                If strPort = "25" Or strPort = "26" Or strPort = "443" Or strPort = "465" Or strPort = "587" Or strPort = "2525" Then
                                                                                                                                                    ' Each branch maps the accepted text to the same
                                                                                                                                                    ' integer. For "465", the fourth branch stores 465
                                                                                                                                                    ' in GlobalCommandLineSMTPPortNumber. That value is
                                                                                                                                                    ' not among the arguments passed to the sender calls
                                                                                                                                                    ' below.
                                                                                                                                                    If strPort = "25" Then
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                                        blnNewParameterIdentified = True
                                                                                                                                                    ElseIf strPort = "26" Then
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 26
                                                                                                                                                        blnNewParameterIdentified = True
                                                                                                                                                    ElseIf strPort = "443" Then
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 443
                                                                                                                                                        blnNewParameterIdentified = True
                                                                                                                                                    ElseIf strPort = "465" Then
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 465
                                                                                                                                                        blnNewParameterIdentified = True
                                                                                                                                                    ElseIf strPort = "587" Then
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 587
                                                                                                                                                        blnNewParameterIdentified = True
                                                                                                                                                    ElseIf strPort = "2525" Then
                                                                                                                                                        ' "2525" is the only four-digit value in the list,
                                                                                                                                                        ' and it is stored as 2525.
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 2525
                                                                                                                                                        blnNewParameterIdentified = True
                                                                                                                                                    Else
                                                                                                                                                        GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Unsupported Port Number.")
                                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' A value made only of digits that is not in the
                                                                                                                                                    ' list, such as "8080", ends here. The module-level
                                                                                                                                                    ' port is written back to 25, so a rejected value is
                                                                                                                                                    ' never left in it.
                                                                                                                                                    GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Unsupported Port Number.")
                                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' A value with a leading zero, such as "0587" or a
                                                                                                                                                ' single "0", ends here with the port written back
                                                                                                                                                ' to 25.
                                                                                                                                                GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                                blnInvalidOptionalParameterEncountered = True
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Invalid Port Number.")
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' A value with any non-digit character, such as
                                                                                                                                            ' "25a", ends here with the port written back to 25.
                                                                                                                                            GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                            blnInvalidOptionalParameterEncountered = True
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid Port Number.")
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid Port Number.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    GlobalCommandLineSMTPPortNumber = 25
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid Port Number.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If

                                                                                                            'UseSSL.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 8 Then
                                                                                                                            ' The prefix test only chooses this block. The value
                                                                                                                            ' is then judged by comparing the whole lowercased
                                                                                                                            ' argument against six fixed strings.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 8) = "/usessl:" Then

                                                                                                                                ' The whole lowercased argument is compared, so
                                                                                                                                ' "/UseSSL:YES" is accepted and "/usessl:1" is
                                                                                                                                ' "Invalid Use SSL.". A bare "/usessl:" is 8
                                                                                                                                ' characters, fails the "> 8" test, and ends as an
                                                                                                                                ' unknown parameter.
                                                                                                                                If arrCommandLineArgs(i).ToString.Trim.ToLower = "/usessl:yes" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usessl:y" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usessl:true" Then
                                                                                                                                    ' "/usessl:y", "/usessl:yes" and "/usessl:true", in
                                                                                                                                    ' any letter case, turn SSL on.
                                                                                                                                    blnUseSSL = True
                                                                                                                                    blnNewParameterIdentified = True
                                                                                                                                ElseIf arrCommandLineArgs(i).ToString.Trim.ToLower = "/usessl:no" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usessl:n" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usessl:false" Then
                                                                                                                                    ' "/usessl:n", "/usessl:no" and "/usessl:false"
                                                                                                                                    ' leave SSL off, but still count as a recognised
                                                                                                                                    ' argument.
                                                                                                                                    blnUseSSL = False
                                                                                                                                    blnNewParameterIdentified = True
                                                                                                                                Else
                                                                                                                                    ' Any other value, such as "/usessl:on", is rejected
                                                                                                                                    ' with "Invalid Use SSL.".
                                                                                                                                    blnUseSSL = False
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid Use SSL.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If

                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If

                                                                                                            'UseNTLM.
                                                                                                            If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                If arrCommandLineArgs(i) <> Nothing Then
                                                                                                                    If arrCommandLineArgs(i) <> "" Then

                                                                                                                        If arrCommandLineArgs(i).ToString.Trim.Length > 9 Then
                                                                                                                            ' The prefix is compared on the lowercased copy. The
                                                                                                                            ' value is judged below by comparing the whole
                                                                                                                            ' argument.
                                                                                                                            If arrCommandLineArgs(i).ToString.Trim.ToLower.Substring(0, 9) = "/usentlm:" Then

                                                                                                                                ' This follows the same rules as /usessl:.
                                                                                                                                ' "/usentlm:" is 9 characters, so a bare prefix
                                                                                                                                ' fails "> 9" and ends as an unknown parameter.
                                                                                                                                If arrCommandLineArgs(i).ToString.Trim.ToLower = "/usentlm:yes" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usentlm:y" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usentlm:true" Then
                                                                                                                                    ' "/usentlm:y", "/usentlm:yes" and "/usentlm:true",
                                                                                                                                    ' in any letter case, turn NTLM on.
                                                                                                                                    blnUseNTLM = True
                                                                                                                                    blnNewParameterIdentified = True
                                                                                                                                ElseIf arrCommandLineArgs(i).ToString.Trim.ToLower = "/usentlm:no" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usentlm:n" Or arrCommandLineArgs(i).ToString.Trim.ToLower = "/usentlm:false" Then
                                                                                                                                    ' The three "off" forms leave NTLM False and still
                                                                                                                                    ' mark the argument as recognised.
                                                                                                                                    blnUseNTLM = False
                                                                                                                                    blnNewParameterIdentified = True
                                                                                                                                Else
                                                                                                                                    ' Any other value, such as "/usentlm:1", is rejected
                                                                                                                                    ' with "Invalid Use NTLM.".
                                                                                                                                    blnUseNTLM = False
                                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid Use NTLM.")
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If

                                                                                                                            End If
                                                                                                                        End If

                                                                                                                    Else
                                                                                                                        blnInvalidOptionalParameterEncountered = True
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If

                                                                                                            ' No block matched this argument. This covers a
                                                                                                            ' required option repeated after position 5, such as
                                                                                                            ' "/to:" or "/from:", which are not optional
                                                                                                            ' prefixes. It also covers a prefix with nothing
                                                                                                            ' after it: "/port:" is 6 characters and fails the
                                                                                                            ' "> 6" test, so it ends here as "Unknown optional
                                                                                                            ' parameter." rather than "Invalid Port Number.".
                                                                                                            If blnNewParameterIdentified = False Then
                                                                                                                ' The inner test stops a second message when an
                                                                                                                ' earlier block in this pass, or an earlier
                                                                                                                ' argument, has already failed.
                                                                                                                If blnInvalidOptionalParameterEncountered = False Then
                                                                                                                    ' An argument that matches no optional prefix, such
                                                                                                                    ' as "/cc:x", ends here with the shared flag set, so
                                                                                                                    ' nothing is sent.
                                                                                                                    blnInvalidOptionalParameterEncountered = True
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Unknown optional parameter.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                End If
                                                                                                            End If
                                                                                                        Next

                                                                                                        If blnInvalidOptionalParameterEncountered = False Then
                                                                                                            ' The username and password are paired only after
                                                                                                            ' the loop, because they may appear in either order
                                                                                                            ' on the command line. Both checks run only when
                                                                                                            ' nothing has failed yet, so at most one message is
                                                                                                            ' reported.
                                                                                                            If strUsername <> "" And strPassword = "" Then
                                                                                                                ' For example, "/username:u" given without any
                                                                                                                ' "/password:" ends here with "Password required if
                                                                                                                ' Username specified.".
                                                                                                                blnInvalidOptionalParameterEncountered = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Password required if Username specified.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                        End If
                                                                                                        If blnInvalidOptionalParameterEncountered = False Then
                                                                                                            If strUsername = "" And strPassword <> "" Then
                                                                                                                ' For example, "/password:p" given without any
                                                                                                                ' "/username:" ends here. This check runs only when
                                                                                                                ' the one above did not fire.
                                                                                                                blnInvalidOptionalParameterEncountered = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Username required if Password specified.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                        End If

                                                                                                        'Check for invalid parameters and reset parameters to default.
                                                                                                        If blnInvalidOptionalParameterEncountered = True Then
                                                                                                            ' After any invalid optional parameter, every option
                                                                                                            ' goes back to its default and nothing is sent,
                                                                                                            ' because the flag is tested again before sending.
                                                                                                            ' GlobalCommandLineSMTPPortNumber is not reset here;
                                                                                                            ' the port block writes 25 back itself whenever it
                                                                                                            ' rejects a value.
                                                                                                            strFromDisplayName = ""
                                                                                                            ' Resetting to "text" keeps the format valid even
                                                                                                            ' after the format block cleared it, although
                                                                                                            ' nothing is sent on this path.
                                                                                                            strMessageFormat = "text"
                                                                                                            strUsername = ""
                                                                                                            strPassword = ""
                                                                                                            ' Setting the list to Nothing discards every
                                                                                                            ' attachment already accepted from earlier
                                                                                                            ' arguments.
                                                                                                            colAttachments = Nothing
                                                                                                            blnUseSSL = False
                                                                                                            blnUseNTLM = False
                                                                                                        End If

                                                                                                    Else
                                                                                                        'Defaults.
                                                                                                        strFromDisplayName = ""
                                                                                                        ' With only the five required arguments, the
                                                                                                        ' defaults are set again here. The flag stays False,
                                                                                                        ' so sending can go ahead.
                                                                                                        strMessageFormat = "text"
                                                                                                        ' With no optional arguments, these values match
                                                                                                        ' their declarations. Setting them again leaves the
                                                                                                        ' send stage with known values.
                                                                                                        strUsername = ""
                                                                                                        strPassword = ""
                                                                                                        ' The empty list made at the declaration is dropped
                                                                                                        ' here, so without attachments the senders receive
                                                                                                        ' Nothing rather than an empty list.
                                                                                                        colAttachments = Nothing
                                                                                                        blnUseSSL = False
                                                                                                        blnUseNTLM = False
                                                                                                    End If

                                                                                                    'Defensive programming step.
                                                                                                    If colAttachments IsNot Nothing Then
                                                                                                        ' After this step colAttachments is either Nothing
                                                                                                        ' or a list holding at least one path, so the
                                                                                                        ' senders never receive an empty list.
                                                                                                        If colAttachments.Count = 0 Then
                                                                                                            ' A list that was created but received no path is
                                                                                                            ' replaced by Nothing.
                                                                                                            colAttachments = Nothing
                                                                                                        End If
                                                                                                    Else
                                                                                                        colAttachments = Nothing
                                                                                                    End If

                                                                                                    'Check for multiple parameters.
                                                                                                    '****************************************************
                                                                                                    'Variable.
                                                                                                    Dim blnHasMultipleParametersBeenFound As Boolean = False
                                                                                                    '****************************************************
                                                                                                    'Convert command line parameters into single searchable string.
                                                                                                    '/smtpserver:myserver.com /to:usertosearchfor@domain.com /from:fromemailaddress@domain.com /subject:myemailsubject /messagefile:myemailmessagebody.txt /password:mypassword /format:HTML /port:25 /usessl:true /usentlm:true
                                                                                                    Dim strCommandLineParametersAsSearchableString As String = "Left Side Padding " + Environment.CommandLine.ToString.Trim.ToLower + " Right Side Padding"
                                                                                                    ' Tabs already in the command line are turned into
                                                                                                    ' spaces before the tab is used as the split marker
                                                                                                    ' below. Without this step, a tab typed inside any
                                                                                                    ' value would add a piece to every split and be
                                                                                                    ' reported as a duplicate parameter. The padding
                                                                                                    ' words added on the line above contain no "/", so
                                                                                                    ' they never match a searched token.
                                                                                                    strCommandLineParametersAsSearchableString = strCommandLineParametersAsSearchableString.Replace(vbTab, " ")
                                                                                                    ' Each Replace pass turns every pair of spaces into
                                                                                                    ' one, so a run of n spaces becomes n/2 rounded up.
                                                                                                    ' Three passes take 8 spaces down to 1 (8, 4, 2, 1)
                                                                                                    ' and 9 spaces down to 2 (9, 5, 3, 2). No searched
                                                                                                    ' token contains a space.
                                                                                                    strCommandLineParametersAsSearchableString = strCommandLineParametersAsSearchableString.Replace("  ", " ")
                                                                                                    strCommandLineParametersAsSearchableString = strCommandLineParametersAsSearchableString.Replace("  ", " ")
                                                                                                    strCommandLineParametersAsSearchableString = strCommandLineParametersAsSearchableString.Replace("  ", " ")
                                                                                                    '****************************************************

                                                                                                    '****************************************************
                                                                                                    'Command line parameters.
                                                                                                    'SMTPServer.
                                                                                                    'To.
                                                                                                    'From.
                                                                                                    'Subject.
                                                                                                    'Message.
                                                                                                    'MessageFile.
                                                                                                    'Username.
                                                                                                    'Password.
                                                                                                    'FromDisplayName.
                                                                                                    'Format.
                                                                                                    'Port.
                                                                                                    'UseSSL.
                                                                                                    'UseNTLM.
                                                                                                    '****************************************************

                                                                                                    '****************************************************
                                                                                                    Dim strTempStorageForManipulatingCommandLineParameters As String = ""
                                                                                                    ' The duplicate search below runs even when an
                                                                                                    ' optional parameter already failed, so one run can
                                                                                                    ' write two messages. For example, a second "/to:"
                                                                                                    ' at position 7 gives "Unknown optional parameter."
                                                                                                    ' in the loop and then "Duplicate /to: Parameter."
                                                                                                    ' here.
                                                                                                    Dim strCommandLineParameterSearchTempArray() As String

                                                                                                    'SMTPServer.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        ' The duplicate search reads the raw
                                                                                                        ' Environment.CommandLine, not arrCommandLineArgs.
                                                                                                        ' Elements 1 to 5 of that array were overwritten
                                                                                                        ' above with bare values and no longer carry their
                                                                                                        ' prefixes. The text was lowercased, so
                                                                                                        ' "/SMTPServer:" and "/smtpserver:" count as the
                                                                                                        ' same token. Values are searched too: a subject or
                                                                                                        ' inline message that contains, for example,
                                                                                                        ' "/port:" counts as a second /port: and stops the
                                                                                                        ' run.
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/smtpserver:") <> -1 Then
                                                                                                            ' Each occurrence becomes one tab, and no tab is
                                                                                                            ' left from the original text, so the pieces from
                                                                                                            ' Split count occurrences exactly. For "...
                                                                                                            ' /smtpserver:a /to:b ..." the result holds one tab
                                                                                                            ' and Split gives 2 pieces.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/smtpserver:", vbTab)
                                                                                                            ' Split keeps empty pieces, so the piece count is
                                                                                                            ' always the number of occurrences plus one. One
                                                                                                            ' "/smtpserver:" gives 2 pieces and two give 3, so a
                                                                                                            ' count above 2 means the token appears more than
                                                                                                            ' once anywhere in the command line.
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            ' Only the first duplicate found is reported. Every
                                                                                                            ' later block checks
                                                                                                            ' blnHasMultipleParametersBeenFound first, and the
                                                                                                            ' order of the blocks below decides which token is
                                                                                                            ' named when several are repeated.
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                ' Setting the flag makes every later block skip, so
                                                                                                                ' no second duplicate is named.
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /smtpserver: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            ' Both work variables are cleared, and the next
                                                                                                            ' block assigns them again from scratch.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'To.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        ' The position check already required one "/to:", so
                                                                                                        ' this search normally finds one and Split gives 2
                                                                                                        ' pieces. A second one anywhere in the command line
                                                                                                        ' gives 3.
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/to:") <> -1 Then
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/to:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            ' Three or more pieces mean at least two occurrences
                                                                                                            ' of "/to:".
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /to: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'From.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/from:") <> -1 Then
                                                                                                            ' "/from:" is never found inside
                                                                                                            ' "/fromdisplayname:", because the sixth character
                                                                                                            ' there is "d", not ":". Every token ends in a
                                                                                                            ' colon, so no token is counted inside a longer one.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/from:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            ' This block is reached only when the server had no
                                                                                                            ' duplicate. A repeated "/from:" is then the one
                                                                                                            ' reported, even if later tokens are repeated too.
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /from: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'Subject.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/subject:") <> -1 Then
                                                                                                            ' For a command line holding "/subject:a" and
                                                                                                            ' "/subject:b", the Replace leaves two tabs and
                                                                                                            ' Split gives 3 pieces, so "Duplicate /subject:
                                                                                                            ' Parameter." is written.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/subject:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /subject: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'Message.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/message:") <> -1 Then
                                                                                                            ' "/message:" is never found inside "/messagefile:",
                                                                                                            ' because its ninth character is "f". The two
                                                                                                            ' options are therefore counted separately, and
                                                                                                            ' giving one of each is not reported here as a
                                                                                                            ' duplicate.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/message:", vbTab)
                                                                                                            ' When one of "/message:" and "/messagefile:" sits
                                                                                                            ' in position 5 and the other sits after it, the
                                                                                                            ' option loop has already reported the later one as
                                                                                                            ' "Unknown optional parameter.".
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /message: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'MessageFile.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/messagefile:") <> -1 Then
                                                                                                            ' This count does not depend on the "/message:"
                                                                                                            ' count above. One "/messagefile:" gives 2 pieces
                                                                                                            ' and passes.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/messagefile:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /messagefile: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'Username.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/username:") <> -1 Then
                                                                                                            ' The option loop lets a second "/username:"
                                                                                                            ' overwrite the first without complaint, so this
                                                                                                            ' search is where a repeat is stopped.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/username:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /username: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'Password.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/password:") <> -1 Then
                                                                                                            ' A repeated "/password:" is caught here in the same
                                                                                                            ' way. The second value would otherwise have
                                                                                                            ' overwritten the first in the loop.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/password:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /password: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'FromDisplayName.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/fromdisplayname:") <> -1 Then
                                                                                                            ' For "/fromdisplayname:A /fromdisplayname:B", Split
                                                                                                            ' gives 3 pieces and the display-name duplicate is
                                                                                                            ' written.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/fromdisplayname:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /fromdisplayname: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'Format.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/format:") <> -1 Then
                                                                                                            ' "/format:text /format:html" passes the loop,
                                                                                                            ' because each value is valid and the later one wins
                                                                                                            ' there, and is stopped here.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/format:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /format: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'Port.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/port:") <> -1 Then
                                                                                                            ' "/port:25 /port:587" passes the loop, with 587
                                                                                                            ' stored last, and is stopped here. The module-level
                                                                                                            ' port keeps 587 even though nothing is sent.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/port:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /port: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'UseSSL.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/usessl:") <> -1 Then
                                                                                                            ' A repeated "/usessl:" is stopped here even when
                                                                                                            ' both values agree, such as "/usessl:yes
                                                                                                            ' /usessl:yes".
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/usessl:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /usessl: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If

                                                                                                    'UseNTLM.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        If strCommandLineParametersAsSearchableString.IndexOf("/usentlm:") <> -1 Then
                                                                                                            ' "/usentlm:" is the last token searched, so it is
                                                                                                            ' named only when no earlier token was repeated.
                                                                                                            strTempStorageForManipulatingCommandLineParameters = strCommandLineParametersAsSearchableString.Replace("/usentlm:", vbTab)
                                                                                                            strCommandLineParameterSearchTempArray = strTempStorageForManipulatingCommandLineParameters.Split(vbTab.ToCharArray)
                                                                                                            If strCommandLineParameterSearchTempArray.Length > 2 Then
                                                                                                                blnHasMultipleParametersBeenFound = True
                                                                                                                HandleCommandLineSMTPGeneralMessage("Duplicate /usentlm: Parameter.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                            End If
                                                                                                            strTempStorageForManipulatingCommandLineParameters = ""
                                                                                                            strCommandLineParameterSearchTempArray = Nothing
                                                                                                        End If
                                                                                                    End If
                                                                                                    '****************************************************


                                                                                                    'Check valid paramters and call function.
                                                                                                    If blnHasMultipleParametersBeenFound = False Then
                                                                                                        ' Sending requires that no duplicate and no invalid
                                                                                                        ' option were found. The server, To and From are
                                                                                                        ' then checked in that order, and the first failure
                                                                                                        ' is the one reported. A username selects the
                                                                                                        ' authenticated senders. Without one, SSL or NTLM is
                                                                                                        ' refused, since only the authenticated senders use
                                                                                                        ' them, and the format chooses between the two
                                                                                                        ' unauthenticated senders, which take no login.
                                                                                                        If blnInvalidOptionalParameterEncountered = False Then
                                                                                                            ' The server passes if any one of the three checks
                                                                                                            ' accepts it. Or is not short-circuiting in Visual
                                                                                                            ' Basic, so all three checks run every time.
                                                                                                            If GlobalLibraryDLL.IsHostnameValid(arrCommandLineArgs(1)) Or GlobalLibraryDLL.IsIPAddressValid(arrCommandLineArgs(1)) Or GlobalLibraryDLL.IsDomainNameValid(arrCommandLineArgs(1)) Then
                                                                                                                'Requires To Email address.
                                                                                                                If GlobalLibraryDLL.IsEmailAddressValid(arrCommandLineArgs(2)) Then
                                                                                                                    'Requires From Email address.
                                                                                                                    If GlobalLibraryDLL.IsEmailAddressValid(arrCommandLineArgs(3)) Then
                                                                                                                        'Username if specified, requires valid username.
                                                                                                                        If strUsername <> "" Then

                                                                                                                            'Format if specified, requires valid format.
                                                                                                                            If strMessageFormat.ToString.ToLower = "text" Then

                                                                                                                                'UseSSL and UseNTLM if specified, requires valid combination of UseSSL and UseNTLM.
                                                                                                                                If blnUseSSL = True Or blnUseNTLM = True Then
                                                                                                                                    ' This is reached with a username, text format, and
                                                                                                                                    ' at least one of SSL or NTLM on. SSL alone, NTLM
                                                                                                                                    ' alone, and both together each call a different
                                                                                                                                    ' authenticated sender.
                                                                                                                                    If blnUseSSL = True And blnUseNTLM = False Then

                                                                                                                                        ' Every authenticated sender call in this method
                                                                                                                                        ' passes the same values in the same order: To from
                                                                                                                                        ' element 2, an empty string, From from element 3,
                                                                                                                                        ' the display name, two empty strings, the subject
                                                                                                                                        ' from element 4, "Normal", the body from element 5,
                                                                                                                                        ' the server from element 1, the attachments, the
                                                                                                                                        ' username and the password.
                                                                                                                                        If CLSMTPSendSSLAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            ' Only a True return leads to this message and code
                                                                                                                                            ' 0. The retry branch is then skipped, so the sender
                                                                                                                                            ' is called once.
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            ' A failed first attempt waits 5000 ms (5 seconds)
                                                                                                                                            ' and then calls the same sender once more with the
                                                                                                                                            ' same arguments. Only the second result decides the
                                                                                                                                            ' return code.
                                                                                                                                            System.Threading.Thread.Sleep(5000)

                                                                                                                                            ' The retry passes every value unchanged, including
                                                                                                                                            ' the same attachment list and the same body in
                                                                                                                                            ' element 5.
                                                                                                                                            If CLSMTPSendSSLAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                                            Else
                                                                                                                                                ' After the second failure, whatever
                                                                                                                                                ' GlobalServerResponseString holds at that point is
                                                                                                                                                ' passed to HandleCommandLineSMTPErrorMessage.
                                                                                                                                                HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                                ' A failed send writes no usage text here, unlike
                                                                                                                                                ' the validation failures above. The console shows
                                                                                                                                                ' only what HandleCommandLineSMTPErrorMessage
                                                                                                                                                ' writes.
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        End If

                                                                                                                                    ElseIf blnUseSSL = False And blnUseNTLM = True Then

                                                                                                                                        ' This branch is for NTLM without SSL in text
                                                                                                                                        ' format. It uses the same argument order as the SSL
                                                                                                                                        ' sender above.
                                                                                                                                        If CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            ' The success message and code 0 follow only a True
                                                                                                                                            ' return from the first call.
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            ' The same 5000 ms wait comes before the single
                                                                                                                                            ' retry as in the SSL branch.
                                                                                                                                            System.Threading.Thread.Sleep(5000)

                                                                                                                                            ' The retry passes the first call's values again
                                                                                                                                            ' unchanged.
                                                                                                                                            If CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                                            Else
                                                                                                                                                ' After the second failure, the server response is
                                                                                                                                                ' reported the same way as in the SSL branch.
                                                                                                                                                HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        End If

                                                                                                                                    ElseIf blnUseSSL = True And blnUseNTLM = True Then

                                                                                                                                        ' This branch covers SSL and NTLM both on, in text
                                                                                                                                        ' format, which needs its own sender.
                                                                                                                                        If CLSMTPSendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            ' The wait and the single retry follow the same
                                                                                                                                            ' pattern as the other branches.
                                                                                                                                            System.Threading.Thread.Sleep(5000)

                                                                                                                                            If CLSMTPSendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                                            Else
                                                                                                                                                ' The second failure sets code 1 without the usage
                                                                                                                                                ' text.
                                                                                                                                                HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        End If

                                                                                                                                    Else
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid SSL/TLS/NTLM Combination.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    'Send Authenticated Plain Text Email as UseSSL and UseNTLM are now optional.
                                                                                                                                    If CLSMTPSendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                        ' A username with SSL and NTLM both off reaches this
                                                                                                                                        ' call, the authenticated text sender that takes
                                                                                                                                        ' neither.
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                        GlobalErrorLevelReturnCode = 0
                                                                                                                                    Else
                                                                                                                                        ' The single 5000 ms wait and retry apply to this
                                                                                                                                        ' sender as well.
                                                                                                                                        System.Threading.Thread.Sleep(5000)

                                                                                                                                        If CLSMTPSendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            ' The second failure is reported from
                                                                                                                                            ' GlobalServerResponseString as in every other
                                                                                                                                            ' sender branch.
                                                                                                                                            HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    End If
                                                                                                                                End If

                                                                                                                            ElseIf strMessageFormat.ToString.ToLower = "html" Then
                                                                                                                                ' This is the same SSL and NTLM choice as for text,
                                                                                                                                ' using the HTML senders. With both off, the
                                                                                                                                ' authenticated HTML sender without SSL or NTLM is
                                                                                                                                ' used.
                                                                                                                                If blnUseSSL = True Or blnUseNTLM = True Then
                                                                                                                                    If blnUseSSL = True And blnUseNTLM = False Then

                                                                                                                                        ' This is the HTML counterpart of the SSL-only
                                                                                                                                        ' branch, with the same argument order. Element 5 is
                                                                                                                                        ' passed as the body exactly as it was read or
                                                                                                                                        ' typed.
                                                                                                                                        If CLSMTPSendSSLAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            ' The HTML senders use the same 5000 ms wait and
                                                                                                                                            ' single retry.
                                                                                                                                            System.Threading.Thread.Sleep(5000)

                                                                                                                                            If CLSMTPSendSSLAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                                            Else
                                                                                                                                                ' Only the outcome of the second attempt is
                                                                                                                                                ' reported.
                                                                                                                                                HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        End If

                                                                                                                                    ElseIf blnUseSSL = False And blnUseNTLM = True Then

                                                                                                                                        ' NTLM without SSL in HTML format calls its own
                                                                                                                                        ' sender.
                                                                                                                                        If CLSMTPSendAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            System.Threading.Thread.Sleep(5000)

                                                                                                                                            ' The retry repeats the first call's values.
                                                                                                                                            If CLSMTPSendAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                                            Else
                                                                                                                                                HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        End If

                                                                                                                                    ElseIf blnUseSSL = True And blnUseNTLM = True Then

                                                                                                                                        ' SSL and NTLM both on in HTML format.
                                                                                                                                        If CLSMTPSendSSLAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            System.Threading.Thread.Sleep(5000)

                                                                                                                                            ' This is the last retry among the HTML senders that
                                                                                                                                            ' use SSL or NTLM.
                                                                                                                                            If CLSMTPSendSSLAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                                            Else
                                                                                                                                                HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                            End If
                                                                                                                                        End If

                                                                                                                                    Else
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid SSL/TLS/NTLM Combination.")
                                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    'Send Authenticated HTML Email as UseSSL and UseNTLM are now optional.
                                                                                                                                    If CLSMTPSendAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                        ' The authenticated HTML sender with SSL and NTLM
                                                                                                                                        ' off succeeded on the first attempt.
                                                                                                                                        HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                        GlobalErrorLevelReturnCode = 0
                                                                                                                                    Else
                                                                                                                                        ' After a failed first attempt, it waits and retries
                                                                                                                                        ' once in the same way.
                                                                                                                                        System.Threading.Thread.Sleep(5000)

                                                                                                                                        If CLSMTPSendAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments, strUsername, strPassword) Then
                                                                                                                                            HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                            GlobalErrorLevelReturnCode = 0
                                                                                                                                        Else
                                                                                                                                            ' The second failure is reported through the server
                                                                                                                                            ' response text.
                                                                                                                                            HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                                        End If
                                                                                                                                    End If
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                HandleCommandLineSMTPGeneralMessage("Invalid Message Format.")
                                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                                            End If

                                                                                                                        ElseIf blnUseSSL = True Or blnUseNTLM = True Then
                                                                                                                            ' No username was given, but "/usessl:yes" or
                                                                                                                            ' "/usentlm:yes" was. The run stops before any
                                                                                                                            ' sender is called, and the usage text is written
                                                                                                                            ' with two line breaks before and after it.
                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid SSL/TLS/NTLM Combination.")
                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)

                                                                                                                        ElseIf strMessageFormat.ToString.ToLower = "text" Then
                                                                                                                            'Send Unauthenticated Text Email
                                                                                                                            If CLSMTPSendUnAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments) Then
                                                                                                                                ' The unauthenticated calls pass only the first
                                                                                                                                ' eleven values of the authenticated layout, with no
                                                                                                                                ' username or password.
                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                            Else
                                                                                                                                ' The unauthenticated senders get the same single
                                                                                                                                ' 5000 ms wait and retry.
                                                                                                                                System.Threading.Thread.Sleep(5000)

                                                                                                                                ' The retry uses the same eleven values.
                                                                                                                                If CLSMTPSendUnAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments) Then
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                    GlobalErrorLevelReturnCode = 0
                                                                                                                                Else
                                                                                                                                    ' The server response text is reported after the
                                                                                                                                    ' second failure.
                                                                                                                                    HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                        ElseIf strMessageFormat.ToString.ToLower = "html" Then
                                                                                                                            'Send Unauthenticated HTML Email.
                                                                                                                            If CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments) Then
                                                                                                                                ' The unauthenticated HTML sender succeeded on the
                                                                                                                                ' first attempt.
                                                                                                                                HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                GlobalErrorLevelReturnCode = 0
                                                                                                                            Else
                                                                                                                                ' Wait 5000 ms before the single retry.
                                                                                                                                System.Threading.Thread.Sleep(5000)

                                                                                                                                ' The retry uses the same eleven values as the first
                                                                                                                                ' call.
                                                                                                                                If CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(arrCommandLineArgs(2), "", arrCommandLineArgs(3), strFromDisplayName, "", "", arrCommandLineArgs(4), "Normal", arrCommandLineArgs(5), arrCommandLineArgs(1), colAttachments) Then
                                                                                                                                    HandleCommandLineSMTPGeneralMessage("Email sent successfully.")
                                                                                                                                    GlobalErrorLevelReturnCode = 0
                                                                                                                                Else
                                                                                                                                    ' This reports the second failure of the
                                                                                                                                    ' unauthenticated HTML send.
                                                                                                                                    HandleCommandLineSMTPErrorMessage(GlobalServerResponseString)
                                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                        Else
                                                                                                                            HandleCommandLineSMTPGeneralMessage("Invalid Message Format.")
                                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' Element 3 failed IsEmailAddressValid. The server
                                                                                                                        ' and the To address had already passed.
                                                                                                                        HandleCommandLineSMTPGeneralMessage("Invalid From email address.")
                                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' Element 2 failed IsEmailAddressValid, so the From
                                                                                                                    ' address is not checked.
                                                                                                                    HandleCommandLineSMTPGeneralMessage("Invalid To email address.")
                                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' None of the three checks accepted element 1, so
                                                                                                                ' neither address is checked.
                                                                                                                HandleCommandLineSMTPGeneralMessage("Invalid SMTP Server.")
                                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' The reason was already reported in the loop or by
                                                                                                            ' the username and password pairing check, so only
                                                                                                            ' the code and the usage text are set here.
                                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' The duplicate was already named by the search
                                                                                                        ' above, so only the code and the usage text are set
                                                                                                        ' here.
                                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                    End If

                                                                                                Else
                                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                                End If
                                                                                            Else
                                                                                                GlobalErrorLevelReturnCode = 1
                                                                                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                            End If
                                                                                        Else
                                                                                            ' This is a fifth argument of 9 characters or fewer,
                                                                                            ' such as a bare "/message:".
                                                                                            HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                                            GlobalErrorLevelReturnCode = 1
                                                                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                        End If
                                                                                    Else
                                                                                        ' The fifth argument was an empty string, such as a
                                                                                        ' quoted "".
                                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                                        GlobalErrorLevelReturnCode = 1
                                                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                    End If
                                                                                Else
                                                                                    ' The fifth argument was Nothing and is treated like
                                                                                    ' an empty one.
                                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                                    GlobalErrorLevelReturnCode = 1
                                                                                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                                End If
                                                                            Else
                                                                                ' The fourth argument does not start with
                                                                                ' "/subject:". For example, arguments given in
                                                                                ' another order, such as "/message:hi" in fourth
                                                                                ' place, end here.
                                                                                HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                                GlobalErrorLevelReturnCode = 1
                                                                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                            End If
                                                                        Else
                                                                            ' This is "/subject:" with no text after it,
                                                                            ' including a quoted one that held only spaces
                                                                            ' before trimming.
                                                                            HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                            GlobalErrorLevelReturnCode = 1
                                                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                        End If
                                                                    Else
                                                                        ' The fourth argument was an empty string.
                                                                        HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                        GlobalErrorLevelReturnCode = 1
                                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                    End If
                                                                Else
                                                                    ' The fourth argument was Nothing.
                                                                    HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                    GlobalErrorLevelReturnCode = 1
                                                                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                                End If
                                                            Else
                                                                ' The third argument does not start with "/from:".
                                                                ' For example, "/subject:x" given third, with From
                                                                ' left out, ends here.
                                                                HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                                GlobalErrorLevelReturnCode = 1
                                                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                            End If
                                                        Else
                                                            ' The third argument is 6 characters or fewer, such
                                                            ' as a bare "/from:".
                                                            HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                            GlobalErrorLevelReturnCode = 1
                                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                        End If
                                                    Else
                                                        ' The third argument was an empty string.
                                                        HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                        GlobalErrorLevelReturnCode = 1
                                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                    End If
                                                Else
                                                    ' The third argument was Nothing.
                                                    HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                    GlobalErrorLevelReturnCode = 1
                                                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                                End If
                                            Else
                                                ' The second argument does not start with "/to:".
                                                ' For example, "/from:x" given second ends here.
                                                HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                                GlobalErrorLevelReturnCode = 1
                                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                            End If
                                        Else
                                            ' The second argument is 4 characters or fewer, such
                                            ' as a bare "/to:".
                                            HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                            GlobalErrorLevelReturnCode = 1
                                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                        End If
                                    Else
                                        ' The second argument was an empty string.
                                        HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                        GlobalErrorLevelReturnCode = 1
                                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                    End If
                                Else
                                    ' The second argument was Nothing.
                                    HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                    GlobalErrorLevelReturnCode = 1
                                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                                End If
                            Else
                                ' The first argument does not start with "/smtpserver:". For
                                ' example, "/to:x" given first ends here.
                                HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                                GlobalErrorLevelReturnCode = 1
                                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                            End If
                        Else
                            'Cannot be too careful regarding command line input.
                            HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                            ' The first argument is 12 characters or fewer, such as a bare
                            ' "/smtpserver:".
                            GlobalErrorLevelReturnCode = 1
                            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                        End If
                    Else
                        ' The first argument was an empty string, such as a quoted "".
                        HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                        GlobalErrorLevelReturnCode = 1
                        Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                    End If
                Else
                    ' The first argument was Nothing.
                    HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                    GlobalErrorLevelReturnCode = 1
                    Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
                End If
            Else
                ' Fewer than six entries means fewer than five arguments after the program path.
                HandleCommandLineSMTPGeneralMessage("Incorrect parameters.")
                GlobalErrorLevelReturnCode = 1
                Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
            End If
        Else
            'File has been renamed.
            HandleCommandLineSMTPGeneralMessage("File has been renamed.")
            ' This is reached when either the path suffix check or the process name check failed.
            GlobalErrorLevelReturnCode = 1
            ' The usage text follows the rename message. Nothing from the arguments is read on
            ' this path.
            Console.Write(vbCrLf + vbCrLf + GetUsageMessageString() + vbCrLf + vbCrLf)
        End If
    End Sub
End Module
