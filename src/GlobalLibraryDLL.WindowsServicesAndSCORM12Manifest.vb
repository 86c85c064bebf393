' Validates four-part .NET version strings, reads, starts and stops Windows services through
' ServiceController, and builds a one-item SCORM 1.2 imsmanifest.xml as text. Every function is
' Shared and keeps no state between calls. Each one guards its input with nested If blocks and
' turns rejected input, and the exceptions it catches, into a fixed failure value: False or an
' empty string. The start and stop functions wait for the target state and then call the status
' function again, so their result comes from a second query of the service. The manifest builder
' relies on filename, path, URL, character and encoding helpers defined elsewhere in the class.
Imports System.IO
Imports System.Web
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography
Imports System.DirectoryServices
Imports System.ServiceProcess

Partial Public Class GlobalLibraryDLL

'BVDOC---------------------------------------------------
'BVDOC Function name: IsAssemblyVersionValid
'BVDOC Summary: Returns true if the .net assembly version string is viable.
'BVDOC Date created: September 4, 2014
'BVDOC Date modified: 
'BVDOC Import variable: ReceivedAssemblyVersion CStr(25) 2014.9.3.2029
'BVDOC End-------------------------------------------------
Public Shared Function IsAssemblyVersionValid(ByVal ReceivedAssemblyVersion As String) As Boolean
	' Starts True and is only ever lowered. Every check runs to the end, and any single failure
	' turns the result False, so the order of the checks does not change the outcome. Example:
	' "2014.9.3.2029" passes every test and returns True.
	Dim ReturnData As Boolean = True
	If ReceivedAssemblyVersion <> Nothing Then
		If ReceivedAssemblyVersion <> "" Then
			Dim ValidAssemblyVersionCharacters() As String = New String() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0", "."}
			Dim CheckCounter As Integer = 0
			Dim CheckCounter2 As Integer = 0
			Dim ValidCharacter As Integer = 0
			For CheckCounter = 0 To ReceivedAssemblyVersion.Length - 1
				' Reset for each character so that a match found for the previous character does
				' not carry over. Any nonzero value means a match was found.
				ValidCharacter = 0
				For CheckCounter2 = 0 To ValidAssemblyVersionCharacters.Length - 1
					If ReceivedAssemblyVersion.Substring(CheckCounter, 1) = ValidAssemblyVersionCharacters(CheckCounter2) Then
						ValidCharacter = True
					End If
				Next
				If ValidCharacter = 0 Then
					ReturnData = False
				End If
			Next

			If ReturnData = True Then
				If ReceivedAssemblyVersion.Length >= 7 Then
					' The string may neither begin nor end with a dot, which rules out an empty
					' first or last part.
					If ReceivedAssemblyVersion.Substring(0, 1) <> "." And ReceivedAssemblyVersion.Substring(ReceivedAssemblyVersion.Length - 1, 1) <> "." Then
						Dim DotCounter As Integer = 0
						For CheckCounter = 0 To ReceivedAssemblyVersion.Length - 1
							If ReceivedAssemblyVersion.Substring(CheckCounter, 1) = "." Then
								DotCounter += 1
							End If
						Next
						' Three dots means exactly four parts. "1.2.3" or "1.2.3.4.5" is rejected
						' here.
						If DotCounter = 3 Then
							' A double dot would leave an empty middle part, such as "1..2.3",
							' which has the right dot count but only three real numbers.
							If ReceivedAssemblyVersion.IndexOf("..") = -1 Then
								If ReceivedAssemblyVersion.IndexOf(".01") = -1 Then
									If ReceivedAssemblyVersion.IndexOf(".02") = -1 Then
										If ReceivedAssemblyVersion.IndexOf(".03") = -1 Then
											If ReceivedAssemblyVersion.IndexOf(".04") = -1 Then
												If ReceivedAssemblyVersion.IndexOf(".05") = -1 Then
													If ReceivedAssemblyVersion.IndexOf(".06") = -1 Then
														If ReceivedAssemblyVersion.IndexOf(".07") = -1 Then
															If ReceivedAssemblyVersion.IndexOf(".08") = -1 Then
																If ReceivedAssemblyVersion.IndexOf(".09") = -1 Then
																	If ReceivedAssemblyVersion.IndexOf(".00") = -1 Then
																		Try
																			' Last check: splitting on "." must give four
																			' non-empty parts that each parse as an Integer. A
																			' part too large for Integer, such as "99999999999",
																			' makes Parse throw, and the catch turns that into
																			' False.
																			Dim StringParts() As String = ReceivedAssemblyVersion.Split(".".ToCharArray)
																			If StringParts.Length = 4 Then
																				Dim CheckCounter3 As Integer = 0
																				Dim CheckNumber3 As Integer = 0
																				For CheckCounter3 = 0 To StringParts.Length - 1
																					If StringParts(CheckCounter3) <> Nothing Then
																						If StringParts(CheckCounter3) <> "" Then
																							Try
																								CheckNumber3 = Integer.Parse(StringParts(CheckCounter3))
																								If CheckNumber3 >= 0 Then
																								Else
																									ReturnData = False
																								End If
																							Catch ex As Exception
																								ReturnData = False
																							End Try
																						Else
																							ReturnData = False
																						End If
																					Else
																						ReturnData = False
																					End If
																				Next
																			Else
																				ReturnData = False
																			End If
																		Catch ex As Exception
																			' Any unexpected exception from the split or the
																			' loop counts as an invalid version and is not
																			' passed to the caller.
																			ReturnData = False
																		End Try
																	Else
																		ReturnData = False
																	End If ' If ReceivedAssemblyVersion.IndexOf(".00") = -1 Then 
																Else
																	ReturnData = False
																End If ' If ReceivedAssemblyVersion.IndexOf(".09") = -1 Then 
															Else
																ReturnData = False
															End If ' If ReceivedAssemblyVersion.IndexOf(".08") = -1 Then 
														Else
															ReturnData = False
														End If ' If ReceivedAssemblyVersion.IndexOf(".07") = -1 Then 
													Else
														ReturnData = False
													End If ' If ReceivedAssemblyVersion.IndexOf(".06") = -1 Then 
												Else
													ReturnData = False
												End If ' If ReceivedAssemblyVersion.IndexOf(".05") = -1 Then 
											Else
												ReturnData = False
											End If ' If ReceivedAssemblyVersion.IndexOf(".04") = -1 Then 
										Else
											ReturnData = False
										End If ' If ReceivedAssemblyVersion.IndexOf(".03") = -1 Then 
									Else
										ReturnData = False
									End If ' If ReceivedAssemblyVersion.IndexOf(".02") = -1 Then 
								Else
									ReturnData = False
								End If ' If ReceivedAssemblyVersion.IndexOf(".01") = -1 Then 
							Else
								ReturnData = False
							End If ' If ReceivedAssemblyVersion.IndexOf("..") = -1 Then 
						Else
							ReturnData = False
						End If ' If DotCounter = 3 Then 
					Else
						ReturnData = False
					End If ' If ReceivedAssemblyVersion.Substring(0, 1) <> "." And ReceivedAssemblyVersion.Substring(ReceivedAssemblyVersion.Length - 1, 1) <> "." Then
				Else
					ReturnData = False
				End If ' If ReceivedAssemblyVersion.Length >= 7 Then 
			Else
				ReturnData = False
			End If ' If ReturnData = True Then
		Else
			ReturnData = False
		End If ' If ReceivedAssemblyVersion <> "" Then
	Else
		ReturnData = False
	End If ' If ReceivedAssemblyVersion <> Nothing Then
	Return ReturnData
