' Job L2: GlobalLibraryDLL's validation functions, on inputs that their comments describe.
Public Class ValidationTests

    ''' <summary>
    ''' Keys by name let the tests look up one validator or loop over all of them. Each entry takes
    ''' one String and returns Boolean, so the character checks also receive strings.
    ''' </summary>
    Private Shared ReadOnly StringValidators As New Dictionary(Of String, Func(Of String, Boolean)) From {
        {"IsEmailAddressValid", AddressOf GlobalLibraryDLL.IsEmailAddressValid},
        {"IsForenameSurnameValid", AddressOf GlobalLibraryDLL.IsForenameSurnameValid},
        {"IsHostnameValid", AddressOf GlobalLibraryDLL.IsHostnameValid},
        {"IsIPAddressValid", AddressOf GlobalLibraryDLL.IsIPAddressValid},
        {"IsDomainNameValid", AddressOf GlobalLibraryDLL.IsDomainNameValid},
        {"IsURLValid", AddressOf GlobalLibraryDLL.IsURLValid},
        {"IsFilePathValid", AddressOf GlobalLibraryDLL.IsFilePathValid},
        {"IsUNCPathValid", AddressOf GlobalLibraryDLL.IsUNCPathValid},
        {"IsFileExtensionValid", AddressOf GlobalLibraryDLL.IsFileExtensionValid},
        {"IsDatabaseNameValid", AddressOf GlobalLibraryDLL.IsDatabaseNameValid},
        {"IsDatabaseTableNameValid", AddressOf GlobalLibraryDLL.IsDatabaseTableNameValid},
        {"IsDatabaseColumnNameValid", AddressOf GlobalLibraryDLL.IsDatabaseColumnNameValid},
        {"IsSQLServerInstanceNameValid", AddressOf GlobalLibraryDLL.IsSQLServerInstanceNameValid},
        {"IsSQLServerNameWithSQLServerInstanceNameValid", AddressOf GlobalLibraryDLL.IsSQLServerNameWithSQLServerInstanceNameValid},
        {"IsContentTypeValid", AddressOf GlobalLibraryDLL.IsContentTypeValid},
        {"IsContentTransferEncodingValid", AddressOf GlobalLibraryDLL.IsContentTransferEncodingValid},
        {"IsAssemblyVersionValid", AddressOf GlobalLibraryDLL.IsAssemblyVersionValid},
        {"IsCharacterANumericCharacter", AddressOf GlobalLibraryDLL.IsCharacterANumericCharacter},
        {"IsCharacterAnASCIICharacter", AddressOf GlobalLibraryDLL.IsCharacterAnASCIICharacter}}

    ''' <summary>Asserts the validator's answer for each input.</summary>
    Private Shared Sub Check(ByVal Validator As String, ByVal Expected As Boolean, ParamArray Inputs As String())
        For Each Input As String In Inputs
            ' The message names the validator, the input and the expected answer, so a failure
            ' shows which of several inputs in one call broke.
            Assert.True(Expected = StringValidators(Validator)(Input), Validator & "(""" & Input & """) should be " & Expected)
        Next
    End Sub

    <Fact>
    Public Sub L2_EachValidatorAcceptsAGoodValueAndRejectsABadOne()
        ' Each pair gives one accepted and one rejected value for a validator.
        Check("IsEmailAddressValid", True, "john.doe@example.com") : Check("IsEmailAddressValid", False, "john.doe@example")
        Check("IsForenameSurnameValid", True, "Mary-Ann O'Brien") : Check("IsForenameSurnameValid", False, "R2D2")
        Check("IsHostnameValid", True, "mail.example.com") : Check("IsHostnameValid", False, "mail example")
        ' 256 is outside the 0 to 255 range of an octet.
        Check("IsIPAddressValid", True, "192.168.0.1") : Check("IsIPAddressValid", False, "192.168.0.256")
        Check("IsDomainNameValid", True, "example.co.uk") : Check("IsDomainNameValid", False, "example")
        ' The ftp scheme is rejected.
        Check("IsURLValid", True, "https://example.com/page?id=1") : Check("IsURLValid", False, "ftp://example.com")
        Check("IsFilePathValid", True, "C:\Docs\Report.txt") : Check("IsFilePathValid", False, "C:/Docs/Report.txt")
        Check("IsUNCPathValid", True, "\\server\share\docs") : Check("IsUNCPathValid", False, "\\server\share:x")
        Check("IsFileExtensionValid", True, ".pdf") : Check("IsFileExtensionValid", False, ".p?f")
        Check("IsDatabaseNameValid", True, "Sales_01") : Check("IsDatabaseNameValid", False, "Sales;DROP")
        Check("IsDatabaseTableNameValid", True, "Order Lines") : Check("IsDatabaseTableNameValid", False, "Orders'")
        Check("IsDatabaseColumnNameValid", True, "unit_price") : Check("IsDatabaseColumnNameValid", False, "price$")
        Check("IsSQLServerInstanceNameValid", True, "SQLEXPRESS") : Check("IsSQLServerInstanceNameValid", False, "1instance")
        ' A server name alone, with no backslash and instance, is rejected.
        Check("IsSQLServerNameWithSQLServerInstanceNameValid", True, "dbserver\SQLEXPRESS") : Check("IsSQLServerNameWithSQLServerInstanceNameValid", False, "dbserver")
        Check("IsContentTypeValid", True, "image/gif") : Check("IsContentTypeValid", False, "image")
        ' The encoding name is matched without regard to case: "Base64" passes, but the unknown
        ' "base32" does not.
        Check("IsContentTransferEncodingValid", True, "Base64") : Check("IsContentTransferEncodingValid", False, "base32")
        ' An assembly version needs four parts.
        Check("IsAssemblyVersionValid", True, "2014.9.3.2029") : Check("IsAssemblyVersionValid", False, "2014.9.3")
        Check("IsCharacterANumericCharacter", True, "7") : Check("IsCharacterANumericCharacter", False, "x")
        ' A character above 127 is not ASCII.
        Check("IsCharacterAnASCIICharacter", True, "~") : Check("IsCharacterAnASCIICharacter", False, ChrW(&H263A))
        Assert.True(GlobalLibraryDLL.IsIntegerAnEvenNumber(42))
        Assert.False(GlobalLibraryDLL.IsIntegerAnEvenNumber(7))
        Assert.True(GlobalLibraryDLL.IsIntegerAnOddNumber(7))
        Assert.False(GlobalLibraryDLL.IsIntegerAnOddNumber(42))
    End Sub

    <Fact>
    Public Sub L2_NothingAndEmptyAreRejectedByEveryValidator()
        ' Looping over Keys covers every validator in the map, so any entry added there is also
        ' checked against Nothing and "".
        For Each Validator As String In StringValidators.Keys
            Check(Validator, False, Nothing, "")
        Next
    End Sub

    <Fact>
    Public Sub L2_FilePathRules()
        ' A bare drive and a drive-relative path are accepted. On length, "c:\" plus 253
        ' characters (256 in total) passes, and one more character fails.
        Check("IsFilePathValid", True, "c:", "c:\", "c:docs", "c:\docs\", "c:\" & New String("a"c, 253))
        ' These are rejected: an empty segment, a UNC path, a leading space, a digit as the drive,
        ' a wildcard, and a bare letter.
        Check("IsFilePathValid", False, "c:\" & New String("a"c, 254), "c:\docs\\report.txt", "\\server\share", " c:\docs", "1:\docs", "c:\do*cs", "c")
        ' The server may be a name, an IP address or a domain, and a trailing backslash is
        ' allowed.
        Check("IsUNCPathValid", True, "\\server", "\\192.168.0.1\share\", "\\example.com\share")
        ' Three leading backslashes, an empty segment, the bare prefix and a drive path are all
        ' rejected.
        Check("IsUNCPathValid", False, "\\\server", "\\server\\share", "\\", "c:\share")
        ' An extension is accepted without its leading dot.
        Check("IsFileExtensionValid", True, "pdf")
    End Sub

    <Fact>
    Public Sub L2_NetworkNameRules()
        ' An underscore is accepted inside a host name, but not at its start.
        Check("IsHostnameValid", True, "localhost", "my_host.example.com")
        ' A 64-character label fails, as does a 256-character name, a trailing dot, an empty
        ' label, or a leading hyphen or underscore.
        Check("IsHostnameValid", False, "-host", "host.", "a..b", "_host", "a." & New String("b"c, 64) & ".com", New String("a"c, 256))
        Check("IsIPAddressValid", True, "0.0.0.0", "255.255.255.255")
        ' A leading zero as in "02" is rejected, and a very large octet must be rejected rather
        ' than overflow.
        Check("IsIPAddressValid", False, "1.2.3", "1.2.3.4.5", ".1.2.3", "1..2.3", "1.02.3.4", "1.2.3.-4", "1.1.1.999999999")
        Check("IsEmailAddressValid", True, "a-b_c@mail.example.org")
        ' These are rejected: a plus sign, more than one '@', a dot next to '@', consecutive dots,
        ' an empty local part, and a top-level domain of one letter or containing a digit.
        Check("IsEmailAddressValid", False, "a@b@example.com", "a.@example.com", "a@.example.com", "a..b@example.com", "a@example.c", "a+b@example.com", "a@example.c0m", "@example.com")
        Check("IsDomainNameValid", False, "example..com", "exa mple.com")
        Check("IsURLValid", True, "http://example.com")
        ' Leading spaces, quotes, a semicolon, angle brackets, inner spaces and an empty host are
        ' rejected.
        Check("IsURLValid", False, " http://example.com", "http://", "http://example.com/""x", "http://example.com/'x", "http://a;b", "http://<b>", "http://a b")
    End Sub

    <Fact>
    Public Sub L2_NameRules()
        ' A leading hyphen and a double inner space are accepted; leading or trailing spaces and
        ' accented letters are rejected.
        Check("IsForenameSurnameValid", True, "-ann", "Anne  Marie")
        Check("IsForenameSurnameValid", False, " Ann", "Ann ", "Zoë")
        ' Inner spaces are allowed, and 128 characters is the longest name accepted.
        Check("IsDatabaseNameValid", True, "my db", New String("a"c, 128))
        Check("IsDatabaseNameValid", False, " mydb", "mydb ", New String("a"c, 129))
        Check("IsDatabaseTableNameValid", False, " orders", "orders ", New String("a"c, 129))
        Check("IsDatabaseColumnNameValid", False, " price", "price ", New String("a"c, 129))
        ' A leading underscore and '$' are allowed, and surrounding spaces are tolerated.
        Check("IsSQLServerInstanceNameValid", True, "_inst$1", "  SQLEXPRESS  ")
        ' Names made only of spaces are rejected, as is a hyphen, and 17 characters is one too
        ' many.
        Check("IsSQLServerInstanceNameValid", False, "mydefault1", "MSSQLSERVER", "a-b", New String("a"c, 17), "   ")
        Check("IsSQLServerNameWithSQLServerInstanceNameValid", True, "192.168.0.1\inst", "example.com\inst")
        ' The reserved name is rejected in lower case too. More than one backslash, an empty part
        ' on either side, and an invalid host are rejected.
        Check("IsSQLServerNameWithSQLServerInstanceNameValid", False, "srv\inst\x", "\inst", "srv\", "srv\mssqlserver", "bad host\inst")
        ' A parenthesized comment after the type is accepted.
        Check("IsContentTypeValid", True, "application/vnd.ms-excel", "text/plain (x)")
        Check("IsContentTypeValid", False, "a/b/c", "/plain", "text/", "-text/plain", "text-/plain", "te3xt/plain", "text/-plain", "text/plain.", "text/(plain", "text/)plain", "text/pl;ain")
        Check("IsContentTransferEncodingValid", True, "7bit", "8BIT", "binary", "quoted-printable")
        ' Surrounding whitespace and trailing parameters are rejected.
        Check("IsContentTransferEncodingValid", False, " base64", "base64; x")
    End Sub

    <Fact>
    Public Sub L2_NumberAndCharacterRules()
        Check("IsAssemblyVersionValid", True, "1.0.0.0", "10.20.30.40")
        ' These are rejected: a part with a leading zero, an empty part, a non-digit, a part too
        ' large, and fewer than four parts.
        Check("IsAssemblyVersionValid", False, "1.0.01.0", ".1.2.3.4", "1.2.3.4.", "1..2.3", "1.2.3.a", "1.2.3.3000000000", "1.2.0")
        ' Only one ASCII digit is numeric: two characters, a leading space and a non-ASCII digit
        ' are rejected.
        Check("IsCharacterANumericCharacter", False, "12", " 5", "٣")
        ' Both ends of the range 0 to 127 count as ASCII.
        Check("IsCharacterAnASCIICharacter", True, ChrW(0), ChrW(127))
        Check("IsCharacterAnASCIICharacter", False, "ab")
        Assert.True(GlobalLibraryDLL.IsIntegerAnEvenNumber(0))
        Assert.False(GlobalLibraryDLL.IsIntegerAnOddNumber(0))
        Assert.True(GlobalLibraryDLL.IsIntegerAnEvenNumber(-36))
        Assert.True(GlobalLibraryDLL.IsIntegerAnOddNumber(-13))
        Assert.False(GlobalLibraryDLL.IsIntegerAnOddNumber(10))
        ' Negative values keep their parity: MinValue + 1 is odd, and MaxValue is odd.
        Assert.False(GlobalLibraryDLL.IsIntegerAnEvenNumber(Integer.MinValue + 1))
        Assert.True(GlobalLibraryDLL.IsIntegerAnOddNumber(Integer.MaxValue))
    End Sub

End Class
