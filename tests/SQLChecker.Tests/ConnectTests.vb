Public Class ConnectTests

    <Fact>
    Public Sub ConnectListsTheServersDatabases()
        Dim Form = NewForm("[SERVERS]")
        Form.CboServer.Text = StandIn
        Assert.Empty(AnswerBoxes(Sub() Click(Form.CmdConnect)))
        ' An empty box list means Connect showed no message. The names come back in
        ' case-insensitive order, with master placed between the two sample databases.
        Assert.Equal({"Inventory", "master", "Sales"}, Form.CboDatabase.Items.Cast(Of String).ToArray())
        Assert.True(Form.CboDatabase.Enabled)
    End Sub

    <Fact>
    Public Sub ConnectToAServerThatAnswersNowhereShowsTheErrorBox()
        Dim Form = NewForm("[SERVERS]")
        Form.CboServer.Text = "localhost,1"
        Dim Boxes = AnswerBoxes(Sub() Click(Form.CmdConnect))
        Assert.Contains("There was a problem connecting to the server", Assert.Single(Boxes))
        Assert.Empty(Form.CboDatabase.Items)
    End Sub

End Class
