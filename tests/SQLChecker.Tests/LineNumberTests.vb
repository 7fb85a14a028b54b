''' <summary>
''' Checks that a key-up or a mouse-down in the code box writes the caret's zero-based line into the
''' line-number box.
''' </summary>
Public Class LineNumberTests

    <Fact>
    Public Sub ClickOrKeyInTheCodeBoxShowsItsZeroBasedLine()
        Dim Form = NewForm("[SERVERS]")
        Dim Code = Form.RichTextBox1
        ' Under Mono the box lays out its text only once it has a handle.
        Dim Handle = Code.Handle
        Code.Text = "select a" & vbLf & "from t" & vbLf & "where a = 1"

        Code.SelectionStart = Code.Text.IndexOf("where")
        Raise(Code, "OnKeyUp", New KeyEventArgs(Keys.Down))
        Assert.Equal("2", Form.TxtLineNumber.Text)

        Dim OnFrom = Code.GetPositionFromCharIndex(Code.Text.IndexOf("from") + 1)
        ' The click point comes from the position of a character in "from", moved two pixels down,
        ' so it lands inside that line's text.
        Raise(Code, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, OnFrom.X, OnFrom.Y + 2, 0))
        Assert.Equal("1", Form.TxtLineNumber.Text)
    End Sub

End Class
