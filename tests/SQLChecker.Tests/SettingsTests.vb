Imports System.IO

''' <summary>
''' Drives the settings file through the server buttons and the key form, reading the file back line
''' by line after each click.
''' </summary>
Public Class SettingsTests

    Private Shared Function Servers(ByVal form As QueryAnalytics) As String()
        Return form.CboServer.Items.Cast(Of String).ToArray()
    End Function

    <Fact>
    Public Sub AddServerAppendsTheNameAndReloadsTheList()
        Dim Form = NewForm("Key1=abc", "[SERVERS]", "alpha")
        Form.CboServer.Text = "beta"
        Click(Form.cmdAddServer)
        ' The new name goes at the end of the file, and the list shows only the names under
        ' [SERVERS].
        Assert.Equal({"Key1=abc", "[SERVERS]", "alpha", "beta"}, File.ReadAllLines(g_strINIFilePath))
        Assert.Equal({"alpha", "beta"}, Servers(Form))
    End Sub

    <Fact>
    Public Sub AddServerWithNoNameWritesNothing()
        Dim Form = NewForm("Key1=abc", "[SERVERS]", "alpha")
        Form.CboServer.Text = ""
        Click(Form.cmdAddServer)
        Assert.Equal({"Key1=abc", "[SERVERS]", "alpha"}, File.ReadAllLines(g_strINIFilePath))
        ' The form was never loaded, so an empty list shows that the click did not reload it.
        Assert.Empty(Servers(Form))
    End Sub

    <Fact>
    Public Sub DropServerRemovesEveryLineOfThatName()
        Dim Form = NewForm("Key1=abc", "[SERVERS]", "alpha", "beta", "alpha")
        Form.CboServer.Text = "alpha"
        Click(Form.CmdDropServer)
        ' Every alpha line is removed and the file gains a blank last line.
        Assert.Equal({"Key1=abc", "[SERVERS]", "beta", ""}, File.ReadAllLines(g_strINIFilePath))
        Assert.Equal({"beta"}, Servers(Form))
        Assert.Equal("", Form.CboServer.Text)

        Dim Many = Enumerable.Range(1, 150).Select(Function(i) "server" & i).ToArray()
        File.WriteAllLines(g_strINIFilePath, {"Key1=abc", "[SERVERS]"}.Concat(Many))
        Form.CboServer.Text = "server7"
        Click(Form.CmdDropServer)
        ' With 150 names in the file, dropping one still reloads the other 149.
        Assert.Equal(149, Servers(Form).Length)
        Assert.DoesNotContain("server7", Servers(Form))
    End Sub

    <Fact>
    Public Sub KeyFormKeepsTheKeyFirstAndTheServersLast()
        NewForm("Other=1", "Key1=old", "[SERVERS]", "alpha")
        Dim KeyForm As New Validate_Form
        KeyForm.TxtKey.Text = "NEWKEY"
        Click(KeyForm.CmdSaveKey)
        ' Key1 moves to the top with its new value. Other settings follow it, and [SERVERS] stays
        ' last.
        Assert.Equal({"Key1=NEWKEY", "Other=1", "[SERVERS]", "alpha"}, File.ReadAllLines(g_strINIFilePath))

        File.Delete(g_strINIFilePath)
        Click(KeyForm.CmdSaveKey)
        ' With no file at all, saving writes only the key and an empty [SERVERS] header.
        Assert.Equal({"Key1=NEWKEY", "[SERVERS]"}, File.ReadAllLines(g_strINIFilePath))
    End Sub

End Class
