Imports System.Data.SqlClient

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    Private Sub CompareRelations()
        Try
            Dim Left_Valid As Boolean, Right_Valid As Boolean
            Dim Equal_Signidx As Integer, line_number As Integer
            Dim Left_Variable_String As String, Right_Variable_String As String
            Dim Left_Variable_Table As String, Left_Variable_TYPE As String
            Dim Right_Variable_Table As String, Right_Variable_TYPE As String
            ' At most 251 relations are handled, indexes 0 to 250, stopping at the first row with
            ' an empty left part. Any exception ends the pass through the empty Catch, including
            ' an index past the array's bound.
            Dim Loopidx As Integer = 0
            Do
                'get all left and right parts of all relations
                If Joined_Columns_Array(Loopidx, 0) = "" Then Exit Sub
                ' Both sides are upper-cased and trimmed before any prefix test, so "isnull(" and
                ' "ISNULL(" are handled alike.
                Left_Variable_String = UCase(Joined_Columns_Array(Loopidx, 0))
                Right_Variable_String = UCase(Joined_Columns_Array(Loopidx, 1))
                Left_Variable_String = Left_Variable_String.Trim
                Right_Variable_String = Right_Variable_String.Trim
                'reset vars
                Left_Variable_Table = ""
                Left_Variable_TYPE = ""
                Right_Variable_Table = ""
                Right_Variable_TYPE = ""
                'Variable linenumber is the correct linenumber
                line_number = Joined_Columns_Array(Loopidx, 2)
                LblStatus.Text = "Comparing Relations at Line Number: " & line_number
                Refresh()
                'Deal with leftvariable identifier.column type
                'format left side
                'left variable
                If Left_Variable_String.IndexOf("(") = 0 Then
                    ' TrimStart strips every leading "(", so "((A.ID" becomes "A.ID".
                    Left_Variable_String = Left_Variable_String.TrimStart("(")
                End If
                'format right side
                'right variable
                ' Only a ")" in the last position triggers this, and TrimEnd then strips every
                ' trailing one.
                If Right_Variable_String.LastIndexOf(")") = Right_Variable_String.Length - 1 Then
                    Right_Variable_String = Right_Variable_String.TrimEnd(")")
                End If
                ' ISNULL and ISNUMERIC wrappers are removed before the expression test below, so
                ' the wrapped column is still type- and index-checked instead of the whole side
                ' being skipped.
                If Left_Variable_String.ToUpper.StartsWith("ISNULL") Then
                    Left_Variable_String = Fix_IsNull(Left_Variable_String)
                End If
                If Right_Variable_String.ToUpper.StartsWith("ISNULL") Then
                    Right_Variable_String = Fix_IsNull(Right_Variable_String)
                End If
                If Left_Variable_String.ToUpper.StartsWith("ISNUMERIC") Then
                    Left_Variable_String = Fix_IsNumeric(Left_Variable_String)
                        'LEFT VARIABLE HARDCODE FOR SQL METHODS or functions that make it impossible to get data FROM A SINGLE COLUMN.
                        'IF COMMENTED OUT OTHER methodS WILL CAUSE BIT TYPE ERRORS
                End If
                If Right_Variable_String.ToUpper.StartsWith("ISNUMERIC") Then
                    Right_Variable_String = Fix_IsNumeric(Right_Variable_String)
                End If
                ' If either side is still an expression, the relation gets no type or index check
                ' at all. That covers string functions, CASE, a "+" on the left, or any "(" still
                ' left. ABS and DATEADD are excluded here so they fall through to the fixed types
                ' below. And and AndAlso share one precedence and group left to right.
                If Left_Variable_String.ToUpper.StartsWith("ABS") = False And _
         Left_Variable_String.ToUpper.StartsWith("DATEADD") = False AndAlso _
         (Left_Variable_String.ToUpper.StartsWith("RTRIM") = True Or _
         Left_Variable_String.Contains("+") = True Or _
         Left_Variable_String.ToUpper.StartsWith("LTRIM") = True Or _
         Left_Variable_String.ToUpper.StartsWith("RIGHT") = True Or _
         Left_Variable_String.ToUpper.StartsWith("LEFT") = True Or _
         Left_Variable_String.ToUpper.StartsWith("CASE") = True Or _
         Left_Variable_String.ToUpper.StartsWith("(CASE") = True Or _
         Left_Variable_String.IndexOf("(") <> -1) Then
                    'left variable does not matter
                ElseIf Right_Variable_String.ToUpper.StartsWith("ABS") = False And _
         Right_Variable_String.ToUpper.StartsWith("DATEADD") = False AndAlso _
         (Right_Variable_String.ToUpper.StartsWith("RTRIM") = True Or _
         Right_Variable_String.ToUpper.StartsWith("LTRIM") = True Or _
         Right_Variable_String.ToUpper.StartsWith("RIGHT") = True Or _
         Right_Variable_String.ToUpper.StartsWith("LEFT") = True Or _
         Right_Variable_String.ToUpper.StartsWith("(CASE") = True Or _
         Right_Variable_String.ToUpper.StartsWith("CASE") = True Or _
         Right_Variable_String.IndexOf("(") <> -1) Then
                    'right variable does not matter
                Else
                    'Deal with leftvariable identifier.column type
                    'format left side
                    'left variable
                    If Left_Variable_String.ToUpper.StartsWith("ABS") Then
                        Left_Variable_TYPE = "NUMERIC"
                    ElseIf Left_Variable_String.ToUpper.StartsWith("DATEADD") Then
                        Left_Variable_TYPE = "DATETIME"
                    Else
                        ' Lookup order is alias.column, then @variable (unresolved ones become
                        ' "NF"), then the tables of the nearest SELECT, then a literal. Each step
                        ' runs only while the type is still empty.
                        Equal_Signidx = Left_Variable_String.IndexOf(".")
                        If Equal_Signidx <> -1 Then
                            Equal_Signidx = Left_Variable_String.IndexOf(".")
                            Left_Variable_Table = Find_Table_using_Alias(Left_Variable_String, line_number)
                            ' Alias resolution gets the full text. After it only the part after
                            ' the first "." is kept: "A.ID" becomes "ID" and "DBO.T.ID" becomes
                            ' "T.ID".
                            Left_Variable_String = Left_Variable_String.Substring(Equal_Signidx + 1)
                            Left_Variable_TYPE = Find_Col_Type_using_table_and_column(Left_Variable_String, Left_Variable_Table)
                        End If
                        If Left_Variable_TYPE = "" Then
                            Equal_Signidx = Left_Variable_String.IndexOf("@")
                            If Equal_Signidx <> -1 Then
                                'Identifier is a variable
                                Left_Variable_TYPE = Find_Col_Type_as_variable(Left_Variable_String, line_number)
                                If Left_Variable_TYPE = "" Then
                                    Left_Variable_TYPE = "NF"
                                End If
                            End If
                        End If
                        'see if the table name was in the same portion of text as the column as table.column or alias.column
                        If Left_Variable_TYPE = "" Then
                            'if not, search all table names in the nearest select statement.
                            Left_Variable_TYPE = Find_Col_Type_using_nearest_Table(System.Convert.ToInt16(line_number), Left_Variable_String)
                            ' The table is taken from TableName as it stands after the
                            ' nearest-table search. Convert.ToInt16 above throws for line numbers
                            ' over 32767, which ends the whole pass through the outer Catch.
                            Left_Variable_Table = TableName
                        End If
                        If Left_Variable_TYPE = "" Then
                            ' A table name is kept only when a type was resolved. Otherwise the
                            ' message and the index check below see an empty table and fall back
                            ' to matching the column name alone.
                            Left_Variable_Table = ""
                        End If
                        If Left_Variable_TYPE = "" Then
                            Left_Variable_TYPE = Find_Col_Type_as_Hardcode(Left_Variable_String)
                        End If
                    End If
                    'right variable
                    If Right_Variable_String.ToUpper.StartsWith("ABS") Then
                        Right_Variable_TYPE = "NUMERIC"
                    ElseIf Right_Variable_String.ToUpper.StartsWith("DATEADD") Then
                        Right_Variable_TYPE = "DATETIME"
                    Else
                        Equal_Signidx = Right_Variable_String.IndexOf(".")
                        If Equal_Signidx <> -1 Then
                            Equal_Signidx = Right_Variable_String.IndexOf(".")
                            Right_Variable_Table = Find_Table_using_Alias(Right_Variable_String, line_number)
                            Right_Variable_String = Right_Variable_String.Substring(Equal_Signidx + 1)
                            Right_Variable_TYPE = Find_Col_Type_using_table_and_column(Right_Variable_String, Right_Variable_Table)
                        End If
                        If Right_Variable_TYPE = "" Then
                            Equal_Signidx = Right_Variable_String.IndexOf("@")
                            If Equal_Signidx <> -1 Then
                                'Identifier is a variable
                                Right_Variable_TYPE = Find_Col_Type_as_variable(Right_Variable_String, line_number)
                                If Right_Variable_TYPE = "" Then
                                    Right_Variable_TYPE = "NF"
                                End If
                            End If
                        End If
                        'see if the table name was in the same portion of text as the column as table.column or alias.column
                        If Right_Variable_TYPE = "" Then
                            'if not, search all table names in the nearest select statement.
                            Right_Variable_TYPE = _
         Find_Col_Type_using_nearest_Table _
         (System.Convert.ToInt16(line_number), Right_Variable_String)
                            Right_Variable_Table = TableName
                        End If
                        If Right_Variable_TYPE = "" Then
                            Right_Variable_Table = ""
                        End If
                        If Right_Variable_TYPE = "" Then
                            Right_Variable_TYPE = Find_Col_Type_as_Hardcode(Right_Variable_String)
                        End If
                    End If
                    ' Equal types raise no type message, including two empty ones, and so does any
                    ' "NF" side. BIT against NUMERIC is let through too, but its GoTo also skips
                    ' both index checks for that relation.
                    If Left_Variable_TYPE = Right_Variable_TYPE Or _
             Left_Variable_TYPE = "NF" Or _
             Right_Variable_TYPE = "NF" Then
                    ElseIf (Left_Variable_TYPE = "BIT" And Right_Variable_TYPE = "NUMERIC") Or _
                       (Left_Variable_TYPE = "NUMERIC" And Right_Variable_TYPE = "BIT") Then
                        'permit these to be compared - vb won't allow arrays with multiple data types
                        'so it is messy to implement this.  and hopefully will not result in false discrepinces
                        'but this would result in needs attention messages
                        GoTo Endrelation
                    Else
                        'invalid Datatype, 
                        HiLightLineNumber(line_number, "Yellow")
                        ' Rows are (line number, message), and one line can collect several
                        ' messages.
                        dtTextBox.Rows.Add(line_number, _
                               "Left Variable: " & Left_Variable_Table & "." & Left_Variable_String & " TYPE= " & Left_Variable_TYPE & _
                               vbCrLf & "may not equal Right Variable: " & Right_Variable_Table & "." & Right_Variable_String & " TYPE= " & Right_Variable_TYPE & _
                               vbCrLf & "Please double check the datatypes. Unmatched data types can cause " & _
                               vbCrLf & "indexes to be ignored, and extra work converting the data." & _
                               vbCrLf & vbCrLf)
                    End If 'match on datatypes
                    '-------------------------------------
                    Right_Valid = False
                    ' Left_Valid ends False only when the column is found in Columns_Array and no
                    ' index entry matches it. A column absent from Columns_Array is never
                    ' reported. Right_Valid here only records that an index was found.
                    Left_Valid = True
                    Left_Variable_String = Left_Variable_String.Replace("[", "")
                    Left_Variable_String = Left_Variable_String.Replace("]", "")
                    If Left_Variable_String <> "NF" Then
                        If Left_Variable_Table.StartsWith("#") = False Then
                            If Left_Variable_String.StartsWith("@") = False Then
                                ' This first pass needs both table and column to match.
                                ' Columns_Array rows are (table, column, type).
                                ' Indexed_Columns_Array rows keep the table at 0 and the column at
                                ' 2. Both scans stop at the first empty column name.
                                For Colidx As Short = 0 To 999
                                    If Columns_Array(Colidx, 1) = "" Then Exit For
                                    If UCase(Columns_Array(Colidx, 0)) = Left_Variable_Table.ToUpper And UCase(Columns_Array(Colidx, 1)) = Left_Variable_String.ToUpper Then
                                        Left_Valid = False
                                        For Sub_Historyidx As Short = 0 To 499
                                            If Indexed_Columns_Array(Sub_Historyidx, 2) = "" Then Exit For
                                            If UCase(Indexed_Columns_Array(Sub_Historyidx, 0)) = Left_Variable_Table.ToUpper And UCase(Indexed_Columns_Array(Sub_Historyidx, 2)) = Left_Variable_String.ToUpper Then
                                                Left_Valid = True
                                                Right_Valid = True
                                                ' Setting the loop variable to its upper bound makes
                                                ' Next end the outer loop once the inner Exit For
                                                ' returns.
                                                Colidx = 999
                                                Exit For
                                            End If
                                        Next
                                    End If 'ends left_valid change
                                Next
                                ' Without a table-and-column hit, this second pass matches the
                                ' column name alone in any table. An index on a same-named column
                                ' elsewhere therefore also clears the warning.
                                If Right_Valid = False Then
                                    For Colidx As Short = 0 To 999
                                        If Columns_Array(Colidx, 1) = "" Then Exit For
                                        If UCase(Columns_Array(Colidx, 1)) = Left_Variable_String.ToUpper Then
                                            Left_Valid = False
                                            For Sub_Historyidx As Short = 0 To 499
                                                If Indexed_Columns_Array(Sub_Historyidx, 2) = "" Then Exit For
                                                If UCase(Indexed_Columns_Array(Sub_Historyidx, 2)) = Left_Variable_String.ToUpper Then
                                                    Left_Valid = True
                                                    Right_Valid = True
                                                    Colidx = 999
                                                    Exit For
                                                End If
                                            Next
                                        End If 'ends left_valid change
                                    Next
                                End If

                                ' Temp tables and @variables were skipped above, so only permanent
                                ' columns reach these messages.
                                If Left_Valid = False Then
                                    If Left_Variable_Table <> "" Then
                                        HiLightLineNumber(line_number, "Yellow")
                                        dtTextBox.Rows.Add(line_number, _
                                       "  Column: " & Left_Variable_String & " in table/view:" & Left_Variable_Table & " Does not have an index. Consider adding indexes to columns " & _
                                       vbCrLf & "That are used in comparisons. " & _
                                       vbCrLf & vbCrLf)
                                    Else
                                        HiLightLineNumber(line_number, "Yellow")
                                        dtTextBox.Rows.Add(line_number, "  Column: " & Left_Variable_String & " Does not have an index in the current database. Consider adding indexes to columns " & _
                                       vbCrLf & "That are used in comparisons." & _
                                       vbCrLf & vbCrLf)
                                    End If
                                End If 'ends left_valid change
                            End If
                        End If
                    End If
                    '-------------------------------------------
                    '-------------------------------------------
                    Right_Valid = False
                    ' The same two-pass index check runs for the right side, skipping temp tables
                    ' and @variables the same way.
                    Left_Valid = True
                    'first check if the right value is actually a table.col
                    Right_Variable_String = Right_Variable_String.Replace("[", "")
                    Right_Variable_String = Right_Variable_String.Replace("]", "")
                    If Right_Variable_String = "NF" Then
                    ElseIf Right_Variable_Table.StartsWith("#") = True Then
                        'temp database
                    ElseIf Right_Variable_String.StartsWith("@") = False Then
                        'they can also be a variable.  If it is skip index searching
                        '--------------------
                        For Colidx As Short = 0 To 999
                            If Columns_Array(Colidx, 1) = "" Then Exit For
                            If UCase(Columns_Array(Colidx, 0)) = Right_Variable_Table.ToUpper And UCase(Columns_Array(Colidx, 1)) = Right_Variable_String.ToUpper Then
                                Left_Valid = False
                                For Sub_Historyidx As Short = 0 To 499
                                    If Indexed_Columns_Array(Sub_Historyidx, 2) = "" Then Exit For
                                    If UCase(Indexed_Columns_Array(Sub_Historyidx, 0)) = Right_Variable_Table.ToUpper And UCase(Indexed_Columns_Array(Sub_Historyidx, 2)) = Right_Variable_String.ToUpper Then
                                        Left_Valid = True
                                        Right_Valid = True
                                        Colidx = 999
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        '----------------------
                        If Right_Valid = False Then
                            For Colidx As Short = 0 To 999
                                If Columns_Array(Colidx, 1) = "" Then Exit For
                                If UCase(Columns_Array(Colidx, 1)) = Right_Variable_String.ToUpper Then
                                    Left_Valid = False
                                    For Sub_Historyidx As Short = 0 To 499
                                        If Indexed_Columns_Array(Sub_Historyidx, 2) = "" Then Exit For
                                        If UCase(Indexed_Columns_Array(Sub_Historyidx, 2)) = Right_Variable_String.ToUpper Then
                                            Left_Valid = True
                                            Right_Valid = True
                                            Colidx = 999
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        If Left_Valid = False Then
                            If Right_Variable_Table <> "" Then
                                HiLightLineNumber(line_number, "Yellow")
                                dtTextBox.Rows.Add(line_number, "  Column: " & Right_Variable_String & " in table:" & Right_Variable_Table & " Does not have an index. Consider adding indexes to columns " & _
                               vbCrLf & "That are used in comparisons." & _
                               vbCrLf & vbCrLf)
                            Else
                                HiLightLineNumber(line_number, "Yellow")
                                dtTextBox.Rows.Add(line_number, "  Column: " & Right_Variable_String & " Does not have an index in the current database. Consider adding indexes to columns " & _
                               vbCrLf & "That are used in comparisons." & _
                               vbCrLf & vbCrLf)
                            End If
                        End If
                    End If
                End If