End Function

'BVDOC---------------------------------------------------
'BVDOC Function name: GetStatusOfWindowsService
'BVDOC Summary: Returns a string value that indicates the status of a Windows Service.
'BVDOC Date created: February 9, 2014
'BVDOC Date modified: 
'BVDOC Import variable: ReceivedServiceName CStr(100) [Name of service]
'BVDOC Example result: Running
'BVDOC End-------------------------------------------------
Public Shared Function GetStatusOfWindowsService(ByVal ReceivedServiceName As String) As String
	' Returns the name of the ServiceControllerStatus value, such as "Running", "Stopped" or
	' "StartPending". It returns "" when the name is Nothing or empty, or when the query throws,
	' for example for a service not installed on this machine. An empty result does not tell these
	' cases apart.
	Dim ReturnData As String = ""
	If ReceivedServiceName <> Nothing Then
		If ReceivedServiceName <> "" Then
			Try
				' The status is copied into a local before Dispose, so the controller is released
				' and the value can still be returned.
				Dim sc As New ServiceProcess.ServiceController(ReceivedServiceName)
				Dim ServiceStatus As System.ServiceProcess.ServiceControllerStatus = sc.Status
				sc.Dispose()
				ReturnData = ServiceStatus.ToString
			Catch ex As Exception
				ReturnData = ""
			End Try
		Else
			ReturnData = ""
		End If
	Else
		ReturnData = ""
	End If
	Return ReturnData
