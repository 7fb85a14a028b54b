' Prepares the SQL script in RichTextBox1 for analysis and scans it, as one part of the
' QueryAnalytics form. CleanCode copies the box text into the shared Cleantext field, squeezes
' spacing, strips comment bodies and ends every line with a "^" marker and its zero-based line
' number. ChkPermissions and ChkForUpdates read Cleantext, count line feeds to find line numbers,
' add a row to dtTextBox for each keyword hit and highlight that line. SplitProcedures cuts
' Cleantext at procedure and function headers, puts each piece in CurrentText for four analysis
' routines, then binds the result tables to grids. CommentDynamicCode blanks dynamic SQL
' assignments using the "^" markers, and ChkPreceeder tests whether a text ends inside a filter
' condition.
Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks Cleantext one piece at a time, where each piece runs from one ALTER/CREATE PROCEDURE
    ''' or FUNCTION header to the next. Example: a CREATE PROCEDURE at 0 and an ALTER FUNCTION at 40
    ''' give the pieces 0..40 and 40..end, and then the loop stops.
    ''' </summary>
    Private Sub SplitProcedures()
        Dim APointer1, FPointer1, APointer2, FPointer2, CPointer As Integer
        CPointer = 0
        Dim NPointer As Integer = Cleantext.Length
        Colcnt = 0
        Try
            ' Searching from CPointer + 1 skips the header that starts the current piece, so each
            ' pass moves forward and the loop ends once CPointer reaches the text length.
            While CPointer < Cleantext.Length - 1

                APointer1 = Cleantext.ToUpper.IndexOf("ALTER PROCEDURE", CPointer + 1)
                FPointer1 = Cleantext.ToUpper.IndexOf("ALTER FUNCTION", CPointer + 1)
                APointer2 = Cleantext.ToUpper.IndexOf("CREATE PROCEDURE", CPointer + 1)
                FPointer2 = Cleantext.ToUpper.IndexOf("CREATE FUNCTION", CPointer + 1)
                ' Keeps the earlier of the two ALTER forms in APointer1, using the FUNCTION hit
                ' when the PROCEDURE one is missing (-1).
                If (FPointer1 < APointer1 Or APointer1 = -1) And (FPointer1 <> -1) Then APointer1 = FPointer1
                If (FPointer2 < APointer2 Or APointer2 = -1) And (FPointer2 <> -1) Then APointer2 = FPointer2
                ' NPointer becomes the earliest header found, or the text length when there is
                ' none, so the last piece runs to the end of the text.
                If APointer1 < Cleantext.Length And (APointer1 <> -1) Then NPointer = APointer1 Else NPointer = Cleantext.Length
                If APointer2 < NPointer And (APointer2 <> -1) Then NPointer = APointer2
                ' Any text before the first header falls into the first piece, because CPointer
                ' starts at 0.
                CurrentText = Cleantext.Substring(CPointer, NPointer - CPointer)
                'Update Progress Bar or label
                UpdateProgress(NPointer / (Cleantext.Length / 6) * 10, "Searching for variables positions:" & CPointer & " to " & NPointer)
                'gets the next Set of variables in codetext.  Does not contain set within functions
                GetVariables()
                'gets relations between tables and columns
                UpdateProgress(NPointer / (Cleantext.Length / 6) * 10, "Finding Relations positions:" & CPointer & " to " & NPointer)
                GetRelations()
                'Get columns used on WHERE conditions
                UpdateProgress(NPointer / (Cleantext.Length / 6) * 10, "Searching for Indexes positions:" & CPointer & " to " & NPointer)
                GetIndexedColumns()
                UpdateProgress(NPointer / (Cleantext.Length / 6) * 10, "Identifying available colums positions:" & CPointer & " to " & NPointer)
                GetColumns()
                ' The four routines above run in this order with CurrentText set to the current
                ' piece before the next piece is taken.
                CPointer = NPointer
            End While
            ' Grids are bound only after every piece is processed. An exception at any step ends
            ' the method with nothing reported, and grids after the failing line keep their
            ' earlier data source.
            DG_Variables.DataSource = dtv
            DG_Variables.Splits(0).DisplayColumns(0).Width = 180
            DG_Variables.Splits(0).DisplayColumns(1).Width = 80
            DG_Variables.Splits(0).DisplayColumns(2).Width = 80
            DG_Relations.DataSource = dtr
            DG_Relations.Splits(0).DisplayColumns(0).Width = 170
            DG_Relations.Splits(0).DisplayColumns(1).Width = 170
            DG_Relations.Splits(0).DisplayColumns(2).Width = 80
            DG_TableNames.DataSource = dt
            DG_TableNames.Splits(0).DisplayColumns(0).Width = 200
            DG_TableNames.Splits(0).DisplayColumns(1).Width = 50
            DG_TableNames.Splits(0).DisplayColumns(2).Width = 80
            DG_Indexes.DataSource = dtx
            DG_Indexes.Splits(0).DisplayColumns(0).Width = 120
            DG_Indexes.Splits(0).DisplayColumns(1).Width = 180
            DG_Indexes.Splits(0).DisplayColumns(2).Width = 120
            DG_Columns.DataSource = dtc
            DG_Columns.Splits(0).DisplayColumns(0).Width = 160
            DG_Columns.Splits(0).DisplayColumns(1).Width = 160
            DG_Columns.Splits(0).DisplayColumns(20).Width = 100
        Catch ex As Exception
        End Try
    End Sub
    Private Function CommentDynamicCode(ByVal textin As String) As String
        Dim ExcludeWhiteSpace, isrwhere As Boolean
        Dim CodeType As String
        Dim asciicode, start, EQLoc, AtLoc, StmtStart, LnCnt2, LineStart, LineEnd, AptCode, LfLoc As Integer
        Dim CurrentLetter As String
        Dim Z, Z2, Z3, Z4, Z5, Z6 As Integer
        Try
            CodeType = "LEFT"
            ' Without an exception, the result is the edited text; the early Return passes back
            ' the text with the sentinel attached.
            CommentDynamicCode = textin

            Z = 0
            ' The sentinel plus trailing spaces gives the 4- and 5-character Substring reads below
            ' room at the end, and "--999" is also checked for as an end mark.
            textin += " --999            "
            Z2 = textin.Length
            ' Each match moves Z to the nearer of the next "SELECT " and "SET ", and the method
            ' returns as soon as neither remains.
            While Z < Z2 - 5
                Z4 = textin.ToUpper.IndexOf("SELECT ", Z)
                Z5 = textin.ToUpper.IndexOf("SET ", Z)
                If Z4 = -1 And Z5 = -1 Then Return textin
                If Z5 <> -1 And Z4 <> -1 Then
                    If Z5 < Z4 Then Z = Z5 : start = Z5 Else Z = Z4 : start = Z4
                ElseIf Z5 <> -1 Then
                    Z = Z5 : start = Z5
                ElseIf Z4 <> -1 Then
                    Z = Z4 : start = Z4
                End If
                StmtStart = start
                LineEnd = 0
                ' The search window is 80 characters, or shorter near the end so that IndexOf's
                ' count stays inside the text.
                If start + 80 > Z2 Then Z3 = Z2 - (start + 1) Else Z3 = 80
                AtLoc = textin.IndexOf("@", start, Z3)
                EQLoc = textin.IndexOf("=", start, Z3)
                AptCode = textin.IndexOf("'", start, Z3)
                LfLoc = textin.IndexOf(vbLf, start, Z3)
                ' Accepts the match only when "@", "=", an apostrophe and a line feed appear in
                ' that order inside the window, which marks an assignment of a quoted string to a
                ' variable.
                If AtLoc <> -1 And AtLoc < EQLoc And EQLoc <> -1 And EQLoc < AptCode And AptCode <> -1 And AptCode < LfLoc And LfLoc <> -1 Then
                    'EQLOC is the @varedit = 'select ... part of the script 
                    Z = AptCode + 1
                    ' Starting after the opening apostrophe, CodeType "LEFT" means inside the
                    ' literal and "RIGHT" means after it has closed. Doubled apostrophes are
                    ' skipped as escaped quotes.
                    For Z6 = AptCode + 1 To Z2 - 7
                        CurrentLetter = textin.Substring(Z6, 1)
                        ' A nonzero asciicode means the character is a letter, digit or one of
                        ' ",-_@.", which counts as the start of new code once the literal has
                        ' closed.
                        asciicode = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz12345678,-_@.", CurrentLetter)

                        ' Z6 is at least AptCode + 1, so the Z6 - 1 read stays inside the text.
                        If textin.Substring(Z6, 1) = "'" And textin.Substring(Z6 - 1, 2) <> "''" And textin.Substring(Z6, 2) <> "''" And CodeType = "LEFT" Then
                            CodeType = "RIGHT"
                            asciicode = 0
                        ElseIf textin.Substring(Z6, 4) = "''''" Then
                            CodeType = "RIGHT"
                            asciicode = 0
                            Z6 = Z6 + 3
                        ElseIf textin.Substring(Z6, 3) = "'''" And CodeType = "LEFT" Then
                            CodeType = "RIGHT"
                            asciicode = 0
                            Z6 = Z6 + 2
                        ElseIf textin.Substring(Z6, 1) = "'" And textin.Substring(Z6 - 1, 2) <> "''" And textin.Substring(Z6, 2) <> "''" And CodeType = "RIGHT" Then
                            CodeType = "LEFT"
                            ExcludeWhiteSpace = False
                        ElseIf textin.Substring(Z6, 3) = "'''" And CodeType = "RIGHT" Then
                            CodeType = "LEFT"
                            ExcludeWhiteSpace = False
                            Z6 = Z6 + 2
                        ElseIf textin.Substring(Z6, 1) = "+" Then
                            ExcludeWhiteSpace = True
                            isrwhere = False
                        ElseIf textin.Substring(Z6, 4).ToUpper = "RSV^" Or textin.Substring(Z6, 5).ToUpper = "--999" Then
                            isrwhere = True
                        End If


                        ' LineEnd is the first code character after a closed literal that is not
                        ' joined by "+", which is where the dynamic statement stops.
                        If CodeType = "RIGHT" And ExcludeWhiteSpace = False And asciicode > 0 Then
                            LineEnd = Z6
                            Exit For
                        End If
                    Next
                    ' With no such character, the statement ends at the next "RSV^" in the window,
                    ' or at the text end when that is missing too.
                    If LineEnd = 0 Then LineEnd = textin.IndexOf("RSV^", Z, Z3)
                    If LineEnd = -1 Then LineEnd = Z2
                    Z6 = StmtStart
                    LnCnt2 = 0
                    ' Counts the line feeds from the statement start to LineEnd; the count ends
                    ' at the last line feed of the text.
                    While Z6 < LineEnd
                        Z6 = textin.IndexOf(vbLf, Z6) + 1
                        If Z6 = 0 Then Exit While
                        LnCnt2 = LnCnt2 + 1
                    End While
                    LineStart = StmtStart
                    ' asciicode is reused here to hold the position of the next "^" line marker.
                    asciicode = textin.IndexOf("^", LineStart)
                    ' This runs LnCnt2 times: once for each line counted from the statement start
                    ' to LineEnd.
                    For Z6 = 1 To LnCnt2
                        ' Deletes from the line start up to its "^" marker, so the line keeps only
                        ' "^N" and its line feed. Later positions shift left, which is why
                        ' LineStart and the marker are looked up again after each removal.
                        textin = textin.Remove(LineStart, asciicode - LineStart)
                        LineStart = textin.IndexOf(vbLf, LineStart) + 1
                        asciicode = textin.IndexOf("^", LineStart)
                    Next
                    ' Z2 is reset because the removals shortened the text and the loop bound
                    ' depends on it.
                    Z2 = textin.Length
                Else
                    ' A SELECT or SET that is not a string assignment is passed by one character
                    ' so the next search moves on.
                    Z = Z + 1
                End If

            End While
            CommentDynamicCode = textin
        Catch ex As Exception
            MsgBox("There was a problem with the CommentDynamicCode function. " & vbLf & "ERROR: " & ex.Message, MsgBoxStyle.OkOnly, "ERROR")
            Return textin
        End Try
    End Function

    ''' <summary>
    ''' Builds Cleantext from RichTextBox1 in three passes: block comment text, then "--" comment
    ''' text, then line marking. Each removal stops at a line feed, so the line count of the box is
    ''' kept.
    ''' </summary>
    Private Sub CleanCode()
        Dim Z, Z2, Z3, Z4, CmtEnd, LNE As Integer
        'remove wides spacing and tabs that way the string will have no extra spaces
        Cleantext = RichTextBox1.Text
        Cleantext = Cleantext.Replace(vbTab, " ")
        ' Each Replace runs once over the text, so these steps shrink runs of spaces but do not
        ' reduce every run to a single space.
        Cleantext = Cleantext.Replace("    ", " ")
        Cleantext = Cleantext.Replace("   ", " ")
        Cleantext = Cleantext.Replace("  ", " ")
        Cleantext = Cleantext.Replace("'''", "'")

        Z = 0
        Z2 = 0
        Z4 = 0

        NoProcessFlag = False
        Try

            'remove /* */ type remarks from the cleantext variable
            Z = 0
            While Z < Cleantext.Length
                Z2 = Cleantext.IndexOf("/*", Z)
                If Z2 = -1 Then Exit While Else Z3 = Z2
                CmtEnd = Cleantext.IndexOf("*/", Z2 + 2) + 2
                ' An unterminated block comment ends the block pass, as in ClearComments.
                If CmtEnd = 1 Then Exit While
                Dim Z5 As Integer = CmtEnd
                LNE = Cleantext.IndexOf(vbLf, Z2)
                ' A comment on the last line, with no line feed after it, ends with the text.
                If LNE = -1 Then LNE = Cleantext.Length
                If LNE > CmtEnd - 2 Then LNE = CmtEnd - 2 'look for end of line characters.
                Z2 = Z2 + 2
                While Z2 < CmtEnd
                    Cleantext = Cleantext.Remove(Z2, LNE - Z2)
                    Z2 = Z2 + 2
                    LNE = Cleantext.IndexOf(vbLf, Z2)
                    If LNE = -1 Then LNE = Cleantext.Length
                    Z = LNE
                    If LNE > CmtEnd Then Exit While
                    CmtEnd = Cleantext.IndexOf("*/", Z3)
                    If CmtEnd > Z5 Then Exit While 'exit if there is more text outside of the new current comment
                    Z5 = CmtEnd
                    If CmtEnd = -1 Then Exit While
                End While
                If CmtEnd = -1 Then Exit While
                Z = Cleantext.IndexOf(vbLf, Z)
                If Z = -1 Then Exit While
            End While
            'remove -- remarks from the cleantext variable
            Z = 0
            ' Keeps each "--" and its line feed but drops the rest of the line. Example: "a --xy"
            ' then a line feed gives Z2 = 2, LNE = 6, and Remove(4, 2) drops "xy".
            While Z < Cleantext.Length
                Z2 = Cleantext.IndexOf("--", Z)
                If Z2 = -1 Then Exit While Else Z = Z2 + 2
                LNE = Cleantext.IndexOf(vbLf, Z2)
                If LNE = -1 Then LNE = Cleantext.Length
                Cleantext = Cleantext.Remove(Z2 + 2, LNE - 2 - Z2)
                Z = Cleantext.IndexOf(vbLf, Z)
                If (Z = -1) Then Exit While
            End While
            'add "^" and the line number to the end of each line
            Z = 0
            ' Each line gets "^" and a count starting at 0 before its line feed, so "A", line
            ' feed, "B" becomes "A^0", line feed, "B^1". The next IndexOf finds the same line feed
            ' after it has shifted.
            While Z < Cleantext.Length
                Z2 = Cleantext.IndexOf(vbLf, Z)
                If Z2 = -1 Then Exit While
                Cleantext = Cleantext.Insert(Z2, "^" & Z4)
                Z4 = Z4 + 1
                Z = Cleantext.IndexOf(vbLf, Z) + 1

            End While
            ' The last line has no line feed, so its marker is appended at the end.
            Cleantext = Cleantext & "^" & Z4

        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Counts line feeds to track the zero-based line number, matching the "^N" markers, and logs
    ''' and highlights pink each permission-related keyword found in the uppercased text.
    ''' </summary>
    Private Sub ChkPermissions()
        Dim Z2, Z3, curline As Integer
        Dim ccode As String
        ccode = Cleantext.ToUpper
        Z2 = ccode.Length
        Try
            ' The upper bound keeps the longest read, the 17 characters of "SP_CHANGEDBOWNER ",
            ' inside the text, so the last 16 characters are not examined.
            For Z3 = 0 To Z2 - 17
                If ccode.Substring(Z3, 1) = vbLf Then
                    curline = curline + 1
                Else

                    If ccode.Substring(Z3, 6) = "GRANT " Then
                        ' Most keywords include a trailing space, so they match only when a space
                        ' follows them.
                        dtTextBox.Rows.Add(curline, "Found ""grant "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        ' Skipping ahead by the keyword length, plus the For step, moves past the
                        ' matched keyword.
                        Z3 = Z3 + 5
                    ElseIf ccode.Substring(Z3, 5) = "DENY " Then
                        dtTextBox.Rows.Add(curline, "  Found ""DENY "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 4
                    ElseIf ccode.Substring(Z3, 7) = "REVOKE " Then
                        dtTextBox.Rows.Add(curline, "  Found ""REVOKE "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 6
                    ElseIf ccode.Substring(Z3, 12) = "SP_ADDLOGIN " Then
                        dtTextBox.Rows.Add(curline, "  Found ""sp_addlogin "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 11
                    ElseIf ccode.Substring(Z3, 11) = "SP_ADDUSER " Then
                        dtTextBox.Rows.Add(curline, "  Found ""sp_adduser "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 10
                    ElseIf ccode.Substring(Z3, 17) = "SP_CHANGEDBOWNER " Then
                        dtTextBox.Rows.Add(curline, "  Found ""sp_changedbowner "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 16
                    ElseIf ccode.Substring(Z3, 12) = "SP_DROPUSER " Then
                        dtTextBox.Rows.Add(curline, "  Found ""sp_dropuser "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 11
                    ElseIf ccode.Substring(Z3, 11) = "ALTER USER " Then
                        dtTextBox.Rows.Add(curline, "  Found ""alter user "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 10
                    ElseIf ccode.Substring(Z3, 10) = "DROP USER " Then
                        dtTextBox.Rows.Add(curline, "  Found ""drop user "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 9
                    ElseIf ccode.Substring(Z3, 13) = "CREATE LOGIN " Then
                        dtTextBox.Rows.Add(curline, "  Found ""create login "" in the code, This will alter permissions on the database or server" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 12
                    ElseIf ccode.Substring(Z3, 11) = "XP_CMDSHELL" Then
                        dtTextBox.Rows.Add(curline, "  Found ""xp_cmdshell "" in the code, This instruction is frequently used in cyber attacks " & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 11
                    ElseIf ccode.Substring(Z3, 10) = "OPENROWSET" Then
                        dtTextBox.Rows.Add(curline, "  Found ""openrowset "" in the code, This instruction is frequently used in cyber attacks " & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 10
                    ElseIf ccode.Substring(Z3, 14) = "OPENDATASOURCE" Then
                        dtTextBox.Rows.Add(curline, "  Found ""opendatasource "" in the code, This instruction is frequently used in cyber attacks" & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Pink")
                        Z3 = Z3 + 14
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Scans the uppercased Cleantext with the same line counting as ChkPermissions, logging and
    ''' highlighting yellow each data-changing keyword.
    ''' </summary>
    Private Sub ChkForUpdates()
        Dim ccode As String
        Dim Z2, Z3, curline As Integer
        ccode = Cleantext.ToUpper
        Z2 = ccode.Length
        Try
            For Z3 = 0 To Z2 - 17
                If ccode.Substring(Z3, 1) = vbLf Then
                    curline = curline + 1
                Else

                    ' Each of these three jumps seven characters and then takes the For step, so
                    ' the scan resumes one character past the trailing space.
                    If ccode.Substring(Z3, 7) = "INSERT " Then
                        dtTextBox.Rows.Add(curline, "Found ""INSERT "" in the code. " & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Yellow")
                        Z3 = Z3 + 7
                    ElseIf ccode.Substring(Z3, 7) = "UPDATE " Then
                        dtTextBox.Rows.Add(curline, "  Found ""UPDATE "" in the code. " & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Yellow")
                        Z3 = Z3 + 7
                    ElseIf ccode.Substring(Z3, 7) = "DELETE " Then
                        dtTextBox.Rows.Add(curline, "  Found ""DELETE "" in the code. " & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Yellow")
                        Z3 = Z3 + 7
                    ElseIf ccode.Substring(Z3, 3) = "BCP" Then
                        dtTextBox.Rows.Add(curline, "  Found ""BCP "" in the code. " & vbCrLf & vbCrLf)
                        HiLightLineNumber(curline, "Yellow")
                        Z3 = Z3 + 3
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the last WHERE, AND or OR comes after the last SELECT, meaning the text
    ''' ends inside a filter condition. Example: "SELECT A FROM T WHERE X" gives True.
    ''' </summary>
    Private Function ChkPreceeder(ByVal inline As String) As Boolean
        Dim wloc, sloc As Integer
        ' The checks are case-sensitive, so the input is expected in upper case. With no SELECT,
        ' sloc is -1 and any hit returns True.
        If inline.Contains("WHERE ") Then
            wloc = inline.LastIndexOf("WHERE")
            sloc = inline.LastIndexOf("SELECT")
            If wloc > sloc Then Return True
        End If
        ' A WHERE placed before a later SELECT, as in "WHERE X IN (SELECT Y", does not return; the
        ' AND and OR checks still run.
        If inline.Contains("AND ") Then
            wloc = inline.LastIndexOf("AND ")
            sloc = inline.LastIndexOf("SELECT")
            If wloc > sloc Then Return True
        End If
        ' Substring tests mean "OR " also matches the end of a word such as "FOR ".
        If inline.Contains("OR ") Then
            wloc = inline.LastIndexOf("OR ")
            sloc = inline.LastIndexOf("SELECT")
            If wloc > sloc Then Return True
        End If

        ChkPreceeder = False

    End Function

End Class
