' Builds the text of a single-SCO SCORM 2004 manifest from caller data, and splits CSV text into
' records whose quoted fields may span line breaks. The manifest builder checks its arguments in a
' fixed order and returns an empty string at the first failed check. It relies on the class's
' IsFilenameValid, IsFilePathValid, IsURLValid and CompleteHTMLEncode helpers, and it derives the
' SCO identifier from the title when the caller passes an empty one. The two CSV functions run the
' same split-and-rejoin pass, which counts double quotes with
' HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C, so every index below the
' count from one can be read with the other. No state is shared between calls; every function is
' Shared and works only on its arguments.
Option Explicit On
Option Strict Off
Imports System.Data.SqlClient
Imports System.Math
Imports System.Text
Imports System.Web.Mail
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Web
Imports System.XML
Imports System.XML.XPath
Imports System.Xml.schema
Imports System.Xml.Serialization

Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' Checks run in this order: title, description, mastery score, launch page, launch data, then
    ''' SCO ID. Each failure falls through to an Else that sets the result to "", so callers must
    ''' treat an empty return as rejection. Only when every check passes is the XML assembled line
    ''' by line, with CRLF line breaks and tab indentation.
    ''' </summary>
    Public Shared Function GetCompleteSCORM2004ManifestFileStringForSCOTitle_A_AndDescription_B_AndMasteryScore_C_AndLaunchPage_D_AndLaunchData_E_AndCustomModuleID_F(ByVal ReceivedSCOTitle As String, ByVal ReceivedSCODescription As String, ByVal ReceivedMasteryScore As Integer, ByVal ReceivedLaunchPageRelativeFilePath As String, ByVal ReceivedLaunchData As String, ByVal ReceivedCustomSCOIDString As String) As String
        'Returns a complete manifest file string for a SCORM 2004 package utilising a single SCO defined by the passed parameters
        Dim ManifestFileString As String = ""
        ' In VB a string compared with Nothing is compared as "", so a Nothing title and an empty
        ' title both fail here.
        If ReceivedSCOTitle <> Nothing Then
            If ReceivedSCOTitle <> "" Then
                ' The description may be empty but not Nothing. An empty description only leaves
                ' out the description element further down.
                If ReceivedSCODescription IsNot Nothing Then
                    If IsDBNull(ReceivedMasteryScore) = False Then
                        If IsNumeric(ReceivedMasteryScore) Then
                            If ReceivedMasteryScore.ToString.IndexOf(".") = -1 Then
                                ' Any score of -1 or more passes. Scores outside 0 to 100, such as
                                ' -1 or 150, still produce a manifest, just without the sequencing
                                ' block.
                                If ReceivedMasteryScore >= -1 Then
                                    If ReceivedLaunchPageRelativeFilePath <> Nothing Then
                                        If ReceivedLaunchPageRelativeFilePath <> "" Then
                                            Dim IsReceivedLaunchPageRelativeFilePathValid As Boolean = False
                                            ' A relative path is judged by putting it under the
                                            ' dummy root "x:\" with forward slashes turned into
                                            ' backslashes. For example "content/index.html" is
                                            ' tested as "x:\content\index.html", and its end
                                            ' filename "index.html" must also pass
                                            ' IsFilenameValid. A backslash in the original string
                                            ' rules out this path route.
                                            If IsFilenameValid(ReceivedLaunchPageRelativeFilePath) = True Or (ReceivedLaunchPageRelativeFilePath.IndexOf("\") = -1 And IsFilePathValid("x:\" & Replace(ReceivedLaunchPageRelativeFilePath, "/", "\")) = True And IsFilenameValid(GetEndFilenameFromCompleteFilePath("x:\" & Replace(ReceivedLaunchPageRelativeFilePath, "/", "\"))) = True) Then
                                                IsReceivedLaunchPageRelativeFilePathValid = True
                                            Else
                                                'At this point we know it's not a valid filename or file path so check whether it's a URL
                                                If ReceivedLaunchPageRelativeFilePath.IndexOf("?") <> -1 Then
                                                    ' The URL route is only tried for strings containing
                                                    ' "?". A plain path that failed the checks above
                                                    ' ends at the Else further down with no manifest.
                                                    If ReceivedLaunchPageRelativeFilePath.IndexOf("\") = -1 Then
                                                        'Cannot have backslash characters in URL
                                                        If Not ReceivedLaunchPageRelativeFilePath.Substring(0, 1) = "/" Then
                                                            'Cannot start a URL with a "/" character
                                                            If Not ReceivedLaunchPageRelativeFilePath.Substring(0, 1) = "?" And Not ReceivedLaunchPageRelativeFilePath.Substring(ReceivedLaunchPageRelativeFilePath.Length - 1, 1) = "?" Then
                                                                'Cannot start or end a URL with a "?" character
                                                                If ReceivedLaunchPageRelativeFilePath.Length >= 7 Then
                                                                    If Not ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 7) = "http://" And Not ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 7) = "file://" Then
                                                                        'Need to add a "http://" prefix if the string isn't currently prefixed with either "http://" or "file://"
                                                                        'but that cannot be done if the string begins with "https://"
                                                                        If ReceivedLaunchPageRelativeFilePath.Length >= 8 Then
                                                                            If Not ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 8) = "https://" Then
                                                                                'Need to add a "http://" prefix if the string isn't currently prefixed with either "http://" or "file://" or "https://"
                                                                                If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
                                                                                    IsReceivedLaunchPageRelativeFilePathValid = True
                                                                                Else
                                                                                    IsReceivedLaunchPageRelativeFilePathValid = False
                                                                                End If
                                                                            Else
                                                                                IsReceivedLaunchPageRelativeFilePathValid = False
                                                                            End If
                                                                        Else
                                                                            If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
                                                                                IsReceivedLaunchPageRelativeFilePathValid = True
                                                                            Else
                                                                                IsReceivedLaunchPageRelativeFilePathValid = False
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        IsReceivedLaunchPageRelativeFilePathValid = False
                                                                    End If
                                                                Else
                                                                    If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
                                                                        IsReceivedLaunchPageRelativeFilePathValid = True
                                                                    Else
                                                                        IsReceivedLaunchPageRelativeFilePathValid = False
                                                                    End If
                                                                End If
                                                            Else
                                                                IsReceivedLaunchPageRelativeFilePathValid = False
                                                            End If
                                                        Else
                                                            IsReceivedLaunchPageRelativeFilePathValid = False
                                                        End If
                                                    Else
                                                        IsReceivedLaunchPageRelativeFilePathValid = False
                                                    End If
                                                Else
                                                    IsReceivedLaunchPageRelativeFilePathValid = False
                                                End If
                                            End If
                                            ' Launch data must not be Nothing. An empty string is
                                            ' accepted and only leaves out the dataFromLMS
                                            ' element.
                                            If IsReceivedLaunchPageRelativeFilePathValid = True Then
                                                If ReceivedLaunchData IsNot Nothing Then
                                                    If ReceivedCustomSCOIDString IsNot Nothing Then
                                                        ' Only an empty ID is derived from the title. An ID
                                                        ' supplied by the caller is never stripped, only cut
                                                        ' to 30 characters and checked, so a supplied ID
                                                        ' containing punctuation makes the whole result "".
                                                        If ReceivedCustomSCOIDString = "" Then
                                                            'Tidy up the received custom SCO ID
                                                            ReceivedCustomSCOIDString = ReceivedSCOTitle
                                                            'Delete any character from the passed string that are generally not used
                                                            'in filenames
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "`", "")
                                                            ' Each listed character is removed in turn. For
                                                            ' example the title "Fire Safety (Part 2)" becomes
                                                            ' "FireSafetyPart2". Characters not in this list are
                                                            ' kept and are judged by the per-character test
                                                            ' below.
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "¬", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "!", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, Chr(34), "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "£", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "$", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "%", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "^", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "&", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "*", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "(", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, ")", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "-", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "=", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "_", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "+", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "[", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "]", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "{", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "}", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, ";", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, ":", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "'", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "@", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "#", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "~", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, ",", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "<", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, ".", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, ">", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "/", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "?", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "\", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "|", "")
                                                            ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, " ", "")
                                                            If ReceivedCustomSCOIDString = "" Then
                                                                ' A title made entirely of stripped characters, such
                                                                ' as "!!!", falls back to the current tick count.
                                                                ' That value is all digits, so it passes the
                                                                ' character test, and it differs from call to call.
                                                                ReceivedCustomSCOIDString = Now.Ticks.ToString
                                                            End If
                                                        End If
                                                        Dim IsReceivedCustomSCOIDStringValid As Boolean = True
                                                        'Custom SCO ID in SCORM 2004 cannot exceed 30 characters and must be alphanumeric characters only
                                                        If ReceivedCustomSCOIDString.Length > 30 Then
                                                            ' Only the first 30 characters are kept, so two
                                                            ' titles whose first 30 kept characters match
                                                            ' produce the same identifier.
                                                            ReceivedCustomSCOIDString = ReceivedCustomSCOIDString.Substring(0, 30)
                                                        End If
                                                        If ReceivedCustomSCOIDString.Length <= 30 Then
                                                            'If the current string is <= 30 chars then check each existing character is a letter or number only
                                                            Dim CustomSCOIDStringCharacterCounter As Integer = 0
                                                            For CustomSCOIDStringCharacterCounter = 0 To ReceivedCustomSCOIDString.Length - 1
                                                                ' The loop does not stop at the first bad character.
                                                                ' A single character that is neither alphabetic nor
                                                                ' numeric by the class's helpers makes the whole
                                                                ' result "".
                                                                If Not (IsCharacterAnAlphaCharacter(ReceivedCustomSCOIDString.Substring(CustomSCOIDStringCharacterCounter, 1)) Or IsCharacterANumericCharacter(ReceivedCustomSCOIDString.Substring(CustomSCOIDStringCharacterCounter, 1))) Then
                                                                    IsReceivedCustomSCOIDStringValid = False
                                                                End If
                                                            Next
                                                        Else
                                                            IsReceivedCustomSCOIDStringValid = False
                                                        End If
                                                        If IsReceivedCustomSCOIDStringValid = True Then
                                                            'We now know that the content of the SCO title, SCO description, mastery score, launch page filename as relative to the course root and SCO ID are all suitable data for use in a SCORM 2004 package
                                                            ManifestFileString &= "<?xml version=""1.0"" encoding=""iso-8859-1"" standalone=""yes""?>"
                                                            ' The sanitized ID is reused with the prefixes
                                                            ' manifest-, org-, item- and res- so that the
                                                            ' identifiers pair up. The version attribute is the
                                                            ' local time down to the second, so two builds
                                                            ' within the same second get the same version.
                                                            ManifestFileString &= vbCrLf & "<manifest identifier=""manifest-" & ReceivedCustomSCOIDString & """ version=""" & Now.ToString("yyyyMMddHHmmss") & """ xmlns=""http://www.imsglobal.org/xsd/imscp_v1p1"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:adlcp=""http://www.adlnet.org/xsd/adlcp_v1p3"" xmlns:adlseq=""http://www.adlnet.org/xsd/adlseq_v1p3"" xmlns:adlnav=""http://www.adlnet.org/xsd/adlnav_v1p3"" xmlns:imsss=""http://www.imsglobal.org/xsd/imsss"" xsi:schemaLocation=""http://www.imsglobal.org/xsd/imscp_v1p1 imscp_v1p1.xsd http://www.adlnet.org/xsd/adlcp_v1p3 adlcp_v1p3.xsd http://www.adlnet.org/xsd/adlseq_v1p3 adlseq_v1p3.xsd http://www.adlnet.org/xsd/adlnav_v1p3 adlnav_v1p3.xsd http://www.imsglobal.org/xsd/imsss imsss_v1p0.xsd"">"
                                                            ManifestFileString &= vbCrLf & vbTab & "<metadata>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "<schema>ADL SCORM</schema>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "<schemaversion>2004 4th Edition</schemaversion>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "<lom xmlns=""http://ltsc.ieee.org/xsd/LOM"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://ltsc.ieee.org/xsd/LOM lomStrict.xsd"">"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "<general>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<title>"
                                                            ' The title goes through CompleteHTMLEncode in each
                                                            ' of its three places (LOM metadata, organization
                                                            ' and item), so markup characters in it cannot break
                                                            ' the XML.
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<string language=""en"">" & CompleteHTMLEncode(ReceivedSCOTitle) & "</string>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "</title>"
                                                            If ReceivedSCODescription <> "" Then
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<description>"
                                                                ' The description is put inside CDATA without
                                                                ' encoding, so it is stored exactly as passed.
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<string language=""en""><![CDATA[" & ReceivedSCODescription & "]]></string>"
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "</description>"
                                                            End If
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<language>en</language>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "</general>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "</lom>"
                                                            ManifestFileString &= vbCrLf & vbTab & "</metadata>"
                                                            ' The default attribute must name the organization
                                                            ' identifier on the next line, and the item's
                                                            ' identifierref must equal the resource identifier
                                                            ' written under resources. Changing one prefix means
                                                            ' changing its partner too.
                                                            ManifestFileString &= vbCrLf & vbTab & "<organizations default=""org-" & ReceivedCustomSCOIDString & """>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "<organization identifier=""org-" & ReceivedCustomSCOIDString & """ adlseq:objectivesGlobalToSystem=""false"">"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "<title>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<string language=""en"">" & CompleteHTMLEncode(ReceivedSCOTitle) & "</string>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "</title>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "<item identifier=""item-" & ReceivedCustomSCOIDString & """ identifierref=""res-" & ReceivedCustomSCOIDString & """ isvisible=""true"">"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<title>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<string language=""en"">" & CompleteHTMLEncode(ReceivedSCOTitle) & "</string>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "</title>"
                                                            If ReceivedLaunchData <> "" Then
                                                                ' Non-empty launch data is placed in CDATA without
                                                                ' encoding, as with the description.
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<adlcp:dataFromLMS><![CDATA[" & ReceivedLaunchData & "]]></adlcp:dataFromLMS>"
                                                            End If
                                                            ' A score from 0 to 100 is written as a primary
                                                            ' objective satisfied by measure, with the score
                                                            ' turned into a 0 to 1 fraction by string building
                                                            ' rather than arithmetic.
                                                            If ReceivedMasteryScore >= 0 And ReceivedMasteryScore <= 100 Then
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<imsss:sequencing>"
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "<imsss:objectives>"
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<imsss:primaryObjective objectiveID=""PRIMARYOBJECTIVE"" satisfiedByMeasure=""true"">"
                                                                ' 0 gives "0" and 100 gives "1". The two branches
                                                                ' below handle 1 to 99, which need a leading "0.".
                                                                If ReceivedMasteryScore = 0 Then
                                                                    ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<imsss:minNormalizedMeasure>0</imsss:minNormalizedMeasure>"
                                                                ElseIf ReceivedMasteryScore = 100 Then
                                                                    ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<imsss:minNormalizedMeasure>1</imsss:minNormalizedMeasure>"
                                                                ElseIf ReceivedMasteryScore < 10 Then
                                                                    ' A single-digit score needs a zero after the point.
                                                                    ' For example 5 gives "0.05", where "0." & 5 would
                                                                    ' wrongly give "0.5".
                                                                    ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<imsss:minNormalizedMeasure>0.0" & ReceivedMasteryScore.ToString & "</imsss:minNormalizedMeasure>"
                                                                Else
                                                                    ' For example 75 gives "0.75", and 10 gives "0.10",
                                                                    ' which equals 0.1 as intended.
                                                                    ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<imsss:minNormalizedMeasure>0." & ReceivedMasteryScore.ToString & "</imsss:minNormalizedMeasure>"
                                                                End If
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</imsss:primaryObjective>"
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & vbTab & "</imsss:objectives>"
                                                                ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "</imsss:sequencing>"
                                                            End If
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "</item>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "</organization>"
                                                            ManifestFileString &= vbCrLf & vbTab & "</organizations>"
                                                            ManifestFileString &= vbCrLf & vbTab & "<resources>"
                                                            ' The launch path or URL is encoded before it goes
                                                            ' into the href attribute, so characters such as "&"
                                                            ' in a query string do not break the XML.
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "<resource identifier=""res-" & ReceivedCustomSCOIDString & """ type=""webcontent"" adlcp:scormType=""sco"" href=""" & CompleteHTMLEncode(ReceivedLaunchPageRelativeFilePath) & """>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "<metadata>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<schema>ADL SCORM</schema>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & vbTab & "<schemaversion>2004 4th Edition</schemaversion>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & vbTab & "</metadata>"
                                                            ManifestFileString &= vbCrLf & vbTab & vbTab & "</resource>"
                                                            ManifestFileString &= vbCrLf & vbTab & "</resources>"
                                                            ManifestFileString &= vbCrLf & "</manifest>"
                                                        Else
                                                            ManifestFileString = ""
                                                        End If
                                                    Else
                                                        ManifestFileString = ""
                                                    End If
                                                Else
                                                    ManifestFileString = ""
                                                End If
                                            Else
                                                ManifestFileString = ""
                                            End If
                                        Else
                                            ManifestFileString = ""
                                        End If
                                    Else
                                        ManifestFileString = ""
                                    End If
                                Else
                                    ManifestFileString = ""
                                End If
                            Else
                                ManifestFileString = ""
                            End If
                        Else
                            ManifestFileString = ""
                        End If
                    Else
                        ManifestFileString = ""
                    End If
                Else
                    ManifestFileString = ""
                End If
            Else
                ManifestFileString = ""
            End If
        Else
            ManifestFileString = ""
        End If
        ' Either the complete manifest or "" is returned, never a partial document, because the
        ' text is only built after every check has passed.
        Return ManifestFileString
    End Function

    ''' <summary>
    ''' Returns True only for a string of exactly one character that equals Chr(n) for some n from 0
    ''' to 255. Nothing, an empty string or longer strings give False.
    ''' </summary>
    Public Shared Function IsCharacterAnASCIICharacter(ByVal ReceivedCharacter As String) As Boolean
        'Returns whether or not the passed character is an ASCII character
        Dim ReturnBoolean As Boolean = False
        If ReceivedCharacter <> Nothing Then
            If ReceivedCharacter <> "" Then
                If ReceivedCharacter.Length = 1 Then
                    'Seems the easiest way to do this
                    Dim CharacterCounter As Integer = 0
                    ' All 256 codes are compared even after a match. Chr maps codes 128 to 255
                    ' through the system ANSI code page, so characters above 7-bit ASCII that the
                    ' code page can produce also count as True.
                    For CharacterCounter = 0 To 255
                        If ReceivedCharacter = Chr(CharacterCounter).ToString Then
                            ReturnBoolean = True
                        End If
                    Next
                Else
                    ReturnBoolean = False
                End If
            Else
                ReturnBoolean = False
            End If
        Else
            ReturnBoolean = False
        End If
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Counts non-overlapping matches of a single character. Any argument it does not accept gives
    ''' 0 rather than an error, so a result of 0 cannot tell "absent" apart from "rejected".
    ''' </summary>
    Public Shared Function HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C(ByVal ReceivedCharacter As String, ByVal ReceivedSearchString As String, ByVal ReceivedCaseSensitiveSwitch As Boolean) As Integer
        'Returns an integer representing the number of times that ReceivedCharacter appears in ReceivedSearchString based on
        'the value of ReceivedCaseSensitiveSwitch
        Dim ReturnInteger As Integer = 0
        If ReceivedCharacter <> Nothing Then
            If ReceivedCharacter <> "" Then
                If ReceivedCharacter.Length = 1 Then
                    ' Carriage return, line feed and tab are refused as search characters, so
                    ' asking for them always returns 0 even when they are present.
                    If ReceivedCharacter.IndexOf(vbCrLf) = -1 And ReceivedCharacter.IndexOf(vbCr) = -1 And ReceivedCharacter.IndexOf(vbLf) = -1 And ReceivedCharacter.IndexOf(vbTab) = -1 Then
                        If ReceivedSearchString <> Nothing Then
                            If ReceivedSearchString <> "" Then
                                ' An empty search string gives 0 through the Else branches.
                                If IsDBNull(ReceivedCaseSensitiveSwitch) = False Then
                                    ' Case-insensitive counting lowercases both the character and
                                    ' the text. For example "A" in "Banana" gives 3, but only 0
                                    ' with the switch set to True.
                                    If ReceivedCaseSensitiveSwitch = False Then
                                        'Case insensitive
                                        ReceivedCharacter = ReceivedCharacter.ToLower
                                        ReceivedSearchString = ReceivedSearchString.ToLower
                                    End If
                                    ' Regex.Escape makes characters such as "." or "*" match
                                    ' literally. For example "." in "a.b.c" counts 2, not every
                                    ' character.
                                    ReturnInteger = System.Text.RegularExpressions.Regex.Matches(ReceivedSearchString, System.Text.RegularExpressions.Regex.Escape(ReceivedCharacter)).Count
                                Else
                                    ReturnInteger = 0
                                End If
                            Else
                                ReturnInteger = 0
                            End If
                        Else
                            ReturnInteger = 0
                        End If
                    Else
                        ReturnInteger = 0
                    End If
                Else
                    ReturnInteger = 0
                End If
            Else
                ReturnInteger = 0
            End If
        Else
            ReturnInteger = 0
        End If
        Return ReturnInteger
    End Function

    ''' <summary>
    ''' Returns the record at a zero-based index, where a record may hold line breaks that sit
    ''' inside double quotes. An index past the last record, a negative index or empty text gives
    ''' "".
    ''' </summary>
    Public Shared Function GetCSVRecord_A_ForCompleteCSVFileString_B(ByVal ReceivedCSVRecordPointer As Integer, ByVal ReceivedCSVFileString As String) As String
        Dim ReturnString As String = ""
        If IsDBNull(ReceivedCSVRecordPointer) = False Then
            If IsNumeric(ReceivedCSVRecordPointer) = True Then
                If ReceivedCSVRecordPointer >= 0 Then
                    If ReceivedCSVFileString <> Nothing Then
                        If ReceivedCSVFileString <> "" Then
                            Dim CSVFileStringArray() As String
                            ' Holds the rebuilt records. Each entry is one or more raw lines
                            ' joined back together.
                            Dim CSVFileStringArrayWithDoubleQuotesProcessed As New ArrayList
                            ' CRLF is first made one CR, then records are split on CR. Text using
                            ' only LF comes back as a single record.
                            CSVFileStringArray = Replace(ReceivedCSVFileString, vbCrLf, vbCr).Split(vbCr)
                            Dim CSVFileArrayCounter As Integer
                            Dim QuotesArrayCounter As Integer
                            If CSVFileStringArray.Length > 0 Then
                                For CSVFileArrayCounter = 0 To CSVFileStringArray.Length - 1
                                    ' Pieces are set to "" where they are Nothing, so the joining
                                    ' and comparisons below always work on strings.
                                    If CSVFileStringArray(CSVFileArrayCounter) = Nothing Then
                                        CSVFileStringArray(CSVFileArrayCounter) = ""
                                    End If
                                Next
                                ' True means the record built so far has an even number of double
                                ' quotes, so every quoted field is closed and the next piece
                                ' starts a new record.
                                Dim ReadyToCheckDoubleQuotesIfNumberIsEven As Boolean = True
                                ' Example: the pieces `a,"x` and `y",b` are joined because the
                                ' first holds one quote. The joined record `a,"x` CRLF `y",b`
                                ' holds two quotes, so the next piece starts a new record.
                                For CSVFileArrayCounter = 0 To CSVFileStringArray.Length - 1
                                    If ReadyToCheckDoubleQuotesIfNumberIsEven = True Then
                                        CSVFileStringArrayWithDoubleQuotesProcessed.Add(CSVFileStringArray(CSVFileArrayCounter))
                                    Else
                                        ' Pieces are rejoined with CRLF, so a CR or CRLF break
                                        ' inside quotes comes back as CRLF.
                                        CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) &= vbCrLf & CSVFileStringArray(CSVFileArrayCounter)
                                    End If
                                    ' Quotes are counted over the whole record built so far, not
                                    ' just the newest piece. An escaped quote written as "" adds
                                    ' two, which leaves the parity unchanged. A quote that is
                                    ' never closed keeps the flag False, so every remaining line
                                    ' joins that last record.
                                    If IsIntegerAnEvenNumber(HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C(Chr(34), CStr(CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1)), False)) = True Then
                                        ReadyToCheckDoubleQuotesIfNumberIsEven = True
                                    Else
                                        ReadyToCheckDoubleQuotesIfNumberIsEven = False
                                    End If
                                Next
                                ' The upper bound is evaluated once, so the loop runs Count + 1
                                ' times and can strip several blank trailing records, or all of
                                ' them. Blank records in the middle stay. For example the pieces
                                ' a, "", b, "", "" end as the three records a, "", b.
                                For QuotesArrayCounter = 0 To CSVFileStringArrayWithDoubleQuotesProcessed.Count
                                    If CSVFileStringArrayWithDoubleQuotesProcessed.Count > 0 Then
                                        ' A trailing line break leaves an empty last piece, which
                                        ' this test removes.
                                        If CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = Nothing Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = "" Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = vbCrLf Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = vbCr Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = vbLf Then
                                            CSVFileStringArrayWithDoubleQuotesProcessed.RemoveAt(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1)
                                        End If
                                    End If
                                Next
                                ' Records are zero-based, so for three records only the indexes 0
                                ' to 2 return text.
                                If ReceivedCSVRecordPointer < CSVFileStringArrayWithDoubleQuotesProcessed.Count Then
                                    ReturnString = CSVFileStringArrayWithDoubleQuotesProcessed.Item(ReceivedCSVRecordPointer)
                                Else
                                    ReturnString = ""
                                End If
                            Else
                                ReturnString = ""
                            End If
                        Else
                            ReturnString = ""
                        End If
                    Else
                        ReturnString = ""
                    End If
                Else
                    ReturnString = ""
                End If
            Else
                ReturnString = ""
            End If
        Else
            ReturnString = ""
        End If
        Return ReturnString
    End Function

    ''' <summary>
    ''' Returns how many records GetCSVRecord_A_ForCompleteCSVFileString_B can return for the same
    ''' text, using the identical split, join and trim steps. The two must be changed together, or
    ''' indexes below this count may stop being readable.
    ''' </summary>
    Public Shared Function GetCSVRecordCountForCompleteCSVFileString(ByVal ReceivedCSVFileString As String) As Integer
        Dim ReturnInteger As Integer = 0
        If ReceivedCSVFileString <> Nothing Then
            If ReceivedCSVFileString <> "" Then
                Dim CSVFileStringArray() As String
                Dim CSVFileStringArrayWithDoubleQuotesProcessed As New ArrayList
                ' Text ending in a line break leaves an empty final piece after the split. The
                ' trimming loop below removes it, so it is not counted.
                CSVFileStringArray = Replace(ReceivedCSVFileString, vbCrLf, vbCr).Split(vbCr)
                Dim CSVFileArrayCounter As Integer
                Dim QuotesArrayCounter As Integer
                Dim ReadyToCheckDoubleQuotesIfNumberIsEven As Boolean = True
                If CSVFileStringArray.Length > 0 Then
                    For CSVFileArrayCounter = 0 To CSVFileStringArray.Length - 1
                        If CSVFileStringArray(CSVFileArrayCounter) = Nothing Then
                            CSVFileStringArray(CSVFileArrayCounter) = ""
                        End If
                    Next
                    ' As in the record getter, pieces are joined with CRLF while the record built
                    ' so far holds an odd number of double quotes.
                    For CSVFileArrayCounter = 0 To CSVFileStringArray.Length - 1
                        If ReadyToCheckDoubleQuotesIfNumberIsEven = True Then
                            CSVFileStringArrayWithDoubleQuotesProcessed.Add(CSVFileStringArray(CSVFileArrayCounter))
                        Else
                            CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) &= vbCrLf & CSVFileStringArray(CSVFileArrayCounter)
                        End If
                        If IsIntegerAnEvenNumber(HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C(Chr(34), CStr(CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1)), False)) = True Then
                            ReadyToCheckDoubleQuotesIfNumberIsEven = True
                        Else
                            ReadyToCheckDoubleQuotesIfNumberIsEven = False
                        End If
                    Next
                    ' The bound is evaluated once, so this runs Count + 1 times and removes every
                    ' blank record at the end while keeping blank records in the middle.
                    For QuotesArrayCounter = 0 To CSVFileStringArrayWithDoubleQuotesProcessed.Count
                        If CSVFileStringArrayWithDoubleQuotesProcessed.Count > 0 Then
                            If CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = Nothing Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = "" Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = vbCrLf Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = vbCr Or CSVFileStringArrayWithDoubleQuotesProcessed(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1) = vbLf Then
                                CSVFileStringArrayWithDoubleQuotesProcessed.RemoveAt(CSVFileStringArrayWithDoubleQuotesProcessed.Count - 1)
                            End If
                        End If
                    Next
                    ' Example: the text `a,"x` CRLF `y",b` CRLF `c` CRLF gives the pieces `a,"x`,
                    ' `y",b`, `c` and an empty piece. After joining and trimming this is 2
                    ' records.
                    ReturnInteger = CSVFileStringArrayWithDoubleQuotesProcessed.Count
                Else
                    ReturnInteger = 0
                End If
            Else
                ReturnInteger = 0
            End If
        Else
            ReturnInteger = 0
        End If
        Return ReturnInteger
    End Function

End Class
