Imports System.IO

''' <summary>
''' Asks for the key and keeps it as the Key1= line of the settings file. The key is checked on
''' the next start.
''' </summary>
Public Class Validate_Form
    Inherits System.Windows.Forms.Form

    Friend WithEvents LblKey As New Label
    Friend WithEvents TxtKey As New TextBox
    Friend WithEvents CmdSaveKey As New Button

    Public Sub New()
        LblKey.Text = "Please enter your WELVATO Query Analytics key:"
        LblKey.SetBounds(12, 12, 360, 20)
        TxtKey.SetBounds(12, 36, 360, 20)
        CmdSaveKey.Text = "Save Key"
        CmdSaveKey.SetBounds(297, 66, 75, 23)
        Controls.AddRange(New Control() {LblKey, TxtKey, CmdSaveKey})
        AcceptButton = CmdSaveKey
        ClientSize = New System.Drawing.Size(384, 101)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Text = "WELVATO Query Analytics Key"
    End Sub

    ''' <summary>
    ''' Writes Key1 first and keeps every other line, the [SERVERS] section last.
    ''' </summary>
    Private Sub CmdSaveKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSaveKey.Click
        Dim Settings As New List(Of String)
        Dim Servers As New List(Of String)
        If File.Exists(g_strINIFilePath) Then
            For Each Line As String In File.ReadAllLines(g_strINIFilePath)
                If Line.StartsWith("[SERVERS]") Then Servers.Add(Line) : Continue For
                If Servers.Count > 0 Then
                    Servers.Add(Line)
                ElseIf Not Line.StartsWith("Key1") Then
                    Settings.Add(Line)
                End If
            Next
        End If
        If Servers.Count = 0 Then Servers.Add("[SERVERS]")
        Settings.Insert(0, "Key1=" & TxtKey.Text)
        Settings.AddRange(Servers)
        File.WriteAllLines(g_strINIFilePath, Settings)
        Close()
    End Sub

End Class
