' Finds line numbers in SQL text, highlights lines in a rich text box, and pulls column
' comparisons out of SELECT statements. Text such as MarkedTextBox and Cleantext ends each line
' with a caret, a number and a line feed, and the getlineNumber family reads that number back from
' the first marker at or after a position. InASelect cuts one statement out of MarkedTextBox and
' finds its FROM. It passes the FROM text to InAFrom and SearchForJoinedTables, then records the
' two sides of each comparison in Joined_Columns_Array and dtr, indexed by the shared
' RelationCount. Statements with no WHERE or "=" are logged to dtTextBox and painted yellow
' through HiLightLineNumber, which caches PrevLine and PrevIndex so calls in rising line order
' pick up where the last one stopped. fSortArray sorts a two-dimensional array by one field and
' stands on its own.
Imports C1.Win.C1TrueDBGrid
Imports System.Environment

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selection sort that treats the second dimension as records and the first as fields. Each
    ''' pass finds the record that belongs at position i by field sortBy and swaps the whole record
    ''' into place. Text sorts ascending by StrComp, numeric data descending by CInt, and dates
    ''' ascending by DateDiff. The array is sorted in place and also returned, and any exception
    ''' returns it as far as it got.
    ''' </summary>
    Function fSortArray(arToSort As Array, sortBy As Integer, compareDates As Boolean, IsNumericData As Boolean) As Array
        Try
            Dim i As Integer, j As Integer, r As Integer
            Dim sValue As String
            Dim sKey As String

            For i = 0 To UBound(arToSort, 2)
                sValue = arToSort(sortBy, i)
                ' sKey holds the best record's index as text, and the comparison with i below
                ' converts it back.
                sKey = i

                For j = i + 1 To UBound(arToSort, 2)
                    If compareDates = False Then
                        If Not IsNumericData Then
                            If StrComp(arToSort(sortBy, j), sValue) < 0 Then
                                sValue = arToSort(sortBy, j)
                                sKey = j
                            End If
                        Else
                            ' Numeric mode keeps the larger value, so 3, 10, 7 sorts to 10, 7, 3.
                            ' Text that CInt cannot convert ends the sort through the Catch.
                            If CInt(arToSort(sortBy, j)) > CInt(sValue) Then
                                sValue = arToSort(sortBy, j)
                                sKey = j

                            End If
                        End If

                    Else
                        ' Once the current best value is not a date, the whole array is sorted
                        ' again from the start without date ordering and that result is returned.
                        If Not IsDate(sValue) Then
                            fSortArray = fSortArray(arToSort, sortBy, False, IsNumericData)
                            Exit Function
                        End If

                        ' DateDiff counts days from the candidate to the current best, so a
                        ' positive count means the candidate is earlier.
                        If DateDiff("d", arToSort(sortBy, j), sValue) > 0 Then
                            sValue = arToSort(sortBy, j)
                            sKey = j

                        End If
                    End If
                Next

                ' Swapping every field of the two records keeps each record's fields together.
                If sKey <> i Then
                    For r = 0 To UBound(arToSort, 1)
                        sValue = arToSort(r, sKey)
                        arToSort(r, sKey) = arToSort(r, i)
                        arToSort(r, i) = sValue
                    Next
                End If
            Next

            Return arToSort
        Catch ex As Exception
            Return arToSort
        End Try
    End Function

    ''' <summary>
    ''' Reads the marker at or after EndSearch in MarkedTextBox, converting the text from after the
    ''' next "^" through the following line feed; "^12" and a line feed gives 12. Any failure, such
    ''' as no marker after the position, returns 1.
    ''' </summary>
    Private Function getlineNumber(ByVal EndSearch As Integer) As Integer
        Dim LN, PreLineN As Integer
        LN = 0 : PreLineN = 0

        Try
            LN = MarkedTextBox.IndexOf("^", EndSearch)
            PreLineN = CInt(MarkedTextBox.Substring(LN + 1, MarkedTextBox.IndexOf(vbLf, LN) - LN))
            Return PreLineN
        Catch ex As Exception
            Return 1
        End Try

    End Function
    ''' <summary>
    ''' Same marker read on Cleantext from StartSearch. A failure returns 0 because PreLineN is only
    ''' assigned after a successful conversion.
    ''' </summary>
    Private Function getlineNumber_CleanText(ByVal StartSearch As Integer) As Integer
        Dim LN, PreLineN As Integer
        LN = 0 : PreLineN = 0

        Try
            LN = Cleantext.IndexOf("^", StartSearch)
            PreLineN = CInt(Cleantext.Substring(LN + 1, Cleantext.IndexOf(vbLf, LN) - LN))
            Return PreLineN

        Catch ex As Exception
            Return PreLineN
        End Try
    End Function

    ''' <summary>
    ''' Same marker read on the given string, returning 0 when no number can be read.
    ''' </summary>
    Private Function getlinenumber_Holdtext(ByVal HoldText As String, ByVal StartSearch As Integer) As Integer
        Dim LN, PreLineN As Integer
        LN = 0 : PreLineN = 0

        Try
            LN = HoldText.IndexOf("^", StartSearch)
            PreLineN = CInt(HoldText.Substring(LN + 1, HoldText.IndexOf(vbLf, LN) - LN))
            Return PreLineN
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns how many line feeds in ScanText come before a whole-word match of SearchPattern,
    ''' searched for after the StatementCount-th SELECT keyword in the range. It falls back to the
    ''' whole range, and 0 means not found. A line already listed in TableScan_Array for this
    ''' pattern counts as taken, so the search moves past one more SELECT and tries again.
    ''' </summary>
    Private Function GetLineNumber_by_search_pattern(ByVal StartSearch As Integer, _
                                                     ByVal EndSearch As Integer, _
                                                     ByVal SearchPattern As String, _
                                                     ByVal StatementCount As Integer) As Integer
        Dim LN, SELECTLength, SearchPatternLength As Integer
        Dim LastChr, NextChr, Index As Integer
        Dim LastSELECTIndex As Integer

        LN = 0 : Index = 0

        ' ScanText with no line feed gives 0 at once. SELECTLength is then reused as the SELECT
        ' counter.
        SELECTLength = ScanText.IndexOf(vbLf, 0)
        If SELECTLength = -1 Then Return 0

        SearchPatternLength = SearchPattern.Length
        GetLineNumber_by_search_pattern = 0

        Do While LN = 0
            Try
                SELECTLength = 0
                ' The scan stops six characters early so the six-character SELECT test stays
                ' inside the range.
                For X1 As Integer = StartSearch To EndSearch - 6
                    ' Line and block comments are jumped over so a SELECT inside them is not
                    ' counted.
                    If (ScanText.Substring(X1, 2)) = "--" Then
                        X1 = ScanText.IndexOf(vbLf, X1)
                    End If
                    If (ScanText.Substring(X1, 2)) = "/*" Then
                        X1 = ScanText.IndexOf("*/", X1)
                    End If
                    If (ScanText.Substring(X1, 6)).ToUpper = "SELECT" Then
                        If (X1 = 0) Then
                            LastChr = 0
                            NextChr = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ_0123456789", _
                                                ScanText.Substring(X1 + 6, 1).ToUpper)
                        Else
                            LastChr = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ_0123456789", _
                                    ScanText.Substring(X1 - 1, 1).ToUpper)
                            NextChr = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ_0123456789", _
                                    ScanText.Substring(X1 + 6, 1).ToUpper)
                        End If

                        ' InStr returns 0 when a neighbouring character is not a letter, digit or
                        ' underscore, so only a standalone SELECT counts and SELECTED does not.
                        If LastChr = 0 And NextChr = 0 Then
                            SELECTLength = SELECTLength + 1
                            LastSELECTIndex = X1
                            ' When fewer than StatementCount SELECTs exist, LastSELECTIndex stays
                            ' at the last one found.
                            If SELECTLength >= StatementCount Then Exit For
                        End If
                    End If
                Next

                For X1 As Integer = LastSELECTIndex To EndSearch - SearchPatternLength
                    If (ScanText.Substring(X1, SearchPatternLength)).ToUpper = SearchPattern.ToUpper Then
                        ' The match must not run into a longer name, so pattern ORDERS does not
                        ' match ORDERS2.
                        LastChr = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_0123456789", _
                                ScanText.Substring(X1 + SearchPatternLength, 1).ToUpper)
                        If LastChr = 0 Then
                            ' Counts the line feeds before the match. A match on the third line
                            ' has two and gives 2, so a match on the first line gives 0, the same
                            ' as not found.
                            Do
                                Index = ScanText.IndexOf(vbLf, Index)
                                If Index > X1 OrElse Index = -1 Then Exit Do
                                Index = Index + 1
                                LN = LN + 1
                            Loop
                            GetLineNumber_by_search_pattern = LN
                            Exit For
                        End If
                    End If
                Next

                ' When nothing matched after the chosen SELECT, the whole range from StartSearch
                ' is searched.
                If LN = 0 Then
                    For X2 As Integer = StartSearch To EndSearch - SearchPatternLength
                        If (ScanText.Substring(X2, SearchPatternLength)).ToUpper = SearchPattern.ToUpper Then
                            LastChr = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz_0123456789", _
                                    ScanText.Substring(X2 + SearchPatternLength, 1).ToUpper)
                            If LastChr = 0 Then
                                Do
                                    Index = ScanText.IndexOf(vbLf, Index)
                                    If Index > X2 OrElse Index = -1 Then Exit Do
                                    Index = Index + 1
                                    LN = LN + 1
                                Loop
                                GetLineNumber_by_search_pattern = LN
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Rows are checked up to the first empty one. If no row holds this pattern at this
                ' line, the function ends and returns the line just found.
                If LN <> 0 Then
                    For x = 0 To 99
                        If TableScan_Array(x, 0) = "" Then Exit Function
                        ' A row with the same pattern and the same line in column 3 means this
                        ' occurrence is already recorded. The next pass counts one more SELECT and
                        ' searches after it.
                        If TableScan_Array(x, 0) = SearchPattern And TableScan_Array(x, 3) = LN Then
                            LN = 0
                            Index = 0
                            StatementCount = StatementCount + 1
                            ' This reads as (StatementCount <= EndSearch) = False. Once
                            ' StatementCount exceeds EndSearch, the function stops and returns the
                            ' repeated line, which was already assigned as its value.
                            If StatementCount <= EndSearch = False Then Exit Function Else Exit For

                        End If
                    Next
                Else
                    Exit Do
                End If

            Catch ex As Exception
                MsgBox("Error retrieving the line number in Procedure: GetLineNumber_by_search_pattern, Error: " + ex.Message, , "ERROR")
                ' Nothing has changed, so a retry would fail the same way.
                Exit Do
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Selects one line of RichTextBox1 and paints its background, with LineNumber counted from 0
    ''' as the text before the first line feed. The walk starts at PrevIndex when LineNumber is
    ''' above PrevLine, so rising calls do not rescan the text.
    ''' </summary>
    Private Sub HiLightLineNumber(ByVal LineNumber As Integer, ByVal LineColor As String)
        Dim Bgn, eoln, LinCount, Index As Integer
        Index = 0
        LinCount = 0
        If LineNumber > PrevLine Then
            ' PrevLine equals the line count reached at PrevIndex, the start of the line after the
            ' last one highlighted, so resuming there counts the same as starting over.
            Index = PrevIndex
            LinCount = PrevLine
        Else
            PrevLine = 0
            PrevIndex = 0
            LinCount = 0
            Index = 0
        End If

        Try
            Do
                Index = RichTextBox1.Text.IndexOf(vbLf, Index)
                ' The last line has no line feed, so the end of the text is taken as its end. A
                ' LineNumber past the last line makes the next IndexOf start beyond the text and
                ' throw, which shows the error box.
                If Index = -1 Then Index = RichTextBox1.Text.Length
                LinCount = LinCount + 1
                Index = Index + 1
                If LinCount > LineNumber Then
                    eoln = Index
                    For x As Integer = eoln - 2 To 1 Step -1
                        If (RichTextBox1.Text.Substring(x, 1)) = vbLf Then
                            Bgn = x
                            Exit For
                        End If
                    Next
                    ' Only "Yellow" and "Pink" set a colour, and any other value leaves the line
                    ' selected but unpainted.
                    RichTextBox1.Select(Bgn, eoln - Bgn)
                    '''''''''''SET COLOR RANGE'''''''''''''
                    If LineColor = "Yellow" Then
                        RichTextBox1.SelectionBackColor = Color.Yellow
                    End If
                    If LineColor = "Pink" Then
                        RichTextBox1.SelectionBackColor = Color.Pink
                    End If
                    PrevLine = LineNumber + 1 'make sure we start on the next line number
                    PrevIndex = Index 'make sure we start on the next line number
                    Exit Sub
                End If
            Loop

        Catch ex As Exception
            MsgBox("There was a problem with procedure HiLightLineNumber, LineNumber: " + _
                   LineNumber.ToString + "  ERROR: " + ex.Message, , "ERROR")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the statement text of MarkedTextBox between StartSearch and EndSearch. It records each
    ''' comparison after the FROM as a left and right side, with the line number from the next
    ''' marker. Any exception ends the scan without a message, and pairs already recorded stay.
    ''' </summary>
    Private Sub InASelect(ByVal StartSearch As Integer, ByVal EndSearch As Integer)
        Try
            Dim LastSpace, LineNumber, LN, SelectFrom As Integer
            Dim PrimaryString As String
            Dim FormOverFlowDetected As Boolean

            Dim FromIndex, FormLength, WhereReservedword As Integer
            Dim FromString As String

            Dim HoldAtable As String
            Dim ATable_WHERE_ReservedWord, CTable_WHERE_ReservedWord As Integer

            Dim WhereIdex As Integer
            Dim HoldString, ABlankHolder As String

            ' PrimaryString keeps the "^n" line markers, which later give each pair its line
            ' number.
            PrimaryString = MarkedTextBox.Substring(StartSearch, EndSearch - StartSearch)
            ''Find the FROM
            SelectFrom = PrimaryString.ToUpper.IndexOf("FROM ")
            ' A FROM that ends a longer name, as in DateFrom, is not the keyword.
            While SelectFrom > 0 AndAlso InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789_@#", PrimaryString.Substring(SelectFrom - 1, 1)) <> 0
                SelectFrom = PrimaryString.ToUpper.IndexOf("FROM ", SelectFrom + 1)
            End While
            ' When "FROM " is missing, SelectFrom is -1, so SelectFrom + 1 starts the later
            ' searches at 0. A FROM at the end of a line is followed by its "^n" marker.
            If SelectFrom = -1 Then SelectFrom = PrimaryString.ToUpper.IndexOf("FROM^", SelectFrom + 1)
            If SelectFrom = -1 Then SelectFrom = PrimaryString.ToUpper.IndexOf("FROM" + ControlChars.Tab, SelectFrom + 1)

            ' The search starts at 5 so the statement's own leading SELECT is skipped. If another
            ' SELECT, not followed by E or I, starts before the chosen FROM, that FROM is treated
            ' as the inner query's and the next FROM is used.
            Dim TC As Integer = PrimaryString.ToUpper.IndexOf("SELECT", 5)
            'check for false positives, where there is no COMMA in the Select statement...
            If TC > 0 And TC < SelectFrom And PrimaryString.ToUpper.Substring(TC + 6, 1) <> "E" And PrimaryString.ToUpper.Substring(TC + 6, 1) <> "I" Then
                SelectFrom = PrimaryString.ToUpper.IndexOf("FROM ", SelectFrom + 1)
                If SelectFrom = -1 Then SelectFrom = PrimaryString.ToUpper.IndexOf("FROM^", SelectFrom + 1)
                If SelectFrom = -1 Then SelectFrom = PrimaryString.ToUpper.IndexOf("FROM" + ControlChars.Tab, SelectFrom + 1)
            End If

            If SelectFrom = -1 Then Exit Sub
            FromString = PrimaryString.Substring(SelectFrom, PrimaryString.Length - SelectFrom)

            ''This function will add ^### using the text of the FROM
            NewStart = 0
            ' NewStart is cleared just before these calls, so a value left from an earlier
            ' statement cannot shift SelectFrom.
            InAFrom(FromString)
            SearchForJoinedTables(StartSearch, EndSearch)
            If NewStart <> 0 Then SelectFrom = NewStart + SelectFrom

            ' WhereIdex keeps the FROM position as the start for the WHERE and "=" searches and
            ' for the comparison scan.
            WhereIdex = SelectFrom
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If SelectFrom <> -1 Then
                SelectFrom = PrimaryString.ToUpper.IndexOf("WHERE", SelectFrom)
                If SelectFrom = -1 Then
                    'Check for the presents of "=" before we check for Inner or Left or Outer Join's
                    SelectFrom = PrimaryString.IndexOf("=", WhereIdex)
                    ' With no WHERE and no "=" after the FROM, the statement is logged with the
                    ' line number from the marker at or after StartSearch and highlighted.
                    If SelectFrom = -1 Then
                        dtTextBox.Rows.Add(getlineNumber(StartSearch), _
                    " A ""select"" was found without a where clause" + vbCrLf + vbCrLf)
                        HiLightLineNumber(getlineNumber(StartSearch), "Yellow")
                        Exit Sub
                    End If
                End If
            End If
            'using a helper string to FIND the LAST parentheses in the statement i.e AND(some condition.
            ''''''''''TURN ( AND_THEN_RSV )n THIS DOES THE REPLACE'''''''''
            SelectFrom = WhereIdex
            ' Appending "RSV " gives the last condition a closing boundary for the operand
            ' searches below.
            PrimaryString = SetSelectReservedWords(PrimaryString) + "RSV "
            SelectFrom = PrimaryString.IndexOf("RSV ", SelectFrom)

            For X1 As Integer = SelectFrom To PrimaryString.Length
                WhereReservedword = 0
                ' Two-character operators are tested first so ">=" is taken whole and not as ">"
                ' then "=". WhereReservedword becomes the 1-based position just after the
                ' operator.
                If Mid(PrimaryString, X1, 2) = ">=" Or Mid(PrimaryString, X1, 2) = "<=" Or Mid(PrimaryString, X1, 2) = "<>" Or Mid(PrimaryString, X1, 2) = "!>" Or Mid(PrimaryString, X1, 2) = "!<" Or Mid(PrimaryString, X1, 2) = "!=" Or Mid(PrimaryString, X1, 2) = "=>" Or Mid(PrimaryString, X1, 2) = "=<" Then
                    WhereReservedword = X1 + 2
                ElseIf Mid(PrimaryString, X1, 1) = "=" Or Mid(PrimaryString, X1, 1) = "<" Or Mid(PrimaryString, X1, 1) = ">" Then
                    WhereReservedword = X1 + 1
                Else
                    GoTo BypassInnerOuterJoins
                End If
                ''''''FIND THE COLLUMN NAME''''''
                FromIndex = X1
                ' The right side ends at the nearer of the next "RSV " boundary and the next "^"
                ' marker, so a value at a line end leaves the marker out.
                ATable_WHERE_ReservedWord = InStr(WhereReservedword, PrimaryString, "RSV ", CompareMethod.Binary)
                CTable_WHERE_ReservedWord = InStr(WhereReservedword, PrimaryString, "^", CompareMethod.Binary)
                If CTable_WHERE_ReservedWord < ATable_WHERE_ReservedWord Then
                    FormLength = CTable_WHERE_ReservedWord
                Else
                    FormLength = ATable_WHERE_ReservedWord
                End If
                HoldString = Mid$(PrimaryString, WhereReservedword, FormLength - WhereReservedword)
                For x As Integer = FromIndex To 5 Step -1
                    ' Walking back from the operator, the left side starts just after the nearest
                    ' "RSV " or at the nearest line feed. For example, "RSV a.id = b.id" gives
                    ' "a.id" and "b.id" after trimming.
                    If Mid$(PrimaryString, x - 4, 4) = "RSV " Or Mid$(PrimaryString, x, 1) = vbLf Then
                        LastSpace = x
                        HoldAtable = Mid$(PrimaryString, LastSpace, FromIndex - LastSpace)
                        ''trm the HoldAtable String''
                        HoldAtable = HoldAtable.Trim(" ")
                        HoldAtable = HoldAtable.Trim(vbLf)
                        HoldAtable = HoldAtable.Trim(" ")
                        HoldAtable = HoldAtable.TrimStart("(")

                        FormOverFlowDetected = False
                        ABlankHolder = ""
                        ' Markers inside the left side are removed: each "^" and the characters up
                        ' to its line feed are dropped and the line feed is kept. So "t.col^4"
                        ' followed by a line feed becomes "t.col" after the next trim.
                        For x3 As Integer = 0 To HoldAtable.Length - 1
                            If HoldAtable.Substring(x3, 1) = "^" Then
                                FormOverFlowDetected = True
                            ElseIf HoldAtable.Substring(x3, 1) = vbLf Then
                                FormOverFlowDetected = False
                            End If
                            If FormOverFlowDetected = False Then ABlankHolder = ABlankHolder + HoldAtable.Substring(x3, 1)
                        Next
                        HoldAtable = ABlankHolder
                        HoldAtable = HoldAtable.Trim(vbLf)


                        ''''''''Trim the HoldString'''''''
                        HoldString = HoldString.Trim(" ")
                        HoldString = HoldString.Trim(vbLf)
                        HoldString = HoldString.Trim(" ")

                        If HoldString.Contains(")") Then HoldString = Fix_IsRightParentheses(HoldString)

                        Try
                            ' The pair's line number comes from the first marker after the
                            ' operator, read as getlineNumber reads it. If no number can be read
                            ' there, the whole scan ends.
                            LN = PrimaryString.IndexOf("^", WhereReservedword)
                            LineNumber = CInt(PrimaryString.Substring(LN + 1, PrimaryString.IndexOf(vbLf, LN) - LN))
                            SelectFrom = LineNumber
                        Catch ex As Exception ' in case we have a hard line with no LineNumber
                            SelectFrom = 1
                            Exit Sub
                        End Try
                        ' A pair with an empty side is not recorded and does not advance
                        ' RelationCount.
                        If HoldAtable = "" Or HoldString = "" Then GoTo SkipInnerTable
                        ' RelationCount is shared, so pairs from later statements are added after
                        ' earlier ones.
                        Joined_Columns_Array(RelationCount, 0) = HoldAtable
                        Joined_Columns_Array(RelationCount, 1) = HoldString
                        Joined_Columns_Array(RelationCount, 2) = SelectFrom
                        dtr.Rows.Add(HoldAtable, HoldString, Joined_Columns_Array(RelationCount, 2))

                        RelationCount = RelationCount + 1
SkipInnerTable:
                        HoldAtable = ""
                        HoldString = ""
                        ' Moving X1 to the right side's end makes the scan resume after this
                        ' comparison, so its characters are not read as another operator.
                        X1 = FormLength
                        GoTo BypassInnerOuterJoins
                    End If
                Next
BypassInnerOuterJoins:
            Next
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub


End Class