End Function

'BVDOC---------------------------------------------------
'BVDOC Function name: StartWindowsService
'BVDOC Summary: Returns a boolean value to indicate whether or not a Windows Service has been started. This function also starts the service if it is found and stopped.
'BVDOC Date created: February 9, 2014
'BVDOC Date modified: 
'BVDOC Import variable: ReceivedServiceName CStr(100) [Name of service]
'BVDOC Example result: True
'BVDOC End-------------------------------------------------
Public Shared Function StartWindowsService(ByVal ReceivedServiceName As String) As Boolean
	' Asks the service manager to start the service and waits up to 30 seconds for Running. It
	' then confirms with a separate status query and returns True only if that query reads
	' "running". Any exception on the way ends in False. This includes the service manager
	' refusing to start a service that is already running, so that case also returns False.
	Dim ReturnData As Boolean = False
	If ReceivedServiceName <> Nothing Then
		If ReceivedServiceName <> "" Then
			Try
				Dim sc As New ServiceProcess.ServiceController(ReceivedServiceName)
				sc.Start()
				' The wait ends after 30 seconds, the time Windows gives a service to start; a
				' service still not Running then throws a TimeoutException, giving False.
				sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
				sc.Dispose()
				' The status function returns an enum name such as "Running", so it is trimmed and
				' lower-cased before the comparison. An empty string from a failed query gives
				' False.
				If GetStatusOfWindowsService(ReceivedServiceName).ToString.Trim.ToLower = "running" Then
					ReturnData = True
				Else
					ReturnData = False
				End If
			Catch ex As Exception
				ReturnData = False
			End Try
		Else
			ReturnData = False
		End If
	Else
		ReturnData = False
	End If
	Return ReturnData
End Function

'BVDOC---------------------------------------------------
'BVDOC Function name: StopWindowsService
'BVDOC Summary: Returns a boolean value to indicate whether or not a Windows Service has been stopped. This function also stops the service if it is found and running.
'BVDOC Date created: February 9, 2014
'BVDOC Date modified: 
'BVDOC Import variable: ReceivedServiceName CStr(100) [Name of service]
'BVDOC Example result: True
'BVDOC End-------------------------------------------------
Public Shared Function StopWindowsService(ByVal ReceivedServiceName As String) As Boolean
	' Mirrors the start function: it asks for a stop, waits up to 30 seconds for Stopped, then
	' confirms with a fresh status query. Calling Stop on a service that is not running makes the
	' service manager throw, so an already stopped service returns False.
	Dim ReturnData As Boolean = False
	If ReceivedServiceName <> Nothing Then
		If ReceivedServiceName <> "" Then
			Try
				Dim sc As New ServiceProcess.ServiceController(ReceivedServiceName)
				sc.Stop()
				' The same 30-second wait, for Stopped.
				sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
				sc.Dispose()
				' Lower-casing lets the enum name "Stopped" match. Any other state, or the empty
				' string from a failed query, gives False.
				If GetStatusOfWindowsService(ReceivedServiceName).ToString.Trim.ToLower = "stopped" Then
					ReturnData = True
				Else
					ReturnData = False
				End If
			Catch ex As Exception
				ReturnData = False
			End Try
		Else
			ReturnData = False
		End If
	Else
		ReturnData = False
	End If
	Return ReturnData
