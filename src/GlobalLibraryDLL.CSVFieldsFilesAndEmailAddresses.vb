' Shared helpers that parse one CSV record, check a domain name, copy a file into a directory,
' delete a directory's files and pull addresses out of email text. The two CSV functions run the
' same scan. The record is wrapped in commas and split into raw fields, with quoted fields closed
' by counting quote parity. Outer quotes and doubled quotes are then removed and the sentinel
' entries dropped; one function returns a field by index, the other the field count. The file and
' address helpers depend on validation and existence checks of the same class, such as
' IsEmailAddressValid, IsFilePathValid and DoesFileExistAtFullServerFilePath. Each guard that
' fails makes its function return "", 0 or False.
Imports System.IO

Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' Returns the zero-based field at ReceivedCSVFieldPointer from one CSV record, with outer
    ''' quotes removed and doubled quotes undoubled. For the record a,"b,c",d index 0 gives a, index
    ''' 1 gives b,c and index 3 gives "". A failed guard, an index past the last field, or a record
    ''' flagged as incomplete all give "". Fields are not trimmed, so in "a, b" field 1 is " b".
    ''' </summary>
    Public Shared Function GetCSVRecordField_A_ForCSVRecord_B(ByVal ReceivedCSVFieldPointer As Integer, ByVal ReceivedCSVRecordString As String) As String

        Dim ReturningString As String = ""
        ' Set when the parse meets a quote that never closes, or an unquoted field holding CR LF.
        ' Either case makes the whole record count as unusable, so the result is "" for any index.
        Dim CSVRecordEndsInMultipleFieldsFormat As Boolean = False

        If IsDBNull(ReceivedCSVFieldPointer) = False Then

            If IsNumeric(ReceivedCSVFieldPointer) = True Then

                ' A negative index falls through to the empty result; the upper bound is only
                ' checked after parsing, against the field count.
                If ReceivedCSVFieldPointer >= 0 Then

                    ' In Visual Basic a string compared with Nothing equals the empty string, so
                    ' this test already turns away both Nothing and "".
                    If ReceivedCSVRecordString <> Nothing Then

                        If ReceivedCSVRecordString <> "" Then

                            ' Only the whole record is trimmed. Spaces inside or around individual
                            ' fields stay in the fields.
                            ReceivedCSVRecordString = ReceivedCSVRecordString.Trim

                            If ReceivedCSVRecordString <> Nothing Then

                                If ReceivedCSVRecordString <> "" Then

                                    ' One trailing comma is dropped before parsing, so "a,b,"
                                    ' gives two fields, not three with an empty last one. A record
                                    ' that is only "," becomes "" here, is wrapped as ",,", and
                                    ' ends up as one empty field.
                                    If ReceivedCSVRecordString.Substring(ReceivedCSVRecordString.Length - 1, 1) = "," Then ReceivedCSVRecordString = ReceivedCSVRecordString.Substring(0, ReceivedCSVRecordString.Length - 1)

                                    ' The leading comma makes the first parsed entry an empty
                                    ' sentinel, removed at the end. The trailing comma means every
                                    ' real field, including the last, ends at a comma, so the
                                    ' final field is cut like the others.
                                    Dim CSVRecordFormattedForParsing As String = "," & ReceivedCSVRecordString & ","
                                    Dim CSVFields As New ArrayList
                                    Dim FieldEndQuoteFoundCount As Integer
                                    Dim FoundFieldEndQuote As Boolean

                                    ' Each pass removes one field and its closing comma from the
                                    ' front of the remaining text until nothing is left.
                                    While CSVRecordFormattedForParsing <> ""

                                        ' A field that starts with a quote may hold commas, so it
                                        ' ends at the first quote-comma pair met while the quote
                                        ' count is even, not at the next comma.
                                        If CSVRecordFormattedForParsing.Substring(0, 1) = """" Then

                                            FoundFieldEndQuote = False

                                            FieldEndQuoteFoundCount = 0

                                            Dim CharacterCounter1 As Integer = 0
                                            ' FieldEndQuoteFoundCount flips between 1 and 0 on
                                            ' every quote. The opening quote sets it to 1, and
                                            ' each doubled quote inside the field flips it twice,
                                            ' so it only returns to 0 on the closing quote. For
                                            ' "x""y", the pair at "" is seen with the count at 0
                                            ' but is not quote-comma, and the closing quote brings
                                            ' it back to 0 with a comma after it.
                                            For CharacterCounter1 = 0 To CSVRecordFormattedForParsing.Length - 1

                                                If CSVRecordFormattedForParsing.Substring(CharacterCounter1, 1) = """" Then

                                                    If FieldEndQuoteFoundCount = 0 Then
                                                        FieldEndQuoteFoundCount = 1
                                                    Else
                                                        FieldEndQuoteFoundCount = 0
                                                    End If

                                                End If

                                                If FoundFieldEndQuote = False AndAlso CSVRecordFormattedForParsing.IndexOf(",") <> -1 Then

                                                    ' Before the last two characters, a quote-comma pair
                                                    ' closes the field only at even parity. With the
                                                    ' remaining text "x,y",z, (8 characters) the closing
                                                    ' quote is at index 4, so the field "x,y" (5
                                                    ' characters with quotes) is taken.
                                                    If CharacterCounter1 < CSVRecordFormattedForParsing.Length - 2 Then

                                                        If FieldEndQuoteFoundCount = 0 AndAlso CSVRecordFormattedForParsing.Substring(CharacterCounter1, 2) = """," Then
                                                            CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CharacterCounter1 + 1))
                                                            FoundFieldEndQuote = True
                                                        End If

                                                    ElseIf CharacterCounter1 < CSVRecordFormattedForParsing.Length - 1 Then

                                                        ' When the quote is the second-last character, the
                                                        ' following comma is the final sentinel, so the
                                                        ' field is taken without the parity test. For "ab",
                                                        ' (5 characters) index 3 lands here and the field
                                                        ' "ab" with its quotes is added.
                                                        If CSVRecordFormattedForParsing.Substring(CharacterCounter1, 2) = """," Then
                                                            CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CSVRecordFormattedForParsing.Length - 1))
                                                            FoundFieldEndQuote = True
                                                        End If

                                                    End If

                                                End If

                                            Next

                                            ' A quote that is never closed leaves the rest of the text as one last field
                                            ' and makes the whole record yield an empty result.
                                            If FoundFieldEndQuote = False Then
                                                CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CSVRecordFormattedForParsing.Length - 1))
                                                CSVRecordEndsInMultipleFieldsFormat = True
                                            End If

                                            ' Cuts the field just added plus its closing comma
                                            ' from the front. When the field ran to the end, the
                                            ' start equals the length and the remainder becomes
                                            ' "".
                                            CSVRecordFormattedForParsing = CSVRecordFormattedForParsing.Substring(CSVFields.Item(CSVFields.Count - 1).Length + 1, (CSVRecordFormattedForParsing.Length - (CSVFields.Item(CSVFields.Count - 1).Length + 1)))

                                        Else

                                            ' Unquoted fields run up to the next comma. The
                                            ' trailing sentinel comma means the no-comma branch is
                                            ' reached only if the remaining text has no comma at
                                            ' all.
                                            If CSVRecordFormattedForParsing.IndexOf(",") <> -1 Then

                                                CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CSVRecordFormattedForParsing.IndexOf(",")))

                                                CSVRecordFormattedForParsing = CSVRecordFormattedForParsing.Substring(CSVRecordFormattedForParsing.IndexOf(",") + 1, _
                                                                                          CSVRecordFormattedForParsing.Length - (CSVRecordFormattedForParsing.IndexOf(",") + 1))

                                            Else

                                                CSVFields.Add(CSVRecordFormattedForParsing)

                                                CSVRecordFormattedForParsing = ""

                                            End If

                                            ' Only unquoted fields are tested for CR LF. A CR LF
                                            ' inside a quoted field is kept as data and does not
                                            ' flag the record.
                                            If CSVFields.Item(CSVFields.Count - 1).IndexOf(vbCrLf) <> -1 Then

                                                CSVRecordEndsInMultipleFieldsFormat = True

                                            End If

                                        End If

                                    End While

                                    ' This empty placeholder is the entry removed by
                                    ' RemoveAt(Count - 1) below, so the real last field survives
                                    ' that removal.
                                    CSVFields.Add("")

                                    Dim CSVFieldCounter1 As Integer = 0
                                    For CSVFieldCounter1 = 0 To CSVFields.Count - 1

                                        ' Strips one quote from each end of any field of two or
                                        ' more characters that both starts and ends with a quote.
                                        ' A field that is a single quote character is left as it
                                        ' is.
                                        If CSVFields.Item(CSVFieldCounter1).Length > 1 Then

                                            If CSVFields.Item(CSVFieldCounter1).SubString(0, 1) = """"c And CSVFields.Item(CSVFieldCounter1).SubString(CSVFields.Item(CSVFieldCounter1).Length - 1, 1) = """"c Then

                                                CSVFields.Item(CSVFieldCounter1) = CSVFields.Item(CSVFieldCounter1).SubString(1, CSVFields.Item(CSVFieldCounter1).Length - 2)

                                            End If

                                        End If

                                    Next

                                    ' After the outer quotes are gone, each doubled quote becomes
                                    ' one quote, so "a""b" ends as a"b.
                                    For CSVFieldCounter1 = 0 To CSVFields.Count - 1

                                        If CSVFields.Item(CSVFieldCounter1).ToString <> "" Then

                                            CSVFields.Item(CSVFieldCounter1) = Replace(CSVFields.Item(CSVFieldCounter1), """""", """")

                                        End If

                                    Next

                                    ' Removes the empty entry produced by the leading sentinel
                                    ' comma.
                                    CSVFields.RemoveAt(0)

                                    CSVFields.RemoveAt(CSVFields.Count - 1)

                                    If CSVRecordEndsInMultipleFieldsFormat = False Then

                                        ' Indexes at or beyond the field count give "", so a
                                        ' record with 3 fields returns "" for index 3.
                                        If ReceivedCSVFieldPointer < CSVFields.Count Then

                                            ReturningString = CSVFields.Item(ReceivedCSVFieldPointer)

                                        Else

                                            ReturningString = ""

                                        End If

                                    Else

                                        ReturningString = ""

                                    End If

                                Else

                                    ReturningString = ""

                                End If

                            Else

                                ReturningString = ""

                            End If

                        Else

                            ReturningString = ""

                        End If

                    Else

                        ReturningString = ""

                    End If

                Else

                    ReturningString = ""

                End If

            Else

                ReturningString = ""

            End If

        Else

            ReturningString = ""

        End If

        GetCSVRecordField_A_ForCSVRecord_B = ReturningString

    End Function

    ''' <summary>
    ''' Counts the fields of one CSV record with exactly the same parse as
    ''' GetCSVRecordField_A_ForCSVRecord_B, so the count always matches the indexes that function
    ''' accepts. For a,"b,c",d the result is 3. Nothing, blank text, an unclosed quote, or CR LF in
    ''' an unquoted field give 0.
    ''' </summary>
    Public Shared Function GetCSVRecordFieldCountForCSVRecord(ByVal ReceivedCSVRecordString As String) As Integer

        Dim ReturningInteger As Integer = 0
        Dim CSVRecordEndsInMultipleFieldsFormat As Boolean = False

        If ReceivedCSVRecordString <> Nothing Then

            If ReceivedCSVRecordString <> "" Then

                ReceivedCSVRecordString = ReceivedCSVRecordString.Trim

                If ReceivedCSVRecordString <> Nothing Then

                    If ReceivedCSVRecordString <> "" Then

                        ' One trailing comma is not counted as an extra empty field: "a,b," counts
                        ' 2, while "a,,b" counts 3.
                        If ReceivedCSVRecordString.Substring(ReceivedCSVRecordString.Length - 1, 1) = "," Then ReceivedCSVRecordString = ReceivedCSVRecordString.Substring(0, ReceivedCSVRecordString.Length - 1)

                        ' The wrapping commas produce a leading empty sentinel and make the last
                        ' field end at a comma; the sentinel is removed before counting.
                        Dim CSVRecordFormattedForParsing As String = "," & ReceivedCSVRecordString & ","
                        Dim CSVFields As New ArrayList
                        Dim FieldEndQuoteFoundCount As Integer
                        Dim FoundFieldEndQuote As Boolean

                        ' Each pass consumes one field and its closing comma; quoted fields close
                        ' at a quote-comma pair at even quote parity, unquoted fields at the next
                        ' comma.
                        While CSVRecordFormattedForParsing <> ""

                            If CSVRecordFormattedForParsing.Substring(0, 1) = """" Then

                                FoundFieldEndQuote = False

                                FieldEndQuoteFoundCount = 0

                                Dim CharacterCounter1 As Integer = 0
                                For CharacterCounter1 = 0 To CSVRecordFormattedForParsing.Length - 1

                                    If CSVRecordFormattedForParsing.Substring(CharacterCounter1, 1) = """" Then

                                        If FieldEndQuoteFoundCount = 0 Then
                                            FieldEndQuoteFoundCount = 1
                                        Else
                                            FieldEndQuoteFoundCount = 0
                                        End If

                                    End If

                                    If FoundFieldEndQuote = False AndAlso CSVRecordFormattedForParsing.IndexOf(",") <> -1 Then

                                        If CharacterCounter1 < CSVRecordFormattedForParsing.Length - 2 Then

                                            If FieldEndQuoteFoundCount = 0 AndAlso CSVRecordFormattedForParsing.Substring(CharacterCounter1, 2) = """," Then
                                                CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CharacterCounter1 + 1))
                                                FoundFieldEndQuote = True
                                            End If

                                        ElseIf CharacterCounter1 < CSVRecordFormattedForParsing.Length - 1 Then

                                            If CSVRecordFormattedForParsing.Substring(CharacterCounter1, 2) = """," Then
                                                CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CSVRecordFormattedForParsing.Length - 1))
                                                FoundFieldEndQuote = True
                                            End If

                                        End If

                                    End If

                                Next

                                ' A quote that is never closed leaves the rest of the text as one last field
                                ' and makes the count 0, as for a broken record.
                                If FoundFieldEndQuote = False Then
                                    CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CSVRecordFormattedForParsing.Length - 1))
                                    CSVRecordEndsInMultipleFieldsFormat = True
                                End If

                                CSVRecordFormattedForParsing = CSVRecordFormattedForParsing.Substring(CSVFields.Item(CSVFields.Count - 1).Length + 1, (CSVRecordFormattedForParsing.Length - (CSVFields.Item(CSVFields.Count - 1).Length + 1)))

                            Else

                                If CSVRecordFormattedForParsing.IndexOf(",") <> -1 Then

                                    CSVFields.Add(CSVRecordFormattedForParsing.Substring(0, CSVRecordFormattedForParsing.IndexOf(",")))

                                    CSVRecordFormattedForParsing = CSVRecordFormattedForParsing.Substring(CSVRecordFormattedForParsing.IndexOf(",") + 1, _
                                                                              CSVRecordFormattedForParsing.Length - (CSVRecordFormattedForParsing.IndexOf(",") + 1))

                                Else

                                    CSVFields.Add(CSVRecordFormattedForParsing)

                                    CSVRecordFormattedForParsing = ""

                                End If

                                ' CR LF in an unquoted field marks the record as incomplete and
                                ' forces a count of 0; quoted fields are not tested.
                                If CSVFields.Item(CSVFields.Count - 1).IndexOf(vbCrLf) <> -1 Then

                                    CSVRecordEndsInMultipleFieldsFormat = True

                                End If

                            End If

                        End While

                        ' Placeholder taken off again by RemoveAt(Count - 1), so the sentinel at
                        ' the front is the only parsed entry removed before counting.
                        CSVFields.Add("")

                        Dim CSVFieldCounter1 As Integer = 0
                        For CSVFieldCounter1 = 0 To CSVFields.Count - 1

                            If CSVFields.Item(CSVFieldCounter1).Length > 1 Then

                                If CSVFields.Item(CSVFieldCounter1).SubString(0, 1) = """"c And CSVFields.Item(CSVFieldCounter1).SubString(CSVFields.Item(CSVFieldCounter1).Length - 1, 1) = """"c Then

                                    CSVFields.Item(CSVFieldCounter1) = CSVFields.Item(CSVFieldCounter1).SubString(1, CSVFields.Item(CSVFieldCounter1).Length - 2)

                                End If

                            End If

                        Next

                        For CSVFieldCounter1 = 0 To CSVFields.Count - 1

                            If CSVFields.Item(CSVFieldCounter1).ToString <> "" Then

                                CSVFields.Item(CSVFieldCounter1) = Replace(CSVFields.Item(CSVFieldCounter1), """""", """")

                            End If

                        Next

                        CSVFields.RemoveAt(0)

                        CSVFields.RemoveAt(CSVFields.Count - 1)

                        ' The count is the number of fields left after the two sentinel entries
                        ' are removed, unless the record was flagged, in which case it is 0.
                        If CSVRecordEndsInMultipleFieldsFormat = False Then

                            ReturningInteger = CSVFields.Count

                        Else

                            ReturningInteger = 0

                        End If

                    Else

                        ReturningInteger = 0

                    End If

                Else

                    ReturningInteger = 0

                End If

            Else

                ReturningInteger = 0

            End If

        Else

            ReturningInteger = 0

        End If

        GetCSVRecordFieldCountForCSVRecord = ReturningInteger

    End Function

    ''' <summary>
    ''' Checks a domain by building the address x@ plus the domain and passing it to
    ''' IsEmailAddressValid, so the domain is held to exactly the domain rules of that function.
    ''' Nothing or "" gives False.
    ''' </summary>
    Public Shared Function IsDomainNameValid(ByVal ReceivedDomainName As String) As Boolean

        Dim ReturningBoolean As Boolean = True

        If ReceivedDomainName <> Nothing Then

            If ReceivedDomainName <> "" Then

                ' The fixed local part x is needed because the address check needs something
                ' before the @.
                If IsEmailAddressValid("x" & "@" & ReceivedDomainName) = True Then

                    ReturningBoolean = True

                Else

                    ReturningBoolean = False

                End If

            Else

                ReturningBoolean = False

            End If

        Else

            ReturningBoolean = False

        End If

        IsDomainNameValid = ReturningBoolean

    End Function

    ''' <summary>
    ''' Copies a file into an existing directory under the same file name, and returns True only if
    ''' File.Copy completes. A file already present at the target name is not overwritten; the
    ''' function returns False instead. The second argument is a directory path, not a file path.
    ''' </summary>
    Public Shared Function CopyFileAtFullServerFilePath_A_To_FullServerFilePath_B(ByVal ReceivedSourceFullServerFilePath As String, ByVal ReceivedTargetFullServerFilePath As String) As Boolean

        Dim ReturningBoolean As Boolean = False

        If ReceivedSourceFullServerFilePath <> Nothing Then

            If ReceivedSourceFullServerFilePath <> "" Then

                If IsFilePathValid(ReceivedSourceFullServerFilePath) = True Then

                    If DoesFileExistAtFullServerFilePath(ReceivedSourceFullServerFilePath) = True Then

                        If ReceivedTargetFullServerFilePath <> Nothing Then

                            If ReceivedTargetFullServerFilePath <> "" Then

                                If IsFilePathValid(ReceivedTargetFullServerFilePath) = True Then

                                    ' The target has to exist as a directory; it is not created
                                    ' here.
                                    If DoesDirectoryExistAtFullServerFilePath(ReceivedTargetFullServerFilePath) = True Then

                                        ' Drops one trailing backslash so the joined path has a
                                        ' single separator. With a target directory ending in
                                        ' \out\ and a source named a.txt, the copy goes to
                                        ' ...\out\a.txt.
                                        If ReceivedTargetFullServerFilePath.Substring(ReceivedTargetFullServerFilePath.Length - 1, 1) = "\" Then ReceivedTargetFullServerFilePath = ReceivedTargetFullServerFilePath.Substring(0, ReceivedTargetFullServerFilePath.Length - 1)

                                        If IsFilePathValid(ReceivedTargetFullServerFilePath & "\" & GetEndFilenameFromCompleteFilePath(ReceivedSourceFullServerFilePath)) = True Then

                                            ' An existing file at the joined path makes the
                                            ' function return False without copying.
                                            If DoesFileExistAtFullServerFilePath(ReceivedTargetFullServerFilePath & "\" & GetEndFilenameFromCompleteFilePath(ReceivedSourceFullServerFilePath)) = False Then

                                                ' Any exception from File.Copy, such as access or
                                                ' I/O errors, is turned into False.
                                                Try

                                                    File.Copy(ReceivedSourceFullServerFilePath, ReceivedTargetFullServerFilePath & "\" & GetEndFilenameFromCompleteFilePath(ReceivedSourceFullServerFilePath))
                                                    ReturningBoolean = True

                                                Catch ex As Exception

                                                    ReturningBoolean = False

                                                End Try

                                            Else

                                                ReturningBoolean = False

                                            End If

                                        Else

                                            ReturningBoolean = False

                                        End If

                                    Else

                                        ReturningBoolean = False

                                    End If

                                Else

                                    ReturningBoolean = False

                                End If

                            Else

                                ReturningBoolean = False

                            End If

                        Else

                            ReturningBoolean = False

                        End If

                    Else

                        ReturningBoolean = False

                    End If

                Else

                    ReturningBoolean = False

                End If

            Else

                ReturningBoolean = False

            End If

        Else

            ReturningBoolean = False

        End If

        CopyFileAtFullServerFilePath_A_To_FullServerFilePath_B = ReturningBoolean

    End Function

    ''' <summary>
    ''' Deletes every file directly inside an existing directory through
    ''' DeleteFileAtFullServerFilePath. Subdirectories and their contents are left in place. Returns
    ''' True only if every delete reported success, and False for an invalid or missing directory.
    ''' </summary>
    Public Shared Function EmptyDirectoryAtFullServerFilePath(ByVal ReceivedDirectoryFullServerFilePath As String) As Boolean

        ' Starts True so an existing directory with no files counts as emptied.
        Dim ReturningBoolean As Boolean = True

        If ReceivedDirectoryFullServerFilePath <> Nothing Then

            If ReceivedDirectoryFullServerFilePath <> "" Then

                If IsFilePathValid(ReceivedDirectoryFullServerFilePath) = True Then

                    If DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath) = True Then

                        If ReceivedDirectoryFullServerFilePath.Substring(ReceivedDirectoryFullServerFilePath.Length - 1, 1) = "\" Then ReceivedDirectoryFullServerFilePath = ReceivedDirectoryFullServerFilePath.Substring(0, ReceivedDirectoryFullServerFilePath.Length - 1)

                        Dim ParentDirectoryInfoObject As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(ReceivedDirectoryFullServerFilePath)
                        ' GetFiles with no arguments lists only files at the top level, not files
                        ' in subdirectories.
                        Dim ChildDirectoryFileInfoObjects() As FileInfo = ParentDirectoryInfoObject.GetFiles
                        Dim ChildDirectoryFileInfoObject As FileInfo

                        For Each ChildDirectoryFileInfoObject In ChildDirectoryFileInfoObjects

                            ' A failed delete marks the result False but the loop goes on, so the
                            ' other files are still deleted.
                            If DeleteFileAtFullServerFilePath(ReceivedDirectoryFullServerFilePath & "\" & ChildDirectoryFileInfoObject.Name) = False Then

                                ReturningBoolean = False

                            End If

                        Next

                    Else

                        ReturningBoolean = False

                    End If

                Else

                    ReturningBoolean = False

                End If

            Else

                ReturningBoolean = False

            End If

        Else

            ReturningBoolean = False

        End If

        EmptyDirectoryAtFullServerFilePath = ReturningBoolean

    End Function

    ''' <summary>
    ''' Returns the lowercased text after the first @ of an address that IsEmailAddressValid
    ''' accepts, or "" for Nothing, empty or rejected input.
    ''' </summary>
    Public Shared Function GetDomainNameFromEmailAddress(ByVal ReceivedEmailAddress As String) As String

        Dim ReturningString As String = ""

        If ReceivedEmailAddress <> Nothing Then

            If ReceivedEmailAddress <> "" Then

                If IsEmailAddressValid(ReceivedEmailAddress) = True Then

                    ReceivedEmailAddress = ReceivedEmailAddress.ToLower
                    ' The start is one past the first @, and the length is the rest of the string,
                    ' so for a 10-character address with @ at index 3 the result is the last 6
                    ' characters.
                    ReturningString = ReceivedEmailAddress.Substring(ReceivedEmailAddress.IndexOf("@") + 1, ReceivedEmailAddress.Length - ReceivedEmailAddress.IndexOf("@") - 1)

                Else

                    ReturningString = ""

                End If

            Else

                ReturningString = ""

            End If

        Else

            ReturningString = ""

        End If

        GetDomainNameFromEmailAddress = ReturningString

    End Function

    ''' <summary>
    ''' Reads the sender from the header block of raw email text and returns it lowercased, or "".
    ''' Only the first header line starting with from: is looked at, and the scan stops at the first
    ''' blank line. A bracketed address is returned without its brackets; otherwise the whole text
    ''' after from: is returned with spaces tidied.
    ''' </summary>
    Public Shared Function GetFromEmailAddressFromCompleteEMLFileString(ByVal ReceivedEMLFileString As String) As String

        Dim ReturningString As String = ""

        If ReceivedEMLFileString <> Nothing Then

            If ReceivedEMLFileString <> "" Then

                ' Text without any CR LF pair gives "", so text with bare LF line ends is not
                ' read.
                If ReceivedEMLFileString.IndexOf(vbCrLf) <> -1 Then

                    ' Splitting on CR alone leaves the LF of each CR LF at the start of the next
                    ' piece, which the replacement loop below removes.
                    Dim EMLFileArray() As String = ReceivedEMLFileString.Split(vbCr)
                    Dim EMLFileArrayLineCounter As Integer = 0

                    If EMLFileArray.Length > 0 Then

                        EMLFileArrayLineCounter = 0
                        For EMLFileArrayLineCounter = 0 To EMLFileArray.Length - 1

                            ' Turns any Nothing entries into "" so the Replace calls below work on
                            ' strings.
                            If EMLFileArray(EMLFileArrayLineCounter) = Nothing Then EMLFileArray(EMLFileArrayLineCounter) = ""

                        Next EMLFileArrayLineCounter

                        EMLFileArrayLineCounter = 0
                        For EMLFileArrayLineCounter = 0 To EMLFileArray.Length - 1

                            ' Removes every leftover CR and LF so each entry holds just one header
                            ' line's text.
                            EMLFileArray(EMLFileArrayLineCounter) = Replace(EMLFileArray(EMLFileArrayLineCounter), vbCrLf, "")
                            EMLFileArray(EMLFileArrayLineCounter) = Replace(EMLFileArray(EMLFileArrayLineCounter), vbCr, "")
                            EMLFileArray(EMLFileArrayLineCounter) = Replace(EMLFileArray(EMLFileArrayLineCounter), vbLf, "")

                        Next EMLFileArrayLineCounter

                        ' FromEmailAddressLineFound stops the scan once a from: line has been
                        ' handled; SearchCompletedFlag stops it at the blank line that ends the
                        ' headers.
                        Dim FromEmailAddressLineFound As Boolean = False
                        Dim SearchCompletedFlag As Boolean = False

                        EMLFileArrayLineCounter = 0
                        For EMLFileArrayLineCounter = 0 To EMLFileArray.Length - 1

                            If FromEmailAddressLineFound = False And SearchCompletedFlag = False Then

                                ' Because Nothing equals "" in Visual Basic comparisons, an empty
                                ' line fails this test and ends the search here.
                                If EMLFileArray(EMLFileArrayLineCounter) <> Nothing Then

                                    If EMLFileArray(EMLFileArrayLineCounter) <> "" Then

                                        ' Lines of five characters or fewer are skipped without
                                        ' ending the search, so a bare "From:" line is passed
                                        ' over. Continuation lines of a folded From header are not
                                        ' read.
                                        If EMLFileArray(EMLFileArrayLineCounter).Length > 5 Then

                                            If EMLFileArray(EMLFileArrayLineCounter).Substring(0, 5).ToLower = "from:" Then

                                                FromEmailAddressLineFound = True

                                                ' A from: line with no @ ends the search with "".
                                                If EMLFileArray(EMLFileArrayLineCounter).ToLower.IndexOf("@") <> -1 Then

                                                    ' With both brackets present the address is taken
                                                    ' from between them; without them the bare-text path
                                                    ' below is used.
                                                    If EMLFileArray(EMLFileArrayLineCounter).ToLower.IndexOf("<") <> -1 And EMLFileArray(EMLFileArrayLineCounter).ToLower.IndexOf(">") <> -1 Then

                                                        ' A from: line that has brackets but does not end
                                                        ' with > after trimming gives "".
                                                        If EMLFileArray(EMLFileArrayLineCounter).Trim.ToLower.Substring(EMLFileArray(EMLFileArrayLineCounter).Trim.ToLower.Length - 1, 1) = ">" Then

                                                            Dim ExtractedEmailAddressFromBetweenBrackets As String = ""

                                                            Try

                                                                ' Takes from the first < to the end of the line, so
                                                                ' any display name before it is dropped.
                                                                ExtractedEmailAddressFromBetweenBrackets = EMLFileArray(EMLFileArrayLineCounter).Substring(EMLFileArray(EMLFileArrayLineCounter).IndexOf("<"), EMLFileArray(EMLFileArrayLineCounter).Length - EMLFileArray(EMLFileArrayLineCounter).IndexOf("<")).ToLower

                                                            Catch ex As Exception

                                                                ExtractedEmailAddressFromBetweenBrackets = ""

                                                            End Try

                                                            If ExtractedEmailAddressFromBetweenBrackets <> Nothing Then

                                                                If ExtractedEmailAddressFromBetweenBrackets <> "" Then

                                                                    ExtractedEmailAddressFromBetweenBrackets = ExtractedEmailAddressFromBetweenBrackets.Trim.ToLower

                                                                    ' At least 8 characters including both brackets, for
                                                                    ' example < plus 6 characters plus >.
                                                                    If ExtractedEmailAddressFromBetweenBrackets.Length >= 8 Then

                                                                        If ExtractedEmailAddressFromBetweenBrackets.Substring(0, 1) = "<" Then

                                                                            ExtractedEmailAddressFromBetweenBrackets = ExtractedEmailAddressFromBetweenBrackets.Substring(1, ExtractedEmailAddressFromBetweenBrackets.Length - 1)

                                                                            If ExtractedEmailAddressFromBetweenBrackets.Substring(ExtractedEmailAddressFromBetweenBrackets.Length - 1, 1) = ">" Then

                                                                                ExtractedEmailAddressFromBetweenBrackets = ExtractedEmailAddressFromBetweenBrackets.Substring(0, ExtractedEmailAddressFromBetweenBrackets.Length - 1)

                                                                                ExtractedEmailAddressFromBetweenBrackets = ExtractedEmailAddressFromBetweenBrackets.Trim

                                                                                If ExtractedEmailAddressFromBetweenBrackets <> Nothing Then

                                                                                    If ExtractedEmailAddressFromBetweenBrackets <> "" Then

                                                                                        ' After the brackets are stripped and the text is
                                                                                        ' trimmed, at least 6 characters must remain. A
                                                                                        ' bracketed part of 10 characters leaves 8 and is
                                                                                        ' returned.
                                                                                        If ExtractedEmailAddressFromBetweenBrackets.Length >= 6 Then

                                                                                            ReturningString = ExtractedEmailAddressFromBetweenBrackets.ToLower

                                                                                        Else

                                                                                            ReturningString = ""

                                                                                        End If

                                                                                    Else

                                                                                        ReturningString = ""

                                                                                    End If

                                                                                Else

                                                                                    ReturningString = ""

                                                                                End If

                                                                            Else

                                                                                ReturningString = ""

                                                                            End If

                                                                        Else

                                                                            ReturningString = ""

                                                                        End If

                                                                    Else

                                                                        ReturningString = ""

                                                                    End If

                                                                Else

                                                                    ReturningString = ""

                                                                End If

                                                            Else

                                                                ReturningString = ""

                                                            End If

                                                        Else

                                                            ReturningString = ""

                                                        End If

                                                    Else

                                                        ' No brackets: everything after the first five
                                                        ' characters (from:) becomes the candidate.
                                                        Dim ExtractedEmailAddressFromAfterFromKeyword As String = ""

                                                        If EMLFileArray(EMLFileArrayLineCounter).Substring(0, 5).ToLower = "from:" Then

                                                            FromEmailAddressLineFound = True

                                                            ExtractedEmailAddressFromAfterFromKeyword = EMLFileArray(EMLFileArrayLineCounter).Substring(5, EMLFileArray(EMLFileArrayLineCounter).Length - 5).ToLower

                                                            If ExtractedEmailAddressFromAfterFromKeyword <> Nothing Then

                                                                If ExtractedEmailAddressFromAfterFromKeyword <> "" Then

                                                                    ExtractedEmailAddressFromAfterFromKeyword = ExtractedEmailAddressFromAfterFromKeyword.Trim.ToLower

                                                                    If ExtractedEmailAddressFromAfterFromKeyword.Length >= 6 Then

                                                                        ' Tabs and double quotes become spaces so a quoted
                                                                        ' display name and its separators collapse into
                                                                        ' single spaces.
                                                                        ExtractedEmailAddressFromAfterFromKeyword = Replace(ExtractedEmailAddressFromAfterFromKeyword, vbTab, " ")
                                                                        ExtractedEmailAddressFromAfterFromKeyword = Replace(ExtractedEmailAddressFromAfterFromKeyword, """", " ")

                                                                        Dim SpaceCharacterScanCounter As Integer = 0
                                                                        Dim SpaceCharacterMaxScan As Integer = 0

                                                                        ' Each pass halves runs of spaces, and the pass
                                                                        ' count is above the text length, so every run has
                                                                        ' been reduced to one space by the end.
                                                                        SpaceCharacterMaxScan = ExtractedEmailAddressFromAfterFromKeyword.Length + 5

                                                                        For SpaceCharacterScanCounter = 0 To SpaceCharacterMaxScan

                                                                            ExtractedEmailAddressFromAfterFromKeyword = Replace(ExtractedEmailAddressFromAfterFromKeyword, "  ", " ")

                                                                        Next SpaceCharacterScanCounter

                                                                        ' A tab or quote turned into a space can leave one
                                                                        ' leading space; it is dropped here, and Trim below
                                                                        ' removes any remaining spaces at either end.
                                                                        If ExtractedEmailAddressFromAfterFromKeyword.Substring(0, 1).ToLower = " " Then

                                                                            ExtractedEmailAddressFromAfterFromKeyword = ExtractedEmailAddressFromAfterFromKeyword.Substring(1, ExtractedEmailAddressFromAfterFromKeyword.Length - 1)

                                                                        End If

                                                                        ExtractedEmailAddressFromAfterFromKeyword = ExtractedEmailAddressFromAfterFromKeyword.Trim

                                                                        If ExtractedEmailAddressFromAfterFromKeyword <> Nothing Then

                                                                            If ExtractedEmailAddressFromAfterFromKeyword <> "" Then

                                                                                If ExtractedEmailAddressFromAfterFromKeyword.Length >= 6 Then

                                                                                    ' The result is the whole tidied remainder, so a
                                                                                    ' line with a display name and an address returns
                                                                                    ' both words, lowercased and joined by one space.
                                                                                    ReturningString = ExtractedEmailAddressFromAfterFromKeyword.ToLower

                                                                                Else

                                                                                    ReturningString = ""

                                                                                End If

                                                                            Else

                                                                                ReturningString = ""

                                                                            End If

                                                                        Else

                                                                            ReturningString = ""

                                                                        End If

                                                                    Else

                                                                        ReturningString = ""

                                                                    End If

                                                                Else

                                                                    ReturningString = ""

                                                                End If

                                                            Else

                                                                ReturningString = ""

                                                            End If

                                                        Else

                                                            ReturningString = ""

                                                        End If

                                                    End If

                                                Else

                                                    ReturningString = ""

                                                End If

                                            End If

                                        End If

                                    Else

                                        ' A blank header line ends the search; later lines,
                                        ' including any from: text in the body, are never read.
                                        SearchCompletedFlag = True

                                    End If

                                Else

                                    SearchCompletedFlag = True

                                End If

                            End If

                        Next EMLFileArrayLineCounter

                    Else

                        ReturningString = ""

                    End If

                Else

                    ReturningString = ""

                End If

            Else

                ReturningString = ""

            End If

        Else

            ReturningString = ""

        End If

        ' Stays "" unless one of the two extraction paths succeeded on the first from: line.
        GetFromEmailAddressFromCompleteEMLFileString = ReturningString

    End Function

End Class
