' Reads the table list and the comparisons of a SQL SELECT held as text, and records them in
' class-level tables shared with the rest of the form. InnerSelect first hands the text from FROM
' onward to InAInnerFrom, which walks it character by character and adds each table name and alias
' to Table_Names_Array and dt at index Colcnt. InnerSelect then needs a WHERE after that FROM, or
' it logs a warning to dtTextBox and highlights the line. Otherwise it pairs the two sides of each
' comparison operator into Joined_Columns_Array and dtr at index RelationCount. Neither method
' resets Colcnt or RelationCount, and both end quietly on any exception, keeping rows already
' added.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tables are recorded before the WHERE check, so a SELECT without a WHERE still adds its
    ''' tables, and every line number found as 0 falls back to LastLineNumber.
    ''' </summary>
    Private Sub InnerSelect(ByVal FromText As String, ByVal LastLineNumber As Integer)
        'try catch
        Try
            Dim Varstrt1, Varstrt2, Varstrt3, Varstrt4 As Integer
            Dim RsvPos, CaretPos As Integer
            Dim Str1 As String
            Dim Varstrt, nextVarstrt As Integer
            Dim SelectItems As String
            Dim StartLineNumber As Integer

            ' A FROM followed by a space, "^" (the end of its line) or tab must exist. With Varstrt at -1, the
            ' Substring passed to InAInnerFrom throws and the catch ends the sub with nothing
            ' recorded.
            Varstrt = FromText.ToUpper.IndexOf("FROM ")
            ' The three searches run in a fixed order, so a "FROM " anywhere in the text wins over
            ' an earlier "FROM^" or "FROM" with a tab.
            If Varstrt = -1 Then
                Varstrt = FromText.ToUpper.IndexOf("FROM^")
            End If
            If Varstrt = -1 Then
                Varstrt = FromText.ToUpper.IndexOf("FROM" & vbTab)
            End If

            'Patterns: FROM TABLE a 
            InAInnerFrom(FromText.Substring(Varstrt), LastLineNumber)

            'Patterns: FROM Table AS A, TABLE A, TABLE AS A
            '                      =,<,>,>=,<=,<> 


            '### If parameters are empty YOU MUST FIND relationships within the WHERE CLAUSE.  
            If Varstrt <> -1 Then
                ' The search is case-insensitive through ToUpper and starts at the FROM, so a
                ' WHERE before it is not counted; it matches WHERE inside a longer word too.
                Varstrt = FromText.ToUpper.IndexOf("WHERE", Varstrt)
                If Varstrt = -1 Then
                    ' Uses the line number of the start of the text, with 0 treated as not found.
                    StartLineNumber = getlinenumber_Holdtext(FromText, 1)
                    If StartLineNumber = 0 Then
                        StartLineNumber = LastLineNumber
                    End If
                    dtTextBox.Rows.Add(StartLineNumber, " A ""select"" was found without a where clause." & vbCrLf & vbCrLf)
                    HiLightLineNumber(StartLineNumber, "Yellow")
                    ' Leaving here means no comparisons are read for this text, but the tables
                    ' InAInnerFrom added stay recorded.
                    Exit Sub
                End If
            End If


            'Change certain words to the key word "RSV " if a reserved work is found then change it back to "RSV" to the original word.
            'Get all statements within the SELECT  and WHERE Sections
            FromText = SetSelectReservedWords(FromText) & "RSV "
            ' The appended "RSV " makes sure IndexOf finds a marker and that every operator has a
            ' later "RSV " to end its right side. The 0-based index is then used as the start of a
            ' 1-based Mid scan.
            Varstrt = FromText.IndexOf("RSV ")

            Dim equalsvarstrt As Integer = 0
            ' Positions here are 1-based for Mid and InStr, up to the last character.
            For Varstrt1 = Varstrt To FromText.Length
                equalsvarstrt = 0
                ' Two-character operators are tested first; otherwise ">=" would match ">" and the
                ' right side would start with "=".
                If Mid(FromText, Varstrt1, 2) = ">=" Or Mid(FromText, Varstrt1, 2) = "<=" Or Mid(FromText, Varstrt1, 2) = "<>" Or Mid(FromText, Varstrt1, 2) = "=>" Or Mid(FromText, Varstrt1, 2) = "=<" Then
                    ' equalsvarstrt is the first position after the operator, so for "=" at
                    ' position 10 it is 11.
                    equalsvarstrt = Varstrt1 + 2 'If only there is a space as in = then add the extra space 

                ElseIf Mid(FromText, Varstrt1, 1) = "=" Or Mid(FromText, Varstrt1, 1) = "<" Or Mid(FromText, Varstrt1, 1) = ">" Then
                    equalsvarstrt = Varstrt1 + 1 'If only there is a space as in = then add the extra space 
                End If

                ' A nonzero Integer counts as True, so this runs only when an operator was matched
                ' at Varstrt1.
                If equalsvarstrt Then  'If there is a compare operator = > < then locate the object name backwards  where the compare is.
                    Varstrt3 = Varstrt1

                    ' RsvPos is always found because of the appended marker; CaretPos is 0 when no
                    ' "^" follows.
                    RsvPos = InStr(equalsvarstrt, FromText, "RSV ", CompareMethod.Binary)
                    CaretPos = InStr(equalsvarstrt, FromText, "^", CompareMethod.Binary)
                    ' The right side ends at the earlier of the next "^" or the next "RSV ", with
                    ' a missing caret ignored.
                    If CaretPos < RsvPos And CaretPos <> 0 Then
                        nextVarstrt = CaretPos
                    Else
                        nextVarstrt = RsvPos
                    End If
                    ' For "RSV a.id = b.id RSV " the "=" is at 10, equalsvarstrt is 11 and
                    ' nextVarstrt is 17, so SelectItems is " b.id " before trimming.
                    SelectItems = Mid(FromText, equalsvarstrt, nextVarstrt - equalsvarstrt)

                    ' Walks back from the operator to the nearest "RSV " in front of it; the left
                    ' operand starts right after that marker.
                    For Varstrt2 = Varstrt3 To 1 Step -1
                        If Mid(FromText, Varstrt2 - 4, 4) = "RSV " Then
                            Varstrt4 = Varstrt2
                            ' In the same example the walk stops at Varstrt2 = 5, so Str1 is
                            ' Mid(FromText, 5, 5) = "a.id ", trimmed to "a.id".
                            Str1 = Mid(FromText, Varstrt4, Varstrt3 - Varstrt4)
                            Str1 = Str1.Trim(" "c)
                            Str1 = Str1.Trim(vbLf)
                            Str1 = Str1.Trim(" "c)
                            ' Strips the opening parenthesis of a grouped condition, so "(a.id"
                            ' becomes "a.id".
                            Str1 = Str1.TrimStart("("c)

                            SelectItems = SelectItems.Trim(" "c)
                            SelectItems = SelectItems.Trim(vbLf)
                            SelectItems = SelectItems.Trim(" "c)
                            If SelectItems.Contains(")") Then
                                ' Only right sides holding a closing parenthesis go through
                                ' Fix_IsRightParentheses.
                                SelectItems = Fix_IsRightParentheses(SelectItems)
                            End If

                            ' A pair is kept only when both sides are non-empty after trimming;
                            ' otherwise the scan still moves past the right side.
                            If Str1 <> "" And SelectItems <> "" Then
                                Joined_Columns_Array(RelationCount, 0) = Str1
                                Joined_Columns_Array(RelationCount, 1) = SelectItems
                                ' The line number is taken at the start of the left operand, not
                                ' at the operator.
                                Joined_Columns_Array(RelationCount, 2) = getlinenumber_Holdtext(FromText, Varstrt2)

                                If Joined_Columns_Array(RelationCount, 2) = 0 Then 'May have not caught the correct value for linenumber
                                    Joined_Columns_Array(RelationCount, 2) = LastLineNumber
                                End If
                                dtr.Rows.Add(Str1, SelectItems, Joined_Columns_Array(RelationCount, 2))
                                ' RelationCount is class-level, so pairs from later calls follow
                                ' on in the same arrays.
                                RelationCount += 1
                            End If
                            Str1 = ""
                            SelectItems = ""
                            ' Jumping to the end of the right side means Next resumes one
                            ' character after it, 18 in the example, so an operator inside the
                            ' right side is not read as a new comparison.
                            Varstrt1 = nextVarstrt
                            ' Leaves only the backward walk; the forward scan goes on from the new
                            ' Varstrt1.
                            Exit For
                        End If
                    Next Varstrt2

                End If
            Next Varstrt1
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Scans from each FROM for comma-separated "table alias" or "table AS alias" entries and adds
    ''' each to Table_Names_Array and dt. Reading of a FROM stops at a keyword, a semicolon, a quote
    ''' or a "--" comment starting at the current character. A name still pending at the end of the
    ''' text is recorded after the scan.
    ''' </summary>
    Private Sub InAInnerFrom(ByVal FromText As String, ByVal LastLineNumber As Integer)
        Dim CharPos As Integer
        Dim TableAlias As String
        Dim TableName As String

        Dim i As Integer
        Dim Varstrt As Integer
        Dim AliasMode As Boolean
        Dim TableMode As Boolean
        Dim HasChars As Boolean
        Dim TextStr As String
        Dim strchar As Char
        Dim LineNumber As Integer
        Dim TableStart As Integer
        Dim TStrt As Integer
        Dim varstrt2 As Integer
        Dim lpStrt As Integer
        Dim WhileVar As Boolean

        Try
            'Get top value
            LineNumber = 0
            HasChars = False
            TableMode = False

            Varstrt = FromText.ToUpper.IndexOf("FROM") 'Get start of from 

            'Patterns: FROM TABLE a 
            TextStr = FromText 'Bascically,  TextStr = FromText 
            ' With no FROM at all nothing is recorded and the method returns.
            TStrt = TextStr.ToUpper.IndexOf("FROM") 'Get start of from
            If TStrt >= 0 Then
                ' The bound Length - 5 keeps the five-character Substring below inside the text.
                For varstrt2 = TStrt To TextStr.Length - 5
                    'Skip begin " FROM " THIS IS TOO REFINE, IT HAS OTHER USES.
                    Varstrt = varstrt2
                    ' FROM followed by a space, a tab or "^" starts table reading here, as in
                    ' InnerSelect.
                    If TextStr.ToUpper.Substring(Varstrt, 5) = "FROM " Or TextStr.ToUpper.Substring(Varstrt, 5) = "FROM" & vbTab Or TextStr.ToUpper.Substring(Varstrt, 5) = "FROM^" Then
                        ' lpStrt is the character just after FROM, the space, tab or "^" that
                        ' follows it.
                        lpStrt = TextStr.ToUpper.IndexOf("FROM", Varstrt) + 4
                        WhileVar = True

                        ' State flags: WhileVar means a table name is being read, HasChars that
                        ' the name has characters, AliasMode that an alias is being read, and
                        ' TableMode that the alias has characters.
                        For i = lpStrt To TextStr.Length - 1
                            strchar = TextStr.Substring(i, 1)
                            If strchar = "^" Then
                                ' Skips the rest of the line after "^"; the line feed it lands on
                                ' is then handled as an ordinary delimiter.
                                i = TextStr.IndexOf(vbLf, i) 'Move up the pointer of i, don't process the characters inbetween.
                                strchar = TextStr.Substring(i, 1)
                            End If

                            'ignore inside of parentheses
                            If strchar = "(" Then
                                ' Skips to the first ")" after the "(", and the character after it
                                ' is handled next, so text inside the parentheses is never taken
                                ' as a table name.
                                i = TextStr.IndexOf(")", i) + 1 'Move up the pointer of i, don't process the characters inbetween.
                                ' With no ")" after it, the rest of the text is inside it.
                                If i = 0 Then Exit For
                                strchar = TextStr.Substring(i, 1)
                            End If

                            ' CharPos is nonzero only for name characters; the dot, brackets and
                            ' "@", "#", "_" and "-" keep a name such as dbo.[Orders] in one piece.
                            CharPos = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-@_#.[]", strchar)

                            'Populate table name
                            If CharPos <> 0 And WhileVar Then
                                ' TableStart marks the first character of the name and gives the
                                ' line number when the entry is recorded.
                                If HasChars = False Then
                                    TableStart = i
                                End If
                                HasChars = True
                                TableName &= strchar

                            'populate table alias:
                            ElseIf CharPos <> 0 And AliasMode Then
                                TableMode = True
                                TableAlias &= strchar

                            Else
                                ' A quote right after name characters ends this FROM, and the
                                ' unrecorded name is dropped.
                                If CharPos = 0 And HasChars And strchar = "'" Then
                                    TableName = ""
                                    TableAlias = ""
                                    WhileVar = False
                                    AliasMode = False
                                    HasChars = False
                                    TableMode = False
                                    LineNumber = 0
                                    Exit For
                                End If

                                If CharPos = 0 And HasChars Then
                                    ' LineNumber is set only when a line feed ends the name. It is
                                    ' used later when the table is recorded at a keyword or after
                                    ' the scan.
                                    If strchar = vbLf And LineNumber = 0 Then
                                        LineNumber = getlinenumber_Holdtext(TextStr, i - 4) 'Make sure the value is correct
                                    End If
                                    ' The name is complete; the next name character either starts
                                    ' a keyword that ends the list or starts an alias.
                                    WhileVar = False

                                ElseIf strchar = "," And HasChars Then
                                    AliasMode = False
                                    Table_Names_Array(Colcnt, 0) = TableName
                                    Table_Names_Array(Colcnt, 1) = TableAlias
                                    Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(TextStr, TableStart)
                                    If Table_Names_Array(Colcnt, 2) = 0 Then
                                        Table_Names_Array(Colcnt, 2) = LastLineNumber
                                    End If

                                    dt.Rows.Add(TableName, TableAlias, Table_Names_Array(Colcnt, 2))

                                    TableName = ""
                                    TableAlias = ""
                                    Colcnt += 1
                                    WhileVar = True
                                    AliasMode = False
                                    HasChars = False
                                    TableMode = False
                                    LineNumber = 0
                                    varstrt2 = i

                                ElseIf strchar = "," And TableMode Then
                                    AliasMode = False
                                    Table_Names_Array(Colcnt, 0) = TableName
                                    Table_Names_Array(Colcnt, 1) = TableAlias
                                    Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(TextStr, TableStart)
                                    If Table_Names_Array(Colcnt, 2) = 0 Then
                                        Table_Names_Array(Colcnt, 2) = LastLineNumber
                                    End If

                                    dt.Rows.Add(TableName, TableAlias, Table_Names_Array(Colcnt, 2))

                                    TableName = ""
                                    TableAlias = ""
                                    Colcnt += 1
                                    WhileVar = True
                                    AliasMode = False
                                    HasChars = False
                                    TableMode = False
                                    LineNumber = 0
                                    varstrt2 = i

                                ElseIf strchar = "," Then
                                    TableName = ""
                                    TableAlias = ""
                                    AliasMode = False
                                    WhileVar = True
                                    HasChars = False
                                    TableMode = False
                                    LineNumber = 0
                                    varstrt2 = i

                                Else
                                    ' An alias ended by a delimiter other than a comma is recorded
                                    ' here and name reading stops; only a later comma restarts it.
                                    If CharPos = 0 And TableMode Then
                                        AliasMode = False
                                        Table_Names_Array(Colcnt, 0) = TableName
                                        Table_Names_Array(Colcnt, 1) = TableAlias
                                        Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(TextStr, TableStart)
                                        If Table_Names_Array(Colcnt, 2) = 0 Then
                                            Table_Names_Array(Colcnt, 2) = LastLineNumber
                                        End If

                                        dt.Rows.Add(TableName, TableAlias, Table_Names_Array(Colcnt, 2))

                                        TableName = ""
                                        TableAlias = ""
                                        Colcnt += 1
                                        WhileVar = False
                                        AliasMode = False
                                        HasChars = False
                                        TableMode = False
                                        LineNumber = 0
                                        varstrt2 = i

                                        ' i is 0-based and Mid is 1-based, so Mid(TextStr, i + 1,
                                        ' ...) reads from the current character, here the
                                        ' delimiter itself.
                                        If Mid(TextStr, i + 1, 1) = ";" Or Mid(TextStr.ToUpper, i + 1, 6) = "WHERE " Or Mid(TextStr.ToUpper, i + 1, 7) = "SELECT " Or Mid(TextStr.ToUpper, i + 1, 6) = "INNER " Or Mid(TextStr.ToUpper, i + 1, 5) = "LEFT " Or Mid(TextStr.ToUpper, i + 1, 6) = "ALTER " Or Mid(TextStr.ToUpper, i + 1, 4) = "AND " Or Mid(TextStr.ToUpper, i + 1, 6) = "BEGIN " Or Mid(TextStr.ToUpper, i + 1, 4) = "CASE" Or Mid(TextStr.ToUpper, i + 1, 7) = "CREATE " Or Mid(TextStr.ToUpper, i + 1, 6) = "CURSOR" Or Mid(TextStr.ToUpper, i + 1, 7) = "DELETE " Or Mid(TextStr.ToUpper, i + 1, 3) = "OR " Or Mid(TextStr.ToUpper, i + 1, 2) = "--" Or Mid(TextStr.ToUpper, i + 1, 1) = "'" Or Mid(TextStr.ToUpper, i + 1, 7) = "HAVING " Or Mid(TextStr.ToUpper, i + 1, 6) = "ORDER " Or Mid(TextStr.ToUpper, i + 1, 7) = "UPDATE " Or Mid(TextStr.ToUpper, i + 1, 5) = "JOIN " Or Mid(TextStr.ToUpper, i + 1, 5) = "OPEN " Or Mid(TextStr.ToUpper, i + 1, 5) = "INTO " Or Mid(TextStr.ToUpper, i + 1, 6) = "UNION " Or Mid(TextStr.ToUpper, i + 1, 6) = "OUTER " Or Mid(TextStr.ToUpper, i + 1, 8) = "GROUP BY" Or Mid(TextStr.ToUpper, i + 1, 3) = "IF " Then
                                            Exit For
                                        End If

                                    'do this when you are finished reading characters
                                    ElseIf WhileVar = False And AliasMode = False And HasChars = False And TableMode = False Then
                                        ' Once an entry is recorded and nothing is pending, a
                                        ' keyword starting at the current character ends the scan,
                                        ' and other name characters are passed over.
                                        If Mid(TextStr, i + 1, 1) = ";" Or Mid(TextStr.ToUpper, i + 1, 6) = "WHERE " Or Mid(TextStr.ToUpper, i + 1, 7) = "SELECT " Or Mid(TextStr.ToUpper, i + 1, 6) = "INNER " Or Mid(TextStr.ToUpper, i + 1, 5) = "LEFT " Or Mid(TextStr.ToUpper, i + 1, 6) = "ALTER " Or Mid(TextStr.ToUpper, i + 1, 4) = "AND " Or Mid(TextStr.ToUpper, i + 1, 6) = "BEGIN " Or Mid(TextStr.ToUpper, i + 1, 4) = "CASE" Or Mid(TextStr.ToUpper, i + 1, 7) = "CREATE " Or Mid(TextStr.ToUpper, i + 1, 6) = "CURSOR" Or Mid(TextStr.ToUpper, i + 1, 7) = "DELETE " Or Mid(TextStr.ToUpper, i + 1, 3) = "OR " Or Mid(TextStr.ToUpper, i + 1, 2) = "--" Or Mid(TextStr.ToUpper, i + 1, 1) = "'" Or Mid(TextStr.ToUpper, i + 1, 7) = "HAVING " Or Mid(TextStr.ToUpper, i + 1, 6) = "ORDER " Or Mid(TextStr.ToUpper, i + 1, 7) = "UPDATE " Or Mid(TextStr.ToUpper, i + 1, 5) = "JOIN " Or Mid(TextStr.ToUpper, i + 1, 5) = "OPEN " Or Mid(TextStr.ToUpper, i + 1, 5) = "INTO " Or Mid(TextStr.ToUpper, i + 1, 6) = "UNION " Or Mid(TextStr.ToUpper, i + 1, 6) = "OUTER " Or Mid(TextStr.ToUpper, i + 1, 8) = "GROUP BY" Or Mid(TextStr.ToUpper, i + 1, 3) = "IF " Then
                                            Exit For
                                        End If

                                    ElseIf CharPos <> 0 And WhileVar = False And HasChars Then
                                        ' Mid gives the characters that are left, so an alias
                                        ' that ends the text is read, and its table is recorded
                                        ' after the scan.
                                        If Mid(TextStr, i + 1, 1) = ";" Or Mid(TextStr.ToUpper, i + 1, 6) = "WHERE " Or Mid(TextStr.ToUpper, i + 1, 7) = "SELECT " Or Mid(TextStr.ToUpper, i + 1, 6) = "INNER " Or Mid(TextStr.ToUpper, i + 1, 5) = "LEFT " Or Mid(TextStr.ToUpper, i + 1, 6) = "ALTER " Or Mid(TextStr.ToUpper, i + 1, 4) = "AND " Or Mid(TextStr.ToUpper, i + 1, 6) = "BEGIN " Or Mid(TextStr.ToUpper, i + 1, 4) = "CASE" Or Mid(TextStr.ToUpper, i + 1, 7) = "CREATE " Or Mid(TextStr.ToUpper, i + 1, 6) = "CURSOR" Or Mid(TextStr.ToUpper, i + 1, 7) = "DELETE " Or Mid(TextStr.ToUpper, i + 1, 3) = "OR " Or Mid(TextStr.ToUpper, i + 1, 2) = "--" Or Mid(TextStr.ToUpper, i + 1, 1) = "'" Or Mid(TextStr.ToUpper, i + 1, 7) = "HAVING " Or Mid(TextStr.ToUpper, i + 1, 6) = "ORDER " Or Mid(TextStr.ToUpper, i + 1, 7) = "UPDATE " Or Mid(TextStr.ToUpper, i + 1, 5) = "JOIN " Or Mid(TextStr.ToUpper, i + 1, 5) = "OPEN " Or Mid(TextStr.ToUpper, i + 1, 5) = "INTO " Or Mid(TextStr.ToUpper, i + 1, 6) = "UNION " Or Mid(TextStr.ToUpper, i + 1, 6) = "OUTER " Or Mid(TextStr.ToUpper, i + 1, 8) = "GROUP BY" Or Mid(TextStr.ToUpper, i + 1, 3) = "IF " Then
                                            ' A keyword right after a table name records it with
                                            ' no alias; for "FROM Orders WHERE" the "W" matches
                                            ' "WHERE " and Orders is recorded with an empty alias.
                                            AliasMode = False

                                            Table_Names_Array(Colcnt, 0) = TableName
                                            Table_Names_Array(Colcnt, 1) = TableAlias

                                            ' The line number taken at the line feed that ended
                                            ' the name is preferred over the one found from
                                            ' TableStart.
                                            If LineNumber > 0 Then
                                                Table_Names_Array(Colcnt, 2) = LineNumber
                                            Else
                                                Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(TextStr, TableStart)
                                                If Table_Names_Array(Colcnt, 2) = 0 Then
                                                    Table_Names_Array(Colcnt, 2) = LastLineNumber
                                                End If
                                            End If

                                            If Table_Names_Array(Colcnt, 2) = 0 Then
                                                Table_Names_Array(Colcnt, 2) = LastLineNumber
                                            End If

                                            dt.Rows.Add(TableName, TableAlias, Table_Names_Array(Colcnt, 2))

                                            TableName = ""
                                            TableAlias = ""
                                            Colcnt += 1
                                            WhileVar = False
                                            AliasMode = False
                                            HasChars = False
                                            TableMode = False
                                            LineNumber = 0
                                            ' Setting varstrt2 to i lets the outer loop resume
                                            ' after this point and find a later FROM.
                                            varstrt2 = i
                                            Exit For
                                        End If

                                        'For select * from tablename as a where 
                                        If Mid(TextStr.ToUpper, i + 1, 3) = "AS " Then
                                            ' Moves i to the space after "AS"; Next then lands on
                                            ' the first alias character, which comes back to this
                                            ' branch and starts the alias.
                                            i = i + 2
                                        Else
                                            ' HasChars is cleared so later characters are read as
                                            ' the alias, not as a pending table name.
                                            AliasMode = True
                                            TableMode = True
                                            HasChars = False
                                            TableAlias &= strchar
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Else
                        Varstrt += 1
                        varstrt2 = Varstrt - 1
                    End If
                Next  'varstrt2


                'Put the rest in grid view
                If TableName <> "" Then
                    ' Records a name the scan left pending, as in text ending "FROM Orders o",
                    ' which stores Orders with alias o.
                    Table_Names_Array(Colcnt, 0) = TableName
                    Table_Names_Array(Colcnt, 1) = TableAlias
                    ' Only the line-feed LineNumber is used here, so a name with no line feed
                    ' after it gets LastLineNumber.
                    Table_Names_Array(Colcnt, 2) = LineNumber

                    If Table_Names_Array(Colcnt, 2) = 0 Then
                        Table_Names_Array(Colcnt, 2) = LastLineNumber
                    End If

                    dt.Rows.Add(TableName, TableAlias, Table_Names_Array(Colcnt, 2))
                    TableName = ""
                    TableAlias = ""
                    Colcnt += 1
                    WhileVar = False
                    AliasMode = False
                    HasChars = False
                    TableMode = False
                    LineNumber = 0
                End If
            End If ' Bascically,  TextStr = FromText 

        Catch ex As Exception
            'do nothing            
        End Try
    End Sub


End Class