End Function

'BVDOC---------------------------------------------------
'BVDOC Function name: GetCompleteSCORM12ManifestFileStringForSCOTitle_A_AndDescription_B_AndMasteryScore_C_AndLaunchPage_D_AndLaunchData_E_AndCustomModuleID_F
'BVDOC Summary: Returns a string containing a complete imsmanifest.xml file to be used with a SCORM12 package.
'BVDOC Date created: January 6, 2015
'BVDOC Date modified: 
'BVDOC Import variable: ReceivedSCOTitle CStr(2000) 
'BVDOC Import variable: ReceivedSCODescription CStr(7000) 
'BVDOC Import variable: ReceivedMasteryScore CInt 
'BVDOC Import variable: ReceivedLaunchPageRelativeFilePath CStr(2000) 
'BVDOC Import variable: ReceivedLaunchData CStr(7000) 
'BVDOC Import variable: ReceivedCustomSCOIDString CStr(100) 
'BVDOC End-------------------------------------------------
Public Shared Function GetCompleteSCORM12ManifestFileStringForSCOTitle_A_AndDescription_B_AndMasteryScore_C_AndLaunchPage_D_AndLaunchData_E_AndCustomModuleID_F(ByVal ReceivedSCOTitle As String, ByVal ReceivedSCODescription As String, ByVal ReceivedMasteryScore As Integer, ByVal ReceivedLaunchPageRelativeFilePath As String, ByVal ReceivedLaunchData As String, ByVal ReceivedCustomSCOIDString As String) As String
	' Builds the whole manifest as one string, or returns "" when any input is rejected. The title
	' must be non-empty. The description and launch data must not be Nothing but may be empty, in
	' which case their elements are left out. The launch path and the identifier are checked
	' further below, before any XML is written, so a rejected input never yields partial XML.
	Dim ReturnData As String = ""
	If ReceivedSCOTitle <> Nothing Then
		If ReceivedSCOTitle <> "" Then
			If ReceivedSCODescription IsNot Nothing Then
				If IsDBNull(ReceivedMasteryScore) = False Then
					If IsNumeric(ReceivedMasteryScore) = True Then
						If ReceivedMasteryScore.ToString.IndexOf(".") = -1 Then
							' -1 is the lowest accepted mastery score. Whether a masteryscore
							' element is written is decided later, when the output is assembled.
							If ReceivedMasteryScore >= -1 Then
								If ReceivedLaunchPageRelativeFilePath <> Nothing Then
									If ReceivedLaunchPageRelativeFilePath <> "" Then
										Dim IsReceivedLaunchPageRelativeFilePathValid As Boolean = False
										' And binds tighter than Or here. The path passes if it is
										' a valid bare filename. It also passes if it has no
										' backslash and, once "x:\" is put in front and its
										' forward slashes become backslashes, it forms a valid
										' full path whose last segment is a valid filename.
										' Example: "lessons/intro.html" is checked as
										' "x:\lessons\intro.html". Or does not short-circuit, so
										' every helper call runs.
										If IsFilenameValid(ReceivedLaunchPageRelativeFilePath) = True Or ReceivedLaunchPageRelativeFilePath.IndexOf("\") = -1 And IsFilePathValid("x:\" & Replace(ReceivedLaunchPageRelativeFilePath, "/", "\")) = True And IsFilenameValid(GetEndFilenameFromCompleteFilePath("x:\" & Replace(ReceivedLaunchPageRelativeFilePath, "/", "\"))) = True Then
											IsReceivedLaunchPageRelativeFilePathValid = True
										Else
											If ReceivedLaunchPageRelativeFilePath.IndexOf("?") <> -1 Then
												If ReceivedLaunchPageRelativeFilePath.IndexOf("\") = -1 Then
													If ReceivedLaunchPageRelativeFilePath.Substring(0, 1) <> "/" Then
														If ReceivedLaunchPageRelativeFilePath.Substring(0, 1) <> "?" And ReceivedLaunchPageRelativeFilePath.Substring(ReceivedLaunchPageRelativeFilePath.Length - 1, 1) <> "?" Then
															' The length tests guard the Substring calls. A
															' string under 7 characters cannot hold a
															' 7-character scheme, so it goes straight to the URL
															' check. A string of exactly 7 characters skips the
															' 8-character https test.
															If ReceivedLaunchPageRelativeFilePath.Length >= 7 Then
																If ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 7) <> "http://" Then
																	If ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 7) <> "file://" Then
																		If ReceivedLaunchPageRelativeFilePath.Length >= 8 Then
																			If ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 8) <> "https://" Then
																				If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
																					IsReceivedLaunchPageRelativeFilePathValid = True
																				Else
																					IsReceivedLaunchPageRelativeFilePathValid = False
																				End If ' If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
																			Else
																				IsReceivedLaunchPageRelativeFilePathValid = False
																			End If ' If ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 8) <> "https://" Then
																		Else
																			If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
																				IsReceivedLaunchPageRelativeFilePathValid = True
																			Else
																				IsReceivedLaunchPageRelativeFilePathValid = False
																			End If
																		End If
																	Else
																		IsReceivedLaunchPageRelativeFilePathValid = False
																	End If ' If ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 7) <> "file://" Then
																Else
																	IsReceivedLaunchPageRelativeFilePathValid = False
																End If ' If ReceivedLaunchPageRelativeFilePath.ToLower.Substring(0, 7) <> "http://" Then
															Else
																If IsURLValid("http://" & ReceivedLaunchPageRelativeFilePath) = True Then
																	IsReceivedLaunchPageRelativeFilePathValid = True
																Else
																	IsReceivedLaunchPageRelativeFilePathValid = False
																End If
															End If ' If ReceivedLaunchPageRelativeFilePath.Length >= 7 Then
														Else
															IsReceivedLaunchPageRelativeFilePathValid = False
														End If ' If ReceivedLaunchPageRelativeFilePath.Substring(0, 1) <> "?" And ReceivedLaunchPageRelativeFilePath.Substring(ReceivedLaunchPageRelativeFilePath.Length - 1, 1) <> "?" Then
													Else
														IsReceivedLaunchPageRelativeFilePathValid = False
													End If ' If ReceivedLaunchPageRelativeFilePath.Substring(0, 1) <> "/" Then
												Else
													IsReceivedLaunchPageRelativeFilePathValid = False
												End If ' If ReceivedLaunchPageRelativeFilePath.IndexOf("\") = -1 Then 
											Else
												IsReceivedLaunchPageRelativeFilePathValid = False
											End If ' If ReceivedLaunchPageRelativeFilePath.IndexOf("?") <> -1 Then
										End If
										If IsReceivedLaunchPageRelativeFilePathValid = True Then
											' Launch data of Nothing rejects the whole call. An
											' empty string is allowed and only leaves out the
											' datafromlms element.
											If ReceivedLaunchData IsNot Nothing Then
												If ReceivedCustomSCOIDString IsNot Nothing Then
													' An empty identifier is derived from the title by
													' deleting the listed punctuation and the spaces.
													' For example, "My Course: Part 1" becomes
													' "MyCoursePart1". Characters not in the list stay
													' and are judged by the character check below.
													If ReceivedCustomSCOIDString = "" Then
														ReceivedCustomSCOIDString = ReceivedSCOTitle
														ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "`", "")
														ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "¬", "")
														ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, "!", "")
														ReceivedCustomSCOIDString = Replace(ReceivedCustomSCOIDString, """", "")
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
														' A title made only of removed characters, such as
														' "!!! ???", leaves nothing. In that case the
														' current tick count, a string of digits, becomes
														' the identifier so the manifest still gets one.
														If ReceivedCustomSCOIDString = "" Then
															ReceivedCustomSCOIDString = Now.Ticks.ToString
														End If
													End If
													Dim IsReceivedCustomSCOIDStringValid As Boolean = True
													' Identifiers, whether supplied or derived, are cut
													' to their first 30 characters. For a long title,
													' only the first 30 characters that survive the
													' removal are kept.
													If ReceivedCustomSCOIDString.Length > 30 Then
														ReceivedCustomSCOIDString = ReceivedCustomSCOIDString.Substring(0, 30)
													End If ' If ReceivedCustomSCOIDString.Length > 30 Then
													If ReceivedCustomSCOIDString.Length <= 30 Then
														Dim CustomSCOIDStringCharacterCounter As Integer = 0
														' Every remaining character must pass the alphabetic
														' or the numeric helper, and one failure makes the
														' function return "". A derived identifier has
														' already lost the listed punctuation, but a
														' supplied identifier is checked only here.
														For CustomSCOIDStringCharacterCounter = 0 To ReceivedCustomSCOIDString.Length - 1
															If IsCharacterAnAlphaCharacter(ReceivedCustomSCOIDString.Substring(CustomSCOIDStringCharacterCounter, 1)) = True Or IsCharacterANumericCharacter(ReceivedCustomSCOIDString.Substring(CustomSCOIDStringCharacterCounter, 1)) = True Then

															Else
																IsReceivedCustomSCOIDStringValid = False
															End If ' If IsCharacterANumericCharacter(ReceivedCustomSCOIDString.Substring(CustomSCOIDStringCharacterCounter, 1)) = True Then
														Next
													Else
														IsReceivedCustomSCOIDStringValid = False
													End If ' If ReceivedCustomSCOIDString.Length <= 30 Then
													If IsReceivedCustomSCOIDStringValid = True Then '	If IsReceivedCustomSCOIDStringValid = True Then
														' The text is assembled line by line, with tabs for
														' indentation and CRLF line breaks. It is returned
														' as a string, so the declared iso-8859-1 encoding
														' matches the saved file only if the caller writes
														' it in that encoding.
														ReturnData &= "<?xml version=""1.0"" encoding=""iso-8859-1"" standalone=""yes""?>"
														ReturnData &= "" & vbCrLf
														' The version attribute is the local time at the
														' moment of the call, in the form yyyyMMddHHmmss.
														' Two calls made a second apart therefore give
														' different versions even with identical input.
														ReturnData &= "<manifest identifier=""manifest-" & ReceivedCustomSCOIDString & """ version=""" & Now.ToString("yyyyMMddHHmmss") & """ xmlns=""http://www.imsproject.org/xsd/imscp_rootv1p1p2"" xmlns:imsmd=""http://www.imsglobal.org/xsd/imsmd_rootv1p2p1"" xmlns:adlcp=""http://www.adlnet.org/xsd/adlcp_rootv1p2"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://www.imsproject.org/xsd/imscp_rootv1p1p2 imscp_rootv1p1p2.xsd http://www.imsglobal.org/xsd/imsmd_rootv1p2p1 imsmd_rootv1p2p1.xsd http://www.adlnet.org/xsd/adlcp_rootv1p2 adlcp_rootv1p2.xsd"">"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & "<metadata>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "<schema>ADL SCORM</schema>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "<schemaversion>1.2</schemaversion>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "<lom xmlns=""http://www.imsglobal.org/xsd/imsmd_rootv1p2p1"">"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & "<general>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & vbTab & "<title>"
														ReturnData &= "" & vbCrLf
														' The title is passed through CompleteHTMLEncode
														' before it goes between tags. The same encoded
														' title is repeated for the organization and the
														' item.
														ReturnData &= vbTab & vbTab & vbTab & vbTab & vbTab & "<langstring>" & CompleteHTMLEncode(ReceivedSCOTitle) & "</langstring>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & vbTab & "</title>"
														ReturnData &= "" & vbCrLf
														' An empty description leaves out the whole
														' description element rather than writing an empty
														' one.
														If ReceivedSCODescription <> "" Then
															ReturnData &= vbTab & vbTab & vbTab & vbTab & "<description>"
															ReturnData &= "" & vbCrLf
															' The description goes inside CDATA without
															' encoding, so any markup in it is kept as literal
															' text.
															ReturnData &= vbTab & vbTab & vbTab & vbTab & vbTab & "<langstring><![CDATA[" & ReceivedSCODescription & "]]></langstring>"
															ReturnData &= "" & vbCrLf
															ReturnData &= vbTab & vbTab & vbTab & vbTab & "</description>"
															ReturnData &= "" & vbCrLf
														End If ' If ReceivedSCODescription <> "" Then
														ReturnData &= vbTab & vbTab & vbTab & "</general>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "</lom>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & "</metadata>"
														ReturnData &= "" & vbCrLf
														' The organization, item and resource identifiers
														' all reuse the one identifier with different
														' prefixes. The default attribute must name this
														' organization. The item's identifierref, "res-"
														' plus the identifier, must equal the resource
														' identifier for the item to point at its launch
														' page.
														ReturnData &= vbTab & "<organizations default=""org-" & ReceivedCustomSCOIDString & """>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "<organization identifier=""org-" & ReceivedCustomSCOIDString & """>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & "<title>" & CompleteHTMLEncode(ReceivedSCOTitle) & "</title>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & "<item identifier=""item-" & ReceivedCustomSCOIDString & """ identifierref=""res-" & ReceivedCustomSCOIDString & """>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & vbTab & "<title>" & CompleteHTMLEncode(ReceivedSCOTitle) & "</title>"
														ReturnData &= "" & vbCrLf
														' Only scores from 0 to 100 produce a masteryscore
														' element. A score of -1 or one above 100 passes the
														' earlier check, but the element is left out.
														If ReceivedMasteryScore >= 0 And ReceivedMasteryScore <= 100 Then
															ReturnData &= vbTab & vbTab & vbTab & vbTab & "<adlcp:masteryscore>" & ReceivedMasteryScore.ToString & "</adlcp:masteryscore>"
															ReturnData &= "" & vbCrLf
														End If ' If ReceivedMasteryScore >= 0 And ReceivedMasteryScore <= 100 Then
														If ReceivedLaunchData <> "" Then
															' Launch data, like the description, is placed raw
															' inside CDATA and written only when it is
															' non-empty.
															ReturnData &= vbTab & vbTab & vbTab & vbTab & "<adlcp:datafromlms><![CDATA[" & ReceivedLaunchData & "]]></adlcp:datafromlms>"
															ReturnData &= "" & vbCrLf
														End If ' If ReceivedLaunchData <> "" Then
														ReturnData &= vbTab & vbTab & vbTab & "</item>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "</organization>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & "</organizations>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & "<resources>"
														ReturnData &= "" & vbCrLf
														' The href is the launch path accepted above, passed
														' through the same encoding helper as the title
														' before it is placed in the attribute. The resource
														' is marked as a SCO of type webcontent.
														ReturnData &= vbTab & vbTab & "<resource identifier=""res-" & ReceivedCustomSCOIDString & """ type=""webcontent"" adlcp:scormtype=""sco"" href=""" & CompleteHTMLEncode(ReceivedLaunchPageRelativeFilePath) & """>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & "<metadata>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & vbTab & "<schema>ADL SCORM</schema>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & vbTab & "<schemaversion>1.2</schemaversion>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & vbTab & "</metadata>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & vbTab & "</resource>"
														ReturnData &= "" & vbCrLf
														ReturnData &= vbTab & "</resources>"
														ReturnData &= "" & vbCrLf
														' No line break follows the closing tag, so the
														' string ends exactly at "</manifest>".
														ReturnData &= "</manifest>"
													Else
														ReturnData = ""
													End If ' If IsReceivedCustomSCOIDStringValid = True Then 
												Else
													ReturnData = ""
												End If
											Else
												ReturnData = ""
											End If
										Else
											ReturnData = ""
										End If ' If IsReceivedLaunchPageRelativeFilePathValid = True Then
									Else
										ReturnData = ""
									End If ' If ReceivedLaunchPageRelativeFilePath <> "" Then
								Else
									ReturnData = ""
								End If
							Else
								ReturnData = ""
							End If
						Else
							ReturnData = ""
						End If
					Else
						ReturnData = ""
					End If
				Else
					ReturnData = ""
				End If
			Else
				ReturnData = ""
			End If
		Else
			ReturnData = ""
		End If
	Else
		ReturnData = ""
	End If
	Return ReturnData
End Function
End Class ' Public Class GlobalLibraryDLL
