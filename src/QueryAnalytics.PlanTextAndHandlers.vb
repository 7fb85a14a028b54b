' Prepares pasted T-SQL for the form's checks and shows their results. FindSelects runs
' MarkReservedWords over the text so statement boundaries show as RSV markers. It then seeds the
' PlanCode field with the non-cursor DECLARE statements that FindDeclares pulls from SaveDeclares,
' and appends each stand-alone SELECT it can cut out. ParseData sends the editor text to the
' connection cn under SET PARSEONLY and reports into RichTextBox2, using ErrorSQL for server
' errors. ClearComments empties comment text but keeps line feeds, and LoadTextBox2 lists the
' dtTextBox findings. The grid MouseEnter handlers share prevgrid, so the grid enlarged last is
' shrunk before another grows.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

#End Region

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

#Region "Check SQL Code"
    ''' <summary>
    ''' Returns the text with statement-level keywords replaced by the marker RSV, which
    ''' FindDeclares and FindSelects treat as a statement boundary. Each Regex pattern holds no
    ''' metacharacters, so each replace is a literal, case-insensitive substitution.
    ''' </summary>
    Private Function MarkReservedWords(ByVal Textin As String) As String

        Try
            Dim i As Integer
            Dim TestStart As Integer
            Dim TestEnd As Integer

            ' Hides the END that closes each CASE as $$$ so the END rules below leave it alone.
            ' For "SELECT CASE WHEN a=1 THEN 2 END FROM t", CASE is at 7 and END at 27, giving
            ' "...THEN 2 $$$ FROM t". $$$ has the same length as END, so the fixed loop bound and
            ' all indexes stay valid.
            For TestStart = 1 To Textin.Length
                i = Textin.ToUpper.IndexOf("CASE", TestStart)
                If i = -1 Then Exit For
                TestEnd = Textin.ToUpper.IndexOf("END", i)
                If TestEnd = -1 Then Exit For
                Textin = Textin.Substring(0, TestEnd) & "$$$" & Textin.Substring(TestEnd + 3)
                TestStart = TestEnd
            Next

            ' The two trailing spaces let a keyword at the very end of the text match the
            ' space-terminated patterns, e.g. a final " END".
            Textin = Textin & "  "
            ' BEGIN, END and OPEN are replaced only when a space, line feed or tab stands on both
            ' sides, so words that merely contain them are kept.
            Textin = Regex.Replace(Textin, " BEGIN ", " RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, " BEGIN" & Chr(10), " RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, " BEGIN" & Chr(9), " RSV " & Chr(9), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "BEGIN ", Chr(10) & "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "BEGIN" & Chr(9), Chr(10) & "RSV " & Chr(9), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "BEGIN" & Chr(10), Chr(10) & "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "BEGIN ", Chr(9) & "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "BEGIN" & Chr(10), Chr(9) & "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "BEGIN" & Chr(9), Chr(9) & "RSV " & Chr(9), RegexOptions.IgnoreCase)

            Textin = Regex.Replace(Textin, " END ", " RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, " END" & Chr(10), " RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, " END" & Chr(9), " RSV RSV" & Chr(9), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "END ", Chr(10) & "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "END" & Chr(9), Chr(10) & "RSV " & Chr(9), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "END" & Chr(10), Chr(10) & "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "END ", Chr(9) & "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "END" & Chr(10), Chr(9) & "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "END" & Chr(9), Chr(9) & "RSV " & Chr(9), RegexOptions.IgnoreCase)

            Textin = Regex.Replace(Textin, " OPEN ", " RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, " OPEN" & Chr(10), " RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, " OPEN" & Chr(9), " RSV RSV" & Chr(9), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "OPEN ", Chr(10) & "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "OPEN" & Chr(9), Chr(10) & "RSV " & Chr(9), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(10) & "OPEN" & Chr(10), Chr(10) & "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "OPEN ", Chr(9) & "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "OPEN" & Chr(10), Chr(9) & "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, Chr(9) & "OPEN" & Chr(9), Chr(9) & "RSV " & Chr(9), RegexOptions.IgnoreCase)

            ' These keywords need only a trailing space, line feed or tab, so they also match at
            ' the end of a longer word.
            Textin = Regex.Replace(Textin, "ALTER ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "FETCH ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "WHILE ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CLOSE ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CREATE ", "RSV ", RegexOptions.IgnoreCase)
            ' CURSOR itself is kept and the marker is put after it, so the word is still there
            ' when the text is scanned later.
            Textin = Regex.Replace(Textin, "CURSOR ", "CURSOR RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "DELETE ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "INSERT ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "UPDATE ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "DROP ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "SET ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "IF ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "UNION ", "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "ALTER" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "FETCH" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "WHILE" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CLOSE" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CREATE" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CURSOR" & Chr(10), "CURSOR RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "DELETE" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "INSERT" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "UPDATE" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "DROP" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "SET" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "IF" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "UNION" & Chr(10), "RSV " & Chr(10), RegexOptions.IgnoreCase)
            ' In the tab forms the tab becomes a space, so the text can shrink by no more than the
            ' keyword lengths changed.
            Textin = Regex.Replace(Textin, "ALTER" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "FETCH" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "WHILE" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CLOSE" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CREATE" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "CURSOR" & Chr(9), "CURSOR RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "DELETE" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "INSERT" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "UPDATE" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "DROP" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "SET" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "IF" & Chr(9), "RSV ", RegexOptions.IgnoreCase)
            Textin = Regex.Replace(Textin, "UNION" & Chr(9), "RSV ", RegexOptions.IgnoreCase)

            ' Restores the CASE terminators hidden by the first loop.
            Textin = Textin.Replace("$$$", "END")

            Return Textin
        Catch
            Return Textin
        End Try
    End Function


    ''' <summary>
    ''' Collects every DECLARE statement that is not a cursor declaration and returns them joined
    ''' together, with BEGIN keywords blanked out. The function name serves as the accumulator, so
    ''' the Catch returns whatever was gathered before the failure.
    ''' </summary>
    Private Function FindDeclares(ByVal Textin As String) As String

        Dim i As Integer
        Dim cursorflag As Integer
        Dim TextLen As Integer
        Dim searchstart As Integer

        Try

            FindDeclares = ""

            ' The appended " RSV" means every DECLARE scan meets a terminator by the end of the
            ' text. The eleven padding spaces, added after TextLen is taken, keep the 7- and
            ' 8-character Substring reads inside the string.
            Textin = Textin & " RSV"
            TextLen = Textin.Length
            Textin = Textin & "           "

            For searchstart = 0 To TextLen
                ' Find index of start of next Select
                cursorflag = Textin.ToUpper.IndexOf("DECLARE", searchstart)
                If cursorflag = -1 Then Exit For
                searchstart = cursorflag

                ' Only a DECLARE followed by a line feed or space starts a statement. Any other
                ' following character, such as a tab, skips past the word.
                If Textin.Substring(searchstart + 7, 1) = Chr(10) Or Textin.Substring(searchstart + 7, 1) = Chr(32) Then
                    For i = (cursorflag + 7) To TextLen
                        ' A CURSOR found before any terminator drops this declaration: nothing is
                        ' appended, and searching resumes at the CURSOR word.
                        If Textin.ToUpper.Substring(i, 7) = "CURSOR " Or _
                        Textin.ToUpper.Substring(i, 7) = "CURSOR" & Chr(9) Or _
                        Textin.ToUpper.Substring(i, 7) = "CURSOR" & Chr(10) Then
                            cursorflag = i
                            Exit For
                        End If
                        ' The declaration ends at the first RSV marker (case-sensitive), the next
                        ' DECLARE, or a SELECT.
                        If Textin.Substring(i, 4) = "RSV " Or Textin.ToUpper.Substring(i, 8) = "DECLARE " _
                         Or Textin.ToUpper.Substring(i, 8) = "DECLARE" & Chr(10) Or Textin.ToUpper.Substring(i, 8) = "DECLARE" & Chr(9) _
                        Or Textin.ToUpper.Substring(i, 7) = "SELECT " Or Textin.ToUpper.Substring(i, 7) = "SELECT" & Chr(10) _
                        Or Textin.ToUpper.Substring(i, 7) = "SELECT" & Chr(9) Then
                            ' Appends the text from DECLARE up to, but not including, the
                            ' terminator.
                            FindDeclares = FindDeclares & Textin.Substring(cursorflag, i - cursorflag)
                            cursorflag = i
                            Exit For
                        End If
                    Next i
                    ' Next adds one, so the following search begins exactly at the terminator,
                    ' which may itself be the next DECLARE.
                    searchstart = cursorflag - 1
                Else
                    searchstart = searchstart + 7
                End If
            Next searchstart

            ' Removes BEGIN only in all-upper or all-lower case and only between spaces, tabs or
            ' line feeds, so mixed-case forms stay.
            FindDeclares = FindDeclares.Replace(" BEGIN" & Chr(9), " " & Chr(9))
            FindDeclares = FindDeclares.Replace(" BEGIN" & Chr(10), " " & Chr(10))
            FindDeclares = FindDeclares.Replace(" BEGIN ", " ")
            FindDeclares = FindDeclares.Replace(Chr(9) & "BEGIN" & Chr(9), Chr(9) & " " & Chr(9))
            FindDeclares = FindDeclares.Replace(Chr(9) & "BEGIN" & Chr(10), Chr(9) & " " & Chr(10))
            FindDeclares = FindDeclares.Replace(Chr(9) & "BEGIN ", Chr(9) & " ")
            FindDeclares = FindDeclares.Replace(Chr(10) & "BEGIN" & Chr(9), Chr(10) & " " & Chr(9))
            FindDeclares = FindDeclares.Replace(Chr(10) & "BEGIN" & Chr(10), Chr(10) & " " & Chr(10))
            FindDeclares = FindDeclares.Replace(Chr(10) & "BEGIN ", Chr(10) & " ")
            FindDeclares = FindDeclares.Replace(" begin" & Chr(9), " " & Chr(9))
            FindDeclares = FindDeclares.Replace(" begin" & Chr(10), " " & Chr(10))
            FindDeclares = FindDeclares.Replace(" begin ", " ")
            FindDeclares = FindDeclares.Replace(Chr(9) & "begin" & Chr(9), Chr(9) & " " & Chr(9))
            FindDeclares = FindDeclares.Replace(Chr(9) & "begin" & Chr(10), Chr(9) & " " & Chr(10))
            FindDeclares = FindDeclares.Replace(Chr(9) & "begin ", Chr(9) & " ")
            FindDeclares = FindDeclares.Replace(Chr(10) & "begin" & Chr(9), Chr(10) & " " & Chr(9))
            FindDeclares = FindDeclares.Replace(Chr(10) & "begin" & Chr(10), Chr(10) & " " & Chr(10))
            FindDeclares = FindDeclares.Replace(Chr(10) & "begin ", Chr(10) & " ")

            Return FindDeclares

        Catch
            Return FindDeclares
        End Try
    End Function

    ''' <summary>
    ''' Builds PlanCode from the declarations plus each SELECT it can cut out as a whole statement.
    ''' Subqueries in parentheses stay inside their outer statement. Any exception ends the scan
    ''' silently, leaving PlanCode as built so far.
    ''' </summary>
    Private Sub FindSelects(ByVal Textin As String)
        ' This sub searches textin for select statements that can be converted if they
        ' do not have other select statements hiding inside of them.

        Dim k As Integer
        Dim nokill As Boolean
        Dim Startchar As String
        Dim NewCode As String
        Dim ParenCount As Integer
        Dim Endindex As Integer
        Dim TextLen As Integer
        Dim startindex As Integer
        Dim justtest As Integer
        Dim searchstart, searchstart2, searchstart3 As Integer

        Try

            Textin = MarkReservedWords(Textin)

            ' A final line holding RSV ends the last statement. The trailing spaces pad the 4- and
            ' 6-character Substring reads near the end.
            Textin = Textin & Chr(10) & "RSV    "

            ' Replaces any earlier PlanCode with the declarations, so each call starts fresh.
            PlanCode = FindDeclares(SaveDeclares)
            TextLen = Textin.Length

            ' Turns the "RSV RSV" pairs that MarkReservedWords writes for END or OPEN before a tab
            ' into " END ".
            Textin = Textin.Replace("RSV RSV", " END ")
            ' Find index of start of next Select

            For searchstart = 0 To TextLen
                startindex = Textin.ToUpper.IndexOf("SELECT", searchstart)
                ParenCount = 0
                ' The method ends when no further SELECT exists.
                If startindex = -1 Then Return

                nokill = False
                ' Walks back to the start of the line. A single quote there makes this SELECT
                ' skipped, and the next search starts one character later.
                For searchstart2 = startindex To 0 Step -1
                    If Textin.Substring(searchstart2, 1) = Chr(10) Then
                        Exit For
                    End If
                    If Textin.Substring(searchstart2, 1) = "'" Then
                        nokill = True
                        searchstart = startindex
                        Exit For
                    End If
                Next searchstart2

                ' Skips words that begin with SELECTI.
                If Not (Textin.ToUpper.Substring(startindex + 1, 6) = "ELECTI") And Not nokill Then
                    For searchstart2 = startindex + 6 To TextLen
                        If Textin.Substring(searchstart2, 1) = "(" Then ParenCount = ParenCount + 1
                        If Textin.Substring(searchstart2, 1) = ")" Then ParenCount = ParenCount - 1
                        ' Scans forward while counting parentheses. The statement ends at an RSV
                        ' marker, or at another SELECT that is not followed by E or I.
                        If Textin.Substring(searchstart2, 4) = "RSV " Or Textin.Substring(searchstart2, 4) = "RSV^" Or _
                             (Textin.ToUpper.Substring(searchstart2, 6) = "SELECT" And _
                                Not Textin.ToUpper.Substring(searchstart2 + 6, 1) = "E" And _
                                Not Textin.ToUpper.Substring(searchstart2 + 6, 1) = "I") Then

                            nokill = True
                            If Textin.ToUpper.Substring(searchstart2, 6) = "SELECT" Then
                                ' Looks back from the inner SELECT past spaces and other
                                ' characters outside the set. An opening parenthesis means a
                                ' subquery, and scanning continues past it. A letter, digit,
                                ' comma, quote, ^ or - means the previous statement ended there.
                                For searchstart3 = searchstart2 - 1 To 1 Step -1
                                    Startchar = Textin.Substring(searchstart3, 1)
                                    justtest = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz12345678,'^-", Startchar)
                                    If Textin.Substring(searchstart3, 1) = "(" Then
                                        searchstart2 = searchstart2 + 2
                                        nokill = False
                                        Exit For
                                    ElseIf justtest Then
                                        Endindex = searchstart2
                                        nokill = True
                                        Exit For
                                    End If
                                Next searchstart3
                            Else
                                Endindex = searchstart2
                                nokill = True
                            End If
                            If nokill Then Exit For
                        End If
                    Next searchstart2

                    ' For "SELECT a FROM t" + LF + "UPDATE t SET a=1", the RSV that replaced
                    ' UPDATE is at 16, so NewCode is the first 16 characters, and trimming the
                    ' line feed leaves "SELECT a FROM t".
                    NewCode = Textin.Substring(startindex, Endindex - startindex)

                    NewCode = NewCode.Trim(Chr(10))
                    ' A count of -1 means a closing parenthesis from an enclosing expression was
                    ' taken in, and trailing ) characters are cut.
                    If ParenCount = -1 Then NewCode = NewCode.TrimEnd(")")
                    If ParenCount = 1 Then NewCode = NewCode.TrimStart("(")

                    ' Recounts over the trimmed statement, because the final test needs its
                    ' balance and not the scan's.
                    If Not ParenCount = 0 Then
                        ParenCount = 0
                        For k = 0 To NewCode.Length - 1
                            If NewCode.Substring(k, 1) = "(" Then
                                ParenCount = ParenCount + 1
                            End If
                            If NewCode.Substring(k, 1) = ")" Then
                                ParenCount = ParenCount - 1
                            End If
                        Next k
                    End If

                    ' A statement with ) but no ( loses every ).
                    If NewCode.IndexOf("(") = -1 And NewCode.IndexOf(")") > 1 Then NewCode = NewCode.Replace(")", "")
                    ' Only statements with a FROM, no # anywhere and balanced parentheses are
                    ' added. Trailing hyphens are stripped from PlanCode before the line break and
                    ' statement are appended.
                    If NewCode.IndexOf("#") = -1 And Not NewCode.ToUpper.IndexOf("FROM") = -1 And ParenCount = 0 Then
                        PlanCode = PlanCode.TrimEnd("-")
                        PlanCode = PlanCode & vbCrLf & NewCode
                    End If
                    ' The next search resumes at Endindex, which may be the SELECT that ended this
                    ' statement.
                    searchstart = Endindex - 1
                End If

            Next searchstart
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Checks the editor text for syntax on the server. ScanText keeps a copy of it. The result, or
    ''' the errors, replace the contents of RichTextBox2.
    ''' </summary>
    Private Sub ParseData()
        ' Set up SQL command to check for syntax errors.
        ScanText = RichTextBox1.Text
        ' With SET PARSEONLY ON, SQL Server parses later batches without compiling or running
        ' them. If this step fails, the method stops after a message box and RichTextBox2 is left
        ' unchanged.
        Dim strSQL As String = "set parseonly on; "
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandText = strSQL
        End With
        Try
            cmd.ExecuteNonQuery()
        Catch x As Exception
            ' Handle the error
            MsgBox("Their was a problem setting parseonly" & x.ToString, _
            MsgBoxStyle.OkOnly, "Error")
            Return
        End Try

        ' The database name goes inside brackets with each ] doubled, the T-SQL rule for delimited
        ' identifiers. The use statement therefore names exactly the chosen database and the parse
        ' runs in its context.
        cmd.CommandText = "use [" + Me.CboDatabase.Text.Replace("]", "]]") + "]; " & Chr(10) + ScanText

        Try
            ' A SqlException carries one entry per syntax error, and ErrorSQL lists them all. Any
            ' other exception is shown as text.
            cmd.ExecuteNonQuery()
        Catch e As SqlException
            ' Handle error
            ErrorSQL(e)
            Return
        Catch ex As Exception
            RichTextBox2.Text = "Errors were found: " & ex.ToString
            Return
        End Try
        ' Reached only when both commands ran without an exception.
        RichTextBox2.Text = "No Syntax errors were found."

    End Sub

    Function ClearComments(ByVal Textin As String) As String

        ' This function removes comments from the code.
        ' Single line comments (starting with --) are emptied
        ' to prepare the code to be parsed.  Multi-line 
        ' comments where the start and end are on different lines,
        ' are groomed so that only the comment is removed, not the
        ' entire line.

        Try
            Dim next_block_start As Integer
            Dim next_block_end As Integer
            Dim next_line_start As Integer
            Dim current_location As Integer = 0
            Dim next_comment As Integer = 0

            NoProcessFlag = False

            ' Loop to find start of next comment "/*"  and next line feed "/n"
            While current_location < Textin.Length
                next_comment = Textin.IndexOf("/*", current_location)
                If next_comment = -1 Then Exit While
                next_block_start = next_comment
                next_block_end = Textin.IndexOf("*/", next_comment + 2) + 2
                Dim saveblockend As Integer = next_block_end
                next_line_start = Textin.IndexOf(Chr(10), next_comment)
                ' A comment on the last line, with no line feed after it, ends with the text.
                If next_line_start = -1 Then next_line_start = Textin.Length
                If next_line_start > next_block_end - 2 And Not next_block_end = 1 Then _
                        next_line_start = next_block_end - 2

                ' remove nested commented lines.
                next_comment = next_comment + 2
                While next_comment < next_block_end
                    Textin = Textin.Remove(next_comment, next_line_start - next_comment)
                    next_comment = next_comment + 1
                    next_line_start = Textin.IndexOf(Chr(10), next_comment)
                    If next_line_start = -1 Then next_line_start = Textin.Length
                    current_location = next_line_start
                    If next_line_start > next_block_end Then Exit While
                    next_block_end = Textin.IndexOf("*/", next_block_start)
                    If next_block_end < next_line_start Then next_line_start = next_block_end
                    If next_block_end > saveblockend Then Exit While
                    saveblockend = next_block_end
                    If next_block_end = -1 Then Exit While
                End While
                If next_block_end = 1 Then Exit While
                current_location = Textin.IndexOf(Chr(10), current_location)
                If current_location = -1 Then Exit While
            End While

            ' find single line comments

            current_location = 0
            ' Each -- keeps its two dashes, but the rest of its line is removed.
            While current_location < Textin.Length
                next_comment = Textin.IndexOf("--", current_location)
                If next_comment = -1 Then Exit While
                current_location = next_comment + 2
                next_line_start = Textin.IndexOf(Chr(10), next_comment)
                ' A ^ earlier on the same line ends the removal there instead of at the line feed.
                Dim nextchar As Integer = Textin.IndexOf("^", next_comment)
                If nextchar < next_line_start And Not nextchar = -1 Then next_line_start = nextchar
                If next_line_start = -1 Then
                    next_line_start = Textin.Length
                End If
                ' For "a -- note" + LF + "b", the dashes are at 2 and the line feed at 9, so
                ' Remove(4, 5) leaves "a --" + LF + "b".
                Textin = Textin.Remove(next_comment + 2, next_line_start - 2 - next_comment)
                current_location = Textin.IndexOf(Chr(10), current_location)
                If current_location = -1 Then Exit While
            End While
            Return Textin

        Catch
            Return Textin
        End Try
    End Function

    ''' <summary>
    ''' Replaces the contents of RichTextBox2 with one block per SqlError, giving its index,
    ''' message, line number, source and procedure.
    ''' </summary>
    Sub ErrorSQL(ByVal sqlerr As SqlException)
        ' An err has occured.
        Dim err As String = ""
        Dim inc As Integer
        For inc = 0 To sqlerr.Errors.Count - 1
            err += "Index #" & inc.ToString() & vbCrLf & _
            "Message: " & sqlerr.Errors(inc).Message & vbCrLf & _
            "LineNumber: " & sqlerr.Errors(inc).LineNumber & vbCrLf & _
            "Source: " & sqlerr.Errors(inc).Source & vbCrLf & _
            "Procedure: " & sqlerr.Errors(inc).Procedure & vbCrLf
        Next
        RichTextBox2.Text = err
    End Sub


    ''' <summary>
    ''' Rebuilds RichTextBox2 from dtTextBox, one "Line:" entry per row. Rows numbered 9999 hold
    ''' errors raised while parsing.
    ''' </summary>
    Private Sub LoadTextBox2()
        Dim flag As Boolean
        Dim x As DataView
        Dim i As Integer

        flag = False

        RichTextBox2.Text = ""
        ' Setting Sort on the default view orders the rows by the Line Number column.
        dtTextBox.DefaultView.Sort = "Line Number"
        x = dtTextBox.DefaultView
        ' Trap errors being reported.
        For i = 0 To x.Count - 1
            ' The flag makes the banner appear once, just before the first row numbered 9999.
            If x.Item(i).Item("Line Number") = "9999" And Not flag Then
                flag = True
                RichTextBox2.Text = RichTextBox2.Text & " **** Below are Errors that SQL QA encountered while attempting **** " & vbCrLf & _
                        " **** to parse the data. These errors normally can be ignored   **** " & vbCrLf & _
                        " **** and should be treated as code where some checking could   **** " & vbCrLf & _
                        " **** not be completed. Errors always begin with line 9999      **** " & vbCrLf & vbCrLf
            End If
            RichTextBox2.Text = RichTextBox2.Text & "Line:" & x(i).Item("Line Number") & "  " & _
                 x.Item(i).Item("Error Text")
        Next
    End Sub

#End Region

#Region "Column Grid Event Handlers"

    ''' <summary>
    ''' Returns the grid named in prevgrid to its small 459 by 110 size. An unknown name changes
    ''' nothing, and calling it again is harmless.
    ''' </summary>
    Private Sub ShrinkGrid()
        If prevgrid = "DG_TableNames" Then
            DG_TableNames.Size = New System.Drawing.Size(459, 110)
        ElseIf prevgrid = "DG_Columns" Then
            DG_Columns.Size = New System.Drawing.Size(459, 110)
        ElseIf prevgrid = "DG_Indexes" Then
            DG_Indexes.Size = New System.Drawing.Size(459, 110)
        ElseIf prevgrid = "DG_Variables" Then
            DG_Variables.Size = New System.Drawing.Size(459, 110)
        ElseIf prevgrid = "DG_Relations" Then
            DG_Relations.Location = New System.Drawing.Point(DG_Relations.Location.X, 469)
            DG_Relations.Size = New System.Drawing.Size(459, 110)
        End If
    End Sub

    ''' <summary>
    ''' Shrinks the grid enlarged before, grows this one to 200 high above its neighbours, and
    ''' records it for the next ShrinkGrid.
    ''' </summary>
    Private Sub DG_Columns_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_Columns.MouseEnter
        ShrinkGrid()
        DG_Columns.Size = New System.Drawing.Size(459, 200)
        DG_Columns.BringToFront()
        prevgrid = "DG_Columns"
    End Sub

    Private Sub DG_Indexes_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_Indexes.MouseEnter
        ShrinkGrid()
        DG_Indexes.Size = New System.Drawing.Size(459, 200)
        DG_Indexes.BringToFront()
        prevgrid = "DG_Indexes"
    End Sub

    ''' <summary>
    ''' sender is typed Object, so Size, BringToFront and Name are bound late at run time.
    ''' ShrinkGrid later restores this grid only if its Name matches one of the names it tests.
    ''' </summary>
    Private Sub DG_Grid_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_TableNames.MouseEnter, DG_Variables.MouseEnter
        ShrinkGrid()
        sender.Size = New System.Drawing.Size(459, 200)
        sender.BringToFront()
        prevgrid = sender.Name
    End Sub

    ''' <summary>
    ''' DG_Relations sits at the bottom of the form, so it grows upwards. ShrinkGrid puts it back at
    ''' Y 469.
    ''' </summary>
    Private Sub DG_Relations_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_Relations.MouseEnter
        ShrinkGrid()
        ' Y 379 plus height 200 ends at 579, the same bottom edge as Y 469 plus height 110.
        DG_Relations.Location = New System.Drawing.Point(DG_Relations.Location.X, 379)
        DG_Relations.Size = New System.Drawing.Size(459, 200)
        DG_Relations.BringToFront()
        prevgrid = "DG_Relations"
    End Sub

    ''' <summary>
    ''' Moving onto the form or the message box shrinks whichever grid is enlarged.
    ''' </summary>
    Private Sub QueryAnalytics_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, RichTextBox2.MouseEnter
        ShrinkGrid()
    End Sub

