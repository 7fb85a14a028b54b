' Scans SQL text for FROM clauses and records the table references it recognises, storing each
' name, its alias and a line number in Table_Names_Array at row Colcnt and passing the same three
' values to dt.Rows.Add. InAFrom runs an outer loop that finds each standalone FROM and an inner
' character loop that moves between reading a name, reading an alias and waiting for a separator
' or a closing keyword, steered by SELECT_PASS and three Boolean flags. A parenthesised SELECT
' inside the list is cut out and handed to InnerSelect with the line number of its closing
' parenthesis, after NewStart is set to that position. Colcnt is only increased here, so each call
' appends after rows already stored.
Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes raw query text, in which "^" may stand for a line break; its only output is the rows
    ''' it adds. Any exception raised during the scan is caught and ends it, and rows already added
    ''' are kept.
    ''' </summary>
    Private Sub InAFrom(ByVal FromText As String)
        Dim Length, runpointer, runpointer2, SELECT_START_POINT, FromCount, NewSelectStart, PassCount, Omit_Countr As Integer
        Dim HoldLineNum, Pass1Test, Pass0Test, ParenCount, SELECT_FIRST, newlinepos As Integer
        Dim buff, buff2 As String
        Dim theletter As Char
        ' TextStart is set while a table name is being read, TextCap while an alias is being read,
        ' and NotComma once an alias has begun; SELECT_PASS, declared below, is True when the next
        ' identifier characters belong to a table name.
        Dim TextCap, TextStart, NotComma As Boolean


        Try

            NewSelectStart = 0
            Omit_Countr = 0
            TextStart = False
            NotComma = False

            newlinepos = FromText.ToUpper.IndexOf("FROM ")
            If newlinepos = -1 Then newlinepos = FromText.ToUpper.IndexOf("FROM^")
            If newlinepos = -1 Then newlinepos = FromText.ToUpper.IndexOf("FROM" + vbTab)

            ' Loop bounds use the length of the original text, so the scans stop at the first
            ' padding character of FromTextPlus.
            Length = FromText.Length

            Dim FromTextPlus As String

            ' The eight spaces and line feed keep look-ahead reads of up to eight characters, such
            ' as "GROUP BY", inside the string at the last scanned index: for a 10-character
            ' FromText the scan ends at index 10, and Substring(10, 8) reaches index 17 of a
            ' 19-character string.
            FromTextPlus = FromText + "        " + vbLf

            ' The same three FROM forms are searched in the padded text; when none is present,
            ' nothing is recorded.
            FromCount = FromTextPlus.ToUpper.IndexOf("FROM ")
            If FromCount = -1 Then FromCount = FromTextPlus.ToUpper.IndexOf("FROM^")
            If FromCount = -1 Then FromCount = FromTextPlus.ToUpper.IndexOf("FROM" + vbTab)
            If FromCount < 0 Then Exit Sub

            Dim SELECT_PASS As Boolean
            SELECT_PASS = False
            NotComma = False

            ' Each iteration tests one position for a standalone FROM. When a FROM list has been
            ' read, runpointer is moved to where reading stopped, and because VB uses the changed
            ' loop variable, the next test starts one character after that.
            For runpointer = FromCount To Length

                newlinepos = runpointer

                ' The scan starts only at FROM followed by a space, a tab or "^", and not at one
                ' that ends a longer name, as in DateFrom.
                If (FromTextPlus.ToUpper.Substring(newlinepos, 5) = "FROM " = True Or FromTextPlus.ToUpper.Substring(newlinepos, 5) = "FROM" + vbTab = True Or FromTextPlus.ToUpper.Substring(newlinepos, 5) = "FROM" + "^" = True) AndAlso
                        (newlinepos = 0 OrElse InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789_@#", FromTextPlus.Substring(newlinepos - 1, 1)) = 0) Then
                    'start of process

                    SELECT_START_POINT = FromTextPlus.ToUpper.IndexOf("FROM", runpointer) + 4
                    ' SELECT_START_POINT is the index just after the four letters of FROM, and
                    ' SELECT_PASS = True means the first identifier characters met form a table
                    ' name.
                    SELECT_PASS = True
                    ' Walk of the FROM list. Trace "FROM [dbo].[T] o, C c WHERE": "[dbo].[T]" goes
                    ' into buff, the space closes it, "o" opens the alias, the comma stores the
                    ' row ("[dbo].[T]", "o") and sets SELECT_PASS again, "C" and "c" are read the
                    ' same way, the space after "c" stores the second row, and the W of WHERE, met
                    ' with every flag False, ends the walk.
                    For runpointer2 = SELECT_START_POINT To Length


                        theletter = FromTextPlus.Substring(runpointer2, 1)
                        ' A "--" pair is stepped over so the character after it is the one
                        ' examined; the For step then moves past that character too.
                        If FromTextPlus.Substring(runpointer2, 2) = "--" Then
                            runpointer2 = runpointer2 + 2
                            theletter = FromTextPlus.Substring(runpointer2, 1)
                        End If

                        '^ in place of new line
                        If theletter = "^" Then
                            ' "^" marks a line break: the scan jumps to the next real line feed
                            ' and examines it, so the rest of that line is ignored. With no line
                            ' feed left, the character is treated as a comma and the pointer is
                            ' set to Length, which ends the walk after this step.
                            runpointer2 = FromTextPlus.IndexOf(vbLf, runpointer2)
                            If runpointer2 = -1 Then
                                theletter = ","
                                runpointer2 = Length
                            Else
                                theletter = FromTextPlus.Substring(runpointer2, 1)
                            End If
                        End If '^ in place of new line

                        'here we capture select statements inside from statements
                        If theletter = "(" And (FromTextPlus.ToUpper.Substring(runpointer2 + 1, 6) = "SELECT" Or FromTextPlus.ToUpper.Substring(runpointer2 + 2, 6) = "SELECT") Then
                            ' Pass0Test keeps the position of the opening parenthesis; SELECT is
                            ' accepted directly after it or after one other character, such as a
                            ' space or line feed.
                            Pass0Test = runpointer2

                            ParenCount = 0

                            ' Finds the balancing parenthesis by counting from the opening one:
                            ' for "(SELECT a FROM (b)) x" the count goes 1, 2, 1, 0, so
                            ' NewSelectStart lands on the second ")" and the inner ")" is passed
                            ' over.
                            For PassCount = runpointer2 To Length
                                If (FromTextPlus.Substring(PassCount, 1) = "(") Then
                                    ParenCount = (ParenCount + 1)
                                End If
                                If (FromTextPlus.Substring(PassCount, 1) = ")") Then
                                    ParenCount = (ParenCount - 1)
                                End If

                                If (FromTextPlus.Substring(PassCount, 1) = ")" And ParenCount = 0) Then
                                    NewSelectStart = PassCount
                                    Exit For
                                End If

                            Next 'PassCount

                            ' NewSelectStart is 0 when no balancing parenthesis has been found in
                            ' this call, and a position at or past Length lies in the padding; in
                            ' either case the subquery is not passed on.
                            If (NewSelectStart < Length And NewSelectStart <> 0) Then

                                NewStart = NewSelectStart
                                HoldLineNum = getlinenumber_Holdtext(FromTextPlus, (NewSelectStart))

                                Dim textholding As String

                                ' textholding runs from the opening parenthesis up to, but not
                                ' including, the closing one, and runpointer2 then moves to that
                                ' closing parenthesis so the walk resumes after the subquery.
                                textholding = FromTextPlus.Substring(Pass0Test, NewSelectStart - Pass0Test)

                                runpointer2 = NewSelectStart

                                ' InnerSelect receives the subquery text and the line number that
                                ' getlinenumber_Holdtext gives for the closing parenthesis.
                                InnerSelect(textholding, HoldLineNum)


                            End If

                            ' With SELECT_PASS False, the word after the subquery is not collected
                            ' as a table name.
                            SELECT_PASS = False

                            'grab the name of the table in the first SELECT 

                            For PassCount = runpointer2 To FromTextPlus.IndexOf(vbLf, runpointer2)

                                theletter = FromTextPlus.Substring(PassCount, 1)

                                Pass1Test = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz", theletter)

                                ' Pass1Test is the 1-based InStr position, so comparing it with
                                ' Nothing (0 for Integer) means "is a letter". At the first letter
                                ' on the rest of the line, the pointer moves to the next space,
                                ' skipping that word, and theletter becomes a space so the checks
                                ' below see a separator; if IndexOf finds no space, the pointer
                                ' goes to the line feed instead.
                                If Pass1Test <> Nothing Then
                                    runpointer2 = FromTextPlus.IndexOf(" ", PassCount)
                                    If runpointer2 = -1 Then
                                        runpointer2 = FromTextPlus.IndexOf(vbLf, PassCount)
                                        theletter = " "
                                        Exit For
                                    End If
                                    theletter = " "
                                    Exit For
                                End If
                            Next 'PassCount

                        End If
                        ' Characters that may form a name or alias are letters, digits and -@_#.[]
                        ' so a bracketed, schema-qualified name such as [dbo].[Orders] is read as
                        ' one token. InStr returns 0 for any other character, and the "= Nothing"
                        ' tests below treat that as a separator.
                        Pass1Test = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-@_#.[]", theletter)

                        ' Table-name characters accumulate in buff; SELECT_FIRST keeps the
                        ' position of the first one, which supplies the row's line number.
                        If Pass1Test <> Nothing And SELECT_PASS = True Then

                            If TextStart = False Then
                                SELECT_FIRST = runpointer2
                            End If

                            TextStart = True
                            buff = buff + theletter


                        ElseIf Pass1Test <> Nothing And TextCap = True Then

                            ' Alias characters accumulate in buff2 while TextCap is set.
                            NotComma = True

                            buff2 = buff2 + theletter

                        ElseIf Pass1Test = Nothing And TextStart = True And theletter = "'" Then

                            ' A quote after a name has started is taken as a string literal, so
                            ' the partial name and alias are thrown away and the walk stops; the
                            ' outer loop then moves on from one past where this FROM was found.
                            buff = ""
                            buff2 = ""
                            SELECT_PASS = False
                            TextCap = False
                            TextStart = False
                            NotComma = False

                            Omit_Countr = 0

                            Exit For

                        ElseIf Pass1Test = Nothing And TextStart = True Then

                            ' Any other separator closes the table name. If it is a line feed,
                            ' Omit_Countr keeps the line number of a position four characters
                            ' back; a row uses it when its name is followed by a closing keyword.
                            ' It is captured only at the first such line feed after a row is
                            ' stored.
                            If theletter = vbLf And Omit_Countr = 0 Then
                                Omit_Countr = getlinenumber_Holdtext(FromTextPlus, (runpointer2 - 4))
                            End If

                            SELECT_PASS = False

                        ElseIf FromTextPlus.Substring(runpointer2, 4).ToUpper = "WITH" Then
                            ' Reached only when no earlier branch applied, such as on a W with no
                            ' name or alias being read; the parenthesised block after WITH is
                            ' stepped over.
                            Dim runpointer3 As Integer

                            Dim ParenToCount As Integer

                            Dim NextLetter As String
                            ParenToCount = 0

                            Dim run_it As Boolean

                            run_it = False

                            ' Counting starts three characters on, and the first point where the
                            ' count returns to 0 after at least one "(" ends the block; for "WITH
                            ' (NOLOCK)" runpointer2 lands on ")". If no "(" is found, the pointer
                            ' is left unchanged.
                            For runpointer3 = (runpointer2 + 3) To Length

                                NextLetter = FromTextPlus.Substring(runpointer3, 1)

                                If NextLetter = "(" Then
                                    ParenToCount = ParenToCount + 1
                                    run_it = True
                                End If
                                If NextLetter = ")" Then
                                    ParenToCount = ParenToCount - 1
                                End If


                                ' run_it keeps the loop from ending at characters before the first
                                ' "(", where the count is still 0.
                                If ParenToCount = 0 And run_it = True Then
                                    runpointer2 = runpointer3

                                    Exit For

                                End If

                            Next

                        ElseIf theletter = "," And TextStart = True Then

                            TextCap = False

                            ' An alias made of only the two dashes of a comment marker is cleared.
                            If buff2 = "--" Then buff2 = ""

                            ' Each stored row fills three columns of Table_Names_Array: name,
                            ' alias, and the line number found at SELECT_FIRST.
                            Table_Names_Array(Colcnt, 0) = buff
                            Table_Names_Array(Colcnt, 1) = buff2


                            Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(FromTextPlus, (SELECT_FIRST))

                            ' The same three values go to dt.Rows.Add, and Colcnt then moves to
                            ' the next free row index.
                            dt.Rows.Add(buff, buff2, Table_Names_Array(Colcnt, 2))

                            buff = ""
                            buff2 = ""

                            Colcnt = Colcnt + 1

                            ' After a comma the next identifier starts another table name, so
                            ' SELECT_PASS is set again; runpointer follows runpointer2 so the
                            ' outer loop resumes past this point.
                            SELECT_PASS = True
                            TextCap = False
                            TextStart = False
                            NotComma = False

                            Omit_Countr = 0
                            runpointer = runpointer2

                        ElseIf theletter = "," And NotComma = True Then


                            ' A comma after an alias stores the row just as above, and reading
                            ' restarts with the next table in the list.
                            TextCap = False

                            If buff2 = "--" Then buff2 = ""

                            Table_Names_Array(Colcnt, 0) = buff
                            Table_Names_Array(Colcnt, 1) = buff2

                            Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(FromTextPlus, (SELECT_FIRST))

                            dt.Rows.Add(buff, buff2, Table_Names_Array(Colcnt, 2))
                            buff = ""
                            buff2 = ""

                            Colcnt = Colcnt + 1
                            SELECT_PASS = True
                            TextCap = False
                            TextStart = False
                            NotComma = False
                            Omit_Countr = 0
                            runpointer = runpointer2

                        ElseIf theletter = "," Then
                            ' A comma with no open name or alias stores nothing; it only clears
                            ' the buffers and sets SELECT_PASS for the next name.
                            buff = ""
                            buff2 = ""

                            TextCap = False

                            SELECT_PASS = True
                            TextStart = False
                            NotComma = False
                            Omit_Countr = 0
                            runpointer = runpointer2

                        ElseIf Pass1Test = Nothing And NotComma = True Then

                            ' A separator after an alias stores the row. Since no comma follows,
                            ' SELECT_PASS stays False and the text is then tested against the
                            ' closing markers.
                            TextCap = False

                            If buff2 = "--" Then buff2 = ""
                            Table_Names_Array(Colcnt, 0) = buff
                            Table_Names_Array(Colcnt, 1) = buff2

                            Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(FromTextPlus, (SELECT_FIRST))

                            dt.Rows.Add(buff, buff2, Table_Names_Array(Colcnt, 2))

                            buff = ""
                            buff2 = ""

                            Colcnt = Colcnt + 1

                            SELECT_PASS = False
                            TextCap = False
                            TextStart = False
                            NotComma = False

                            Omit_Countr = 0
                            ' Mid is 1-based, so Mid(text, runpointer2 + 1, n) reads the same
                            ' characters as Substring(runpointer2, n), and the test starts at the
                            ' current character. When the text there begins with ";", a quote,
                            ' "--" or one of the listed keywords, the walk ends.
                            runpointer = runpointer2

                            If Mid(FromTextPlus, runpointer2 + 1, 1) = ";" Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "WHERE " Or
                                             Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "SELECT " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "INNER " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "LEFT " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "ALTER " Or
                                             Mid(FromTextPlus.ToUpper, runpointer2 + 1, 4) = "AND " Or
                                              Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "BEGIN " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 4) = "CASE" Or
                                              Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "CREATE " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "CURSOR" Or
                                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "DELETE " Or
                                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 3) = "OR " Or
                                        Mid(FromTextPlus.ToUpper, runpointer2 + 1, 2) = "--" Or
                                      Mid(FromTextPlus.ToUpper, runpointer2 + 1, 1) = "'" Or
                                    Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "HAVING " Or
                                  Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "ORDER " Or
                                Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "UPDATE " Or
                              Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "JOIN " Or
                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "OPEN " Or
                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "INTO " Or
                        Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "UNION " Or
                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "OUTER " Or
                                Mid(FromTextPlus.ToUpper, runpointer2 + 1, 8) = "GROUP BY" Or
                      Mid(FromTextPlus.ToUpper, runpointer2 + 1, 3) = "IF " Then

                                Exit For

                            End If

                        ElseIf SELECT_PASS = False And TextCap = False And TextStart = False And NotComma = False Then

                            ' With no name or alias open and no comma pending, the walk waits for
                            ' one of the same closing markers. On a match, runpointer takes this
                            ' position so the outer loop looks for the next FROM from here on.
                            If Mid(FromTextPlus, runpointer2 + 1, 1) = ";" Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "WHERE " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "SELECT " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "INNER " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "LEFT " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "ALTER " Or
                                             Mid(FromTextPlus.ToUpper, runpointer2 + 1, 4) = "AND " Or
                                              Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "BEGIN " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 4) = "CASE" Or
                                              Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "CREATE " Or
                                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "CURSOR" Or
                                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "DELETE " Or
                                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 3) = "OR " Or
                                        Mid(FromTextPlus.ToUpper, runpointer2 + 1, 2) = "--" Or
                                      Mid(FromTextPlus.ToUpper, runpointer2 + 1, 1) = "'" Or
                                    Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "HAVING " Or
                                  Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "ORDER " Or
                                Mid(FromTextPlus.ToUpper, runpointer2 + 1, 7) = "UPDATE " Or
                              Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "JOIN " Or
                            Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "OPEN " Or
                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 5) = "INTO " Or
                        Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "UNION " Or
                          Mid(FromTextPlus.ToUpper, runpointer2 + 1, 6) = "OUTER " Or
                                Mid(FromTextPlus.ToUpper, runpointer2 + 1, 8) = "GROUP BY" Or
                      Mid(FromTextPlus.ToUpper, runpointer2 + 1, 3) = "IF " Then


                                runpointer = runpointer2

                                Exit For

                            End If

                        ElseIf Pass1Test <> Nothing And SELECT_PASS = False And TextStart = True Then

                            ' An identifier after a closed table name is either a closing keyword,
                            ' which stores the row without an alias, or the start of the alias.
                            If FromTextPlus.Substring(runpointer2, 1) = ";" Or
                                        FromTextPlus.Substring(runpointer2, 6).ToUpper = "WHERE " Or
                                    FromTextPlus.Substring(runpointer2, 7).ToUpper = "SELECT " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "INNER " Or
                                    FromTextPlus.Substring(runpointer2, 5).ToUpper = "LEFT " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "ALTER " Or
                                    FromTextPlus.Substring(runpointer2, 4).ToUpper = "AND " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "BEGIN " Or
                                    FromTextPlus.Substring(runpointer2, 4).ToUpper = "CASE" Or
                                    FromTextPlus.Substring(runpointer2, 7).ToUpper = "CREATE " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "CURSOR" Or
                                    FromTextPlus.Substring(runpointer2, 7).ToUpper = "DELETE " Or
                                    FromTextPlus.Substring(runpointer2, 3).ToUpper = "OR " Or
                                    FromTextPlus.Substring(runpointer2, 2).ToUpper = "--" Or
                                    FromTextPlus.Substring(runpointer2, 1).ToUpper = "'" Or
                                    FromTextPlus.Substring(runpointer2, 7).ToUpper = "HAVING " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "ORDER " Or
                                    FromTextPlus.Substring(runpointer2, 7).ToUpper = "UPDATE " Or
                                    FromTextPlus.Substring(runpointer2, 5).ToUpper = "JOIN " Or
                                    FromTextPlus.Substring(runpointer2, 5).ToUpper = "OPEN " Or
                                    FromTextPlus.Substring(runpointer2, 5).ToUpper = "INTO " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "UNION " Or
                                    FromTextPlus.Substring(runpointer2, 6).ToUpper = "OUTER " Or
                                    FromTextPlus.Substring(runpointer2, 8).ToUpper = "GROUP BY" Or
                            FromTextPlus.Substring(runpointer2, 3).ToUpper = "IF " Then

                                TextCap = False

                                Table_Names_Array(Colcnt, 0) = buff

                                If buff2 = "--" Then buff2 = ""
                                Table_Names_Array(Colcnt, 1) = buff2

                                ' When the name ended at a line feed, Omit_Countr holds a captured
                                ' line number and is used; otherwise the line is taken at
                                ' SELECT_FIRST.
                                If (Omit_Countr > 0) Then
                                    Table_Names_Array(Colcnt, 2) = Omit_Countr
                                Else
                                    Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(FromTextPlus, (SELECT_FIRST))
                                End If

                                dt.Rows.Add(buff, buff2, Table_Names_Array(Colcnt, 2))

                                buff = ""
                                buff2 = ""

                                Colcnt = Colcnt + 1

                                SELECT_PASS = False
                                TextStart = False
                                TextCap = False
                                NotComma = False

                                Omit_Countr = 0
                                'Start runpointer at runpointer2
                                runpointer = runpointer2
                                ' Stops the walk; the outer loop resumes one past the keyword's
                                ' first character.
                                Exit For
                            Else
                                ' AS is skipped because it sometimes causes errors to have AS entered in as the table name.
                                If FromTextPlus.ToUpper.Substring(runpointer2, 3) = "AS " Then
                                    ' "AS " is stepped over so it is not read as the alias: the
                                    ' pointer moves to the space and the For step moves past it,
                                    ' so "Orders AS o" gives alias "o".
                                    runpointer2 = runpointer2 + 2
                                Else
                                    ' Any other word starts the alias: clearing TextStart closes
                                    ' the name, and TextCap and NotComma send later identifier
                                    ' characters and the next separator to the alias branches.
                                    TextCap = True
                                    NotComma = True
                                    TextStart = False
                                    buff2 = buff2 + theletter
                                End If


                            End If

                        End If
                    Next

                Else

                    ' No standalone FROM here. newlinepos is one ahead of runpointer, so
                    ' runpointer is left where it was and the For step moves on by one.
                    newlinepos = newlinepos + 1
                    runpointer = newlinepos - 1

                End If

            Next

            'complete last pass

            If buff <> "" Then

                If buff2 = "--" Then
                    buff2 = ""
                End If

                ' A name still in buff after the scan is stored as a final row; its line column is
                ' Omit_Countr as text, which is "0" when no line number was captured.
                Table_Names_Array(Colcnt, 0) = buff
                Table_Names_Array(Colcnt, 1) = buff2
                Table_Names_Array(Colcnt, 2) = CStr(Omit_Countr)
                dt.Rows.Add(buff, buff2, Table_Names_Array(Colcnt, 2))

                buff = ""
                buff2 = ""

                Colcnt = Colcnt + 1

                SELECT_PASS = False
                TextStart = False
                TextCap = False
                NotComma = False

                Omit_Countr = 0

            End If


        Catch

        End Try

    End Sub

End Class
