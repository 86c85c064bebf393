' Job L5: CSV records and fields through GlobalLibraryDLL.
Public Class CSVTests

    ''' <summary>
    ''' The three records cover the common cases: a plain header, a quoted field with a comma in it,
    ''' and a quoted field holding doubled quotes.
    ''' </summary>
    <Fact>
    Public Sub L5_RecordsAndFieldsOfACSVFile()
        Dim CSVFile As String = "Name,Amount" & vbCrLf & """Smith, John"",10" & vbCrLf & "Jane,""say """"hi""""""" & vbCrLf & vbCrLf
        ' The file ends with two CR LF, yet the count is 3. The empty line at the end adds no
        ' record, while the blank line in L5_RecordRules, which has a record after it, does count.
        Assert.Equal(3, GlobalLibraryDLL.GetCSVRecordCountForCompleteCSVFileString(CSVFile))
        Assert.Equal("Name,Amount", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(0, CSVFile))
        Dim Record As String = GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(1, CSVFile)
        Assert.Equal(2, GlobalLibraryDLL.GetCSVRecordFieldCountForCSVRecord(Record))
        Assert.Equal("Smith, John", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(0, Record))
        Assert.Equal("10", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(1, Record))
        ' Field 1 of record 2 loses its outer quotes, and each doubled quote inside becomes one:
        ' "say ""hi""" gives say "hi".
        Assert.Equal("say ""hi""", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(1, GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(2, CSVFile)))
    End Sub

    <Fact>
    Public Sub L5_RecordRules()
        ' A line break inside quotes keeps the record whole and comes back as CR LF; a blank line keeps its place.
        Dim CSVFile As String = "a,""x" & vbCrLf & "y"",b" & vbCrLf & vbCrLf & "c"
        Assert.Equal(3, GlobalLibraryDLL.GetCSVRecordCountForCompleteCSVFileString(CSVFile))
        Assert.Equal("a,""x" & vbCrLf & "y"",b", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(0, CSVFile))
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(1, CSVFile))
        Assert.Equal("c", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(2, CSVFile))
        ' A lone CR also ends a record, and a lone CR inside quotes comes back as CR LF, just as a
        ' CR LF would.
        Assert.Equal("a,""x" & vbCrLf & "y"",b", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(0, "a,""x" & vbCr & "y"",b" & vbCr & "c"))
        ' An index past the end or below zero gives "" rather than throwing, so "" alone does not
        ' tell a missing record from the blank record at index 1.
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(3, CSVFile))
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(-1, CSVFile))
        ' A lone LF does not split records, unlike CR and CR LF.
        Assert.Equal(1, GlobalLibraryDLL.GetCSVRecordCountForCompleteCSVFileString("a" & vbLf & "b"))
        Assert.Equal(0, GlobalLibraryDLL.GetCSVRecordCountForCompleteCSVFileString(""))
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecord_A_ForCompleteCSVFileString_B(0, Nothing))
    End Sub

    <Fact>
    Public Sub L5_FieldRules()
        ' A last field that is empty or only blank is not counted: "a,b, " has 2 fields and
        ' "a,b,," has 3, since the empty field between the last two commas still counts.
        Assert.Equal(2, GlobalLibraryDLL.GetCSVRecordFieldCountForCSVRecord("a,b, "))
        Assert.Equal(3, GlobalLibraryDLL.GetCSVRecordFieldCountForCSVRecord("a,b,,"))
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(2, "a,b,,"))
        ' Asking for field 2 of a two-field record gives "", as a negative index does.
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(2, "a,b"))
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(-1, "a,b"))
        ' A doubled quote becomes one quote even in a field that is not quoted.
        Assert.Equal("a""b", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(0, "a""""b,c"))
        Assert.Equal("x" & vbCrLf & "y", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(1, "a,""x" & vbCrLf & "y"",b"))
        Assert.Equal("b", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(2, "a,""x" & vbCrLf & "y"",b"))
        ' A line break outside quotes makes the record broken: the count is 0 and every field is
        ' "".
        Assert.Equal(0, GlobalLibraryDLL.GetCSVRecordFieldCountForCSVRecord("a,x" & vbCrLf & "y,b"))
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(0, "a,x" & vbCrLf & "y,b"))
        ' A quote that is never closed makes the record broken too.
        Assert.Equal("", GlobalLibraryDLL.GetCSVRecordField_A_ForCSVRecord_B(0, "longfield,""abc"))
        ' An unclosed quote gives a count of 0 as well, and Nothing is treated like a broken
        ' record.
        Assert.Equal(0, GlobalLibraryDLL.GetCSVRecordFieldCountForCSVRecord("a,""x,y"))
        Assert.Equal(0, GlobalLibraryDLL.GetCSVRecordFieldCountForCSVRecord(Nothing))
    End Sub

End Class