#End Region

#Region "Form Event Handlers"

    ''' <summary>
    ''' Paints every line of the code box back to its background colour, which removes the
    ''' highlights, then collapses the selection to the start.
    ''' </summary>
    Private Sub CmdClearErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClearErrors.Click
        RichTextBox2.Clear()
        RichTextBox1.SelectAll()
        RichTextBox1.SelectionBackColor = RichTextBox1.BackColor
        RichTextBox1.Select(0, 0)
    End Sub

    ''' <summary>
    ''' Load disables Connect; it follows the Server box, typed or picked.
    ''' </summary>
    Private Sub CboServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboServer.TextChanged
        CmdConnect.Enabled = CboServer.Text <> ""
    End Sub

    ''' <summary>
    ''' Only shows a fixed help message; no control or field changes.
    ''' </summary>
    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        MsgBox("How to check your code:" & vbCrLf & vbCrLf & _
               "1. Enter a server name or pick one from the Server list (Add Server and Drop Server keep the list), then press Connect to Server." & vbCrLf & _
               "2. Pick the database that the code runs against from the Database list." & vbCrLf & _
               "3. Paste the code into the upper text box." & vbCrLf & _
               "4. Tick the checks to run: Relations, Scans, Rules, Permissions, Updates." & vbCrLf & _
               "5. Press Check Code. The findings are listed by line number in the lower text box, and their lines are highlighted in the code (pink for permissions)." & vbCrLf & _
               "6. Click on a line of the code to see its number in the Line Number box. Move the mouse onto a grid to enlarge it." & vbCrLf & _
               "7. Press Clear Errors to clear the messages and the highlighted lines.", MsgBoxStyle.OkOnly, "Help")
    End Sub

#End Region

End Class
