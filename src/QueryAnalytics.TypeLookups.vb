' Works out which data-type category a token in a SQL query belongs to, by looking in three lookup
' tables kept on the form: Table_Names_Array (table name, alias, line number), Columns_Array
' (table, column, type) and Variable_Array (name, type, line number). An empty cell marks the end
' of each table. Several lookups take a line number and only accept tables or variables recorded
' at or before that line, so rows are expected in ascending line order. Raw SQL type names are
' reduced by get_var_type to NUMERIC, BIT, DATETIME, CHARACTER or UNICODE.
' Find_Col_Type_using_nearest_Table also writes the matched table into the shared TableName field.
' SetSelectReservedWords masks keywords as RSV, separately from the lookups.
Imports System.Text.RegularExpressions
Imports C1.Win.C1TrueDBGrid
Imports System.Management

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

#Region "Public Subroutines"

    ''' <summary>
    ''' Runs one pass per keyword per context: after a space, after a line feed, after a tab, and
    ''' before a caret. A keyword is only replaced when its delimiters match, so column names that
    ''' contain a keyword survive. For example, "SELECT a FROM t WHERE x = 1 AND y = 2" becomes
    ''' "SELECT a FROM t RSV x = 1 RSV y = 2".
    ''' </summary>
    Private Function SetSelectReservedWords(ByVal textin As String) As String

        Try
            'Replace WHERE, INNER, LEFT, AND, CASE and OR in method call with RSV to avoid the reserved word line-breaking issue
            textin = Regex.Replace(textin, " WHERE ", " RSV ", RegexOptions.IgnoreCase)
            ' This runs after the spaced form, so only a WHERE not followed by a space is still
            ' left, such as one at the end of the text or before a carriage return.
            textin = Regex.Replace(textin, " WHERE", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " INNER ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " LEFT ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " AND ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " CASE ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " OR ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " ON ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " HAVING ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " ORDER ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " JOIN ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " INTO ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " UNION ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " END ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " WHEN ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " THEN ", " RSV ", RegexOptions.IgnoreCase)

            ' These are plain ordinal replacements, not regex, and they apply anywhere. For
            ' example, "a--b" becomes "aRSV b".
            textin = textin.Replace("--", "RSV ")
            textin = textin.Replace("/*", "RSV ")
            textin = textin.Replace("*/", "RSV ")

            ' The line feed is written back into the result, so the line structure stays the same.
            ' For example, vbLf & "AND y = 2" becomes vbLf & "RSV y = 2".
            textin = Regex.Replace(textin, vbLf & "WHERE", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "INNER ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "LEFT ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "AND ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "CASE ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "OR ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "ON ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "HAVING ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "ORDER ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "JOIN ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "INTO ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "UNION ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "END ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "WHEN ", vbLf & "RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbLf & "THEN ", vbLf & "RSV ", RegexOptions.IgnoreCase)

            ' The tab itself is replaced by a space. As after a line feed, a keyword other than
            ' WHERE needs its trailing space, so ORDER or a name such as ONE_ID is not cut at OR
            ' or ON.
            textin = Regex.Replace(textin, vbTab & "WHERE", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "INNER ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "LEFT ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "AND ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "CASE ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "OR ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "ON ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "HAVING ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "ORDER ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "JOIN ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "INTO ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "UNION ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "END ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "WHEN ", " RSV ", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, vbTab & "THEN ", " RSV ", RegexOptions.IgnoreCase)

            'replace reserved words that are followed by a caret
            textin = Regex.Replace(textin, "WHERE\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " WHERE\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " INNER\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " LEFT\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " AND\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " CASE\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " OR\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " ON\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " HAVING\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " ORDER\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " JOIN\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " INTO\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " UNION\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " END\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " WHEN\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = Regex.Replace(textin, " THEN\^", " RSV ^", RegexOptions.IgnoreCase)
            textin = textin.Replace(vbTab & "--", "RSV ")

            Return textin

        Catch
            ' The text is returned with every pass that finished before the failure already
            ' applied.
            Return textin

        End Try

    End Function

    ''' <summary>
    ''' Looks for the column's type in the tables recorded before linenumber, starting with the
    ''' nearest one and working back. The first table whose Columns_Array rows contain var decides
    ''' the result, and that table is also stored in TableName. If nothing matches, an empty string
    ''' is returned.
    ''' </summary>
    Private Function Find_Col_Type_using_nearest_Table(ByVal linenumber As Short, ByVal var As String) As String

        Try
            Dim VarType As String = ""
            ' TableName is cleared first, so it stays empty unless a match is found below.
            TableName = ""

            Dim myIndex As Integer
            Dim myIndex2 As Integer
            Dim DatabaseName As String
            Dim MyTableName As String
            Dim myTable_Array_Size As Integer
            Dim ret_type As String = VarType
            Dim highest_temp As Integer = 0
            Dim highest As Integer = 0

            For index As Integer = 0 To 250
                'capture highest value of table line number
                If Table_Names_Array(index, 2) > highest_temp Then
                    highest_temp = Table_Names_Array(index, 2)
                    highest = index
                End If
                ' An empty line cell ends the list, and the highest index seen so far is the upper
                ' bound. If the loop never exits, the bound stays 0.
                If Table_Names_Array(index, 2) = "" Then
                    'capture highest entry within the table_names_array
                    If index > 0 Then
                        myTable_Array_Size = highest
                        Exit For
                    End If
                ElseIf Table_Names_Array(index, 2) > linenumber Then
                    'capture entry within the table_names_array that is immediately before the lineindex is reached
                    If highest > 0 Then
                        ' highest has just been set to this index, which already lies past
                        ' linenumber, so stepping back one gives the entry before it.
                        myTable_Array_Size = highest - 1
                    Else
                        myTable_Array_Size = highest
                    End If
                    Exit For
                End If
                ' If a table name is empty at any index that was scanned, the method stops and
                ' returns an empty string.
                If Table_Names_Array(index, 0) = "" Then
                    GoTo exit_find_function
                End If
            Next index

            'search for table name in descending order
            'starting at the top index of the table_names_array
            For index As Integer = myTable_Array_Size To 0 Step -1

                MyTableName = Table_Names_Array(index, 0)

                myIndex = MyTableName.IndexOf(".")

                ' With two or more dots, as in "db.dbo.[Orders]", the text before the first dot is
                ' the database and the text after the last dot is the table. With one dot, the
                ' table is taken after that dot. Without a dot, the name is used whole.
                If myIndex <> -1 Then

                    'find column name in the database
                    myIndex2 = MyTableName.LastIndexOf(".")

                    If myIndex <> myIndex2 Then

                        'filter database name 
                        DatabaseName = MyTableName.Substring(0, myIndex)

                        'filter table name
                        MyTableName = MyTableName.Substring(myIndex2 + 1)

                    Else

                        'fill in the database name
                        DatabaseName = CboDatabase.Text

                        'filter table name
                        MyTableName = MyTableName.Substring(myIndex2 + 1)

                    End If


                Else
                    'fill in the database name
                    DatabaseName = CboDatabase.Text

                End If

                var = var.Replace("]", "")
                var = var.Replace("[", "")

                MyTableName = MyTableName.Replace("[", "")
                MyTableName = MyTableName.Replace("]", "")

                ' Scanning stops at the first row whose table and column cells are both empty.
                ' Both names are compared without regard to case, with the brackets already
                ' removed.
                For column_index As Integer = 0 To 999

                    If Columns_Array(column_index, 0) = "" And Columns_Array(column_index, 1) = "" Then
                        Exit For
                    End If

                    If UCase(Columns_Array(column_index, 0)) = MyTableName.ToUpper _
                    And UCase(Columns_Array(column_index, 1)) = var.ToUpper Then

                        VarType = UCase(Columns_Array(column_index, 2))
                        VarType = get_var_type(VarType)

                        'IF TABLE IS FOUND, RETURN TABLENAME 
                        TableName = MyTableName
                        ret_type = VarType
                        ' The first matching column returns at once, so later rows for the same
                        ' table are never looked at.
                        GoTo exit_find_function

                    End If

                Next column_index


            Next index

exit_find_function:

            Return ret_type

        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the bare table name of the entry just before the first table recorded after
    ''' linenumber. If there is no such entry, it returns the entry just before the first empty line
    ''' cell.
    ''' </summary>
    Private Function Find_Table_in_Qualified_name(ByVal linenumber As Short, ByVal var As String) As String

        Try

            Dim VarType As String = ""
            Dim myVar As String = ""
            Dim myIndex As Integer
            Dim myIndex2 As Integer
            Dim ret_name As String = VarType

            For index As Integer = 0 To 250

                If Table_Names_Array(index, 2) = "" Then
                    If index > 0 Then
                        myVar = Table_Names_Array(index - 1, 0)
                        Exit For
                    End If
                ElseIf Table_Names_Array(index, 2) > linenumber Then
                    ' If the very first entry already lies past linenumber, index - 1 is -1, and
                    ' the array access fails into the Catch, which returns an empty string.
                    myVar = Table_Names_Array(index - 1, 0)
                    Exit For
                End If

                If Table_Names_Array(index, 0) = "" Then
                    Return ret_name
                End If
            Next index


            ' Only the part after the last dot is kept, so "db.dbo.[Orders]" becomes "Orders" once
            ' the brackets are removed.
            myIndex = myVar.IndexOf(".")

            If myIndex <> -1 Then

                'find table name in the database
                myIndex2 = myVar.LastIndexOf(".")

                'filter table name
                myVar = myVar.Substring(myIndex2 + 1)

            End If

            myVar = myVar.Replace("[", "")
            myVar = myVar.Replace("]", "")

            ret_name = myVar

            Return ret_name

        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Takes the prefix before the first dot of var, such as "o" from "o.OrderID". It matches that
    ''' prefix against each entry's alias or table name, ignoring case, and returns the matched
    ''' table name in upper case.
    ''' </summary>
    Private Function Find_Table_using_Alias(ByVal var As String, ByVal LineNumber As Integer) As String

        Try
            Dim Table_Alias As String
            Dim INT_POS_start As Short

            INT_POS_start = var.IndexOf(".")

            Dim ret_type As String = ""

            ' If var has no dot, INT_POS_start is -1 and Substring fails, so the Catch returns an
            ' empty string.
            Table_Alias = var.Substring(0, INT_POS_start)

            For index As Integer = 0 To 250

                If Table_Names_Array(index, 0) = "" Then
                    Exit For
                End If

                ' An entry only counts if it was recorded at or before LineNumber. The loop does
                ' not stop on a match, so the last qualifying entry is the one returned.
                If (UCase(Table_Names_Array(index, 1)) = Table_Alias.ToUpper _
                Or UCase(Table_Names_Array(index, 0)) = Table_Alias.ToUpper) _
                AndAlso LineNumber >= Table_Names_Array(index, 2) Then

                    'IF TABLE NAME IS FOUND, RETURN IT AS RESULT
                    ret_type = UCase(Table_Names_Array(index, 0))

                End If
            Next index
            Return ret_type

        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' UCase is applied only to the array side of each comparison, so callers must pass tableNameIn
    ''' and var in upper case. The first matching row wins, and an empty string means no match.
    ''' </summary>
    Private Function Find_Col_Type_using_table_and_column(ByVal var As String, ByVal tableNameIn As String) As String

        Try
            'change routine to return table datatype

            Dim INT_POS_START As Short = tableNameIn.LastIndexOf(".")
            Dim VarType As String = ""
            Dim ret_type As String = VarType

            ' Any database or schema prefix is dropped, so "DBO.ORDERS" is looked up as "ORDERS".
            If INT_POS_START <> -1 Then
                tableNameIn = tableNameIn.Substring(INT_POS_START + 1)
            End If

            var = var.Replace("]", "")
            var = var.Replace("[", "")

            For index As Integer = 0 To 999

                If Columns_Array(index, 1) = "" Then
                    Exit For
                End If

                If UCase(Columns_Array(index, 0)) = tableNameIn _
                And UCase(Columns_Array(index, 1)) = var Then

                    VarType = UCase(Columns_Array(index, 2))
                    VarType = get_var_type(VarType)
                    ret_type = VarType

                    Exit For
                End If
            Next index

            Return ret_type

        Catch

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Matches on the column name alone, across every table, and returns the type of the first row
    ''' found. As above, var must already be in upper case.
    ''' </summary>
    Private Function Find_Col_Type_using_generic_search(ByVal var As String) As String

        Try
            Dim VarType As String = ""
            Dim ret_type As String = ""

            For index As Integer = 0 To 1000

                If Columns_Array(index, 1) = "" Then
                    Exit For
                End If

                If UCase(Columns_Array(index, 1)) = var Then

                    VarType = UCase(Columns_Array(index, 2))
                    VarType = get_var_type(VarType)
                    ret_type = VarType

                    Exit For
                End If
            Next index

            Return ret_type

        Catch

            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Looks var up in Variable_Array rows (name, type, line), with semicolons removed. var must be
    ''' in upper case to match.
    ''' </summary>
    Private Function Find_Col_Type_as_variable(ByVal var As String, ByVal LineNumber As Integer) As String

        'find the variable type 
        Dim VarType As String = ""

        var = var.Replace(";", "")

        Try

            For index As Integer = 0 To 1000

                If Variable_Array(index, 0) = "" Then
                    Exit For
                End If

                ' Scanning stops at the first variable declared after LineNumber, which relies on
                ' the rows being in line order.
                If Variable_Array(index, 2) > LineNumber Then
                    Exit For
                End If

                ' The loop keeps going after a match, so the latest declaration before LineNumber
                ' decides the type.
                If UCase(Variable_Array(index, 0)) = var Then
                    VarType = UCase(Variable_Array(index, 1))
                End If

            Next

            ' If no variable matched, VarType is still empty, and get_var_type returns it
            ' unchanged as an empty string.
            VarType = get_var_type(VarType)

            Return VarType

        Catch
            Return VarType
        End Try

    End Function

    ''' <summary>
    ''' Classifies a literal written directly in the query. Anything that fits no category returns
    ''' "NF".
    ''' </summary>
    Private Function Find_Col_Type_as_Hardcode(ByVal var As String) As String

        Try
            Dim myLength As Integer
            ' A gap of 3 between the first and last separator is taken as a date. For example,
            ' "'x/yy/z'" has slashes at 2 and 5, so the gap is 3. With no slash the gap is -1 - -1
            ' = 0, so dashes are tried instead.
            myLength = var.LastIndexOf("/") - var.IndexOf("/")

            If myLength <> 3 Then
                myLength = var.LastIndexOf("-") - var.IndexOf("-")
            End If

            Dim Varreturn As String

            ' The order of checks matters: N' must be tested before the plain quote, or Unicode
            ' literals would be reported as CHARACTER.
            If var.ToUpper.StartsWith("N'") Then

                Varreturn = "UNICODE"


            ElseIf var.ToUpper.StartsWith("ABS") Then

                Varreturn = "NUMERIC"

            ElseIf var = "'TRUE'" Then

                Varreturn = "BIT"

            ElseIf var = "'FALSE'" Then

                Varreturn = "BIT"

            ElseIf IsNumeric(var) Then

                Varreturn = "NUMERIC"

            ElseIf myLength = 3 Then

                Varreturn = "DATETIME"

            ElseIf var.StartsWith("'") Then

                Varreturn = "CHARACTER"

            Else
                'VARIABLE WAS NOT HARDCODED OR DID NOT FALL INTO ANY 
                'OF THE CATEGORIES DISPLAYED

                Varreturn = "NF"

            End If

            Return Varreturn

        Catch

            Return "NF"

        End Try

    End Function

    ''' <summary>
    ''' Maps an upper-case SQL type name to its category. The comparisons are case-sensitive and
    ''' exact, so "VARCHAR(50)" or "UNIQUEIDENTIFIER" is returned unchanged.
    ''' </summary>
    Private Function get_var_type(ByVal vartype As String) As String

        Try
            If vartype = "BIGINT" Or vartype = "INT" _
                Or vartype = "SMALLINT" Or vartype = "INTEGER" _
                Or vartype = "TINYINT" _
                Or vartype = "DECIMAL" Or vartype = "NUMERIC" _
                Or vartype = "MONEY" Or vartype = "SMALLMONEY" _
                Or vartype = "FLOAT" Or vartype = "REAL" Then
                vartype = "NUMERIC"
            ElseIf vartype = "BIT" Then
                vartype = "BIT"
            ElseIf vartype = "DATETIME" Or vartype = "SMALLDATETIME" Or vartype = "DATE" Then
                vartype = "DATETIME"
            ElseIf vartype = "CHAR" Or vartype = "VARCHAR" Or vartype = "TEXT" Then
                vartype = "CHARACTER"
            ElseIf vartype = "NCHAR" Or vartype = "NVARCHAR" Or vartype = "NTEXT" Then
                vartype = "UNICODE"
            End If
            ' Unmapped names, including the empty string, are returned as given.
            Return vartype
        Catch
            Return ""
        End Try
    End Function

#End Region

End Class
