''' <summary>
''' Raises single control events on a fresh form and checks the state each handler leaves behind:
''' code text and highlights, grid sizes and stacking, whether Connect is enabled, and the help
''' text.
''' </summary>
Public Class HandlerTests

    <Fact>
    Public Sub ClearErrorsEmptiesTheMessagesAndTakesOffTheHighlights()
        Dim Form = NewForm("[SERVERS]")
        Dim Code = Form.RichTextBox1
        Code.Text = "select *" & vbLf & "from t"
        ' Yellow on "select *" mimics a finding's highlight, so the test can see Clear Errors take
        ' it off.
        Code.Select(0, 8)
        Code.SelectionBackColor = Color.Yellow
        Form.RichTextBox2.Text = "Line:0  Found ""select * "" in the code"

        Click(Form.CmdClearErrors)

        Assert.Equal("", Form.RichTextBox2.Text)
        ' One character inside the formerly yellow span is enough to show that its background was
        ' reset.
        Code.Select(2, 1)
        Assert.NotEqual(Color.Yellow, Code.SelectionBackColor)
    End Sub

    <Fact>
    Public Sub AGridGrowsOnHoverAndTheOneGrownBeforeGoesBack()
        Dim Form = NewForm("[SERVERS]")
        Raise(Form.DG_Variables, "OnMouseEnter", EventArgs.Empty)
        Assert.Equal(New Size(459, 200), Form.DG_Variables.Size)
        ' Child index 0 puts the grown grid in front of its neighbours.
        Assert.Equal(0, Form.Controls.GetChildIndex(Form.DG_Variables))

        Raise(Form.DG_Relations, "OnMouseEnter", EventArgs.Empty)
        ' Hovering a second grid shrinks the first back to 110 high. The second grid moves up 90
        ' pixels, from 469 to 379, so that its new height of 200 ends at 579, where the 110-high
        ' grid ended.
        Assert.Equal(New Size(459, 110), Form.DG_Variables.Size)
        Assert.Equal(379, Form.DG_Relations.Top)
        Assert.Equal(New Size(459, 200), Form.DG_Relations.Size)

        Raise(Form.RichTextBox2, "OnMouseEnter", EventArgs.Empty)
        Assert.Equal(469, Form.DG_Relations.Top)
        Assert.Equal(New Size(459, 110), Form.DG_Relations.Size)
    End Sub

    <Fact>
    Public Sub ConnectFollowsTheServerBox()
        Dim Form = NewForm("[SERVERS]", "alpha")
        ' Disabling Connect first shows that typing a name is what enables it again.
        Form.CmdConnect.Enabled = False
        Form.CboServer.Text = "beta"
        Assert.True(Form.CmdConnect.Enabled)
        Form.CboServer.Text = ""
        Assert.False(Form.CmdConnect.Enabled)
        Form.CboServer.Items.Add("alpha")
        ' Picking an item from the list, and not only typing, also enables Connect.
        Form.CboServer.SelectedIndex = 0
        Assert.True(Form.CmdConnect.Enabled)
    End Sub

    <Fact>
    Public Sub HelpTellsHowToUseTheChecker()
        Dim Form = NewForm("[SERVERS]")
        Dim Boxes = AnswerBoxes(Sub() Click(Form.HelpToolStripMenuItem))
        Assert.Contains("Connect to Server", Assert.Single(Boxes))
        Assert.Contains("Clear Errors", Boxes(0))
    End Sub

End Class
