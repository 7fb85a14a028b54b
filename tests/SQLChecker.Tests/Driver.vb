Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the form as a user would, without Load: the settings path is set as Load sets it, and
''' the controls' own events are raised.
''' </summary>
Module Driver

    ' The SQL Server stand-in that tests/run starts, with its sample catalog.
    Public Const StandIn As String = "localhost,14330"

    ''' <summary>A new form whose settings file is a fresh one holding these lines.</summary>
    Function NewForm(ParamArray settings As String()) As QueryAnalytics
        g_strINIFilePath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".INI")
        File.WriteAllLines(g_strINIFilePath, settings)
        Return New QueryAnalytics
    End Function

    ''' <summary>Raises a control's event through its protected On... method.</summary>
    Sub Raise(ByVal control As Object, ByVal method As String, ByVal e As EventArgs)
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public,
                                    Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    Sub Click(ByVal control As Object)
        Raise(control, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>A form connected to the stand-in, the Sales database picked and this code pasted.</summary>
    Function ConnectedForm(ByVal code As String) As QueryAnalytics
        Dim Form = NewForm("[SERVERS]")
        Form.CboServer.Text = StandIn
        Assert.Empty(AnswerBoxes(Sub() Click(Form.CmdConnect)))
        Form.CboDatabase.Text = "Sales"
        Form.RichTextBox1.Text = code
        Return Form
    End Function

    ''' <summary>Ticks only these checks and presses Check Code; returns the message boxes shown.</summary>
    Function CheckCode(ByVal form As QueryAnalytics, ParamArray checks As CheckBox()) As List(Of String)
        For Each Box In {form.ChkboxRelations, form.ChkBoxScans, form.ChkboxRules, form.ChkBoxPermissions, form.ChkBoxUpdates}
            Box.Checked = checks.Contains(Box)
        Next
        Return AnswerBoxes(Sub() Click(form.CmdQAAll))
    End Function

    ''' <summary>The findings, with line ends as line feeds.</summary>
    Function Findings(ByVal form As QueryAnalytics) As String
        Return form.RichTextBox2.Text.Replace(vbCr, "")
    End Function

    ''' <summary>A grid's rows, each as its values joined by " | ".</summary>
    Function Rows(ByVal grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid) As String()
        Return TableRows(CType(grid.DataSource, DataTable))
    End Function

    Function TableRows(ByVal table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" | ", r.ItemArray)).ToArray()
    End Function

    Function CallPrivate(ByVal form As QueryAnalytics, ByVal name As String, ParamArray args As Object()) As Object
        Return GetType(QueryAnalytics).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(form, args)
    End Function

    Function PrivateField(ByVal form As QueryAnalytics, ByVal name As String) As Object
        Return GetType(QueryAnalytics).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)
    End Function

    Sub SetPrivateField(ByVal form As QueryAnalytics, ByVal name As String, ByVal value As Object)
        GetType(QueryAnalytics).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, value)
    End Sub

    ''' <summary>
    ''' Runs the action and answers each message box that it shows with its default button. Returns
    ''' the texts of the boxes, in order.
    ''' </summary>
    Function AnswerBoxes(ByVal action As Action) As List(Of String)
        Dim Texts As New List(Of String)
        Dim Answerer As New Timer With {.Interval = 50}
        AddHandler Answerer.Tick,
            Sub()
                For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Box.GetType().Name.Contains("MessageBox") AndAlso Box.Visible Then
                        ' Mono's message box keeps its text in this field.
                        Texts.Add(Box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Box).ToString())
                        Box.Close()
                    End If
                Next
            End Sub
        Answerer.Start()
        Try
            action()
        Finally
            Answerer.Dispose()
        End Try
        Return Texts
    End Function

End Module
