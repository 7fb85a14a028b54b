' Scans the upper-cased query text in Cleantext one character at a time for SQL patterns: NOT IN,
' a CURSOR followed directly by FOR (but not FOR UPDATE), function calls such as YEAR( or ISNULL(,
' SELECT * and LIKE with a leading wildcard. Each finding becomes a row in dtTextBox holding its
' line count, and the scan also updates LblStatus and calls HiLightLineNumber. The RichTextBox1
' handlers keep TxtLineNumber showing a zero-based line index: the caret line after a key, the
' clicked line on mouse down, and the top visible line on wheel or scroll. SetReserverdWords
' builds MarkedTextBox from CurrentText by rewriting a fixed set of keywords to the token RSV.
Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Walks the text once, left to right, testing an ElseIf chain of fixed patterns at each
    ''' offset. Only the first pattern that matches at a given offset is handled. After a match the
    ''' loop variable is moved past the matched text, which works because VB lets a For body change
    ''' its own counter. Findings are added as they are found, so rows appear in text order.
    ''' </summary>
    Private Sub ChkRules()

        ' LineCounter is the number of line feeds seen before the current offset, so it is a
        ' zero-based line index; CodeLen is the length of the upper-cased text.
        Dim LineCounter, CodeLen As Integer
        ' Chunk is an upper-cased copy of Cleantext, so every pattern below is written in capitals
        ' and still matches lower- or mixed-case SQL.
        Dim Chunk As String

        'check the code for common errors

        Chunk = Cleantext.ToUpper
        CodeLen = Chunk.Length

        LineCounter = 0
        ' Any exception inside the loop jumps to the empty Catch and ends the whole scan quietly;
        ' rows already added to dtTextBox stay in place.
        Try
            ' i is a zero-based Substring offset, so the scan starts at the first character. The
            ' upper bound means text of 15 characters or fewer is not scanned at all.
            For i As Integer = 0 To CodeLen - 15

                ' This is a separate If rather than part of the ElseIf chain, so a line feed is
                ' counted and the same offset is still tested against the patterns. Only Chr(10)
                ' is counted, so a CR LF pair adds one line, not two.
                If Chunk.Substring(i, 1) = Chr(10) Then
                    LineCounter += 1
                End If

                'check for "not in" code
                If Chunk.Substring(i, 7) = " NOT IN" Then

                    ' The leading space is part of the pattern, so NOT IN is only caught after a
                    ' space; after a tab, a line feed or at offset 0 it is not matched. The row
                    ' gets the zero-based line count and the message text.
                    dtTextBox.Rows.Add(LineCounter, "  Found ""not in"" in the code, consider using not exists or except, ""not in"" can return invalid results when nulls are present subquery.  " & vbCrLf & vbCrLf)

                    LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                    ' DoEvents lets the form repaint the status label while this long loop runs on
                    ' the UI thread. Other queued UI events can also run at this point, in the
                    ' middle of the scan.
                    Application.DoEvents()

                    ' HiLightLineNumber receives the same zero-based LineCounter that was stored
                    ' in the row, along with the colour name as a string.
                    HiLightLineNumber(LineCounter, "Yellow")
                    ' Adding 6 here plus the For step of 1 moves past all 7 characters of " NOT
                    ' IN", so the next test starts just after the match.
                    i += 6

                    'check for cursors without hints
                ElseIf Chunk.Substring(i, 8) = " CURSOR " Then
                    ' Checks the text right after " CURSOR ". For example, "CURSOR FOR SELECT" is
                    ' flagged, "CURSOR FOR UPDATE" is not, and "CURSOR LOCAL FOR" is not, because
                    ' its next three characters are "LOC".
                    If Chunk.Substring(i + 8, 10) <> "FOR UPDATE" AndAlso Chunk.Substring(i + 8, 3) = "FOR" Then

                        dtTextBox.Rows.Add(LineCounter, "  Found a non-updatable CURSOR with no hints. Consider adding cursor hints like LOCAL or FAST_FORWARD to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                    End If
                    ' Skips the 8 characters of " CURSOR " whether or not a finding was added, so a
                    ' line feed right after them is still counted.
                    i += 7

                    'check for Upper() function
                ElseIf Chunk.Substring(i, 7) = " UPPER(" Then
                    ' UPPER is only flagged when the next character is not a single quote, so
                    ' UPPER('abc') applied to a literal produces no row.
                    If Chunk.Substring(i + 7, 1) <> "'" Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""UPPER"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using Sargable operators like: =,>,<,>=,<=,BETWEEN,and LIKE without leading % to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                    End If
                    ' Adding 6 plus the loop step skips the 7 characters of " UPPER(", whether or
                    ' not a row was added.
                    i += 6
                    'date functions
                ElseIf Chunk.Substring(i, 5) = "YEAR(" Then
                    ' sStart and slen mark a window of text before the match, which is handed to
                    ' ChkPreceeder; only a True result records the finding.
                    Dim sStart, slen As Integer
                    ' For i = 100 the window is Substring(60, 40), covering offsets 60 to 99, the
                    ' 40 characters right before YEAR(. For i = 10 it is Substring(1, 10),
                    ' covering offsets 1 to 10. At i = 0 the length is 0, so an empty string is
                    ' passed.
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    ' ChkPreceeder's result alone decides whether this YEAR( occurrence is
                    ' recorded.
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""YEAR"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using a date range instead utilizing complete dates instead to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' The skip happens only when a row was added. Otherwise the scan moves on
                        ' one character at a time through the rest of YEAR(.
                        i += 4
                    End If

                ElseIf Chunk.Substring(i, 6) = "MONTH(" Then
                    ' MONTH( uses the same window rule as YEAR(: up to 40 characters before the
                    ' match once i exceeds 41.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""MONTH"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using a date range instead utilizing complete dates instead to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 5 plus the step covers the 6 characters of "MONTH(".
                        i += 5
                    End If

                ElseIf Chunk.Substring(i, 4) = "DAY(" Then
                    ' "DAY(" has no word-boundary check, so it also matches the last four
                    ' characters of any longer name ending in DAY(, as long as no earlier pattern
                    ' in the chain matched at that offset.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""DAY"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using a date range instead utilizing complete dates instead to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 3 plus the step skips the 4 characters of "DAY(".
                        i += 3
                    End If

                ElseIf Chunk.Substring(i, 9) = "DATEDIFF(" Then
                    ' DATEDIFF( is gated by ChkPreceeder on the preceding window, like the other
                    ' function checks.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""DATEDIFF"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using a date range instead utilizing complete dates instead to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 8 plus the step covers the 9 characters of "DATEDIFF(".
                        i += 8
                    End If

                ElseIf Chunk.Substring(i, 10) = "SUBSTRING(" Then
                    ' SUBSTRING( uses the same look-back window and ChkPreceeder test as the date
                    ' functions.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""SUBSTRING"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using Sargable operators like: =,>,<,>=,<=,BETWEEN,and LIKE without leading % to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 9 plus the step skips the 10 characters of "SUBSTRING(".
                        i += 9
                    End If

                    'null
                ElseIf Chunk.Substring(i, 7) = "ISNULL(" Then
                    ' ISNULL( is only recorded when ChkPreceeder accepts the up-to-40-character
                    ' window before it.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""ISNULL"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using code like ""OR (mytablecolumn IS NULL)"" to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 6 plus the step skips the 7 characters of "ISNULL(".
                        i += 6
                    End If



                ElseIf Chunk.Substring(i, 8) = "SELECT *" Then

                    ' This needs exactly one space between SELECT and the asterisk. "SELECT
                    ' COUNT(*)" and "SELECT  *" with two spaces produce no row. No ChkPreceeder
                    ' test applies here.
                    dtTextBox.Rows.Add(LineCounter, "  Found ""select * "" in the code, consider using a named column list instead to avoid returning unnecesary rows and improving performance" & vbCrLf & vbCrLf)

                    LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                    Application.DoEvents()

                    HiLightLineNumber(LineCounter, "Yellow")
                    ' Adding 7 plus the step moves past the 8 characters of "SELECT *".
                    i += 7
                ElseIf Chunk.Substring(i, 5) = "LEFT(" Then
                    ' LEFT( requires the opening parenthesis, so LEFT JOIN is never matched here;
                    ' the preceding window is tested as for the other functions.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""LEFT"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using Sargable operators like: =,>,<,>=,<=,BETWEEN,and LIKE without leading % to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 4 plus the step covers the 5 characters of "LEFT(".
                        i += 4
                    End If

                ElseIf Chunk.Substring(i, 6) = "RIGHT(" Then
                    ' RIGHT( likewise needs the parenthesis, so RIGHT JOIN is not reported.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""RIGHT"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using Sargable operators like: =,>,<,>=,<=,BETWEEN,and LIKE without leading % to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 5 plus the step skips the 6 characters of "RIGHT(".
                        i += 5
                    End If

                ElseIf Chunk.Substring(i, 4) = "SUM(" Then
                    ' SUM( is gated by ChkPreceeder on the text before it, like the other function
                    ' checks.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""SUM"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider replacing the sum with a calculated value or indexed view containing the sum to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 3 plus the step skips the 4 characters of "SUM(".
                        i += 3
                    End If

                ElseIf Chunk.Substring(i, 7) = "LIKE '%" Then

                    ' Only LIKE followed by one space and then '% matches. "LIKE '%ABC'" is
                    ' flagged, while "LIKE 'ABC%'" is not. No ChkPreceeder test is made.
                    dtTextBox.Rows.Add(LineCounter, "  Found ""LIKE with leading wildcard %"" in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using Sargable operators like: =,>,<,>=,<=,BETWEEN,and LIKE without leading % to improve performance. " & vbCrLf & vbCrLf)

                    LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                    Application.DoEvents()

                    HiLightLineNumber(LineCounter, "Yellow")
                    ' Adding 6 plus the step skips the 7 characters of "LIKE '%".
                    i += 6


                ElseIf Chunk.Substring(i, 9) = "DATEPART(" Then
                    ' DATEPART( comes last in the chain and uses the same window and ChkPreceeder
                    ' test as DATEDIFF(.
                    Dim sStart, slen As Integer
                    If i > 41 Then
                        sStart = i - 40
                        slen = 40
                    Else
                        sStart = 1
                        slen = i
                    End If
                    If ChkPreceeder(Chunk.Substring(sStart, slen)) Then

                        dtTextBox.Rows.Add(LineCounter, "  Found ""DATEPART"" function in the code. Functions can create table and index scans and are deemed ""NON-SARGABLE"" consider using a date range instead utilizing complete dates instead to improve performance. " & vbCrLf & vbCrLf)

                        LblStatus.Text = "Checking rules Line: " & LineCounter.ToString
                        Application.DoEvents()

                        HiLightLineNumber(LineCounter, "Yellow")
                        ' Adding 8 plus the step covers the 9 characters of "DATEPART(".
                        i += 8
                    End If


                End If

            Next
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Shows the zero-based index of the top visible line in TxtLineNumber; VScroll calls it, and
    ''' any exception leaves the box unchanged.
    ''' </summary>
    Private Sub updateNumberLabel()
        Try


            ' Point (0, 0) is the top-left corner of the box's client area, so the character found
            ' there is the first one visible.
            Dim pos As Point = New Point(0, 0)

            ' Get the first visible line number

            ' Get the index in text of the first visible character
            Dim firstIndex As Integer = RichTextBox1.GetCharIndexFromPosition(pos)
            ' Get the first line number
            Dim firstLine As Integer = RichTextBox1.GetLineFromCharIndex(firstIndex)

            ' GetLineFromCharIndex is zero-based, so the first line shows as 0; the Integer is
            ' converted implicitly to the Text string.
            TxtLineNumber.Text = firstLine

        Catch


        End Try



    End Sub

    ''' <summary>
    ''' Runs after a key is released, so the caret position already reflects arrow keys, Enter or
    ''' typing. The box then shows the caret's zero-based line.
    ''' </summary>
    Private Sub RichTextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RichTextBox1.KeyUp
        Dim SelStart As Integer
        Dim iLine As Integer

        SelStart = RichTextBox1.SelectionStart
        iLine = RichTextBox1.GetLineFromCharIndex(SelStart)

        TxtLineNumber.Text = iLine

    End Sub


    Private Sub RichTextBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RichTextBox1.MouseDown

        Dim SelStart As Integer
        Dim iLine As Integer

        ' Uses the click coordinates instead of SelectionStart. GetCharIndexFromPosition returns
        ' the character nearest the point, so a click past the end of a line maps to a character
        ' on that line.
        SelStart = RichTextBox1.GetCharIndexFromPosition(New Point(e.X, e.Y))
        iLine = RichTextBox1.GetLineFromCharIndex(SelStart)

        TxtLineNumber.Text = iLine
    End Sub

    ''' <summary>
    ''' Repeats the top-visible-line lookup of updateNumberLabel, but without its Try block, so an
    ''' exception here is not swallowed.
    ''' </summary>
    Private Sub RichTextBox1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RichTextBox1.MouseWheel

        Dim pos As Point = New Point(0, 0)

        ' Get the first visible line number

        ' Get the index in text of the first visible character
        Dim firstIndex As Integer = RichTextBox1.GetCharIndexFromPosition(pos)
        ' Get the first line number
        Dim firstLine As Integer = RichTextBox1.GetLineFromCharIndex(firstIndex)

        TxtLineNumber.Text = firstLine

    End Sub

    ''' <summary>
    ''' Every vertical scroll, including dragging the scrollbar, refreshes TxtLineNumber with the
    ''' top visible line.
    ''' </summary>
    Private Sub RichTextBox1_VScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.VScroll
        updateNumberLabel()
    End Sub

    Private Sub SetReserverdWords()
        ' MarkedTextBox is set before the Try. If CurrentText is Nothing, the first Regex.Replace
        ' throws, the Catch swallows it and MarkedTextBox stays Nothing. A failure later on leaves
        ' the replacements done so far in place.
        MarkedTextBox = CurrentText
        Try
            'Mark reserved words (ignoring case)
            MarkedTextBox = CurrentText

            ' Each Regex.Replace returns a new string that is fed into the next, so the order is
            ' fixed but the steps do not depend on one another. IgnoreCase makes "begin" match
            ' too, and the replacement is always upper-case RSV. For example, "x BEGIN y" becomes
            ' "x RSV y".
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, " BEGIN " _
                                 , " RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' BEGIN must have whitespace on both sides. These nine forms pair a space, line feed
            ' or tab before it with a space, line feed or tab after it, and each keeps its
            ' separators. Matches do not overlap, so in " BEGIN BEGIN " the shared space is used
            ' by the first match only.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, " BEGIN" & Chr(10) _
                                  , " RSV " & Chr(10), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, " BEGIN" & Chr(9) _
                                  , " RSV " & Chr(9), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' The line-feed-led forms catch BEGIN at the start of a line. A space is inserted
            ' after RSV, so "BEGIN" shrinks from 5 to 4 characters.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, Chr(10) & "BEGIN " _
                                 , Chr(10) & "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, Chr(10) & "BEGIN" & Chr(9) _
                                 , Chr(10) & "RSV " & Chr(9), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, Chr(10) & "BEGIN" & Chr(10) _
                                 , Chr(10) & "RSV " & Chr(10), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, Chr(9) & "BEGIN " _
                                , Chr(9) & "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, Chr(9) & "BEGIN" & Chr(10) _
                                , Chr(9) & "RSV " & Chr(10), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, Chr(9) & "BEGIN" & Chr(9) _
                                , Chr(9) & "RSV " & Chr(9), System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' The remaining keywords need only a trailing space, so any word ending in one of them
            ' and followed by a space is also rewritten. "ALTER TABLE" becomes "RSV TABLE", a
            ' change from 6 characters to 4, so positions in MarkedTextBox no longer line up with
            ' CurrentText.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "ALTER " _
                                , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "FETCH " _
                                 , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "WHILE " _
                                , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "CLOSE " _
                              , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "CREATE " _
                              , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "CURSOR " _
                            , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "DELETE " _
                              , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' "DECLARE " shrinks from 8 to 4 characters, so each replacement moves every later
            ' offset 4 places to the left.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "DECLARE " _
                              , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "INSERT " _
                             , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "UPDATE " _
                             , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "OPEN " _
                             , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "DROP " _
                            , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' SET and IF are the shortest patterns here, so they match inside more longer words
            ' than the others when followed by a space.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "SET " _
                            , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "IF " _
                           , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "UNION " _
                        , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The trailing space means EXECUTE is left unchanged, because its first five letters
            ' are followed by U and not by a space.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "EXEC " _
                      , "RSV ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)


            'now for the end of line or last word before the last paranthese on a line.
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "BEGIN^" _
                                 , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "ALTER^" _
                                , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "FETCH^" _
                                 , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "WHILE^" _
                                , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "CLOSE^" _
                              , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "CREATE^" _
                              , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "CURSOR^" _
                            , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "DELETE^" _
                              , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "DECLARE^" _
                              , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "INSERT^" _
                             , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "UPDATE^" _
                             , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "OPEN^" _
                             , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "DROP^" _
                            , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "SET^" _
                            , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "IF^" _
                           , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "UNION^" _
                        , "RSV^", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            MarkedTextBox = System.Text.RegularExpressions.Regex.Replace(MarkedTextBox, "EXEC^" _
                      , "RSV^ ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        Catch

        End Try

    End Sub

End Class
