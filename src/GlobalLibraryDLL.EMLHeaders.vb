' Reads header values out of a raw email message held in one string, where headers come first and
' a blank line separates them from the body. Every function here prepares the text the same way:
' it requires at least one CRLF, splits at each carriage return, removes leftover CR and LF
' characters, and then walks the lines only until the first empty one. Because of that, neither
' the body nor nested MIME part headers are ever examined. On top of this shared scan, separate
' functions pull out a Sender or X-Sender address, the whole header block, the main Content-Type,
' or an IP address from the first line, or report whether a Sender header exists. All the
' functions are Shared, keep no state and can be called in any order; input that does not fit
' gives an empty string or False.
Imports System.Web
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.DirectoryServices


Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' Returns the lowercased address from the first Sender header in the header block, or an empty
    ''' string. Two line shapes are handled: a display name followed by an address in angle
    ''' brackets, and a bare address after the colon. Only the first line whose start matches
    ''' "sender:" is examined. After that line the scan stops even when no address could be pulled
    ''' out of it, and a value folded onto the following line is never seen.
    ''' </summary>
    Public Shared Function GetSenderEmailAddressFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        ' Starts empty and is only replaced on the successful paths, so every failed check below
        ' leaves it, or resets it to, an empty string.
        Dim ReturnValue As String = ""

        ' In Visual Basic a string compared with Nothing is treated as an empty string, so this
        ' test and the next one both reject null and "" input.
        If ReceivedEMLFileString <> Nothing Then
            If ReceivedEMLFileString <> "" Then
                ' Text with only LF line endings contains no CRLF and is rejected here, so the
                ' result is empty even if that text carries a Sender header.
                If ReceivedEMLFileString.IndexOf(Microsoft.VisualBasic.vbCrLf) <> -1 Then

                    ' Splitting on CR alone leaves the LF of each CRLF at the start of the next
                    ' piece: "A: 1\r\nB: 2\r\n\r\nbody" gives "A: 1", "\nB: 2", "\n" and "\nbody"
                    ' before the cleanup below.
                    Dim SplittedArray() As String = ReceivedEMLFileString.Split(Microsoft.VisualBasic.Chr(13))
                    Dim ArrLoop As Integer = 0

                    If SplittedArray.Length > 0 Then

                        'Test and correct nothing
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            ' Replaces null entries with "" so that the Replace calls and the
                            ' comparisons below always work on a string.
                            If SplittedArray(ArrLoop) = Nothing Then
                                SplittedArray(ArrLoop) = ""
                            End If
                        Next

                        'Clean up CHR(10) CHR(13)
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            ' Removing every CR and LF turns the piece left by the blank line
                            ' between headers and body into "", which is how the end of the header
                            ' block is recognised below. A lone LF in the middle of a line is
                            ' deleted, joining the text on either side of it.
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), vbCrLf, "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(13), "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(10), "")
                        Next

                        'Recherche de l'adresse de l'expediteur
                        Dim EndOfHeadersFound As Boolean = False
                        ' EndOfHeadersFound is set as soon as a Sender line is met, whether or not
                        ' it yields an address. EmptyRowsFound is set at the first empty line.
                        ' Either flag makes all remaining iterations do nothing, so the loop never
                        ' reads past the header block or past the first Sender line.
                        Dim EmptyRowsFound As Boolean = False
                        For ArrLoop = 0 To (SplittedArray.Length - 1)

                            ' The loop still runs to the end of the array, but does no work once a
                            ' flag is set; "And" evaluates both operands, which is harmless here
                            ' because both are plain Booleans.
                            If EndOfHeadersFound = False And EmptyRowsFound = False Then

                                If SplittedArray(ArrLoop) <> Nothing Then
                                    If SplittedArray(ArrLoop) <> "" Then

                                        ' The length must exceed 7 so that Substring(0, 7) cannot
                                        ' fail and at least one character follows the colon; a
                                        ' bare "Sender:" line is skipped without ending the
                                        ' search.
                                        If SplittedArray(ArrLoop).Length > 7 Then
                                            ' The prefix test ignores case, so "SENDER:" matches,
                                            ' but "X-Sender:" does not because its first seven
                                            ' characters are "x-sende". The header must start in
                                            ' the first column; an indented continuation line
                                            ' never matches.
                                            If SplittedArray(ArrLoop).Substring(0, 7).ToLower = "sender:" Then
                                                EndOfHeadersFound = True
                                                ' A Sender line without "@" ends the search with an
                                                ' empty result, because EndOfHeadersFound was
                                                ' already set on the line above.
                                                If SplittedArray(ArrLoop).ToLower.IndexOf("@") <> -1 Then
                                                    ' The angle-bracket form is chosen only when both
                                                    ' "<" and ">" appear somewhere on the line; a line
                                                    ' holding just one of them goes to the bare-address
                                                    ' branch further down.
                                                    If SplittedArray(ArrLoop).ToLower.IndexOf("<") <> -1 And SplittedArray(ArrLoop).ToLower.IndexOf(">") <> -1 Then
                                                        'Occurence au format "Sender: FirstName LastName <firstname.lastname@domain.com>"

                                                        If SplittedArray(ArrLoop).Trim.ToLower.Substring((SplittedArray(ArrLoop).Trim.ToLower.Length - 1), 1) = ">" Then
                                                            ' Receives the text from the first "<" on the line
                                                            ' through its end. A "<" inside the display name
                                                            ' therefore moves the start point, and everything
                                                            ' after it is kept.
                                                            Dim InEmailAddressString As String = ""

                                                            'Extract What is between "<" ending ">"
                                                            Try
                                                                InEmailAddressString = SplittedArray(ArrLoop).Substring(SplittedArray(ArrLoop).IndexOf("<"), (SplittedArray(ArrLoop).Length - SplittedArray(ArrLoop).IndexOf("<"))).ToLower
                                                            Catch ex As Exception
                                                                ' On any failure of the Substring call the candidate
                                                                ' becomes empty, which the checks below turn into an
                                                                ' empty result.
                                                                InEmailAddressString = ""
                                                            End Try

                                                            If InEmailAddressString <> Nothing Then
                                                                If InEmailAddressString <> "" Then
                                                                    InEmailAddressString = InEmailAddressString.Trim.ToLower
                                                                    'Remove any include ">" "<" (Check minimum character requirement, Check each minimum character)
                                                                    If InEmailAddressString.Length >= 8 Then

                                                                        'Remove any leading "<"
                                                                        If InEmailAddressString.Substring(0, 1) = "<" Then
                                                                            ' The candidate was cut at the first "<" and then
                                                                            ' trimmed, so it starts with "<" here and this step
                                                                            ' drops exactly that character.
                                                                            InEmailAddressString = InEmailAddressString.Substring(1, (InEmailAddressString.Length - 1))

                                                                            'Remove any endiing ">"
                                                                            If InEmailAddressString.Substring((InEmailAddressString.Length - 1), 1) = ">" Then
                                                                                ' The trailing ">" is already guaranteed by the
                                                                                ' earlier check that the trimmed line ends with ">",
                                                                                ' so removing the last character drops exactly that
                                                                                ' bracket.
                                                                                InEmailAddressString = InEmailAddressString.Substring(0, (InEmailAddressString.Length - 1))

                                                                                'Test remaining string
                                                                                InEmailAddressString = InEmailAddressString.Trim

                                                                                If InEmailAddressString <> Nothing Then
                                                                                    If InEmailAddressString <> "" Then
                                                                                        If InEmailAddressString.Length >= 6 Then
                                                                                            ' The address comes back in lower case in both
                                                                                            ' forms, so any comparison against it needs a
                                                                                            ' lowercase value.
                                                                                            ReturnValue = InEmailAddressString.ToLower
                                                                                        Else
                                                                                            ReturnValue = ""
                                                                                        End If
                                                                                    Else
                                                                                        ReturnValue = ""
                                                                                    End If
                                                                                Else
                                                                                    ReturnValue = ""
                                                                                End If
                                                                            Else
                                                                                ReturnValue = ""
                                                                            End If
                                                                        Else
                                                                            ReturnValue = ""
                                                                        End If
                                                                    Else
                                                                        ReturnValue = ""
                                                                    End If
                                                                Else
                                                                    ReturnValue = ""
                                                                End If
                                                            Else
                                                                ReturnValue = ""
                                                            End If

                                                        Else
                                                            ReturnValue = ""
                                                        End If

                                                    Else
                                                        'Occurence au format "Sender: firstname.lastname@domain.com"
                                                        Dim InEmailAddressString As String = ""

                                                        If SplittedArray(ArrLoop).Substring(0, 7).ToLower = "sender:" Then
                                                            EndOfHeadersFound = True
                                                            InEmailAddressString = SplittedArray(ArrLoop).Substring(7, (SplittedArray(ArrLoop).Length - 7)).ToLower

                                                            If InEmailAddressString <> Nothing Then
                                                                If InEmailAddressString <> "" Then

                                                                    InEmailAddressString = InEmailAddressString.Trim.ToLower

                                                                    'Remove any Chr(9) Tabulation (Check minimum character requirement, Check each minimum character)
                                                                    If InEmailAddressString.Length >= 6 Then
                                                                        InEmailAddressString = Replace(InEmailAddressString, Microsoft.VisualBasic.Chr(9), " ")
                                                                        InEmailAddressString = Replace(InEmailAddressString, """", " ")
                                                                        Dim AutoCleanCounter As Integer = 0
                                                                        Dim AutoCleanMaxCounter As Integer = 0
                                                                        ' Each pass replaces every double space with one, so
                                                                        ' a run of spaces at least halves on each pass;
                                                                        ' length + 5 passes is more than any run in the
                                                                        ' string can need.
                                                                        AutoCleanMaxCounter = (InEmailAddressString.Length + 5)
                                                                        For AutoCleanCounter = 0 To AutoCleanMaxCounter
                                                                            InEmailAddressString = Replace(InEmailAddressString, "  ", " ")
                                                                        Next
                                                                        ' Substring(0, 1) is safe here because the
                                                                        ' replacements above never shorten a string of six
                                                                        ' or more characters to nothing.
                                                                        If InEmailAddressString.Substring(0, 1).ToLower = " " Then
                                                                            InEmailAddressString = InEmailAddressString.Substring(1, (InEmailAddressString.Length - 1))
                                                                        End If

                                                                        InEmailAddressString = InEmailAddressString.Trim

                                                                        If InEmailAddressString <> Nothing Then
                                                                            If InEmailAddressString <> "" Then
                                                                                If InEmailAddressString.Length >= 6 Then
                                                                                    ReturnValue = InEmailAddressString.ToLower
                                                                                Else
                                                                                    ReturnValue = ""
                                                                                End If
                                                                            Else
                                                                                ReturnValue = ""
                                                                            End If
                                                                        Else
                                                                            ReturnValue = ""
                                                                        End If
                                                                    Else
                                                                        ReturnValue = ""
                                                                    End If
                                                                Else
                                                                    ReturnValue = ""
                                                                End If
                                                            Else
                                                                ReturnValue = ""
                                                            End If
                                                        Else
                                                            ReturnValue = ""
                                                        End If
                                                    End If
                                                Else
                                                    ' Reached when the Sender line has no "@"; the
                                                    ' search is already over, so the function returns an
                                                    ' empty string.
                                                    ReturnValue = ""
                                                End If
                                            End If
                                        End If

                                    Else
                                        ' An empty line ends the header block; from here on
                                        ' nothing is examined, and the value found so far, if any,
                                        ' is what the function returns.
                                        EmptyRowsFound = True
                                    End If
                                Else
                                    EmptyRowsFound = True
                                End If
                            End If
                        Next
                    Else
                        ReturnValue = ""
                    End If
                Else
                    ReturnValue = ""
                End If
            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        ' Holds either the address from the first Sender line or an empty string; on the success
        ' paths no later line overwrites it, because the flags stop the loop.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Works exactly like the Sender extraction above, but looks for the first line starting with
    ''' "x-sender:" in any case, using a nine-character prefix. Each function reads the message
    ''' independently: a Sender line does not end this search, and an X-Sender line does not end the
    ''' Sender search. The result is the lowercased address, or an empty string when the header is
    ''' missing, has no "@" or does not fit either form.
    ''' </summary>
    Public Shared Function GetXSenderEmailAddressFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        Dim ReturnValue As String = ""

        If ReceivedEMLFileString <> Nothing Then
            If ReceivedEMLFileString <> "" Then
                ' The CRLF requirement means that even a string holding a single header line needs
                ' at least one line break to be accepted.
                If ReceivedEMLFileString.IndexOf(Microsoft.VisualBasic.vbCrLf) <> -1 Then
                    ' Each CRLF leaves an LF at the front of the next piece; the cleanup loop
                    ' below removes it, so every header name starts in the first column again.
                    Dim SplittedArray() As String = ReceivedEMLFileString.Split(Microsoft.VisualBasic.Chr(13))
                    Dim ArrLoop As Integer = 0

                    If SplittedArray.Length > 0 Then

                        'Test and correct nothing
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            ' Replaces null entries so the Replace calls below never receive
                            ' Nothing.
                            If SplittedArray(ArrLoop) = Nothing Then
                                SplittedArray(ArrLoop) = ""
                            End If
                        Next

                        'Clean up CHR(10) CHR(13)
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            ' After these three replacements the blank separator line becomes "",
                            ' which stops the scan below at the end of the header block.
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), vbCrLf, "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(13), "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(10), "")
                        Next

                        'Recherche de l'adresse de l'expediteur
                        Dim EndOfHeadersFound As Boolean = False
                        ' The first "x-sender:" line or the first empty line ends the scan; after
                        ' either one every iteration is skipped.
                        Dim EmptyRowsFound As Boolean = False
                        For ArrLoop = 0 To (SplittedArray.Length - 1)

                            If EndOfHeadersFound = False And EmptyRowsFound = False Then

                                If SplittedArray(ArrLoop) <> Nothing Then
                                    If SplittedArray(ArrLoop) <> "" Then

                                        ' The length must exceed 9 so that Substring(0, 9) cannot
                                        ' fail; a line of just "X-Sender:" is skipped and the
                                        ' search continues to the next line.
                                        If SplittedArray(ArrLoop).Length > 9 Then
                                            If SplittedArray(ArrLoop).Substring(0, 9).ToLower = "x-sender:" Then
                                                EndOfHeadersFound = True
                                                ' Without "@" the search ends here with an empty
                                                ' result, since EndOfHeadersFound is already set.
                                                If SplittedArray(ArrLoop).ToLower.IndexOf("@") <> -1 Then
                                                    ' Both brackets must appear somewhere on the line
                                                    ' for the angle-bracket form; otherwise the
                                                    ' bare-address branch below handles the line.
                                                    If SplittedArray(ArrLoop).ToLower.IndexOf("<") <> -1 And SplittedArray(ArrLoop).ToLower.IndexOf(">") <> -1 Then
                                                        'Occurence au format "X-Sender: FirstName LastName <firstname.lastname@domain.com>"

                                                        If SplittedArray(ArrLoop).Trim.ToLower.Substring((SplittedArray(ArrLoop).Trim.ToLower.Length - 1), 1) = ">" Then
                                                            Dim InEmailAddressString As String = ""

                                                            'Extract What is between "<" ending ">"
                                                            Try
                                                                InEmailAddressString = SplittedArray(ArrLoop).Substring(SplittedArray(ArrLoop).IndexOf("<"), (SplittedArray(ArrLoop).Length - SplittedArray(ArrLoop).IndexOf("<"))).ToLower
                                                            Catch ex As Exception
                                                                ' A failed Substring leaves an empty candidate,
                                                                ' which the following checks turn into an empty
                                                                ' result.
                                                                InEmailAddressString = ""
                                                            End Try

                                                            If InEmailAddressString <> Nothing Then
                                                                If InEmailAddressString <> "" Then
                                                                    ' At least 8 characters, brackets included, are
                                                                    ' required before the brackets are removed.
                                                                    InEmailAddressString = InEmailAddressString.Trim.ToLower
                                                                    'Remove any include ">" "<" (Check minimum character requirement, Check each minimum character)
                                                                    If InEmailAddressString.Length >= 8 Then

                                                                        'Remove any leading "<"
                                                                        If InEmailAddressString.Substring(0, 1) = "<" Then
                                                                            ' The candidate begins at the first "<", so this
                                                                            ' drops that opening bracket.
                                                                            InEmailAddressString = InEmailAddressString.Substring(1, (InEmailAddressString.Length - 1))

                                                                            'Remove any endiing ">"
                                                                            If InEmailAddressString.Substring((InEmailAddressString.Length - 1), 1) = ">" Then
                                                                                ' The line was already checked to end with ">", so
                                                                                ' this removes the closing bracket and nothing else.
                                                                                InEmailAddressString = InEmailAddressString.Substring(0, (InEmailAddressString.Length - 1))

                                                                                'Test remaining string
                                                                                InEmailAddressString = InEmailAddressString.Trim

                                                                                ' At least 6 characters must remain between the
                                                                                ' brackets once they are removed and the text is
                                                                                ' trimmed.
                                                                                If InEmailAddressString <> Nothing Then
                                                                                    If InEmailAddressString <> "" Then
                                                                                        If InEmailAddressString.Length >= 6 Then
                                                                                            ReturnValue = InEmailAddressString.ToLower
                                                                                        Else
                                                                                            ReturnValue = ""
                                                                                        End If
                                                                                    Else
                                                                                        ReturnValue = ""
                                                                                    End If
                                                                                Else
                                                                                    ReturnValue = ""
                                                                                End If
                                                                            Else
                                                                                ReturnValue = ""
                                                                            End If
                                                                        Else
                                                                            ReturnValue = ""
                                                                        End If
                                                                    Else
                                                                        ReturnValue = ""
                                                                    End If
                                                                Else
                                                                    ReturnValue = ""
                                                                End If
                                                            Else
                                                                ReturnValue = ""
                                                            End If
                                                        Else
                                                            ' Brackets present but a line that does not end with
                                                            ' ">", for example when a comment follows the
                                                            ' address, gives an empty result.
                                                            ReturnValue = ""
                                                        End If
                                                    Else
                                                        'Occurence au format "X-Sender: firstname.lastname@domain.com"
                                                        Dim InEmailAddressString As String = ""

                                                        If SplittedArray(ArrLoop).Substring(0, 9).ToLower = "x-sender:" Then
                                                            EndOfHeadersFound = True
                                                            InEmailAddressString = SplittedArray(ArrLoop).Substring(9, (SplittedArray(ArrLoop).Length - 9)).ToLower

                                                            If InEmailAddressString <> Nothing Then
                                                                If InEmailAddressString <> "" Then

                                                                    InEmailAddressString = InEmailAddressString.Trim.ToLower

                                                                    'Remove any Chr(9) Tabulation (Check minimum character requirement, Check each minimum character)
                                                                    If InEmailAddressString.Length >= 6 Then
                                                                        ' Tabs and quotes are turned into spaces so that
                                                                        ' they disappear in the trim or collapse into single
                                                                        ' spaces.
                                                                        InEmailAddressString = Replace(InEmailAddressString, Microsoft.VisualBasic.Chr(9), " ")
                                                                        InEmailAddressString = Replace(InEmailAddressString, """", " ")
                                                                        Dim AutoCleanCounter As Integer = 0
                                                                        Dim AutoCleanMaxCounter As Integer = 0
                                                                        ' The number of passes grows with the length of the
                                                                        ' text, so even a long run of spaces ends up as one.
                                                                        AutoCleanMaxCounter = (InEmailAddressString.Length + 5)
                                                                        For AutoCleanCounter = 0 To AutoCleanMaxCounter
                                                                            InEmailAddressString = Replace(InEmailAddressString, "  ", " ")
                                                                        Next
                                                                        ' Drops one leading space, for example one produced
                                                                        ' from a leading quote; the Trim below also removes
                                                                        ' any that remain.
                                                                        If InEmailAddressString.Substring(0, 1).ToLower = " " Then
                                                                            InEmailAddressString = InEmailAddressString.Substring(1, (InEmailAddressString.Length - 1))
                                                                        End If

                                                                        InEmailAddressString = InEmailAddressString.Trim

                                                                        If InEmailAddressString <> Nothing Then
                                                                            If InEmailAddressString <> "" Then
                                                                                If InEmailAddressString.Length >= 6 Then
                                                                                    ' A value of at least 6 characters is returned in
                                                                                    ' lower case; any words other than the address stay
                                                                                    ' in it.
                                                                                    ReturnValue = InEmailAddressString.ToLower
                                                                                Else
                                                                                    ReturnValue = ""
                                                                                End If
                                                                            Else
                                                                                ReturnValue = ""
                                                                            End If
                                                                        Else
                                                                            ReturnValue = ""
                                                                        End If
                                                                    Else
                                                                        ReturnValue = ""
                                                                    End If
                                                                Else
                                                                    ReturnValue = ""
                                                                End If
                                                            Else
                                                                ReturnValue = ""
                                                            End If
                                                        Else
                                                            ReturnValue = ""
                                                        End If
                                                    End If
                                                Else
                                                    ' An X-Sender line without "@" ends the search with
                                                    ' an empty string.
                                                    ReturnValue = ""
                                                End If
                                            End If
                                        End If

                                    Else
                                        ' The blank line after the headers stops the search; an
                                        ' X-Sender line in the body is never read.
                                        EmptyRowsFound = True
                                    End If
                                Else
                                    EmptyRowsFound = True
                                End If
                            End If
                        Next
                    Else
                        ReturnValue = ""
                    End If
                Else
                    ReturnValue = ""
                End If
            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns every line from the start of the message up to, but not including, the first empty
    ''' line, joined with CRLF and with no trailing line break. Folded continuation lines stay
    ''' separate, keeping their leading whitespace. A lone LF inside a line is deleted rather than
    ''' treated as a break. A message whose first line is already empty gives an empty string.
    ''' </summary>
    Public Shared Function GetCompleteHeadersBlockFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        Dim ReturnValue As String = ""

        If ReceivedEMLFileString <> Nothing Then
            If ReceivedEMLFileString <> "" Then
                ' Input without any CRLF gives an empty string, even when it contains headers
                ' separated by other line endings.
                If ReceivedEMLFileString.IndexOf(Microsoft.VisualBasic.vbCrLf) <> -1 Then
                    ' Splitting at CR and then removing LF below rebuilds each line without its
                    ' line ending, ready to be rejoined with CRLF.
                    Dim SplittedArray() As String = ReceivedEMLFileString.Split(Microsoft.VisualBasic.Chr(13))
                    Dim ArrLoop As Integer = 0

                    If SplittedArray.Length > 0 Then

                        'Test and correct nothing
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            If SplittedArray(ArrLoop) = Nothing Then
                                SplittedArray(ArrLoop) = ""
                            End If
                        Next

                        'Clean up CHR(10) CHR(13)
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), vbCrLf, "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(13), "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(10), "")
                        Next

                        ' A single flag is enough here because there is no target header: every
                        ' line is collected until the first empty one.
                        Dim EmptyRowsFound As Boolean = False
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            If EmptyRowsFound = False Then

                                If SplittedArray(ArrLoop) <> Nothing Then
                                    If SplittedArray(ArrLoop) <> "" Then
                                        ' The first line is taken as it is so that the result does
                                        ' not begin with CRLF. For the lines "From: a", "To: b",
                                        ' "" the result is "From: a" & vbCrLf & "To: b".
                                        If ReturnValue = "" Then
                                            ReturnValue = SplittedArray(ArrLoop)
                                        Else
                                            ReturnValue = ReturnValue & vbCrLf & SplittedArray(ArrLoop)
                                        End If
                                    Else
                                        ' The first empty line ends collection, so the body and
                                        ' any nested part headers are left out.
                                        EmptyRowsFound = True
                                    End If
                                Else
                                    EmptyRowsFound = True
                                End If
                            End If
                        Next
                    Else
                        ReturnValue = ""
                    End If
                Else
                    ReturnValue = ""
                End If
            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns the MIME type from the first Content-Type header of the top-level header block,
    ''' lowercased and without parameters, or an empty string. For "Content-Type: Multipart/Mixed;
    ''' boundary=\"XYZ\"" the result is "multipart/mixed". Content-Type headers inside MIME parts
    ''' come after the blank line and are never read.
    ''' </summary>
    Public Shared Function GetPrimaryContentTypeFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        Dim ReturnValue As String = ""

        If ReceivedEMLFileString <> Nothing Then
            If ReceivedEMLFileString <> "" Then
                ' Input without CRLF gives an empty string; the lines are then prepared in the
                ' same way as in the other functions here.
                If ReceivedEMLFileString.IndexOf(Microsoft.VisualBasic.vbCrLf) <> -1 Then
                    Dim SplittedArray() As String = ReceivedEMLFileString.Split(Microsoft.VisualBasic.Chr(13))
                    Dim ArrLoop As Integer = 0

                    If SplittedArray.Length > 0 Then

                        'Test and correct nothing
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            If SplittedArray(ArrLoop) = Nothing Then
                                SplittedArray(ArrLoop) = ""
                            End If
                        Next

                        'Clean up CHR(10) CHR(13)
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), vbCrLf, "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(13), "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(10), "")
                        Next

                        ' EndOfHeadersFound is set at the first Content-Type line even when its
                        ' value is unusable, so a later Content-Type header is never considered.
                        Dim EndOfHeadersFound As Boolean = False
                        Dim EmptyRowsFound As Boolean = False
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            If EndOfHeadersFound = False And EmptyRowsFound = False Then

                                If SplittedArray(ArrLoop) <> Nothing Then
                                    If SplittedArray(ArrLoop) <> "" Then

                                        ' The length must exceed 13 so that Substring(0, 13)
                                        ' cannot fail; a line of exactly "Content-Type:" is
                                        ' skipped and the search goes on.
                                        If SplittedArray(ArrLoop).Length > 13 Then
                                            ' The match ignores case but needs the header name in
                                            ' the first column; an indented continuation line
                                            ' never matches.
                                            If SplittedArray(ArrLoop).Substring(0, 13).ToLower = "content-type:" Then

                                                'ContentType START: Occurence au format Content-Type: MIMETYPE; Frontiere de fin
                                                EndOfHeadersFound = True

                                                ' The search is already over at this point, so a
                                                ' value that reduces to nothing still gives an empty
                                                ' result instead of moving on to another header.
                                                Dim ContentTypeString As String = ""

                                                ' Takes the text after the colon in lower case and
                                                ' without outer spaces, so "Content-Type:text/plain"
                                                ' works as well as "Content-Type:  Text/Plain".
                                                ContentTypeString = SplittedArray(ArrLoop).Substring(13, (SplittedArray(ArrLoop).Length - 13)).ToLower.Trim

                                                If ContentTypeString.IndexOf(";") <> -1 Then
                                                    ' Cutting at the first ";" drops parameters such as
                                                    ' charset or boundary: "multipart/mixed;
                                                    ' boundary=\"xyz\"" becomes "multipart/mixed".
                                                    ContentTypeString = ContentTypeString.Substring(0, (ContentTypeString.IndexOf(";")))
                                                End If
                                                If ContentTypeString.IndexOf(" ") <> -1 Then
                                                    ' Cutting at the first space handles a value with no
                                                    ' semicolon, such as "text/plain charset=x", which
                                                    ' becomes "text/plain".
                                                    ContentTypeString = ContentTypeString.Substring(0, (ContentTypeString.IndexOf(" ")))
                                                End If

                                                If ContentTypeString.IndexOf(";") <> -1 Then
                                                    ContentTypeString = ContentTypeString.Substring(0, (ContentTypeString.IndexOf(";")))
                                                End If
                                                If ContentTypeString.IndexOf(" ") <> -1 Then
                                                    ContentTypeString = ContentTypeString.Substring(0, (ContentTypeString.IndexOf(" ")))
                                                End If

                                                ' A value that is empty after cutting, as in
                                                ' "Content-Type: ;", gives an empty string.
                                                If ContentTypeString <> Nothing Then
                                                    If ContentTypeString <> "" Then
                                                        ReturnValue = ContentTypeString
                                                    Else
                                                        ReturnValue = ""
                                                    End If
                                                Else
                                                    ReturnValue = ""
                                                End If

                                                'ContentType FINISH: Occurence au format Content-Type: MIMETYPE; Frontiere de fin

                                            End If
                                        End If

                                    Else
                                        EmptyRowsFound = True
                                    End If
                                Else
                                    EmptyRowsFound = True
                                End If
                            End If
                        Next
                    Else
                        ReturnValue = ""
                    End If
                Else
                    ReturnValue = ""
                End If
            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Looks only at the very first line of the message and returns the bracketed IP address from
    ''' it when that line matches one narrow shape: it starts with "received: from", contains "with
    ''' microsoft smtpsvc", ends with ";", has 9 or 11 space-separated words, and its fourth word is
    ''' "([address])". Any other first line gives an empty string.
    ''' </summary>
    Public Shared Function GetReceivedFromIPAddressFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        Dim ReturnValue As String = ""

        If ReceivedEMLFileString <> Nothing Then
            If ReceivedEMLFileString <> "" Then
                If ReceivedEMLFileString.IndexOf(Microsoft.VisualBasic.vbCrLf) <> -1 Then
                    ' The input must contain a CRLF, so the array has at least two pieces and
                    ' index 0 below always exists.
                    Dim SplittedArray() As String = ReceivedEMLFileString.Split(Microsoft.VisualBasic.Chr(13))
                    Dim ArrLoop As Integer = 0

                    If SplittedArray.Length > 0 Then

                        'Test and correct nothing
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            If SplittedArray(ArrLoop) = Nothing Then
                                SplittedArray(ArrLoop) = ""
                            End If
                        Next

                        'Clean up CHR(10) CHR(13)
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), vbCrLf, "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(13), "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(10), "")
                        Next

                        ' Only this first line is examined, so a Received header placed lower
                        ' down, or a first line folded onto the next line before its ";", is not
                        ' used.
                        If SplittedArray(0) <> Nothing Then
                            If SplittedArray(0) <> "" Then
                                ' The length must exceed 14 so that Substring(0, 14) cannot fail
                                ' on the prefix test below.
                                If SplittedArray(0).Length > 14 Then
                                    ' The prefix test ignores case and needs exactly one space
                                    ' between "received:" and "from".
                                    If SplittedArray(0).Substring(0, 14).ToLower = "received: from" Then
                                        ' The marker text is searched anywhere on the lowercased
                                        ' line, so its case in the message does not matter.
                                        If SplittedArray(0).ToLower.IndexOf("with microsoft smtpsvc") <> -1 Then
                                            ' The line is not trimmed first, so a trailing space
                                            ' after ";" makes this test fail and the result empty.
                                            If SplittedArray(0).Substring((SplittedArray(0).Length - 1), 1) = ";" Then
                                                ' Splitting on single spaces means two spaces in a
                                                ' row create an empty word and change the count
                                                ' checked below.
                                                Dim SpaceSplittedArray() As String = SplittedArray(0).Split(" ".ToCharArray())

                                                If SpaceSplittedArray.Length = 9 Or SpaceSplittedArray.Length = 11 Then

                                                    'Microsoft Exchange Explicit Proxy Internal IP Address 
                                                    If SpaceSplittedArray(3) <> Nothing Then
                                                        If SpaceSplittedArray(3) <> "" Then
                                                            If SpaceSplittedArray(3).Length > 9 Then
                                                                If SpaceSplittedArray(3).Substring(0, 2) = "([" Then
                                                                    SpaceSplittedArray(3) = SpaceSplittedArray(3).Substring(2, (SpaceSplittedArray(3).Length - 2))
                                                                    If SpaceSplittedArray(3).Substring((SpaceSplittedArray(3).Length - 1), 1) = ")" Then
                                                                        SpaceSplittedArray(3) = SpaceSplittedArray(3).Substring(0, (SpaceSplittedArray(3).Length - 1))
                                                                    End If
                                                                    If SpaceSplittedArray(3).Substring((SpaceSplittedArray(3).Length - 1), 1) = "]" Then
                                                                        SpaceSplittedArray(3) = SpaceSplittedArray(3).Substring(0, (SpaceSplittedArray(3).Length - 1))
                                                                        If SpaceSplittedArray(3) <> Nothing Then
                                                                            If SpaceSplittedArray(3) <> "" Then
                                                                                ' Only a value accepted by IsIPAddressValid is
                                                                                ' returned; otherwise the result is an empty string.
                                                                                If IsIPAddressValid(SpaceSplittedArray(3)) Then
                                                                                    ReturnValue = SpaceSplittedArray(3)
                                                                                Else
                                                                                    ReturnValue = ""
                                                                                End If
                                                                            Else
                                                                                ReturnValue = ""
                                                                            End If
                                                                        Else
                                                                            ReturnValue = ""
                                                                        End If
                                                                    Else
                                                                        ReturnValue = ""
                                                                    End If
                                                                Else
                                                                    ReturnValue = ""
                                                                End If
                                                            Else
                                                                ReturnValue = ""
                                                            End If
                                                        Else
                                                            ReturnValue = ""
                                                        End If
                                                    Else
                                                        ReturnValue = ""
                                                    End If
                                                Else
                                                    ReturnValue = ""
                                                End If
                                            Else
                                                ReturnValue = ""
                                            End If
                                        Else
                                            ReturnValue = ""
                                        End If
                                    Else
                                        ReturnValue = ""
                                    End If
                                Else
                                    ReturnValue = ""
                                End If
                            Else
                                ReturnValue = ""
                            End If
                        Else
                            ReturnValue = ""
                        End If
                    Else
                        ReturnValue = ""
                    End If
                Else
                    ReturnValue = ""
                End If
            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns True when the header block contains a line longer than seven characters whose first
    ''' seven characters are "sender:" in any case, and False otherwise. It applies the same prefix
    ''' and length test as the Sender extraction above. A True here together with an empty address
    ''' from that function therefore means the header exists but its value could not be read.
    ''' </summary>
    Public Shared Function IsThereASenderHeaderInCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As Boolean

        Dim ReturnValue As Boolean = False

        If ReceivedEMLFileString <> Nothing Then
            If ReceivedEMLFileString <> "" Then
                ' Input without CRLF returns False, matching the Sender extraction, which also
                ' returns nothing for such text.
                If ReceivedEMLFileString.IndexOf(Microsoft.VisualBasic.vbCrLf) <> -1 Then
                    Dim SplittedArray() As String = ReceivedEMLFileString.Split(Microsoft.VisualBasic.Chr(13))
                    Dim ArrLoop As Integer = 0

                    If SplittedArray.Length > 0 Then

                        'Test and correct nothing
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            If SplittedArray(ArrLoop) = Nothing Then
                                SplittedArray(ArrLoop) = ""
                            End If
                        Next

                        'Clean up CHR(10) CHR(13)
                        For ArrLoop = 0 To (SplittedArray.Length - 1)
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), vbCrLf, "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(13), "")
                            SplittedArray(ArrLoop) = Replace(SplittedArray(ArrLoop), Microsoft.VisualBasic.Chr(10), "")
                        Next

                        'Recherche de l'adresse de l'expediteur
                        Dim EndOfHeadersFound As Boolean = False
                        Dim EmptyRowsFound As Boolean = False
                        ' The loop looks only at lines before the first empty one, so a "Sender:"
                        ' line in the message body is not counted.
                        For ArrLoop = 0 To (SplittedArray.Length - 1)

                            If EndOfHeadersFound = False And EmptyRowsFound = False Then

                                If SplittedArray(ArrLoop) <> Nothing Then
                                    If SplittedArray(ArrLoop) <> "" Then

                                        ' A line of exactly "Sender:" is not long enough, so it
                                        ' does not count as a Sender header.
                                        If SplittedArray(ArrLoop).Length > 7 Then
                                            ' "X-Sender:" lines do not match, because their first
                                            ' seven characters are "x-sende".
                                            If SplittedArray(ArrLoop).Substring(0, 7).ToLower = "sender:" Then
                                                EndOfHeadersFound = True
                                                ' The first match sets the result and stops the
                                                ' search; later lines cannot reset it to False.
                                                ReturnValue = True
                                            End If
                                        End If

                                    Else
                                        ' The blank line ending the headers stops the search with
                                        ' False if no Sender line came before it.
                                        EmptyRowsFound = True
                                    End If
                                Else
                                    EmptyRowsFound = True
                                End If
                            End If
                        Next
                    Else
                        ReturnValue = False
                    End If
                Else
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ReturnValue = False
        End If

        ' False covers null or empty input, input without CRLF, and a header block with no
        ' matching line.
        Return ReturnValue

    End Function

End Class