' This is reached both by falling through and by the GoTo above, so every relation ends with these
' resets.
Endrelation:    Left_Variable_String = ""
                Left_Variable_Table = ""
                Left_Variable_TYPE = ""
                Right_Variable_String = ""
                Right_Variable_Table = ""
                Right_Variable_TYPE = ""
                '-------------------------------------------
                Loopidx = Loopidx + 1
                'moved Loop to outer area to work with GOTO statements.
            Loop While Loopidx <= 250
            'I currently am not putting an error check here
        Catch
        End Try
    End Sub

    Private Function Fix_IsNull(ByVal invalue As String) As String
        Try
            Dim NULL_SUBSTRING As String
            Dim NULL_index As Short
            ' Keeps the first argument of ISNULL. For "ISNULL(A.ID,0)" the comma is at 11, so 11 -
            ' 7 = 4 and Substring(7, 4) gives "A.ID". Without a comma, or with an empty first
            ' argument, the input is returned unchanged.
            NULL_index = invalue.IndexOf(",") - 7 'length of isnull(
            If NULL_index > 0 Then
                NULL_SUBSTRING = invalue.Substring(7, NULL_index)
                Return NULL_SUBSTRING
            Else
                Return invalue
            End If
        Catch
            Return ""
        End Try
    End Function

    Private Function Fix_IsRightParentheses(ByVal invalue As String) As String
        Try
            Dim Left_Parentheses_index, Right_Parentheses_Index As Short
            Dim NULL_SUBSTRING As String
            ' Only text without "(" is cut, at its first ")": "ID)" gives "ID". Text with neither
            ' bracket makes Substring throw and returns "".
            Left_Parentheses_index = invalue.IndexOf("(")
            If Left_Parentheses_index = -1 Then
                Right_Parentheses_Index = invalue.IndexOf(")")
                NULL_SUBSTRING = invalue.Substring(0, Right_Parentheses_Index)
                Return NULL_SUBSTRING
            Else
                Return invalue
            End If
        Catch
            Return ""
        End Try
    End Function

    Private Function Fix_IsNumeric(ByVal invalue As String) As String
        Try
            Dim Left_Parentheses_index As Short
            Dim Right_Parentheses_Index As Short
            Dim NULL_SUBSTRING As String
            Left_Parentheses_index = invalue.IndexOf("(")
            Right_Parentheses_Index = invalue.IndexOf(")")
            ' A right side has lost its trailing ")" already, so the text then runs to the end.
            If Right_Parentheses_Index = -1 Then Right_Parentheses_Index = invalue.Length
            ' Takes the text between the first "(" and the first ")". In "ISNUMERIC(A.ID)" they
            ' are at 9 and 14, giving Substring(10, 4) = "A.ID". With nested calls the result
            ' stops at the inner ")".
            NULL_SUBSTRING = invalue.Substring(Left_Parentheses_index + 1, Right_Parentheses_Index - (Left_Parentheses_index + 1))
            Return NULL_SUBSTRING
        Catch
            Return ""
        End Try
    End Function

    Private Sub CmdConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CmdConnect.Click
        Dim strSQL As String
        Dim sa As System.Data.SqlClient.SqlDataAdapter, i As Integer
        Dim ds As DataSet, dvDatabasesList As DataView
        ' Every exit path below restores the default cursor.
        Cursor.Current = Cursors.WaitCursor
        Me.CboDatabase.Enabled = True
        'Connect to the database, 
        'after connecting find all databases

        ' initialize cn
        Try
            ' The connection of an earlier connect is closed before it is replaced.
            If cn IsNot Nothing Then cn.Close()
            cn = New SqlConnection()
            ' This uses Windows authentication against master. Pooling is off, so each connect
            ' opens its own physical connection. The server name goes into the string unchanged.
            cn.ConnectionString = "Data Source=" & Me.CboServer.Text & ";Initial Catalog=master;Pooling=False;Integrated Security=True"
            cn.Open()
        Catch exp As Exception
            MsgBox("There was a problem connecting to the server. Please try again." & Chr(10) & "ERROR: " & exp.Message, MsgBoxStyle.OkOnly, "ERROR")
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try
        ' get the databases
        Try
            ' If the catalog view query fails, the older sysdatabases view is tried on the same
            ' connection before giving up.
            strSQL = "select name from sys.databases order by name"
            sa = New SqlClient.SqlDataAdapter(strSQL, cn)
            ds = New DataSet
            sa.Fill(ds, "databases")
        Catch sqlex As Exception
            Try
                strSQL = "select name from sysdatabases order by name"
                sa = New SqlClient.SqlDataAdapter(strSQL, cn)
                ds = New DataSet
                sa.Fill(ds, "databases")
            Catch exp As Exception
                MsgBox("There was an error populating the database list box Error: " + exp.Message, MsgBoxStyle.OkOnly, "ERROR")
                Cursor.Current = Cursors.Default
                Exit Sub
            End Try
        End Try
        dvDatabasesList = New DataView(ds.Tables("databases"))
        Me.CboDatabase.Items.Clear()
        For i = 0 To dvDatabasesList.Count - 1
            Me.CboDatabase.Items.Add(dvDatabasesList(i).Item("name"))
        Next i
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub GetTempTableColumns()
        Try
            Dim strParseBuf As String
            Dim iOffset As Integer
            Dim iRet_Code As Integer
            Dim current_column As String
            Dim current_column_type As String
            Dim isEmptyColumn As Boolean
            Dim Column_Name As String, Column_Type As String
            Dim bolTableFound As Boolean
            Dim Half_Baked_tmpCreateTable As String
            Dim bolColumns As Boolean
            Dim indexm As Integer
            Dim Column_Index As Integer

            strParseBuf = Cleantext
            ' Each pass finds the next CREATE TABLE or DECLARE ... TABLE at or after indexm, then
            ' moves indexm to its closing ")". The method returns when neither word is left.
            ' Reading past the end of Cleantext throws and ends the method through the empty
            ' Catch.
            For indexm = 0 To strParseBuf.Length
                ' Set the start position for each subsequent loop
                iRet_Code = strParseBuf.ToUpper.IndexOf("CREATE TABLE", indexm)
                iOffset = strParseBuf.ToUpper.IndexOf("DECLARE", indexm)
                If iRet_Code = -1 And iOffset = -1 Then Exit Sub
                Dim iIndex As Integer = -1
                If iOffset <> -1 Then
                    ' DECLARE counts only with TABLE after it on the same line. The last line
                    ' runs to the end of the text.
                    Dim Cridx As Integer = strParseBuf.IndexOf(vbLf, iOffset)
                    If Cridx = -1 Then Cridx = strParseBuf.Length
                    iIndex = strParseBuf.ToUpper.IndexOf("TABLE", iOffset + 7, Cridx - (iOffset + 7))
                End If
                ' A DECLARE without TABLE before the next CREATE TABLE is stepped over, so that a
                ' DECLARE ... TABLE between the two is still read.
                If iIndex = -1 And iOffset <> -1 And (iOffset < iRet_Code Or iRet_Code = -1) Then
                    indexm = iOffset
                    Continue For
                End If
                ' The earlier of the two forms is parsed first.
                If iIndex < iRet_Code And iIndex <> -1 Then
                    iRet_Code = iIndex
                End If
                If iRet_Code = -1 And iIndex <> -1 Then
                    iRet_Code = iIndex
                End If
                If iRet_Code <> -1 Then

                    Half_Baked_tmpCreateTable = ""
                    bolTableFound = False
                    ' The name starts after "DECLARE" (7 characters) or "CREATE TABLE" (12).
                    ' "DECLARE @T TABLE" gives "@T" and "CREATE TABLE #T (" gives "#T".
                    If iIndex = iRet_Code Then
                        iRet_Code = iOffset + 7
                    Else
                        iRet_Code = iRet_Code + 12
                    End If
                    For Column_Index = iRet_Code To strParseBuf.Length
                        current_column = strParseBuf.Substring(Column_Index, 1)
                        ' InStr is 1-based and returns 0 when absent. Only the listed characters,
                        ' digits among them, build the name. Leading blanks are skipped, and a
                        ' line feed before any name character means no table.
                        iIndex = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789@[]-._#", current_column)
                        If iIndex <> 0 Then
                            bolTableFound = True
                            Half_Baked_tmpCreateTable = Half_Baked_tmpCreateTable & current_column
                        End If
                        If iIndex = 0 And bolTableFound Then
                            Exit For
                        End If
                        If current_column = vbLf Then
                            ' we have a line with no more table definition.
                            Half_Baked_tmpCreateTable = "" ' reset for new line (again)
                            Exit For
                        End If
                    Next
                    If Half_Baked_tmpCreateTable <> "" Then
                        ' we found a table?
                        ' now parse out the columns
                        'Change here to find left parenthesis from the set start point.
                        Column_Index = strParseBuf.IndexOf("(", iRet_Code)
                        If Column_Index <> -1 Then
                            indexm = Column_Index
                            current_column_type = "col"
                            Column_Name = ""
                            Column_Type = ""
                            Dim count_parens As Integer
                            ' This counts the opening "(" already passed. The list ends when the
                            ' count returns to 0.
                            count_parens = 1
                            Dim nextColumn As Boolean
                            Dim bolTypes As Boolean
                            isEmptyColumn = False
                            nextColumn = False
                            bolColumns = False
                            bolTypes = False
                            For Column_Index = Column_Index + 1 To strParseBuf.Length
                                current_column = strParseBuf.Substring(Column_Index, 1)
                                ' A "^" skips the rest of its line. With no later line feed,
                                ' Substring(-1) throws and ends the method.
                                If current_column = "^" Then
                                    Column_Index = strParseBuf.IndexOf(vbLf, Column_Index) ' jump to the next line feed
                                    current_column = strParseBuf.Substring(Column_Index, 1)
                                End If
                                ' Brackets, "@", "." and "#" are not in this set, so "[ID]" is
                                ' stored as "ID".
                                iIndex = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_", current_column)
                                If current_column = "(" Then
                                    count_parens = count_parens + 1 ' increment the parentheses count
                                    ' A "(" after a type ends that type, so "VARCHAR(50)" is
                                    ' stored as "VARCHAR" and the size is dropped.
                                    If current_column_type = "typ" And bolTypes = True Then
                                        current_column_type = ""
                                        bolTypes = False
                                    End If
                                End If
                                If current_column = ")" Then
                                    count_parens = count_parens - 1 ' subtract the parentheses count
                                End If
                                ' if we've gone past the max llimit on parenthesis stop the loop
                                If count_parens = 0 Then
                                    Exit For
                                End If
                                ' if the is a comma then set 'nextcolumn' to true
                                If current_column = "," Then
                                    nextColumn = True
                                End If
                                ' if we find whitespace then set 'isEmptyColumn' to true
                                If current_column = " " Then
                                    isEmptyColumn = True
                                End If
                                ' if we have found an alpha char AND the current datatype is 'col' (for column) then append the current's column char to the end of the existing column name 
                                If iIndex <> 0 And current_column_type = "col" Then
                                    ' Name characters go to the column name until a space follows
                                    ' it, then to the type until the next space or "(". Anything
                                    ' after that, such as NOT NULL, is ignored until the next
                                    ' top-level comma. A comma inside nested parentheses, as in
                                    ' DECIMAL(10,2), does not end the column.
                                    bolColumns = True
                                    Column_Name = Column_Name & current_column

                                End If
                                '  if we have found an alpha char AND the current datatype is 'typ' (for type) then add the current column char to the end of the existing column type
                                If iIndex <> 0 And current_column_type = "typ" Then
                                    bolTypes = True
                                    Column_Type = Column_Type & current_column

                                End If
                                ' check to see if we've found a comma AND we're in the first loop (as determined by count_parens)
                                If nextColumn = True And count_parens = 1 Then
                                    'reset values
                                    current_column_type = "col"
                                    isEmptyColumn = False
                                    ' Each column is stored both in Columns_Array at the next free
                                    ' row ColRecCount and in dtc as (table, column, type).
                                    ' ColRecCount is not reset here, so repeated runs append.
                                    Columns_Array(ColRecCount, 0) = Half_Baked_tmpCreateTable
                                    Columns_Array(ColRecCount, 1) = Column_Name ' add the column to the array
                                    Columns_Array(ColRecCount, 2) = Column_Type ' add the column type to the array
                                    ColRecCount = ColRecCount + 1 ' increase the array depth ie. next slot
                                    dtc.Rows.Add(Half_Baked_tmpCreateTable, Column_Name, Column_Type)
                                    Column_Name = ""
                                    Column_Type = ""
                                    nextColumn = False
                                Else
                                    nextColumn = False
                                End If
                                ' check to see if we've found an empty column and set values accordingly
                                If isEmptyColumn = True Then
                                    If current_column_type = "col" And bolColumns = True Then
                                        current_column_type = "typ"
                                        bolColumns = False
                                    ElseIf current_column_type = "typ" And bolTypes = True Then
                                        current_column_type = ""
                                        bolTypes = False
                                    End If

                                    isEmptyColumn = False

                                End If

                            Next

                            ' add the final column to the array
                            Columns_Array(ColRecCount, 0) = Half_Baked_tmpCreateTable
                            ' The last column has no trailing comma, so it is stored here after
                            ' the closing ")". An empty column name stored here or above, as from
                            ' a comma just before ")", is the end marker for the Columns_Array
                            ' scans in CompareRelations and hides every later row.
                            Columns_Array(ColRecCount, 1) = Column_Name
                            Columns_Array(ColRecCount, 2) = Column_Type
                            ColRecCount = ColRecCount + 1
                            dtc.Rows.Add(Half_Baked_tmpCreateTable, Column_Name, Column_Type)

                            ' Reset values
                            indexm = Column_Index
                        End If
                    End If
                End If
            Next

        Catch
        End Try
    End Sub

    Private Sub GetRelations()
        Try
            SetReserverdWords()
            ' The appended line gives the scan below an end marker after the last SELECT. The four
            ' trailing spaces keep Substring(idx, 6) in range when idx reaches that "RSV".
            MarkedTextBox = MarkedTextBox & vbLf & "RSV    "
            MarkedTextBox = ClearComments(MarkedTextBox)
            MarkedTextBox = CommentDynamicCode(MarkedTextBox)
            Dim lParseBufLen As Integer = MarkedTextBox.Length
            Dim Operator_Index As Integer
            Dim idx As Integer
            Dim column_indexes_unchanged As Boolean
            Dim Current_Char As String
            ' Each pass handles one SELECT and moves index1 forward. The method returns once no
            ' SELECT is left.
            For index1 As Integer = 0 To lParseBufLen
                Dim Operator_Index_Updated As Integer
                ' A SELECT counts only when followed by a space, line feed, tab or "^". The
                ' earliest of the four found is used, -1 meaning not found.
                Dim Select_Index As Integer = MarkedTextBox.ToUpper.IndexOf("SELECT ", index1)
                Dim Select_Return_Index As Integer = MarkedTextBox.ToUpper.IndexOf("SELECT" & Chr(10), index1)
                Dim SELECT_TAB_INDEX As Integer = MarkedTextBox.ToUpper.IndexOf("SELECT" & Chr(9), index1)
                Dim SELECT_CARET_INDEX As Integer = MarkedTextBox.ToUpper.IndexOf("SELECT" & Chr(94), index1)
                If Select_Return_Index <> -1 And (Select_Return_Index < Select_Index Or Select_Index = -1) Then Select_Index = Select_Return_Index
                If SELECT_TAB_INDEX <> -1 And (SELECT_TAB_INDEX < Select_Index Or Select_Index = -1) Then Select_Index = SELECT_TAB_INDEX
                If SELECT_CARET_INDEX <> -1 And (SELECT_CARET_INDEX < Select_Index Or Select_Index = -1) Then Select_Index = SELECT_CARET_INDEX
                If Select_Index = -1 Then
                    Exit Sub
                Else
                    If MarkedTextBox.ToUpper.Substring(Select_Index, 6) <> "ELECTI" Then
                        For idx = Select_Index + 6 To lParseBufLen
                            ' Or evaluates all three tests, so each needs six characters from idx.
                            ' Past the end Substring throws and the empty Catch ends the whole
                            ' pass.
                            If MarkedTextBox.Substring(idx, 4) = "RSV " Or MarkedTextBox.Substring(idx, 4) = "RSV^" Or MarkedTextBox.Substring(idx, 6).ToUpper = "SELECT" Then
                                ' get the left variable string of characters before the < > = !
                                column_indexes_unchanged = True ' reset values
                                If MarkedTextBox.Substring(idx, 6).ToUpper = "SELECT" Then
                                    ' Walk back from a nested SELECT. A "(" met before any
                                    ' character from the set marks a subquery, which is scanned
                                    ' through. Any listed character met first means this SELECT
                                    ' starts a new statement and ends the current one.
                                    For index2 As Integer = idx - 1 To 1 Step -1
                                        Current_Char = MarkedTextBox.Substring(index2, 1)
                                        Operator_Index = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz12345678,'^-", Current_Char)
                                        If MarkedTextBox.Substring(index2, 1) = "(" Then
                                            ' Jumping ahead, plus the loop's own step, keeps the
                                            ' same nested SELECT from matching again.
                                            idx = idx + 2 ' reset value of str_parse_buf
                                            column_indexes_unchanged = False
                                            Exit For
                                        ElseIf Operator_Index <> Nothing Then
                                            Operator_Index_Updated = idx
                                            column_indexes_unchanged = True
                                            Exit For
                                        End If 'ends the if to see if an operator has been found.
                                    Next
                                Else
                                    Operator_Index_Updated = idx
                                    column_indexes_unchanged = True
                                End If  'ends check for select in char string from
                                If column_indexes_unchanged Then Exit For 'leaves processing for unchanged column list.
                            End If 'End check for select in char string from idx to this point.
                        Next
                        ' This passes the statement's start and the position where its scan
                        ' stopped.
                        InASelect(Select_Index, Operator_Index_Updated)
                        ' Next adds one, so the following search starts at the end found here. An
                        ' end at 120 makes the next IndexOf start at 120.
                        index1 = Operator_Index_Updated - 1 'resets the primary forloop index so we don't have do it all over again.

                    End If
                End If
            Next
        Catch
        End Try
    End Sub

End Class
