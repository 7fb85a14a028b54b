''' <summary>
''' The rules that Check Code rests on, called on a form whose Check Code ran with no check ticked,
''' so that its tables are made as a run makes them.
''' </summary>
Public Class RulesTests

    ''' <summary>
    ''' Runs Check Code once with every box unticked, so that the private rules read tables built as
    ''' a normal run builds them.
    ''' </summary>
    Private Shared Function PreparedForm() As QueryAnalytics
        Dim Form = ConnectedForm("SELECT 1")
        Assert.Empty(CheckCode(Form))
        Return Form
    End Function

    <Fact>
    Public Sub CleaningDropsCommentTextAndMarksEachLineWithItsNumber()
        Dim Form = NewForm("[SERVERS]")
        Form.RichTextBox1.Text = "SELECT a -- the key" & vbLf & "/* two" & vbLf & "lines */ FROM t"
        CallPrivate(Form, "CleanCode")
        ' Each comment keeps only its opening marker, and the closing text of a multi-line block
        ' stays on its last line. Every line ends with ^ and its zero-based number.
        Assert.Equal("SELECT a --^0" & vbLf & "/*^1" & vbLf & "lines */ FROM t^2", PrivateField(Form, "Cleantext"))

        Form.RichTextBox1.Text = "SELECT a FROM t /* one */"
        CallPrivate(Form, "CleanCode")
        Assert.Equal("SELECT a FROM t /**/^0", PrivateField(Form, "Cleantext"))

        Form.RichTextBox1.Text = "SELECT 1" & vbLf & "SELECT 2 /* open"
        CallPrivate(Form, "CleanCode")
        ' An unclosed block comment is kept as written.
        Assert.Equal("SELECT 1^0" & vbLf & "SELECT 2 /* open^1", PrivateField(Form, "Cleantext"))

        ' ClearComments strips comment text in the same way but adds no line marks.
        Assert.Equal("SELECT a /*" & vbLf & "y */ FROM t --" & vbLf & "WHERE b = 1",
                     Form.ClearComments("SELECT a /* x" & vbLf & "y */ FROM t -- note" & vbLf & "WHERE b = 1"))
        Assert.Equal("SELECT a --" & vbLf & "FROM t /**/", Form.ClearComments("SELECT a -- note" & vbLf & "FROM t /* x */"))
    End Sub

    <Fact>
    Public Sub FromListsAndJoinsGiveTablesAliasesAndLines()
        Dim Form = PreparedForm()
        ' Each table in the list is stored with the number after ^, here 3.
        CallPrivate(Form, "InAFrom", "FROM Orders o, dbo.Customers AS c WHERE o.CustomerID = c.CustomerID^3" & vbLf)
        Dim Marked = "SELECT a FROM Orders o^0" & vbLf & "INNER JOIN Customers AS c ON c.CustomerID = o.CustomerID^1" & vbLf &
                     "LEFT JOIN Products p ON p.ProductCode = 'x'^2" & vbLf & "WHERE o.OrderID = 1^3" & vbLf
        SetPrivateField(Form, "MarkedTextBox", Marked)
        CallPrivate(Form, "SearchForJoinedTables", 0, Marked.Length)

        Dim Tables = CType(PrivateField(Form, "Table_Names_Array"), String(,))
        Assert.Equal({"Orders", "o", "3", "dbo.Customers", "c", "3", "Customers", "c", "1", "Products", "p", "2", Nothing},
                     Enumerable.Range(0, 13).Select(Function(i) Tables(i \ 3, i Mod 3)))
        Assert.Equal("PRODUCTS", CallPrivate(Form, "Find_Table_using_Alias", "P.PRODUCTCODE", 5))
        Assert.Equal("", CallPrivate(Form, "Find_Table_using_Alias", "P.PRODUCTCODE", 1))
    End Sub

    <Fact>
    Public Sub AFailedCatalogReadLeavesTheConnectionFreeForTheNext()
        Dim Form = PreparedForm()
        Dim Tables = CType(PrivateField(Form, "Table_Names_Array"), String(,))
        Tables(0, 0) = "Orders"
        ' The column array is full, so the first row read overflows it.
        SetPrivateField(Form, "ColRecCount", 5001)
        ' The column read fails on the full array, yet the index read after it must still get its
        ' row.
        CallPrivate(Form, "GetColumns")
        CallPrivate(Form, "GetIndexedColumns")
        ' Each row reads table | index | column.
        Assert.Equal({"Orders | IX_Orders_OrderDate | OrderDate"}, TableRows(PrivateField(Form, "dtx")))

        Tables(0, 0) = "Customers"
        ' Now the index array is full.
        SetPrivateField(Form, "ColRecCount", 0)
        SetPrivateField(Form, "IdxRecCount", 501)
        CallPrivate(Form, "GetIndexedColumns")
        ' The order is now reversed: the failing index read comes first, and the column read after
        ' it still returns Customers' columns.
        CallPrivate(Form, "GetColumns")
        Assert.Contains("Customers | Region | char", TableRows(PrivateField(Form, "dtc")))
    End Sub

    <Fact>
    Public Sub VariablesAreDeclarationsAndTypesFallIntoCategories()
        Dim Form = PreparedForm()
        Form.RichTextBox1.Text = "DECLARE @Count int^0" & vbLf & "DECLARE @Name varchar(50)^1" & vbLf & "SET @Count = 1^2" & vbLf &
                                 "SELECT CAST(@Name AS int)^3" & vbLf & "      "
        SetPrivateField(Form, "CurrentText", Form.RichTextBox1.Text)
        CallPrivate(Form, "GetVariables")
        ' Only DECLARE lines become rows, each holding the name, the type without its length, and
        ' the line. SET and CAST lines add no rows.
        Assert.Equal({"@Count | int | 0", "@Name | varchar | 1"}, TableRows(PrivateField(Form, "dtv")))
        ' An int variable falls into the NUMERIC category.
        Assert.Equal("NUMERIC", CallPrivate(Form, "Find_Col_Type_as_variable", "@COUNT", 5))
        Assert.Equal("", CallPrivate(Form, "Find_Col_Type_as_variable", "@NAME", 0))

        ' N-prefixed strings are UNICODE, dates in either written form are DATETIME, and a
        ' qualified column such as O.AMOUNT is NF.
        For Each Literal In {"N'abc' UNICODE", "'2013-01-05' DATETIME", "'01/05/2013' DATETIME", "12 NUMERIC", "'abc' CHARACTER", "'TRUE' BIT", "O.AMOUNT NF"}
            Dim Parts = Literal.Split(" "c)
            Assert.Equal(Parts(1), CallPrivate(Form, "Find_Col_Type_as_Hardcode", Parts(0)))
        Next
        ' A type with a length in parentheses comes back unchanged.
        For Each Mapping In {"SMALLINT NUMERIC", "MONEY NUMERIC", "NVARCHAR UNICODE", "CHAR CHARACTER", "SMALLDATETIME DATETIME", "VARCHAR(50) VARCHAR(50)"}
            Dim Parts = Mapping.Split(" "c)
            Assert.Equal(Parts(1), CallPrivate(Form, "get_var_type", Parts(0)))
        Next
    End Sub

End Class
