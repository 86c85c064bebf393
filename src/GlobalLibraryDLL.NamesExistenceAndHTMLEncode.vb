Imports System.IO

Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' Returns True only for one character from a to z or A to Z. Nothing, "", longer strings,
    ''' digits and accented letters return False.
    ''' </summary>
    Public Shared Function IsCharacterAnAlphaCharacter(ByVal ReceivedCharacter As String) As Boolean
        Dim ReturnBoolean As Boolean = False
        If ReceivedCharacter <> Nothing Then
            If ReceivedCharacter <> "" Then
                If ReceivedCharacter.Length = 1 Then
                    If "abcdefghijklmnopqrstuvwxyz".IndexOf(ReceivedCharacter.ToLower) <> -1 Then
                        ReturnBoolean = True
                    Else
                        ReturnBoolean = False
                    End If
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
    ''' Checks one directory name, one part of a path between backslashes: 1 to 255 characters, none
    ''' of them a control character or one of \ / : * ? " &lt; &gt; |. Dots are allowed, so the
    ''' final file name of a path such as "report.txt" also passes.
    ''' </summary>
    Public Shared Function IsDirectoryNameValid(ByVal ReceivedDirectoryName As String) As Boolean
        Dim ReturnBoolean As Boolean = True
        If ReceivedDirectoryName <> Nothing Then
            If ReceivedDirectoryName <> "" Then
                If ReceivedDirectoryName.Length <= 255 Then
                    Dim CharacterCounter As Integer = 0
                    For CharacterCounter = 0 To ReceivedDirectoryName.Length - 1
                        If "\/:*?""<>|".IndexOf(ReceivedDirectoryName.Substring(CharacterCounter, 1)) <> -1 Or AscW(ReceivedDirectoryName.Substring(CharacterCounter, 1)) < 32 Then
                            ReturnBoolean = False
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
    ''' Checks a file name without its path, by the same rules as a directory name. No extension
    ''' is required, so "xpdf" and "x.pdf" both pass.
    ''' </summary>
    Public Shared Function IsFilenameValid(ByVal ReceivedFilename As String) As Boolean
        Dim ReturnBoolean As Boolean = False
        If ReceivedFilename <> Nothing Then
            If ReceivedFilename <> "" Then
                ReturnBoolean = IsDirectoryNameValid(ReceivedFilename)
            Else
                ReturnBoolean = False
            End If
        Else
            ReturnBoolean = False
        End If
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Returns True when a file, not a directory, exists at the path. Nothing, "" and any error
    ''' return False.
    ''' </summary>
    Public Shared Function DoesFileExistAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As Boolean
        Dim ReturnBoolean As Boolean = False
        If ReceivedFileFullServerFilePath <> Nothing Then
            If ReceivedFileFullServerFilePath <> "" Then
                Try
                    ReturnBoolean = File.Exists(ReceivedFileFullServerFilePath)
                Catch ex As Exception
                    ReturnBoolean = False
                End Try
            Else
                ReturnBoolean = False
            End If
        Else
            ReturnBoolean = False
        End If
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' Returns True when a directory, not a file, exists at the path. Nothing, "" and any error
    ''' return False.
    ''' </summary>
    Public Shared Function DoesDirectoryExistAtFullServerFilePath(ByVal ReceivedDirectoryFullServerFilePath As String) As Boolean
        Dim ReturnBoolean As Boolean = False
        If ReceivedDirectoryFullServerFilePath <> Nothing Then
            If ReceivedDirectoryFullServerFilePath <> "" Then
                Try
                    ReturnBoolean = Directory.Exists(ReceivedDirectoryFullServerFilePath)
                Catch ex As Exception
                    ReturnBoolean = False
                End Try
            Else
                ReturnBoolean = False
            End If
        Else
            ReturnBoolean = False
        End If
        Return ReturnBoolean
    End Function

    ''' <summary>
    ''' HTML-encodes the whole text (&amp;, &lt;, &gt;, quotes and the characters 160 to 255
    ''' become entities), so that it can stand in a page, an XML element or a log. Nothing gives "".
    ''' </summary>
    Public Shared Function CompleteHTMLEncode(ByVal ReceivedString As String) As String
        Dim ReturnValue As String = ""
        If ReceivedString <> Nothing Then
            If ReceivedString <> "" Then
                ReturnValue = System.Web.HttpUtility.HtmlEncode(ReceivedString)
            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If
        Return ReturnValue
    End Function

End Class
