' Turns a T-SQL script, such as a stored procedure, into text SQL Server can plan, asks the server
' for its estimated plan with SHOWPLAN_ALL, and records the Table Scan and Clustered Index Scan
' operators it reports. ScanBatch strips batch separators, session SET options, RETURN and EXEC
' text, rewrites the procedure header's parameter list into a DECLARE list, and stores it with the
' body's DECLARE statements in the SaveDeclares field. It then calls RemoveTempQueries, which
' blanks string assignments such as SET @sql = '...', passes the text to FindSelects and returns
' the PlanCode field; that returned text is what gets sent for the plan. Each scan read back is
' stored in TableScan_Array at ScanCount, highlighted by its line and added as a row to dtTextBox.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works on its own copy of SendText: it rewrites the text, builds SaveDeclares, obtains the
    ''' plan text from RemoveTempQueries and reads back the plan rows. TextBegin and TextEnd are
    ''' used only when passed to GetLineNumber_by_search_pattern. Any exception in the rewriting or
    ''' in reading the plan is swallowed by the outer Catch, so a failed batch just adds no rows.
    ''' </summary>
    Private Sub ScanBatch(ByVal SendText As String, ByVal TextBegin As Integer, ByVal TextEnd As Integer)
        Dim SavePosition As Integer
        Dim AsPosition As Integer
        Dim DeclareString As String
        Try
            ' Reset before any parsing, so that if the outer Catch fires, SaveDeclares holds a
            ' single space rather than the declares from an earlier batch.
            SaveDeclares = " "
            SendText = ClearComments(SendText)
            ' Only GO as a whole word separates batches; GOTO and names such as Goods stay.
            SendText = Regex.Replace(SendText, vbTab + "GO\b", " " + "/*GO*/" + " ", RegexOptions.IgnoreCase)
            ' The line-feed form keeps the line break, so the line count does not change. In both
            ' forms GO becomes a block comment the server ignores, which leaves one batch. A GO at
            ' the very start of the text or after a space is not matched.
            SendText = Regex.Replace(SendText, vbLf + "GO\b", vbLf + "/*GO*/" + " ", RegexOptions.IgnoreCase)
            ' These four option lines are removed by exact text, so a variant with extra spaces or
            ' a tab between the words stays in the batch.
            SendText = Regex.Replace(SendText, "SET ANSI_NULLS ON", " ", RegexOptions.IgnoreCase)
            SendText = Regex.Replace(SendText, "SET QUOTED_IDENTIFIER ON", " ", RegexOptions.IgnoreCase)
            SendText = Regex.Replace(SendText, "SET ANSI_NULLS OFF", " ", RegexOptions.IgnoreCase)
            SendText = Regex.Replace(SendText, "SET QUOTED_IDENTIFIER OFF", " ", RegexOptions.IgnoreCase)
            ' RETURN( becomes the start of a line comment, so the return expression on the rest of
            ' that line is not sent. The next replacement does the same when a space comes before
            ' the parenthesis.
            SendText = Regex.Replace(SendText, "RETURN\(", "--RETURN(", RegexOptions.IgnoreCase)
            SendText = Regex.Replace(SendText, "RETURN \(", "--RETURN((", RegexOptions.IgnoreCase)
            ' Every EXEC is matched, including inside a longer word such as EXECUTE, and becomes
            ' the start of a line comment, so the rest of that line, including any procedure call,
            ' is not sent.
            SendText = Regex.Replace(SendText, "EXEC", "--", RegexOptions.IgnoreCase)
            'Add those declares that appear before the first Select to the select list
            Dim ProcHeader As String
            Dim AlterPosition As Integer = SendText.ToUpper.IndexOf("ALTER")
            If AlterPosition <> -1 Then
                ' At most 80 characters, as many as follow.
                ProcHeader = SendText.Substring(AlterPosition, Math.Min(80, SendText.Length - AlterPosition))
            Else
                Dim CreatePosition As Integer = SendText.ToUpper.IndexOf("CREATE")
                If CreatePosition <> -1 Then
                    ProcHeader = SendText.Substring(CreatePosition, Math.Min(80, SendText.Length - CreatePosition))
                End If
            End If

            ' Finds the AS that ends the procedure header. IndexOf matches AS anywhere, and only
            ' the character after it is tested. If that character is a word character (as in ASC
            ' or AS@), the search moves on. If AS stands alone, the first letter later on the same
            ' line decides: if a listed type name starts there, as in "@n AS INT", the search
            ' continues; otherwise this AS is the header's. The loop ends with AsPosition on that
            ' AS, or on -1 when none is left.
            For BeginPosition As Integer = 1 To SendText.Length
                AsPosition = SendText.ToUpper().IndexOf("AS", BeginPosition)
                If AsPosition = -1 Then Exit For
                Dim Pos As Integer
                Dim TextFound As Boolean
                Dim AfterAs As String = SendText.Substring(AsPosition + 2, 1)
                ' The list holds letters, the digits 1 to 8 and the characters , - _ @ and .
                ' (period); InStr returns 0 when AfterAs is not in it.
                Pos = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz12345678,-_@.", AfterAs, CompareMethod.Binary)
                If Pos = 0 Then 'Text is Not a character.  Is it a Table Variable Data Type?
                    ' If no line feed follows AS, EndofLine is -1 and the loop below does not run,
                    ' so TextFound stays False and this AS is taken as the header's.
                    Dim EndofLine As Integer = SendText.IndexOf(vbLf, AsPosition)
                    TextFound = False
                    ' Both branches exit at the first letter, so a type is recognized only if it
                    ' begins that word. The test is a prefix match, so SMALLDA covers
                    ' SMALLDATETIME and SMALLMO covers SMALLMONEY. "AS BEGIN" or "AS SET" stops
                    ' the search.
                    For i = AsPosition + 3 To EndofLine
                        AfterAs = SendText.Substring(i, 1).ToUpper
                        Pos = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ", AfterAs, CompareMethod.Binary)
                        If Pos <> 0 Then
                            If SendText.Substring(i, 7).ToUpper = "VARCHAR" Or _
                            SendText.Substring(i, 8).ToUpper = "DATETIME" Or _
                            SendText.Substring(i, 7).ToUpper = "SMALLDA" Or _
                            SendText.Substring(i, 3).ToUpper = "INT" Or _
                            SendText.Substring(i, 6).ToUpper = "BIGINT" Or _
                            SendText.Substring(i, 8).ToUpper = "SMALLINT" Or _
                            SendText.Substring(i, 7).ToUpper = "TINYINT" Or _
                            SendText.Substring(i, 3).ToUpper = "BIT" Or _
                            SendText.Substring(i, 5).ToUpper = "FLOAT" Or _
                            SendText.Substring(i, 5).ToUpper = "MONEY" Or _
                            SendText.Substring(i, 4).ToUpper = "CHAR" Or _
                            SendText.Substring(i, 4).ToUpper = "TEXT" Or _
                            SendText.Substring(i, 3).ToUpper = "XML" Or _
                            SendText.Substring(i, 5).ToUpper = "TABLE" Or _
                            SendText.Substring(i, 5).ToUpper = "NCHAR" Or _
                            SendText.Substring(i, 6).ToUpper = "BINARY" Or _
                            SendText.Substring(i, 5).ToUpper = "NTEXT" Or _
                            SendText.Substring(i, 5).ToUpper = "MONEY" Or _
                            SendText.Substring(i, 7).ToUpper = "SMALLMO" Or _
                            SendText.Substring(i, 7).ToUpper = "NUMERIC" Or _
                            SendText.Substring(i, 7).ToUpper = "DECIMAL" Or _
                            SendText.Substring(i, 8).ToUpper = "NVARCHAR" Then
                                TextFound = True
                                Exit For
                            Else
                                TextFound = False
                                Exit For
                            End If
                        End If
                    Next
                    If Not TextFound Then Exit For
                    ' A type's AS: the assignment plus the loop's own increment restarts the
                    ' search at AsPosition + 3.
                    BeginPosition = AsPosition + 2
                Else
                    ' AS inside a word: the search resumes at AsPosition + 2 after the increment.
                    BeginPosition = AsPosition + 1
                End If
            Next

            'AsPosition now has the position of the AS clause.

            If AsPosition <> -1 Then
                ' Text before the header's AS, which is the CREATE or ALTER line and its parameter
                ' list. SavePosition keeps the AS offset for the body DECLARE search below. With
                ' no @ before AS, this text is kept as it is.
                DeclareString = SendText.Substring(0, AsPosition)
                SavePosition = AsPosition
                Dim AtPosit As Integer = DeclareString.IndexOf("@")
                Dim TablePosit As Integer = AsPosition
                Dim EqualsFound As Boolean = False
                If AtPosit <> -1 Then
                    If TablePosit > AtPosit Then
                        Dim ProcedurePos As Integer
                        ' Finds the first ALTER whose own line also holds PROCEDURE; the PROCEDURE
                        ' search is bounded to that line. If a parameter starts on that line, a
                        ' line break is first put before its @. Then every ALTER is replaced with
                        ' declare, a line break and --, which comments out only "PROCEDURE name".
                        ' Example: "ALTER PROCEDURE dbo.P @a int" becomes "declare", then "--
                        ' PROCEDURE dbo.P", then "@a int". A line without PROCEDURE is skipped by
                        ' setting i to its line feed.
                        For i = 0 To DeclareString.Length - 1
                            Dim AlterPos As Integer = DeclareString.ToUpper.IndexOf("ALTER", i)
                            If AlterPos = -1 Then Exit For
                            ProcedurePos = DeclareString.ToUpper.IndexOf(vbLf, AlterPos)
                            If ProcedurePos = -1 Then ProcedurePos = DeclareString.Length
                            Dim CatPos As Integer = DeclareString.ToUpper.IndexOf("@", AlterPos)
                            Dim SqlPos As Integer = DeclareString.ToUpper.IndexOf("PROCEDURE", AlterPos, ProcedurePos - AlterPos)
                            If SqlPos <> -1 Then
                                If CatPos <> -1 And CatPos < ProcedurePos Then
                                    DeclareString = DeclareString.Substring(0, CatPos) + vbLf + DeclareString.Substring(CatPos)
                                End If
                                DeclareString = Regex.Replace(DeclareString, "ALTER", "declare " + vbLf + "--", RegexOptions.IgnoreCase)
                                Exit For
                            End If
                            i = ProcedurePos
                        Next
                        ' The same pass for CREATE PROCEDURE. It runs whether or not the ALTER
                        ' pass rewrote anything.
                        For i = 0 To DeclareString.Length - 1
                            Dim CreatePos As Integer = DeclareString.ToUpper.IndexOf("CREATE", i)
                            If CreatePos = -1 Then Exit For
                            ProcedurePos = DeclareString.ToUpper.IndexOf(vbLf, CreatePos)
                            If ProcedurePos = -1 Then ProcedurePos = DeclareString.Length
                            Dim CatPos As Integer = DeclareString.ToUpper.IndexOf("@", CreatePos)
                            Dim SqlPos As Integer = DeclareString.ToUpper.IndexOf("PROCEDURE", CreatePos, ProcedurePos - CreatePos)
                            If SqlPos <> -1 Then
                                If CatPos <> -1 And CatPos < ProcedurePos Then
                                    DeclareString = DeclareString.Substring(0, CatPos) + vbLf + DeclareString.Substring(CatPos)
                                End If
                                DeclareString = Regex.Replace(DeclareString, "CREATE", "declare " + vbLf + "--", RegexOptions.IgnoreCase)
                                Exit For
                            End If
                            i = ProcedurePos
                        Next
                    Else
                        Dim ProcedurePos As Integer
                        For i = 0 To DeclareString.Length - 1
                            Dim AlterPos As Integer = DeclareString.ToUpper.IndexOf("ALTER", i)
                            If AlterPos = -1 Then Exit For
                            ProcedurePos = DeclareString.ToUpper.IndexOf(vbLf, AlterPos)
                            If ProcedurePos = -1 Then ProcedurePos = DeclareString.Length
                            Dim CatPos As Integer = DeclareString.ToUpper.IndexOf("@", AlterPos)
                            Dim SqlPos As Integer = DeclareString.ToUpper.IndexOf("PROCEDURE", AlterPos, ProcedurePos - AlterPos)
                            If SqlPos <> -1 Then
                                If CatPos <> -1 And CatPos < ProcedurePos Then
                                    DeclareString = DeclareString.Substring(0, CatPos) + vbLf + DeclareString.Substring(CatPos)
                                End If
                                DeclareString = Regex.Replace(DeclareString, "ALTER", " " + vbLf + "--", RegexOptions.IgnoreCase)
                                Exit For
                            End If
                            i = ProcedurePos
                        Next
                        For i = 0 To DeclareString.Length - 1
                            Dim CreatePos As Integer = DeclareString.ToUpper.IndexOf("CREATE", i)
                            If CreatePos = -1 Then Exit For
                            ProcedurePos = DeclareString.ToUpper.IndexOf(vbLf, CreatePos)
                            If ProcedurePos = -1 Then ProcedurePos = DeclareString.Length
                            Dim CatPos As Integer = DeclareString.ToUpper.IndexOf("@", CreatePos)
                            Dim SqlPos As Integer = DeclareString.ToUpper.IndexOf("PROCEDURE", CreatePos, ProcedurePos - CreatePos)
                            If SqlPos <> -1 Then
                                If CatPos <> -1 And CatPos < ProcedurePos Then
                                    DeclareString = DeclareString.Substring(0, CatPos) + vbLf + DeclareString.Substring(CatPos)
                                End If
                                DeclareString = Regex.Replace(DeclareString, "CREATE", " " + vbLf + "--", RegexOptions.IgnoreCase)
                                Exit For
                            End If
                            i = ProcedurePos
                        Next
                    End If

                    ' AsPosition now holds the list's length, and the loop bound is taken once
                    ' from it. The seven padding spaces let the six-character OUTPUT test read
                    ' past the last real character.
                    AsPosition = DeclareString.Length
                    DeclareString = DeclareString + "       "
                    'Go through the entire Declare List until the end of the List
                    For i = 1 To AsPosition
                        ' EqualsFound marks a default value or an OUTPUT mark. It turns on at = or
                        ' OUTPUT and off at the next @ or comma, and while it is on, the character
                        ' is overwritten with a space, including the one that turned it on. The
                        ' comma and @ are tested before the overwrite, so they survive. Example:
                        ' "@b int = 5 OUTPUT, @c date" becomes "@b int" followed by spaces, then
                        ' ", @c date".
                        If DeclareString.Substring(i, 1) = "=" Then EqualsFound = True
                        If DeclareString.Substring(i, 6).ToUpper = "OUTPUT" Then EqualsFound = True
                        If DeclareString.Substring(i, 1) = "@" Then EqualsFound = False
                        If DeclareString.Substring(i, 1) = "," Then EqualsFound = False
                        If EqualsFound Then
                            ' From the second step on, AsPosition equals the current length, so
                            ' each replacement swaps one character for a space and keeps the
                            ' length.
                            DeclareString = DeclareString.Substring(0, i) + " " + DeclareString.Substring(i + 1, AsPosition - (i + 1))
                        End If
                        AsPosition = DeclareString.Length
                    Next
                    ' Blanks parentheses that wrap the parameter list rather than belong to a
                    ' type. This covers a ) at line start, after a space or tab, or after a type
                    ' ending in T, E or Y such as INT, DATE or MONEY, in either case because
                    ' Replace is case-sensitive. For )) one ) is kept, as in varchar(50)). An
                    ' opening ( followed by a space or line break is also blanked. A size such as
                    ' (50) keeps its ( because a digit follows it.
                    DeclareString = DeclareString.Replace(vbLf + ")", vbLf + " ")
                    DeclareString = DeclareString.Replace(vbTab + ")" + vbLf, vbTab + " " + vbLf)
                    DeclareString = DeclareString.Replace(" )", "  ")
                    DeclareString = DeclareString.Replace("T)", "T ")
                    DeclareString = DeclareString.Replace("E)", "E ")
                    DeclareString = DeclareString.Replace("Y)", "Y ")
                    DeclareString = DeclareString.Replace("t)", "t ")
                    DeclareString = DeclareString.Replace("e)", "e ")
                    DeclareString = DeclareString.Replace("y)", "y ")
                    DeclareString = DeclareString.Replace("))", ") ")
                    DeclareString = DeclareString.Replace("( ", "  ")
                    DeclareString = DeclareString.Replace("(" + vbLf, " " + vbLf)
                    AsPosition = SavePosition
                End If
            End If
            ' When no header AS was found, DeclareString is Nothing here and the concatenation
            ' gives just the padding. SavePosition is then 0, so the search below starts at the
            ' beginning of the text.
            DeclareString = DeclareString + "       "
            ' From the header's AS onward, appends each DECLARE statement up to the next statement
            ' keyword, so body variables are declared with the parameters. Setting i to z resumes
            ' the search after the appended text. A DECLARE with no keyword after it declares
            ' nothing that a later SELECT uses, and is left out.
            For i = SavePosition To SendText.Length
                Dim DeclarePos As Integer = SendText.ToUpper().IndexOf("DECLARE", i)
                If DeclarePos = -1 Then Exit For
                ' The character right after DECLARE must not be a word character, so DECLARED or
                ' DECLARE@x is passed over.
                Dim AfterDECLARE As String = SendText.Substring(DeclarePos + 7, 1)
                Dim Pos As Integer = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz12345678,-_@.", AfterDECLARE, CompareMethod.Binary)
                If Pos = 0 Then 'Text is Not a character.  Is it a Table Variable Data Type?
                    ' The scan stops seven characters before the end, so the seven-character reads
                    ' stay in range. Example: "DECLARE @n int" followed by a line "SET @n = 1"
                    ' appends "DECLARE @n int" and its line break, because "SET " ends it.
                    For z = DeclarePos To SendText.Length - 7
                        If SendText.Substring(z, 6).ToUpper = "SELECT" Or SendText.Substring(z, 7).ToUpper = "INSERT" & " " Or SendText.Substring(z, 7).ToUpper = "INSERT" & vbTab Or SendText.Substring(z, 7).ToUpper = "UPDATE" & " " Or SendText.Substring(z, 7).ToUpper = "UPDATE" & vbTab Or _
                        SendText.Substring(z, 7).ToUpper = "DELETE" & " " Or SendText.Substring(z, 7).ToUpper = "DELETE" & vbTab Or SendText.Substring(z, 3).ToUpper = "IF " Or SendText.Substring(z, 3).ToUpper = "IF" & vbTab Or SendText.Substring(z, 6).ToUpper = "BEGIN " Or _
                        SendText.Substring(z, 6).ToUpper = "BEGIN" & vbTab Or SendText.Substring(z, 6).ToUpper = "BEGIN" & vbLf Or SendText.Substring(z, 5).ToUpper = "ALTER" Or SendText.Substring(z, 4).ToUpper = "EXEC" Or SendText.Substring(z, 6).ToUpper = "CREATE" Or SendText.Substring(z, 5).ToUpper = "--999" Or _
                        SendText.Substring(z, 4).ToUpper = "SET" & vbTab Or SendText.Substring(z, 4).ToUpper = "SET" & " " Then
                            DeclareString = DeclareString + SendText.Substring(DeclarePos, z - DeclarePos)
                            i = z
                            Exit For
                        End If
                    Next
                End If
            Next
            ' Holds the rewritten header parameters followed by the body's DECLARE statements, all
            ' padded with spaces.
            SaveDeclares = DeclareString
            ' From here on, SendText is the PlanCode text returned by RemoveTempQueries, and that
            ' is what gets sent for the plan.
            SendText = RemoveTempQueries(SendText)

            ' Closing first lets Open succeed whether or not an earlier call left cn open; closing
            ' a SqlConnection that is already closed does nothing.
            cn.Close()
            cn.Open()
            Dim cmdShowPlan As New SqlCommand
            With cmdShowPlan
                .Connection = cn
                ' SET SHOWPLAN_ALL has to be the only statement in its batch, so it is sent by
                ' itself before the script. While it is on, the server returns estimated plan rows
                ' for each statement instead of running it.
                .CommandText = "set showplan_all on; "
            End With
            Dim sdr As SqlDataReader
            Try
                cmdShowPlan.ExecuteNonQuery()
            Catch ex As Exception
                ' If the option can't be set, the method ends with no rows recorded.
                sdr = Nothing
                Exit Sub
            End Try

            ' The database name is bracket-quoted with any ] doubled, so a name like a]b becomes
            ' [a]]b]. A line feed separates USE from the script.
            cmdShowPlan.CommandText = "use [" + CboDatabase.Text.Replace("]", "]]") + "]; " & vbLf & SendText

            Try
                sdr = cmdShowPlan.ExecuteReader()

                ' Result sets are read in turn. NextResult's return value is not checked, so this
                ' loop relies on HasRows to end, and it stops at the first result set that has no
                ' rows.
                Do While sdr.HasRows
                    Do While sdr.Read()
                        ' Column 0 is StmtText, where operator rows read like "|--Table
                        ' Scan(OBJECT:(...))". Table Scan is tested before Clustered Index Scan.
                        Dim index As Integer = sdr.GetString(0).IndexOf("Table Scan")
                        Dim index2 As Integer = sdr.GetString(0).IndexOf("Clustered Index Scan")
                        Dim TableScan As String
                        If index <> -1 Then
                            TableScan = "Table Scan"
                        ElseIf index2 <> -1 Then
                            TableScan = "Clustered Index Scan"
                        Else
                            TableScan = ""
                        End If
                        If TableScan <> "" Then
                            Dim Line As String = sdr.GetString(0)
                            ' Adding 8 skips "OBJECT:(" to the first character of the object name.
                            Dim TableBegin As Integer = Line.IndexOf("OBJECT:") + 8
                            Dim TableName As String
                            ' For a bracketed name, the third [ opens the table part. Example:
                            ' "[Sales].[dbo].[Orders].[PK_Orders]" gives Orders.
                            If Line.Substring(TableBegin, 1) = "[" Then
                                TableBegin = Line.IndexOf("[", TableBegin)
                                TableBegin = Line.IndexOf("[", TableBegin + 1)
                                TableBegin = Line.IndexOf("[", TableBegin + 1)
                                Dim TableEnd As Integer = Line.IndexOf("]", TableBegin)
                                TableName = Line.Substring(TableBegin + 1, TableEnd - TableBegin - 1)
                            Else
                                ' For an unbracketed name such as a table variable, the name ends
                                ' at the first space or ), whichever comes first. Example: "@T AS
                                ' [x])" gives @T.
                                Dim EndofTable As Integer = Line.IndexOf(" ", TableBegin)
                                Dim EndofAlias As Integer = Line.IndexOf(")", TableBegin)
                                If EndofAlias < EndofTable Then EndofTable = EndofAlias
                                If EndofTable = -1 Then EndofTable = Line.IndexOf(")", TableBegin)
                                TableName = Line.Substring(TableBegin, EndofTable - TableBegin)
                            End If
                            ' Column 1 of a SHOWPLAN_ALL row is the statement number and column 8
                            ' the estimated row count. The statement number is lowered by one and
                            ' floored at 1, so 3 gives 2 and both 1 and 2 give 1. It is then
                            ' passed with the table name to the line search.
                            Dim EstimateCount As Integer = CInt(sdr.GetValue(1).ToString)
                            EstimateCount -= 1
                            If EstimateCount < 1 Then EstimateCount = 1
                            ' The row's entries are the table name, the adjusted statement number,
                            ' the estimated rows and the line number found for it. ScanCount is
                            ' not reset in this method, so entries from successive calls
                            ' accumulate.
                            TableScan_Array(ScanCount, 0) = TableName
                            TableScan_Array(ScanCount, 1) = CStr(EstimateCount)
                            TableScan_Array(ScanCount, 2) = sdr.GetValue(8).ToString
                            TableScan_Array(ScanCount, 3) = CStr(GetLineNumber_by_search_pattern(TextBegin, TextEnd, TableName, EstimateCount))
                            HiLightLineNumber(CInt(TableScan_Array(ScanCount, 3)), "Yellow")
                            ' Adds one row to dtTextBox: the line number, then a message with the
                            ' scan type, table and estimated rows.
                            dtTextBox.Rows.Add(New Object() {TableScan_Array(ScanCount, 3), " " + TableScan + " found on: " + TableName + "    Estimated Rows: " + sdr.GetValue(8).ToString + vbLf + vbLf})
                            ScanCount += 1

                        End If
                    Loop
                    sdr.NextResult()
                Loop
                sdr.Close()
            Catch ex As Exception
                ' Plan rows read so far stay; the reader is closed so the connection is free.
                If sdr IsNot Nothing Then sdr.Close()
                sdr = Nothing
            End Try
            cmdShowPlan.Dispose()
        Catch
        End Try
    End Sub
    Private Function RemoveTempQueries(ByVal Textin As String) As String
        Try
            Dim tmpLeft As String
            RemoveTempQueries = Textin
            Dim SearchPos As Integer = 0
            ' The --999 marker is one of the keywords that end a concatenated string assignment,
            ' so one at the very end can still close. The trailing spaces keep the fixed-width
            ' Substring reads in range.
            Textin = Textin + " --999            "
            ' Every branch moves SearchPos forward, so the search can't stall. It ends when no
            ' "SET " is left or when SearchPos comes within five characters of the end.
            Do Until SearchPos >= Textin.Length - 5
                Dim StartSet As Integer = Textin.ToUpper.IndexOf("SET ", SearchPos)
                If StartSet = -1 Then Exit Do
                SearchPos = StartSet
                Dim LengthToSearch As Integer
                ' The = must come within 80 characters of SET, or within what remains short of the
                ' last character. With a length of 100 and SET at 50, the search covers 49
                ' characters.
                If StartSet + 80 > Textin.Length Then
                    LengthToSearch = Textin.Length - (StartSet + 1)
                Else
                    LengthToSearch = 80
                End If
                Dim MathPos As Integer = Textin.IndexOf("=", StartSet, LengthToSearch)
                If MathPos <> -1 Then
                    SearchPos = MathPos
                    ' IndexOf counts five characters from the = itself. If '' falls in that
                    ' window, this SET is passed over. Otherwise a single ' there marks a string
                    ' value; in "SET @q = 'x'" the quote is two places after the =.
                    Dim LeftSingleQuote As Integer = Textin.IndexOf("''", MathPos, 5)
                    If LeftSingleQuote = -1 Then
                        LeftSingleQuote = Textin.IndexOf("'", MathPos, 5)

                        If LeftSingleQuote <> -1 Then
                            ' tmpLeft is LEFT while inside a string literal and RIGHT once it has
                            ' closed. The scan starts just after the opening quote.
                            tmpLeft = "LEFT"
                            Dim PlusPresent As Boolean = False
                            Dim ParseQuery As Boolean = False
                            Dim ParseQuoteCount As Integer = 0
                            Dim HashTagPresent As Boolean = False
                            SearchPos = LeftSingleQuote + 1
                            For j = SearchPos To Textin.Length - 7 ' search for select ending before "SET @QUERY field." character
                                Dim TestChar As String = Textin.Substring(j, 1)
                                ' ParseQuoteCount is non-zero for a word character. A closing
                                ' quote resets it, so the quote itself never triggers the cut.
                                ParseQuoteCount = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz12345678,-_@.", TestChar, CompareMethod.Binary)
                                ' A single quote that is not part of '' flips the state, while
                                ' '''' and ''' are handled as a unit by moving j past them.
                                If Textin.Substring(j, 1) = "'" And Textin.Substring(j - 1, 2) <> "''" And Textin.Substring(j, 2) <> "''" And tmpLeft = "LEFT" Then
                                    tmpLeft = "RIGHT"
                                    ParseQuoteCount = 0
                                ElseIf Textin.Substring(j, 4) = "''''" Then
                                    tmpLeft = "RIGHT"
                                    ParseQuoteCount = 0
                                    j = j + 3
                                ElseIf Textin.Substring(j, 3) = "'''" And tmpLeft = "LEFT" Then
                                    tmpLeft = "RIGHT"
                                    ParseQuoteCount = 0
                                    j = j + 2
                                ElseIf Textin.Substring(j, 1) = "'" And Textin.Substring(j - 1, 2) <> "''" And Textin.Substring(j, 2) <> "''" And tmpLeft = "RIGHT" Then
                                    tmpLeft = "LEFT"
                                    PlusPresent = False
                                ElseIf Textin.Substring(j, 3) = "'''" And tmpLeft = "RIGHT" Then
                                    tmpLeft = "LEFT"
                                    PlusPresent = False
                                    j = j + 2
                                ElseIf Textin.Substring(j, 1) = "+" Then
                                    PlusPresent = True
                                    ParseQuery = False
                                ElseIf Textin.Substring(j, 1) = "#" Then
                                    HashTagPresent = True
                                ElseIf Textin.Substring(j, 6).ToUpper = "SELECT" Or Textin.Substring(j, 6).ToUpper = "INSERT" Or Textin.Substring(j, 6).ToUpper = "UPDATE" Or Textin.Substring(j, 6).ToUpper = "DELETE" Or Textin.Substring(j, 2).ToUpper = "IF" Or Textin.Substring(j, 5).ToUpper = "BEGIN" Or Textin.Substring(j, 5).ToUpper = "ALTER" Or Textin.Substring(j, 4).ToUpper = "EXEC" Or Textin.Substring(j, 6).ToUpper = "CREATE" Or Textin.Substring(j, 5).ToUpper = "--999" Or Textin.Substring(j, 4).ToUpper = "SET " Then
                                    ParseQuery = True
                                End If
                                ' The cut point. Outside the string with no pending +, the first
                                ' word character starts the next statement; after a +, only a
                                ' statement keyword does. Example: in "SET @q = 'select 1' SELECT
                                ' a FROM t", the space after the closing quote scores 0 and the S
                                ' scores non-zero, so everything from SET up to that S becomes
                                ' spaces.
                                If tmpLeft = "RIGHT" And Not PlusPresent And ParseQuoteCount > 0 Then
                                    Textin = Textin.Substring(0, StartSet) + Space(j - StartSet) + Textin.Substring(j)
                                    Exit For
                                ElseIf tmpLeft = "RIGHT" And PlusPresent And ParseQuery Then
                                    Textin = Textin.Substring(0, StartSet) + Space(j - StartSet) + Textin.Substring(j)
                                    Exit For
                                End If

                            Next j
                        Else
                            ' The value does not start with a quote, so this SET is kept and the
                            ' search moves on.
                            SearchPos = SearchPos + 1
                        End If
                    Else
                        SearchPos = SearchPos + 1
                    End If
                Else
                    SearchPos = SearchPos + 1
                End If
            Loop
            ' The function's result is the PlanCode field, not the blanked Textin.
            FindSelects(Textin)
            RemoveTempQueries = PlanCode
        Catch
            ' On an exception the caller still gets whatever PlanCode holds.
            RemoveTempQueries = PlanCode
        End Try
    End Function
End Class
