''' <summary>
''' Check Code, one check at a time, on code pasted into the form connected to the SQL Server
''' stand-in and its sample catalog (database Sales).
''' </summary>
Public Class CheckCodeTests

    Private Shared Function Code(ParamArray lines As String()) As String
        Return String.Join(vbLf, lines)
    End Function

    <Fact>
    Public Sub WithoutAConnectionCheckCodeShowsTheBoxAndStops()
        Dim Form = NewForm("[SERVERS]")
        Form.RichTextBox1.Text = "SELECT * FROM Orders"
        Form.RichTextBox2.Text = "earlier findings"
        Dim Boxes = AnswerBoxes(Sub() Click(Form.CmdQAAll))
        Assert.Contains("There was a problem renewing the connecting to the server", Assert.Single(Boxes))
        Assert.Equal("earlier findings", Form.RichTextBox2.Text)
    End Sub

    <Fact>
    Public Sub CheckRelationsFillsTheGridsAndReportsTypesIndexesAndSelectsWithoutWhere()
        Dim Form = ConnectedForm(Code(
            "CREATE PROCEDURE dbo.OrdersByCity",
            "    @City varchar(30)",
            "AS",
            "BEGIN",
            "    DECLARE @Count int",
            "    DECLARE @Picked TABLE (OrderID int, Amount money)",
            "    CREATE TABLE #Work (OrderID int)",
            "    SELECT o.OrderID, c.Name",
            "    FROM Orders o",
            "    INNER JOIN Customers c ON c.CustomerID = o.CustomerID",
            "    WHERE c.City = @City AND o.Amount > 100",
            "    SELECT c.Name FROM Customers c WHERE c.Region = 5",
            "    SELECT Name FROM Customers",
            "END"))
        Assert.Empty(CheckCode(Form, Form.ChkboxRelations))
        Dim Found = Findings(Form)
        Assert.Contains("Line:10    Column: CITY in table/view:CUSTOMERS Does not have an index.", Found)
        Assert.Contains("Line:10    Column: AMOUNT in table/view:ORDERS Does not have an index.", Found)
        Assert.Contains("Line:11  Left Variable: CUSTOMERS.REGION TYPE= CHARACTER" & vbLf & "may not equal Right Variable: .5 TYPE= NUMERIC", Found)
        Assert.Contains("Line:12   A ""select"" was found without a where clause", Found)
        Assert.DoesNotContain("CUSTOMERID", Found)
        Assert.DoesNotContain("Scan found", Found)

        Assert.Equal({"@City | varchar | 1", "@Count | int | 4", "@Picked | TABLE | 5"}, Rows(Form.DG_Variables))
        Assert.Equal({"c.CustomerID | o.CustomerID | 9", "c.City | @City | 10", "o.Amount | 100 | 10", "c.Region | 5 | 11"}, Rows(Form.DG_Relations))
        Assert.Equal({"Orders | o | 8", "Customers | c | 9", "Customers | c | 11"}, Rows(Form.DG_TableNames).Take(3))
        Assert.Equal({"@Picked | OrderID | int", "@Picked | Amount | money", "#Work | OrderID | int", "Orders | OrderID | int"}, Rows(Form.DG_Columns).Take(4))
        Assert.Contains("Customers | Region | char", Rows(Form.DG_Columns))
        Assert.Equal({"Orders | IX_Orders_OrderDate | OrderDate", "Customers | PK_Customers | CustomerID"}, Rows(Form.DG_Indexes))
    End Sub

    <Fact>
    Public Sub CheckScansReportsEachScanOnTheLineOfItsSelect()
        Dim Form = ConnectedForm(Code(
            "SELECT o.OrderID FROM Orders o WHERE o.OrderDate > '2013-02-01'",
            "SELECT Description FROM Products WHERE Price > 1",
            "SELECT Name FROM Customers WHERE City = 'York'",
            "SELECT Name FROM Customers WHERE City = 'Hull'",
            "DECLARE @Picked TABLE (OrderID int)",
            "SELECT OrderID FROM @Picked WHERE OrderID = 1"))
        Assert.Empty(CheckCode(Form, Form.ChkBoxScans))
        Dim Found = Findings(Form)
        Assert.Contains("Line:1   Table Scan found on: Products    Estimated Rows: 2", Found)
        Assert.Contains("Line:2   Clustered Index Scan found on: Customers    Estimated Rows: 3", Found)
        Assert.Contains("Line:3   Clustered Index Scan found on: Customers    Estimated Rows: 3", Found)
        Assert.Contains("Line:5   Table Scan found on: @Picked    Estimated Rows: 1", Found)
        Assert.DoesNotContain("Orders", Found)
        Assert.Contains("SELECT OrderID FROM @Picked", Form.RichTextBox1.SelectedText)
        Assert.Equal(Color.Yellow, Form.RichTextBox1.SelectionBackColor)
    End Sub

    <Fact>
    Public Sub CheckRelationsReadsEveryLayoutOfASelect()
        Dim Form = ConnectedForm("")
        For Each Query In {
            (Lines:={"SELECT", "    c.Name", "FROM Customers c WHERE c.Region = 5"}, Table:="Customers | c | 2", Relation:="c.Region | 5 | 2"),
            (Lines:={"SELECT c.Name FROM", "    Customers c", "WHERE c.Region = 5"}, Table:="Customers | c | 1", Relation:="c.Region | 5 | 2"),
            (Lines:={"DECLARE @sql varchar(100)", "SELECT @sql = 'SELECT 1'", "SELECT c.Name FROM Customers c WHERE c.Region = 5"}, Table:="Customers | c | 2", Relation:="c.Region | 5 | 2"),
            (Lines:={"SELECT x.Name FROM (SELECT c.Name FROM Customers c) x WHERE x.Name = 'a'"}, Table:="Customers | c | 0", Relation:="x.Name | 'a' | 0"),
            (Lines:={"SELECT o.DateFrom FROM Orders o WHERE o.ValidFrom = 1"}, Table:="Orders | o | 0", Relation:="o.ValidFrom | 1 | 0")}
            Form.RichTextBox1.Text = Code(Query.Lines)
            Assert.Empty(CheckCode(Form, Form.ChkboxRelations))
            Assert.Equal({Query.Table}, Rows(Form.DG_TableNames))
            Assert.Equal({Query.Relation}, Rows(Form.DG_Relations))
        Next

        ' A derived table whose WHERE holds a sub-query: each table once.
        Form.RichTextBox1.Text = "SELECT x.OrderID FROM (SELECT o.OrderID FROM Orders o WHERE o.CustomerID IN " &
                                 "(SELECT c.CustomerID FROM Customers c WHERE c.Region = 5)) x WHERE x.OrderID = 1"
        Assert.Empty(CheckCode(Form, Form.ChkboxRelations))
        Assert.Equal({"Orders | o | 0", "Customers | c | 0"}, Rows(Form.DG_TableNames))

        ' A concatenated dynamic query, and declarations of the types that a scan may miss.
        Form.RichTextBox1.Text = Code(
            "DECLARE @Rate float", "DECLARE @Ratio real", "DECLARE @Day date",
            "SELECT @sql = 'SELECT Name FROM Customers WHERE City = ' + @City",
            "SELECT c.Name FROM Customers c WHERE c.Region = 5 AND c.City = @City",
            "CREATE TABLE #Work0 (Col9 int)",
            "DECLARE @Picked TABLE (OrderID int)")
        Assert.Empty(CheckCode(Form, Form.ChkboxRelations))
        Assert.Equal({"@Rate | float | 0", "@Ratio | real | 1", "@Day | date | 2"}, Rows(Form.DG_Variables).Take(3))
        Assert.Equal({"#Work0 | Col9 | int", "@Picked | OrderID | int"}, Rows(Form.DG_Columns).Take(2))
    End Sub

    <Fact>
    Public Sub CheckScansReadsProcedureHeadersAndTheEndOfTheText()
        Dim Form = ConnectedForm("")
        For Each Batch In {
            (Lines:={"ALTER PROCEDURE dbo.ProductsAbove @Price money AS", "SELECT Description FROM Products WHERE Price > @Price"}, Finding:="Line:1   Table Scan found on: Products"),
            (Lines:={"CREATE PROCEDURE dbo.Cheap AS", "SELECT Description FROM Products WHERE Price > 1"}, Finding:="Line:1   Table Scan found on: Products"),
            (Lines:={"SELECT Description FROM Products WHERE Price > 1", "ALTER TABLE Products ADD Note varchar(10), Note2 varchar(10), Note3 varchar(10)"}, Finding:="Line:0   Table Scan found on: Products"),
            (Lines:={"SELECT Description FROM Products WHERE Price > 1", "DECLARE @Unused int"}, Finding:="Line:0   Table Scan found on: Products"),
            (Lines:={"SELECT 1", "SELECT Name FROM Customers"}, Finding:="Line:1   Clustered Index Scan found on: Customers")}
            Form.RichTextBox1.Text = Code(Batch.Lines)
            Assert.Empty(CheckCode(Form, Form.ChkBoxScans))
            Assert.StartsWith(Batch.Finding, Findings(Form))
        Next
    End Sub

    <Fact>
    Public Sub CheckRulesReportsEachRuleOnItsLine()
        Dim Form = ConnectedForm(Code(
            "SELECT * FROM Orders WHERE Status NOT IN ('OPEN')",
            "SELECT Name FROM Customers WHERE UPPER(Name) LIKE '%TRADING'",
            "SELECT YEAR(OrderDate) FROM Orders WHERE YEAR(OrderDate) = 2013 AND ISNULL(Status, '') = ''",
            "DECLARE c1 CURSOR FOR SELECT OrderID FROM Orders WHERE Amount > 1",
            "DECLARE c2 CURSOR LOCAL FAST_FORWARD FOR SELECT UPPER('x') FROM Orders WHERE OrderID = 1"))
        Assert.Empty(CheckCode(Form, Form.ChkboxRules))
        Dim Found = Findings(Form)
        For Each Finding In {"Line:0    Found ""select * """, "Line:0    Found ""not in""", "Line:1    Found ""UPPER"" function",
                             "Line:1    Found ""LIKE with leading wildcard %""", "Line:2    Found ""YEAR"" function",
                             "Line:2    Found ""ISNULL"" function", "Line:3    Found a non-updatable CURSOR with no hints"}
            Assert.Contains(Finding, Found)
        Next
        ' YEAR() in the select list, UPPER() of a literal and a cursor with hints are not findings.
        Assert.Equal(7, Found.Split({"Line:"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub CheckPermissionsReportsEachLineAndMarksItPink()
        Dim Form = ConnectedForm(Code(
            "GRANT SELECT ON Orders TO public",
            "SELECT Name FROM Customers WHERE CustomerID = 1",
            "DENY DELETE ON Orders TO guest",
            "SELECT * FROM OPENROWSET('SQLNCLI', 'Server=x;', 'SELECT 1') AS r",
            "EXEC master..xp_cmdshell 'dir'"))
        Assert.Empty(CheckCode(Form, Form.ChkBoxPermissions))
        Dim Found = Findings(Form)
        Assert.Contains("Line:0  Found ""grant "" in the code, This will alter permissions", Found)
        Assert.Contains("Line:2    Found ""DENY "" in the code", Found)
        Assert.Contains("Line:3    Found ""openrowset "" in the code, This instruction is frequently used in cyber attacks", Found)
        Assert.Contains("Line:4    Found ""xp_cmdshell "" in the code", Found)
        Assert.DoesNotContain("Line:1", Found)
        Assert.Contains("EXEC master..xp_cmdshell", Form.RichTextBox1.SelectedText)
        Assert.Equal(Color.Pink, Form.RichTextBox1.SelectionBackColor)
    End Sub

    <Fact>
    Public Sub CheckUpdatesReportsEachLineAndMarksItYellow()
        Dim Form = ConnectedForm(Code(
            "INSERT INTO Orders VALUES (14, 1, '2013-04-01', 5, 'OPEN')",
            "UPDATE Orders SET Status = 'SHIPPED' WHERE OrderID = 14",
            "SELECT OrderID FROM Orders WHERE OrderID = 14",
            "DELETE FROM Orders WHERE OrderID = 14"))
        Assert.Empty(CheckCode(Form, Form.ChkBoxUpdates))
        Dim Found = Findings(Form)
        Assert.Contains("Line:0  Found ""INSERT "" in the code.", Found)
        Assert.Contains("Line:1    Found ""UPDATE "" in the code.", Found)
        Assert.Contains("Line:3    Found ""DELETE "" in the code.", Found)
        Assert.DoesNotContain("Line:2", Found)
        Assert.Contains("DELETE FROM Orders", Form.RichTextBox1.SelectedText)
        Assert.Equal(Color.Yellow, Form.RichTextBox1.SelectionBackColor)
    End Sub

    <Fact>
    Public Sub ASecondRunOnOtherCodeHighlightsItsOwnLine()
        Dim Form = ConnectedForm(Code("a", "b", "GRANT SELECT ON Orders TO u", "c"))
        Assert.Empty(CheckCode(Form, Form.ChkBoxPermissions))
        Form.RichTextBox1.Text = Code("SELECT Name FROM Customers WHERE City = 'York' AND Region = 'YK'", "SELECT 1", "SELECT 2",
                                      "SELECT 3", "SELECT 4", "DENY SELECT ON Orders TO u", "c")
        Assert.Empty(CheckCode(Form, Form.ChkBoxPermissions))
        Assert.StartsWith("Line:5    Found ""DENY """, Findings(Form))
        Assert.Contains("DENY SELECT ON Orders TO u", Form.RichTextBox1.SelectedText)
    End Sub

End Class
