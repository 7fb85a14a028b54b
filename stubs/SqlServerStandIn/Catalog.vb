' Part of the SQL Server stand-in (see SqlServerStandIn.vb): the catalog that a T-SQL script
' describes, the reading of T-SQL into tokens, and the query plans that SET SHOWPLAN_ALL asks for.
Imports System.Text.RegularExpressions

Public Class Token
    Public Text As String
    ' Where the token stands in the text it was read from.
    Public Start As Integer
    Public Length As Integer
    ' w: a name or word (brackets and quotes taken off), s: a string literal, o: anything else.
    Public Kind As Char

    Public Function Upper() As String
        Return If(Kind = "w"c, Text.ToUpperInvariant(), Text)
    End Function
End Class

Public Class Table
    Public Name As String
    Public ReadOnly Columns As New List(Of String())
    Public ReadOnly Indexes As New List(Of Index)
    Public Rows As Integer
End Class

Public Class Index
    Public Name As String
    Public Clustered As Boolean
    Public ReadOnly Columns As New List(Of String)
End Class

''' <summary>A table that a SELECT reads, as its FROM list or a JOIN names it.</summary>
Public Class TableReference
    Public Name As String
    Public Database As String
    Public AliasName As String
    Public Table As Table
    Public Seekable As Index
End Class

Public Class Catalog

    Public ReadOnly Databases As New Dictionary(Of String, Dictionary(Of String, Table))(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly TokenPattern As New Regex(
        "--[^\n]*|/\*.*?\*/|\s+|\[(?<w>[^\]]*)\]|""(?<w>[^""]*)""|N?'(?<s>(?:[^']|'')*)'|(?<w>[\w@#$]+)|(?<o><=|>=|<>|!=|!<|!>|.)",
        RegexOptions.Singleline)

    Private Shared ReadOnly Keywords As New HashSet(Of String)(
        {"WHERE", "ON", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "GROUP", "ORDER", "HAVING",
         "UNION", "SELECT", "AS", "WITH", "OPTION", "INTO", "FROM", "SET", "DECLARE", "INSERT", "UPDATE", "DELETE",
         "IF", "BEGIN", "END", "ELSE", "WHILE", "RETURN", "USE", "EXEC", "EXECUTE", "FOR", "OPEN", "FETCH", "CLOSE"})

    Public Sub New()
        Databases("master") = New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
    End Sub

    Public Shared Function Tokenize(ByVal sql As String) As List(Of Token)
        Dim Tokens As New List(Of Token)
        For Each m As Match In TokenPattern.Matches(sql)
            Dim Found As New Token With {.Start = m.Index, .Length = m.Length}
            If m.Groups("w").Success Then
                Found.Text = m.Groups("w").Value : Found.Kind = "w"c
            ElseIf m.Groups("s").Success Then
                Found.Text = m.Groups("s").Value.Replace("''", "'") : Found.Kind = "s"c
            ElseIf m.Groups("o").Success Then
                Found.Text = m.Groups("o").Value : Found.Kind = "o"c
            Else
                Continue For
            End If
            Tokens.Add(Found)
        Next
        Return Tokens
    End Function

    Private Shared Function Upper(ByVal tokens As List(Of Token), ByVal i As Integer) As String
        Return If(i < tokens.Count, tokens(i).Upper(), "")
    End Function

    ''' <summary>Reads a dotted name at i and returns its parts; i is left after it.</summary>
    Private Shared Function ReadParts(ByVal tokens As List(Of Token), ByRef i As Integer) As List(Of String)
        Dim Parts As New List(Of String) From {""}
        Do
            If i < tokens.Count AndAlso tokens(i).Kind = "w"c Then
                Parts(Parts.Count - 1) = tokens(i).Text
                i += 1
            End If
            If Upper(tokens, i) <> "." Then Return Parts
            Parts.Add("")
            i += 1
        Loop
    End Function

    Private Shared Function ReadName(ByVal tokens As List(Of Token), ByRef i As Integer) As String
        Return ReadParts(tokens, i).Last()
    End Function

    ''' <summary>Skips the parenthesis at i and what it holds; i is left after the closing one.</summary>
    Private Shared Function SkipParentheses(ByVal tokens As List(Of Token), ByVal i As Integer) As Integer
        Dim Depth As Integer = 0
        Do
            If tokens(i).Text = "(" Then Depth += 1
            If tokens(i).Text = ")" Then Depth -= 1
            i += 1
        Loop While Depth > 0 AndAlso i < tokens.Count
        Return i
    End Function

    ''' <summary>The names inside the parenthesis at i, as in an index's column list.</summary>
    Private Shared Function ReadNameList(ByVal tokens As List(Of Token), ByVal i As Integer) As List(Of String)
        Dim Names As New List(Of String)
        Dim Last As Integer = SkipParentheses(tokens, i) - 1
        For k As Integer = i + 1 To Last - 1
            If tokens(k).Kind = "w"c AndAlso (tokens(k - 1).Text = "(" OrElse tokens(k - 1).Text = ",") Then Names.Add(tokens(k).Text)
        Next
        Return Names
    End Function

    ''' <summary>
    ''' Reads CREATE DATABASE, USE, CREATE TABLE, CREATE INDEX and INSERT ... VALUES; the rest of the
    ''' script is passed over.
    ''' </summary>
    Public Sub Load(ByVal script As String)
        Dim Tokens = Tokenize(script)
        Dim Current = Databases("master")
        Dim i As Integer = 0
        While i < Tokens.Count
            Dim Word As String = Upper(Tokens, i)
            If Word = "CREATE" AndAlso Upper(Tokens, i + 1) = "DATABASE" Then
                i += 2
                Dim Name = ReadName(Tokens, i)
                ' A name already in the catalog is replaced by an empty database here. SQL Server
                ' refuses to create a database that already exists.
                Databases(Name) = New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
            ElseIf Word = "USE" Then
                i += 1
                ' A database that was never created makes the dictionary throw
                ' KeyNotFoundException here. SQL Server answers such a USE with a server error
                ' instead.
                Current = Databases(ReadName(Tokens, i))
            ElseIf Word = "CREATE" AndAlso Upper(Tokens, i + 1) = "TABLE" Then
                i += 2
                Dim NewTable As New Table With {.Name = ReadName(Tokens, i)}
                ' A second CREATE TABLE with the same name silently replaces the first here. SQL
                ' Server refuses it because the object already exists.
                Current(NewTable.Name) = NewTable
                i = ReadTable(Tokens, i, NewTable)
            ElseIf Word = "CREATE" Then
                Dim k As Integer = i + 1
                Dim Clustered As Boolean = False
                While {"UNIQUE", "CLUSTERED", "NONCLUSTERED"}.Contains(Upper(Tokens, k))
                    If Upper(Tokens, k) = "CLUSTERED" Then Clustered = True
                    k += 1
                End While
                If Upper(Tokens, k) = "INDEX" Then
                    k += 1
                    Dim NewIndex As New Index With {.Name = ReadName(Tokens, k), .Clustered = Clustered}
                    k += 1
                    Dim OnTable = Current(ReadName(Tokens, k))
                    NewIndex.Columns.AddRange(ReadNameList(Tokens, k))
                    ' The index is added even when the table already has a clustered index, which
                    ' SQL Server refuses.
                    OnTable.Indexes.Add(NewIndex)
                    k = SkipParentheses(Tokens, k)
                End If
                i = k
            ElseIf Word = "INSERT" Then
                i += 1
                If Upper(Tokens, i) = "INTO" Then i += 1
                Dim IntoTable = Current(ReadName(Tokens, i))
                If Upper(Tokens, i) = "(" Then i = SkipParentheses(Tokens, i)
                If Upper(Tokens, i) = "VALUES" Then
                    i += 1
                    While Upper(Tokens, i) = "("
                        ' Only a count of rows is kept and the values are skipped, unlike SQL
                        ' Server, which stores them.
                        IntoTable.Rows += 1
                        i = SkipParentheses(Tokens, i)
                        If Upper(Tokens, i) = "," Then i += 1
                    End While
                End If
            Else
                i += 1
            End If
        End While
    End Sub

    ''' <summary>Reads the column list of CREATE TABLE at i, with its PRIMARY KEY and UNIQUE.</summary>
    Private Function ReadTable(ByVal tokens As List(Of Token), ByVal i As Integer, ByVal table As Table) As Integer
        Dim Last As Integer = SkipParentheses(tokens, i)
        Dim ItemStart As Integer = i + 1
        For k As Integer = i + 1 To Last - 1
            If tokens(k).Text = "(" Then k = SkipParentheses(tokens, k) - 1 : Continue For
            If tokens(k).Text <> "," AndAlso k < Last - 1 Then Continue For
            Dim Item = tokens.GetRange(ItemStart, k - ItemStart)
            ItemStart = k + 1
            If Item.Count = 0 Then Continue For
            Dim First As String = Item(0).Upper()
            Dim ConstraintName As String = Nothing
            If First = "CONSTRAINT" Then
                ConstraintName = Item(1).Text
                Item.RemoveRange(0, 2)
                First = Item(0).Upper()
            End If
            Dim Words = Item.Select(Function(t) t.Upper()).ToList()
            Dim KeyAt As Integer = Math.Max(Words.IndexOf("PRIMARY"), Words.IndexOf("UNIQUE"))
            If First <> "PRIMARY" AndAlso First <> "UNIQUE" AndAlso First <> "FOREIGN" AndAlso First <> "CHECK" Then
                table.Columns.Add({Item(0).Text, Item(1).Text.ToLowerInvariant()})
            End If
            If KeyAt = -1 Then Continue For
            ' A key without a constraint name is named PK_ or UQ_ plus the table name, where SQL
            ' Server appends a generated suffix. A UNIQUE key is never marked clustered here, even
            ' when CLUSTERED is written, though SQL Server allows that.
            Dim KeyIndex As New Index With {
                .Name = If(ConstraintName, If(Words(KeyAt) = "PRIMARY", "PK_", "UQ_") & table.Name),
                .Clustered = Words(KeyAt) = "PRIMARY" AndAlso Not Words.Contains("NONCLUSTERED") AndAlso Not table.Indexes.Exists(Function(x) x.Clustered)}
            Dim ListAt As Integer = Words.IndexOf("(", KeyAt)
            If First = "PRIMARY" OrElse First = "UNIQUE" Then
                KeyIndex.Columns.AddRange(ReadNameList(Item, ListAt))
            Else
                KeyIndex.Columns.Add(Item(0).Text)
            End If
            table.Indexes.Add(KeyIndex)
        Next
        Return Last
    End Function

    ''' <summary>
    ''' The plan rows of one SELECT, as SET SHOWPLAN_ALL gives them: the statement, then a row for
    ''' each table it reads, with a seek where an index's first key column is compared, else a
    ''' clustered index scan where the table has a clustered index, else a table scan. A table that
    ''' the database lacks throws, as SQL Server's error 208 does.
    ''' </summary>
    Public Function Plan(ByVal database As String, ByVal statement As List(Of Token), ByVal statementText As String, ByVal stmtId As Integer) As List(Of Object())
        Dim References = ReadTables(statement)
        For Each Reference In References
            If Reference.Name.StartsWith("@") Then Continue For
            If Reference.Database = "" Then Reference.Database = database
            If Not Databases.ContainsKey(Reference.Database) OrElse Not Databases(Reference.Database).TryGetValue(Reference.Name, Reference.Table) Then
                Throw New ServerError(208, "Invalid object name '" & Reference.Name & "'.")
            End If
        Next
        FindSeeks(statement, References)

        Dim Rows As New List(Of Object())
        ' Only nine columns are given, StmtText through EstimateRows, which is fewer than
        ' SHOWPLAN_ALL returns in SQL Server. The row estimate is the count of inserted rows
        ' rather than statistics.
        Rows.Add({statementText, stmtId, 1, 0, Nothing, Nothing, Nothing, Nothing,
                  CDbl(References.Select(Function(r) If(r.Table Is Nothing, 1, r.Table.Rows)).DefaultIfEmpty(1).Max())})
        Dim Node As Integer = 2
        For Each Reference In References
            Dim Operation As String, Argument As String
            ' The schema part of the name is dropped and dbo is always written, where SQL Server
            ' shows the schema that the name resolves to.
            Dim TableObject As String = "[" & Reference.Database & "].[dbo].[" & Reference.Name & "]"
            Dim Clustered = If(Reference.Table Is Nothing, Nothing, Reference.Table.Indexes.Find(Function(x) x.Clustered))
            If Reference.Table Is Nothing Then
                Operation = "Table Scan" : Argument = "OBJECT:(" & Reference.Name & ")"
            ElseIf Reference.Seekable IsNot Nothing Then
                Operation = If(Reference.Seekable.Clustered, "Clustered Index Seek", "Index Seek")
                Argument = "OBJECT:(" & TableObject & ".[" & Reference.Seekable.Name & "]), SEEK:(" & TableObject & ".[" & Reference.Seekable.Columns(0) & "])"
            ElseIf Clustered IsNot Nothing Then
                Operation = "Clustered Index Scan" : Argument = "OBJECT:(" & TableObject & ".[" & Clustered.Name & "])"
            Else
                Operation = "Table Scan" : Argument = "OBJECT:(" & TableObject & ")"
            End If
            ' Each table row hangs directly under the statement row (parent 1), with no join
            ' operator between tables. SQL Server's plans combine several tables through join
            ' operators.
            Rows.Add({"  |--" & Operation & "(" & Argument & ")", stmtId, Node, 1, Operation, Operation, Argument, Nothing,
                      CDbl(If(Reference.Table Is Nothing, 1, Reference.Table.Rows))})
            Node += 1
        Next
        Return Rows
    End Function

    ''' <summary>Whether the token at i is a name that is not a keyword, as a table or alias is.</summary>
    Private Shared Function IsName(ByVal tokens As List(Of Token), ByVal i As Integer) As Boolean
        Return i < tokens.Count AndAlso tokens(i).Kind = "w"c AndAlso Not Keywords.Contains(Upper(tokens, i))
    End Function

    ''' <summary>The tables of each FROM list and JOIN in the statement, subqueries included.</summary>
    Private Shared Function ReadTables(ByVal tokens As List(Of Token)) As List(Of TableReference)
        Dim References As New List(Of TableReference)
        For i As Integer = 0 To tokens.Count - 1
            Dim Word = Upper(tokens, i)
            If Word <> "FROM" AndAlso Word <> "JOIN" Then Continue For
            Dim k As Integer = i + 1
            Do
                If Upper(tokens, k) = "(" Then
                    k = SkipParentheses(tokens, k)
                    If Upper(tokens, k) = "AS" Then k += 1
                    If IsName(tokens, k) Then k += 1
                ElseIf IsName(tokens, k) Then
                    Dim Parts = ReadParts(tokens, k)
                    Dim Reference As New TableReference With {.Name = Parts.Last(), .Database = If(Parts.Count > 2, Parts(Parts.Count - 3), "")}
                    If Upper(tokens, k) = "AS" Then k += 1
                    If IsName(tokens, k) Then
                        Reference.AliasName = tokens(k).Text
                        k += 1
                    End If
                    References.Add(Reference)
                End If
                If Word = "JOIN" OrElse Upper(tokens, k) <> "," Then Exit Do
                k += 1
            Loop
        Next
        Return References
    End Function

    ''' <summary>
    ''' Marks each table with an index whose first key column stands beside a comparison operator.
    ''' </summary>
    Private Shared Sub FindSeeks(ByVal tokens As List(Of Token), ByVal references As List(Of TableReference))
        For i As Integer = 0 To tokens.Count - 1
            If Not {"=", "<", ">", "<=", ">=", "<>", "!=", "!<", "!>"}.Contains(tokens(i).Text) Then Continue For
            For Each Side In {i - 1, i + 1}
                If Side < 0 OrElse Side >= tokens.Count OrElse tokens(Side).Kind <> "w"c Then Continue For
                Dim Column As String = tokens(Side).Text
                Dim Qualifier As String = Nothing
                If Side = i - 1 AndAlso Side >= 2 AndAlso tokens(Side - 1).Text = "." Then Qualifier = tokens(Side - 2).Text
                If Side = i + 1 AndAlso Side + 2 < tokens.Count AndAlso tokens(Side + 1).Text = "." Then
                    Qualifier = Column
                    Column = tokens(Side + 2).Text
                End If
                For Each Reference In references
                    If Reference.Table Is Nothing OrElse Reference.Seekable IsNot Nothing Then Continue For
                    If Qualifier IsNot Nothing AndAlso Not String.Equals(Qualifier, Reference.AliasName, StringComparison.OrdinalIgnoreCase) _
                        AndAlso Not String.Equals(Qualifier, Reference.Name, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Reference.Seekable = Reference.Table.Indexes.Find(
                        Function(x) String.Equals(x.Columns(0), Column, StringComparison.OrdinalIgnoreCase))
                Next
            Next
        Next
    End Sub

End Class
