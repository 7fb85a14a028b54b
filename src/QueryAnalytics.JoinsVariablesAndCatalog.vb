' Reads SQL text held by the form, pulls out the table named after each JOIN with its alias, and
' the @variables declared with a SQL Server type, and fills the data tables behind the form's
' grids. GetColumns and GetIndexedColumns read the names that SearchForJoinedTables stores in
' Table_Names_Array, so they see tables only after that scan has run, and they query the system
' catalog through the connection cn. Listing strings remember which tables were already looked up,
' so repeated calls add no duplicate rows. ScanForTableScans cuts the editor text into batches at
' ALTER or CREATE PROCEDURE headers and hands each batch to ScanBatch.
Imports System.Management
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing.Printing
Imports Microsoft.Win32
Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each JOIN in the slice yields one row holding the table name, its alias and a value from
    ''' getlinenumber_Holdtext, written to Table_Names_Array at row Colcnt and to dt.
    ''' </summary>
    Private Sub SearchForJoinedTables(ByVal StartSearch As Integer, ByVal EndSearch As Integer)
        Try
            Dim i As Integer
            Dim DBColCnt As Integer
            Dim Right_Break As Integer
            Dim MyStartSearch As Integer
            Dim MyEndSearch As Integer
            Dim JoinPos As Integer
            Dim BeginJoin As Integer
            Dim ReadyToEnd As Boolean = False
            Dim ReadyToStart As Boolean = False
            Dim NewString As String
            Dim TestChar As Char
            Dim TableName As String
            Dim RightTableName As String
            Dim MyLine As Integer
            MyStartSearch = StartSearch
            MyEndSearch = EndSearch

            ' Positions below are relative to this slice, so 0 is StartSearch in MarkedTextBox.
            NewString = MarkedTextBox.Substring(StartSearch, EndSearch - StartSearch)
            ' The outer loop starts four characters before the first JOIN. With no JOIN, IndexOf
            ' gives -1 and BeginJoin becomes -5, so the method returns before binding the grid; a
            ' JOIN at relative position 0 to 4 also returns here.
            BeginJoin = NewString.ToUpper.IndexOf("JOIN") - 4
            If BeginJoin < 1 Then
                Exit Sub
            End If
            For i = BeginJoin To NewString.Length - 5
                MyStartSearch = i
                ' Only JOIN followed by a space, a line feed or a ^ marker counts, so a word such
                ' as JOINED is passed over.
                If NewString.ToUpper.Substring(MyStartSearch, 5) = "JOIN " Or _
                   NewString.ToUpper.Substring(MyStartSearch, 5) = "JOIN" & vbLf Or _
                   NewString.ToUpper.Substring(MyStartSearch, 5) = "JOIN^" Then
                    ' The name scan starts at the character right after JOIN; ReadyToEnd lets name
                    ' characters be collected until the row is stored.
                    JoinPos = MyStartSearch + 4
                    ReadyToEnd = True
                    For DBColCnt = JoinPos To NewString.Length - 5
                        TestChar = NewString.Substring(DBColCnt, 1)
                        ' A ^ moves the scan to the next line feed, which is not a name character,
                        ' so a name being collected ends there. If no line feed follows, IndexOf
                        ' gives -1 and Substring throws, ending the method through the Catch.
                        If TestChar = "^" Then
                            DBColCnt = NewString.IndexOf(vbLf, DBColCnt)
                            TestChar = NewString.Substring(DBColCnt, 1)
                        End If
                        ' InStr is 1-based and returns 0 for a character outside the set, so
                        ' JoinPos acts as a name-character flag; brackets, dots and @ keep names
                        ' such as [dbo].[Orders] or db.dbo.t in one piece.
                        JoinPos = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789[]-@_#.", TestChar)
                        If JoinPos <> 0 And ReadyToEnd Then
                            ' A SELECT where a table name would start, as in JOIN (SELECT, ends
                            ' the whole method here: rows already added to dt stay, but the
                            ' DataSource assignment at the end is skipped.
                            If NewString.Substring(DBColCnt, 7).ToUpper = "SELECT " Then
                                Exit Sub
                            End If
                            ReadyToStart = True
                            TableName += TestChar
                        Else
                            If JoinPos = 0 And ReadyToStart Then
                                ' Once the name ends, AS and ON are each sought only within the
                                ' next 15 characters, as plain substrings. Example: in "JOIN
                                ' Orders AS o ON o.Id = x.Id" the alias scan starts after AS and
                                ' collects "o"; without AS it starts at the character that ended
                                ' the name.
                                MyLine = NewString.ToUpper.IndexOf("AS", DBColCnt, 15)
                                BeginJoin = NewString.ToUpper.IndexOf("ON", DBColCnt, 15)
                                ' If no ^ follows, Right_Break is -1, so MyEndSearch becomes -1
                                ' even when ON was found and the alias loop runs zero times.
                                Right_Break = NewString.IndexOf("^", DBColCnt, NewString.Length - DBColCnt)
                                ' -1 is folded into 0 so the next test treats 0 as no AS; a real
                                ' AS cannot sit at 0 because the search starts at the name's end.
                                If MyLine = -1 Then
                                    MyLine = 0
                                End If

                                If MyLine <> 0 Then
                                    MyStartSearch = MyLine + 2
                                Else
                                    MyStartSearch = DBColCnt
                                End If
                                ' The alias ends at ON when ON comes before the next ^, otherwise
                                ' at that ^.
                                If (BeginJoin < Right_Break) And (BeginJoin <> -1) Then
                                    MyEndSearch = BeginJoin
                                Else
                                    MyEndSearch = Right_Break
                                End If
                                ReadyToStart = False
                                ' The alias character set leaves out [ and ], so a bracketed alias
                                ' is collected without its brackets; the first non-name character
                                ' after alias text ends the loop.
                                For right2 As Integer = MyStartSearch To MyEndSearch
                                    TestChar = NewString.Substring(right2, 1)
                                    JoinPos = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-@_#.", TestChar)
                                    If JoinPos = 0 And ReadyToStart Then
                                        Exit For
                                    Else
                                        If JoinPos <> 0 Then
                                            ReadyToStart = True
                                            RightTableName += TestChar
                                        End If
                                    End If
                                Next

                                ' When no alias was found, column 1 is not written and keeps
                                ' whatever that row held before, while dt receives the empty
                                ' alias.
                                If RightTableName <> "" Then
                                    Table_Names_Array(Colcnt, 1) = RightTableName
                                End If

                                'get left string
                                Table_Names_Array(Colcnt, 0) = TableName
                                ' The position four characters before the end of the name is
                                ' passed to getlinenumber_Holdtext with the slice; the result
                                ' fills column 2 and the third grid column.
                                Table_Names_Array(Colcnt, 2) = getlinenumber_Holdtext(NewString, DBColCnt - 4)
                                dt.Rows.Add(New Object() {TableName, RightTableName, Table_Names_Array(Colcnt, 2)})
                                TableName = ""
                                RightTableName = ""
                                ReadyToEnd = False
                                ' Colcnt is the next free row of Table_Names_Array and persists
                                ' between calls; ScanForTableScans sets it back to 0.
                                Colcnt += 1S
                                ReadyToStart = False
                                DBColCnt = DBColCnt + BeginJoin
                                ' Exit For leaves only the character loop, so the outer loop goes
                                ' on looking for the next JOIN from i + 1.
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
            ' The empty Catch discards any error, such as a Substring reaching past the end of the
            ' slice, and the grid is then not rebound.
            Me.DG_TableNames.DataSource = dt
        Catch
        End Try
    End Sub

    Private Sub GetVariables()
        Dim Scantype As Integer
        Dim TCnt As Integer
        Dim TCnt2 As Integer
        Dim CurrentTextLen As Integer
        Dim IsCast As Boolean
        Dim TestChar As Char
        Dim FirstAt As Boolean = False
        Dim SecondAt As Boolean = False
        Dim Var_Name_Start As Boolean = False
        Dim Var_Name_End As Boolean = False
        Dim ReadyToStart As Boolean = False
        Dim Variable_Name As String
        Dim Variable_Type As String
        Dim NameStart As Integer
        Dim NewString As String
        Try
            Scantype = 1
            CurrentTextLen = CurrentText.Length
            NewString = CurrentText

            For TCnt = 1 To CurrentTextLen - 3
                ' Scantype holds the 0-based scan position here, and inside the inner loop it is
                ' reused for the InStr result of the current character.
                Scantype = TCnt
                ' The five characters just before the @ are compared with CAST(, so variables
                ' being cast are not taken as declarations; positions up to 6 are never treated as
                ' a cast.
                If Scantype > 6 Then
                    If NewString.Substring(Scantype - 5, 5).ToUpper = "CAST(" Then
                        IsCast = True
                    Else
                        IsCast = False
                    End If
                Else
                    IsCast = False
                End If

                If NewString.Substring(Scantype, 1) = "@" And Not IsCast Then
                    ' IndexOf finds the @ just tested, so NameStart equals Scantype. Mid is
                    ' 1-based, so the first inner pass reads the character before the @ and
                    ' matches no branch; the @ itself is read on the second pass.
                    NameStart = NewString.IndexOf("@", Scantype)
                    FirstAt = True
                    For TCnt2 = NameStart To RichTextBox1.Text.Length
                        TestChar = Mid(NewString, TCnt2, 1)
                        ' The set includes = and @, so @a=1 with no spaces forms one name token.
                        Scantype = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789=_@", TestChar)

                        ' FirstAt means the name is being collected; SecondAt means the type is
                        ' being collected. Characters outside the set between name and type match
                        ' no branch and are skipped.
                        If Scantype <> 0 And FirstAt Then
                            Var_Name_Start = True
                            Variable_Name += TestChar
                        ElseIf Scantype <> 0 And SecondAt Then
                            Var_Name_End = True
                            Variable_Type += TestChar
                        ElseIf Scantype = 0 And Var_Name_Start Then
                            ' FirstAt is cleared while Var_Name_Start stays set, so the next name
                            ' character is tested below as AS or a type.
                            FirstAt = False
                        ElseIf Scantype = 0 And Var_Name_End Then
                            Variable_Array(VariableCnt, 0) = Variable_Name
                            Variable_Array(VariableCnt, 1) = Variable_Type
                            Variable_Array(VariableCnt, 2) = getlinenumber_Holdtext(NewString, NameStart)
                            dtv.Rows.Add(New Object() {Variable_Name, Variable_Type, Variable_Array(VariableCnt, 2)})
                            Variable_Name = ""
                            Variable_Type = ""
                            VariableCnt += 1S
                            FirstAt = False
                            SecondAt = False
                            Var_Name_Start = False
                            Var_Name_End = False
                            ' Changing the For counter moves the outer scan to the end of the
                            ' declaration; Next continues from the following character.
                            TCnt = TCnt2
                            Exit For
                        ElseIf Scantype <> 0 And Not FirstAt And Var_Name_Start Then
                            ' For "AS " the counter advances two, and the Next step lands on the
                            ' character after the space.
                            If Mid(NewString.ToUpper, TCnt2, 3) <> "AS " Then
                                'Look for native sql server variable types
                                If Mid(NewString.ToUpper, TCnt2, 3) = "INT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 6) = "BIGINT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 8) = "SMALLINT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 7) = "TINYINT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 3) = "BIT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 7) = "DECIMAL" Or _
                                    Mid(NewString.ToUpper, TCnt2, 3) = "DEC" Or _
                                    Mid(NewString.ToUpper, TCnt2, 7) = "NUMERIC" Or _
                                    Mid(NewString.ToUpper, TCnt2, 5) = "FLOAT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 4) = "REAL" Or _
                                    Mid(NewString.ToUpper, TCnt2, 5) = "MONEY" Or _
                                    Mid(NewString.ToUpper, TCnt2, 10) = "SMALLMONEY" Or _
                                    Mid(NewString.ToUpper, TCnt2, 8) = "DATETIME" Or _
                                    Mid(NewString.ToUpper, TCnt2, 4) = "DATE" Or _
                                    Mid(NewString.ToUpper, TCnt2, 13) = "SMALLDATETIME" Or _
                                    Mid(NewString.ToUpper, TCnt2, 4) = "CHAR" Or _
                                    Mid(NewString.ToUpper, TCnt2, 7) = "VARCHAR" Or _
                                    Mid(NewString.ToUpper, TCnt2, 4) = "TEXT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 5) = "NCHAR" Or _
                                    Mid(NewString.ToUpper, TCnt2, 5) = "NTEXT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 8) = "NVARCHAR" Or _
                                    Mid(NewString.ToUpper, TCnt2, 6) = "BINARY" Or _
                                    Mid(NewString.ToUpper, TCnt2, 9) = "VARBINARY" Or _
                                    Mid(NewString.ToUpper, TCnt2, 5) = "IMAGE" Or _
                                    Mid(NewString.ToUpper, TCnt2, 6) = "CURSOR" Or _
                                    Mid(NewString.ToUpper, TCnt2, 11) = "SQL_VARIANT" Or _
                                    Mid(NewString.ToUpper, TCnt2, 5) = "TABLE" Or _
                                    Mid(NewString.ToUpper, TCnt2, 9) = "TIMESTAMP" Or _
                                    Mid(NewString.ToUpper, TCnt2, 16) = "UNIQUEIDENTIFIER" Or _
                                    Mid(NewString.ToUpper, TCnt2, 3) = "XML" Then
                                    ' Every test above is a prefix check on the upper-cased text,
                                    ' so a word such as DATETIME2 is accepted and collected whole;
                                    ' this branch appends its first character and the SecondAt
                                    ' branch the rest.
                                    SecondAt = True
                                    Var_Name_End = True
                                    Var_Name_Start = False
                                    Variable_Type += TestChar
                                Else
                                    ' Any other word after the name, such as = in "@x = 1",
                                    ' discards the candidate and moves the outer scan past it.
                                    Variable_Name = ""
                                    Variable_Type = ""
                                    FirstAt = False
                                    SecondAt = False
                                    Var_Name_Start = False
                                    Var_Name_End = False
                                    TCnt = TCnt2
                                    Exit For
                                End If
                            Else
                                TCnt2 = TCnt2 + 2
                            End If
                        End If
                    Next
                End If
            Next
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' For each stored table name, works out the database and bare table name and, unless the table
    ''' was already looked up or contains #, reads each column name and type name from the catalog
    ''' into Columns_Array and dtc, in column order.
    ''' </summary>
    Private Sub GetColumns()
        Dim TableCnt As Integer
        Dim DBName As String
        Dim Left_Break As Integer
        Dim Right_Break As Integer
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim qlen As Integer
        Dim DoesQueryExist2 As Integer
        Dim TempTableName As String
        Dim Pound_Pos As Integer
        For TableCnt = 0 To 250
            Try
                ' VB compares Nothing as equal to "", so the first unfilled slot ends the method
                ' just as an empty name does.
                TempTableName = Table_Names_Array(TableCnt, 0)
                If TempTableName = "" Then
                    Exit Sub
                End If
                'isolate database
                Left_Break = TempTableName.IndexOf(".")
                ' No dot: combo database, name as is. One dot: combo database, text after the dot.
                ' Two dots: the first part is the database, so Sales.dbo.Orders gives Sales and
                ' Orders. Three or more: the second part, so Srv.Sales.dbo.Orders has Left_Break 3
                ' and qlen 9, and Substring(4, 5) gives Sales.
                If Not (Left_Break = -1) Then
                    Right_Break = TempTableName.LastIndexOf(".")
                    If Not (Left_Break = Right_Break) Then
                        qlen = TempTableName.IndexOf(".", Left_Break + 1)
                        If qlen = Right_Break Then
                            DBName = TempTableName.Substring(0, Left_Break)
                            TempTableName = TempTableName.Substring(Right_Break + 1)
                        Else
                            DBName = TempTableName.Substring(Left_Break + 1, qlen - Left_Break - 1)
                            TempTableName = TempTableName.Substring(Right_Break + 1)
                        End If
                    Else
                        DBName = CboDatabase.Text
                        TempTableName = TempTableName.Substring(Left_Break + 1)
                    End If
                Else
                    DBName = CboDatabase.Text
                End If
                'lookup database columns
                Pound_Pos = TempTableName.IndexOf("#")

                ' The ^ delimiters make the listing match whole names only, so Order is not found
                ' inside ^Orders^; the match ignores case and the database, so the same name in
                ' two databases is looked up once.
                TempTableName = "^" & TempTableName & "^"
                DoesQueryExist2 = UsedTableListing.ToUpper.IndexOf(TempTableName.ToUpper)

                'make sure it hasn't already been done.
                If DoesQueryExist2 = -1 And Pound_Pos = -1 Then
                    ' The name is recorded before the query runs, so a table whose query throws is
                    ' not tried again on later calls.
                    UsedTableListing = UsedTableListing & TempTableName
                    Dim cmd As System.Data.SqlClient.SqlCommand
                    TempTableName = TempTableName.Replace("^", "")
                    TempTableName = TempTableName.Replace("[", "")
                    TempTableName = TempTableName.Replace("]", "")
                    cmd = New System.Data.SqlClient.SqlCommand()
                    cmd.Connection = cn
                    ' Brackets are stripped from both names and single quotes in the table name
                    ' doubled before they go into the text. The USE statement changes the current
                    ' database of the session behind cn, and it stays in effect after this
                    ' command.
                    cmd.CommandText = "use [" & DBName.Replace("[", "").Replace("]", "") & "];  select so.name,sc.name, st.name   from sysobjects so, syscolumns sc, systypes st  where(sc.id = so.id)  and st.xusertype = sc.xtype  and so.name = '" & TempTableName.Replace("'", "''") & "'  order by sc.colid "

                    dr = cmd.ExecuteReader()
                    While dr.Read()
                        ' ColRecCount keeps growing across tables and calls, so rows from every
                        ' lookup sit one after another in Columns_Array.
                        Columns_Array(ColRecCount, 0) = dr(0)
                        Columns_Array(ColRecCount, 1) = dr(1)
                        Columns_Array(ColRecCount, 2) = dr(2)
                        dtc.Rows.Add(New Object() {dr(0), dr(1), dr(2)})
                        ColRecCount = ColRecCount + 1
                    End While
                    dr.Close()
                End If
            Catch ex As Exception
                ' A reader left open would fail every later command on the connection.
                If dr IsNot Nothing Then dr.Close()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uses the same name parsing as GetColumns, with its own UsedIndexListing and no exclusion of
    ''' # names. For each new table it reads the index name and the index's leading key column into
    ''' Indexed_Columns_Array and dtx, ordered by index name.
    ''' </summary>
    Private Sub GetIndexedColumns()
        Dim TableCnt As Integer
        Dim DBName As String
        Dim Left_Break As Integer
        Dim Right_Break As Integer
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim qlen As Integer
        Dim DoesQueryExist2 As Integer
        Dim TempTableName As String
        Dim cmd As System.Data.SqlClient.SqlCommand
        For TableCnt = 0 To 500
            Try
                TempTableName = Table_Names_Array(TableCnt, 0)
                If TempTableName = "" Then
                    Exit Sub
                End If

                'isolate database
                Left_Break = TempTableName.IndexOf(".")
                If Not (Left_Break = -1) Then
                    Right_Break = TempTableName.LastIndexOf(".")
                    If Not (Left_Break = Right_Break) Then
                        qlen = TempTableName.IndexOf(".", Left_Break + 1)
                        If qlen = Right_Break Then
                            DBName = TempTableName.Substring(0, Left_Break)
                            TempTableName = TempTableName.Substring(Right_Break + 1)
                        Else
                            DBName = TempTableName.Substring(Left_Break + 1, qlen - Left_Break - 1)
                            TempTableName = TempTableName.Substring(Right_Break + 1)
                        End If
                    Else
                        DBName = CboDatabase.Text
                        TempTableName = TempTableName.Substring(Left_Break + 1)
                    End If
                Else
                    DBName = CboDatabase.Text
                End If

                'look for previously executed query
                TempTableName = "^" & TempTableName & "^"
                ' This listing is separate from UsedTableListing, so a table already read for its
                ' columns is still read here.
                DoesQueryExist2 = UsedIndexListing.ToUpper.IndexOf(TempTableName.ToUpper)

                If DoesQueryExist2 = -1 Then
                    'make sure it hasn't already been done.

                    UsedIndexListing = UsedIndexListing & TempTableName

                    TempTableName = TempTableName.Replace("^", "")
                    TempTableName = TempTableName.Replace("[", "")
                    TempTableName = TempTableName.Replace("]", "")

                    cmd = New System.Data.SqlClient.SqlCommand()
                    cmd.Connection = cn
                    ' keyno = 1 keeps one row per index, holding its first key column only.
                    cmd.CommandText = "use [" & DBName.Replace("[", "").Replace("]", "") & "];  select so.name, si.name, sc.name  from sysindexes si,sysobjects so, syscolumns sc, sysindexkeys sk  where(si.id = so.id)  and sc.id = so.id  and sk.id = so.id  and sk.colid = sc.colid  and sk.indid = si.indid  and so.name = '" & TempTableName.Replace("'", "''") & "'  and si.root is not null  and keyno = 1  order by si.name, keyno "
                    dr = cmd.ExecuteReader()
                    While dr.Read()
                        Indexed_Columns_Array(IdxRecCount, 0) = dr(0)
                        Indexed_Columns_Array(IdxRecCount, 1) = dr(1)
                        Indexed_Columns_Array(IdxRecCount, 2) = dr(2)
                        dtx.Rows.Add(New Object() {dr(0), dr(1), dr(2)})
                        IdxRecCount = IdxRecCount + 1
                    End While
                    dr.Close()
                End If
            Catch ex As Exception
                ' A reader left open would fail every later command on the connection.
                If dr IsNot Nothing Then dr.Close()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Splits the editor text into batches that end just before the next line holding ALTER or
    ''' CREATE together with PROCEDURE, passes each batch to ScanBatch and shows the start position
    ''' in LblStatus.
    ''' </summary>
    Private Sub ScanForTableScans()
        Dim TCnt As Integer
        Dim End_Of_Space As Integer
        Dim Next_CR As Integer
        Dim CreatePos As Integer
        Dim AlterPos As Integer
        Dim ProcPos As Integer
        Dim BatchText As String
        Dim MyCnt As Integer
        Dim TCnt2 As Integer

        Try
            'Scan text for "Alter Procedure" tags and separate code into batches.
            TCnt = 0
            ' The closing line feed ends a last line that holds ALTER or CREATE for the header
            ' search below, and lets the line search read the character after a name, a SELECT
            ' or a line comment that ends the text.
            ScanText = RichTextBox1.Text & vbLf
            End_Of_Space = ScanText.Length
            ' A new scan restarts the row counter that SearchForJoinedTables writes
            ' Table_Names_Array with.
            Colcnt = 0

            ' Each pass sets TCnt to End_Of_Space, which is a header found at TCnt + 1 or later,
            ' or the text length, so TCnt always grows. Example: CREATE PROCEDURE at 0, ALTER
            ' PROCEDURE at 40, length 101 give batches 0 to 39 and 40 to 100.
            While TCnt < ScanText.Length - 1
                ' Searching from TCnt + 1 keeps the header that opens the current batch from being
                ' found again; a line with ALTER but no PROCEDURE makes the search resume after
                ' that line's line feed.
                For MyCnt = TCnt + 1 To ScanText.Length - 1
                    AlterPos = ScanText.ToUpper.IndexOf("ALTER", MyCnt)
                    If AlterPos = -1 Then
                        Exit For
                    End If
                    Next_CR = ScanText.ToUpper.IndexOf(vbLf, AlterPos)
                    ' PROCEDURE is sought only between the keyword and the end of its line, so a
                    ' header split across lines is not found.
                    ProcPos = ScanText.ToUpper.IndexOf("PROCEDURE", AlterPos, Next_CR - AlterPos)
                    If ProcPos <> -1 Then
                        Exit For
                    End If
                    MyCnt = Next_CR
                Next

                For TCnt2 = TCnt + 1 To ScanText.Length - 1
                    CreatePos = ScanText.ToUpper.IndexOf("CREATE", TCnt2)
                    If CreatePos = -1 Then
                        Exit For
                    End If
                    Next_CR = ScanText.ToUpper.IndexOf(vbLf, CreatePos)
                    ProcPos = ScanText.ToUpper.IndexOf("PROCEDURE", CreatePos, Next_CR - CreatePos)
                    If ProcPos <> -1 Then
                        Exit For
                    End If
                    TCnt2 = Next_CR
                Next

                If AlterPos < ScanText.Length - 1 And AlterPos <> -1 Then
                    End_Of_Space = AlterPos
                Else
                    End_Of_Space = ScanText.Length
                End If

                ' Whichever of the two headers comes first bounds the batch.
                If CreatePos < End_Of_Space And CreatePos <> -1 Then
                    End_Of_Space = CreatePos
                End If

                'get batch
                BatchText = ScanText.Substring(TCnt, End_Of_Space - TCnt)
                LblStatus.Text = "Checking query plans beginning at position: " & TCnt
                ' DoEvents lets the label repaint and the form handle input while the scan runs.
                Application.DoEvents()
                PlanCode = ""
                ' ScanBatch receives the batch together with its start and end offsets within
                ' ScanText.
                ScanBatch(BatchText, TCnt, End_Of_Space)

                TCnt = End_Of_Space

            End While
        Catch
        End Try
    End Sub

End Class
