Partial Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Style1 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style2 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style3 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style4 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style5 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style6 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style7 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style8 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QueryAnalytics))
        Dim Style9 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style10 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style11 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style12 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style13 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style14 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style15 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style16 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style17 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style18 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style19 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style20 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style21 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style22 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style23 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style24 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style25 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style26 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style27 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style28 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style29 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style30 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style31 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style32 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style33 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style34 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style35 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style36 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style37 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style38 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style39 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style40 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style41 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style42 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style43 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style44 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style45 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style46 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style47 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style48 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style49 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style50 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style51 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style52 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style53 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style54 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style55 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style56 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style57 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style58 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style59 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style60 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style61 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style62 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style63 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style64 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style65 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox
        Me.CmdQAAll = New System.Windows.Forms.Button
        Me.CmdConnect = New System.Windows.Forms.Button
        Me.CboDatabase = New System.Windows.Forms.ComboBox
        Me.TxtLineNumber = New System.Windows.Forms.TextBox
        Me.LblStatus = New System.Windows.Forms.Label
        Me.DG_TableNames = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.DG_Indexes = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.DG_Columns = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.DG_Variables = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.DG_Relations = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ChkboxRules = New System.Windows.Forms.CheckBox
        Me.ChkBoxPermissions = New System.Windows.Forms.CheckBox
        Me.ChkboxRelations = New System.Windows.Forms.CheckBox
        Me.ChkBoxScans = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChkBoxUpdates = New System.Windows.Forms.CheckBox
        Me.CmdClearErrors = New System.Windows.Forms.Button
        Me.cmdAddServer = New System.Windows.Forms.Button
        Me.CmdDropServer = New System.Windows.Forms.Button
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CboServer = New System.Windows.Forms.ComboBox
        CType(Me.DG_TableNames, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG_Indexes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG_Columns, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG_Variables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG_Relations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.Location = New System.Drawing.Point(8, 106)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(672, 308)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        Me.RichTextBox1.WordWrap = False
        '
        'RichTextBox2
        '
        Me.RichTextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox2.Location = New System.Drawing.Point(8, 420)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.Size = New System.Drawing.Size(672, 160)
        Me.RichTextBox2.TabIndex = 1
        Me.RichTextBox2.Text = ""
        '
        'CmdQAAll
        '
        Me.CmdQAAll.Location = New System.Drawing.Point(547, 18)
        Me.CmdQAAll.Name = "CmdQAAll"
        Me.CmdQAAll.Size = New System.Drawing.Size(132, 33)
        Me.CmdQAAll.TabIndex = 2
        Me.CmdQAAll.Text = "Check Code"
        Me.ToolTip1.SetToolTip(Me.CmdQAAll, "Execute Code Checker: Note large queries (> 250 lines) may take a long time. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This is due to the parsing that has to" & _
                " be completed internally to make the code " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "readable for syntax checking.  ")
        Me.CmdQAAll.UseVisualStyleBackColor = True
        '
        'CmdConnect
        '
        Me.CmdConnect.Location = New System.Drawing.Point(210, 23)
        Me.CmdConnect.Name = "CmdConnect"
        Me.CmdConnect.Size = New System.Drawing.Size(132, 23)
        Me.CmdConnect.TabIndex = 4
        Me.CmdConnect.Text = "Connect to Server"
        Me.ToolTip1.SetToolTip(Me.CmdConnect, "Create a connection to a server and database.")
        Me.CmdConnect.UseVisualStyleBackColor = True
        '
        'CboDatabase
        '
        Me.CboDatabase.Enabled = False
        Me.CboDatabase.FormattingEnabled = True
        Me.CboDatabase.Location = New System.Drawing.Point(408, 25)
        Me.CboDatabase.Name = "CboDatabase"
        Me.CboDatabase.Size = New System.Drawing.Size(132, 21)
        Me.CboDatabase.TabIndex = 5
        '
        'TxtLineNumber
        '
        Me.TxtLineNumber.Location = New System.Drawing.Point(589, 80)
        Me.TxtLineNumber.Name = "TxtLineNumber"
        Me.TxtLineNumber.Size = New System.Drawing.Size(90, 20)
        Me.TxtLineNumber.TabIndex = 6
        '
        'LblStatus
        '
        Me.LblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(243, 592)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(380, 13)
        Me.LblStatus.TabIndex = 7
        Me.LblStatus.Text = "Please enter a server name to get started, connect, then select your database. "
        '
        'DG_TableNames
        '
        Me.DG_TableNames.AllowUpdate = False
        Me.DG_TableNames.AlternatingRows = True
        Me.DG_TableNames.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DG_TableNames.BackColor = System.Drawing.SystemColors.Control
        Me.DG_TableNames.Caption = "Table Names"
        Me.DG_TableNames.CaptionHeight = 17
        Me.DG_TableNames.CaptionStyle = Style1
        Me.DG_TableNames.CollapseColor = System.Drawing.Color.Black
        Me.DG_TableNames.EditorStyle = Style2
        Me.DG_TableNames.EvenRowStyle = Style3
        Me.DG_TableNames.ExpandColor = System.Drawing.Color.Black
        Me.DG_TableNames.FilterBarStyle = Style4
        Me.DG_TableNames.FooterStyle = Style5
        Me.DG_TableNames.GroupByCaption = "Drag a column header here to group by that column"
        Me.DG_TableNames.GroupStyle = Style6
        Me.DG_TableNames.HeadingStyle = Style7
        Me.DG_TableNames.HighLightRowStyle = Style8
        Me.DG_TableNames.Images.Add(CType(resources.GetObject("DG_TableNames.Images"), System.Drawing.Image))
        Me.DG_TableNames.InactiveStyle = Style9
        Me.DG_TableNames.Location = New System.Drawing.Point(686, 5)
        Me.DG_TableNames.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.DG_TableNames.Name = "DG_TableNames"
        Me.DG_TableNames.OddRowStyle = Style10
        Me.DG_TableNames.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.DG_TableNames.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.DG_TableNames.PreviewInfo.ZoomFactor = 75
        Me.DG_TableNames.PrintInfo.PageSettings = CType(resources.GetObject("DG_TableNames.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.DG_TableNames.PrintInfo.ShowOptionsDialog = False
        Me.DG_TableNames.RecordSelectorStyle = Style11
        Me.DG_TableNames.RecordSelectorWidth = 17
        Me.DG_TableNames.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.DG_TableNames.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.[Single]
        Me.DG_TableNames.RowHeight = 15
        Me.DG_TableNames.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.DG_TableNames.SelectedStyle = Style12
        Me.DG_TableNames.Size = New System.Drawing.Size(459, 110)
        Me.DG_TableNames.Style = Style13
        Me.DG_TableNames.TabIndex = 8
        Me.DG_TableNames.Text = "C1TrueDBGrid1"
        Me.DG_TableNames.PropBag = resources.GetString("DG_TableNames.PropBag")
        '
        'DG_Indexes
        '
        Me.DG_Indexes.AllowUpdate = False
        Me.DG_Indexes.AlternatingRows = True
        Me.DG_Indexes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DG_Indexes.Caption = "Available Indexes Found"
        Me.DG_Indexes.CaptionHeight = 17
        Me.DG_Indexes.CaptionStyle = Style14
        Me.DG_Indexes.CollapseColor = System.Drawing.Color.Black
        Me.DG_Indexes.EditorStyle = Style15
        Me.DG_Indexes.EvenRowStyle = Style16
        Me.DG_Indexes.ExpandColor = System.Drawing.Color.Black
        Me.DG_Indexes.FilterBarStyle = Style17
        Me.DG_Indexes.FooterStyle = Style18
        Me.DG_Indexes.GroupByCaption = "Drag a column header here to group by that column"
        Me.DG_Indexes.GroupStyle = Style19
        Me.DG_Indexes.HeadingStyle = Style20
        Me.DG_Indexes.HighLightRowStyle = Style21
        Me.DG_Indexes.Images.Add(CType(resources.GetObject("DG_Indexes.Images"), System.Drawing.Image))
        Me.DG_Indexes.InactiveStyle = Style22
        Me.DG_Indexes.Location = New System.Drawing.Point(686, 121)
        Me.DG_Indexes.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.DG_Indexes.Name = "DG_Indexes"
        Me.DG_Indexes.OddRowStyle = Style23
        Me.DG_Indexes.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.DG_Indexes.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.DG_Indexes.PreviewInfo.ZoomFactor = 75
        Me.DG_Indexes.PrintInfo.PageSettings = CType(resources.GetObject("DG_Indexes.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.DG_Indexes.PrintInfo.ShowOptionsDialog = False
        Me.DG_Indexes.RecordSelectorStyle = Style24
        Me.DG_Indexes.RecordSelectorWidth = 17
        Me.DG_Indexes.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.DG_Indexes.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.[Single]
        Me.DG_Indexes.RowHeight = 15
        Me.DG_Indexes.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.DG_Indexes.SelectedStyle = Style25
        Me.DG_Indexes.Size = New System.Drawing.Size(459, 110)
        Me.DG_Indexes.Style = Style26
        Me.DG_Indexes.TabIndex = 9
        Me.DG_Indexes.Text = "C1TrueDBGrid1"
        Me.DG_Indexes.PropBag = resources.GetString("DG_Indexes.PropBag")
        '
        'DG_Columns
        '
        Me.DG_Columns.AllowUpdate = False
        Me.DG_Columns.AlternatingRows = True
        Me.DG_Columns.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DG_Columns.Caption = "Columns"
        Me.DG_Columns.CaptionHeight = 17
        Me.DG_Columns.CaptionStyle = Style27
        Me.DG_Columns.CollapseColor = System.Drawing.Color.Black
        Me.DG_Columns.EditorStyle = Style28
        Me.DG_Columns.EvenRowStyle = Style29
        Me.DG_Columns.ExpandColor = System.Drawing.Color.Black
        Me.DG_Columns.FilterBarStyle = Style30
        Me.DG_Columns.FooterStyle = Style31
        Me.DG_Columns.GroupByCaption = "Drag a column header here to group by that column"
        Me.DG_Columns.GroupStyle = Style32
        Me.DG_Columns.HeadingStyle = Style33
        Me.DG_Columns.HighLightRowStyle = Style34
        Me.DG_Columns.Images.Add(CType(resources.GetObject("DG_Columns.Images"), System.Drawing.Image))
        Me.DG_Columns.InactiveStyle = Style35
        Me.DG_Columns.Location = New System.Drawing.Point(686, 237)
        Me.DG_Columns.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.DG_Columns.Name = "DG_Columns"
        Me.DG_Columns.OddRowStyle = Style36
        Me.DG_Columns.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.DG_Columns.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.DG_Columns.PreviewInfo.ZoomFactor = 75
        Me.DG_Columns.PrintInfo.PageSettings = CType(resources.GetObject("DG_Columns.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.DG_Columns.PrintInfo.ShowOptionsDialog = False
        Me.DG_Columns.RecordSelectorStyle = Style37
        Me.DG_Columns.RecordSelectorWidth = 17
        Me.DG_Columns.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.DG_Columns.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.[Single]
        Me.DG_Columns.RowHeight = 15
        Me.DG_Columns.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.DG_Columns.SelectedStyle = Style38
        Me.DG_Columns.Size = New System.Drawing.Size(459, 110)
        Me.DG_Columns.Style = Style39
        Me.DG_Columns.TabIndex = 10
        Me.DG_Columns.Text = "C1TrueDBGrid1"
        Me.DG_Columns.PropBag = resources.GetString("DG_Columns.PropBag")
        '
        'DG_Variables
        '
        Me.DG_Variables.AllowUpdate = False
        Me.DG_Variables.AlternatingRows = True
        Me.DG_Variables.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DG_Variables.Caption = "Variables"
        Me.DG_Variables.CaptionHeight = 17
        Me.DG_Variables.CaptionStyle = Style40
        Me.DG_Variables.CollapseColor = System.Drawing.Color.Black
        Me.DG_Variables.EditorStyle = Style41
        Me.DG_Variables.EvenRowStyle = Style42
        Me.DG_Variables.ExpandColor = System.Drawing.Color.Black
        Me.DG_Variables.FilterBarStyle = Style43
        Me.DG_Variables.FooterStyle = Style44
        Me.DG_Variables.GroupByCaption = "Drag a column header here to group by that column"
        Me.DG_Variables.GroupStyle = Style45
        Me.DG_Variables.HeadingStyle = Style46
        Me.DG_Variables.HighLightRowStyle = Style47
        Me.DG_Variables.Images.Add(CType(resources.GetObject("DG_Variables.Images"), System.Drawing.Image))
        Me.DG_Variables.InactiveStyle = Style48
        Me.DG_Variables.Location = New System.Drawing.Point(686, 353)
        Me.DG_Variables.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.DG_Variables.Name = "DG_Variables"
        Me.DG_Variables.OddRowStyle = Style49
        Me.DG_Variables.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.DG_Variables.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.DG_Variables.PreviewInfo.ZoomFactor = 75
        Me.DG_Variables.PrintInfo.PageSettings = CType(resources.GetObject("DG_Variables.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.DG_Variables.PrintInfo.ShowOptionsDialog = False
        Me.DG_Variables.RecordSelectorStyle = Style50
        Me.DG_Variables.RecordSelectorWidth = 17
        Me.DG_Variables.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.DG_Variables.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.[Single]
        Me.DG_Variables.RowHeight = 15
        Me.DG_Variables.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.DG_Variables.SelectedStyle = Style51
        Me.DG_Variables.Size = New System.Drawing.Size(459, 110)
        Me.DG_Variables.Style = Style52
        Me.DG_Variables.TabIndex = 11
        Me.DG_Variables.Text = "C1TrueDBGrid1"
        Me.DG_Variables.PropBag = resources.GetString("DG_Variables.PropBag")
        '
        'DG_Relations
        '
        Me.DG_Relations.AllowUpdate = False
        Me.DG_Relations.AlternatingRows = True
        Me.DG_Relations.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DG_Relations.Caption = "Relations"
        Me.DG_Relations.CaptionHeight = 17
        Me.DG_Relations.CaptionStyle = Style53
        Me.DG_Relations.CollapseColor = System.Drawing.Color.Black
        Me.DG_Relations.EditorStyle = Style54
        Me.DG_Relations.EvenRowStyle = Style55
        Me.DG_Relations.ExpandColor = System.Drawing.Color.Black
        Me.DG_Relations.FilterBarStyle = Style56
        Me.DG_Relations.FooterStyle = Style57
        Me.DG_Relations.GroupByCaption = "Drag a column header here to group by that column"
        Me.DG_Relations.GroupStyle = Style58
        Me.DG_Relations.HeadingStyle = Style59
        Me.DG_Relations.HighLightRowStyle = Style60
        Me.DG_Relations.Images.Add(CType(resources.GetObject("DG_Relations.Images"), System.Drawing.Image))
        Me.DG_Relations.InactiveStyle = Style61
        Me.DG_Relations.Location = New System.Drawing.Point(686, 469)
        Me.DG_Relations.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.DG_Relations.Name = "DG_Relations"
        Me.DG_Relations.OddRowStyle = Style62
        Me.DG_Relations.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.DG_Relations.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.DG_Relations.PreviewInfo.ZoomFactor = 75
        Me.DG_Relations.PrintInfo.PageSettings = CType(resources.GetObject("DG_Relations.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.DG_Relations.PrintInfo.ShowOptionsDialog = False
        Me.DG_Relations.RecordSelectorStyle = Style63
        Me.DG_Relations.RecordSelectorWidth = 17
        Me.DG_Relations.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.DG_Relations.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.[Single]
        Me.DG_Relations.RowHeight = 15
        Me.DG_Relations.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.DG_Relations.SelectedStyle = Style64
        Me.DG_Relations.Size = New System.Drawing.Size(459, 110)
        Me.DG_Relations.Style = Style65
        Me.DG_Relations.TabIndex = 12
        Me.DG_Relations.Text = "C1TrueDBGrid1"
        Me.DG_Relations.PropBag = resources.GetString("DG_Relations.PropBag")
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 586)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(229, 23)
        Me.ProgressBar1.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Server"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(349, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Database"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(516, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Line Number"
        '
        'ChkboxRules
        '
        Me.ChkboxRules.AutoSize = True
        Me.ChkboxRules.Checked = True
        Me.ChkboxRules.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkboxRules.Location = New System.Drawing.Point(427, 58)
        Me.ChkboxRules.Name = "ChkboxRules"
        Me.ChkboxRules.Size = New System.Drawing.Size(87, 17)
        Me.ChkboxRules.TabIndex = 17
        Me.ChkboxRules.Text = "Check Rules"
        Me.ToolTip1.SetToolTip(Me.ChkboxRules, "Check Rules: Does a syntax check and looks for some of " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the most common mistakes developers make. ")
        Me.ChkboxRules.UseVisualStyleBackColor = True
        '
        'ChkBoxPermissions
        '
        Me.ChkBoxPermissions.AutoSize = True
        Me.ChkBoxPermissions.Checked = True
        Me.ChkBoxPermissions.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkBoxPermissions.Location = New System.Drawing.Point(210, 79)
        Me.ChkBoxPermissions.Name = "ChkBoxPermissions"
        Me.ChkBoxPermissions.Size = New System.Drawing.Size(115, 17)
        Me.ChkBoxPermissions.TabIndex = 18
        Me.ChkBoxPermissions.Text = "Check Permissions"
        Me.ToolTip1.SetToolTip(Me.ChkBoxPermissions, "Check Permissions: Will scan the code for lines that may " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "alter permission on the server or database. ")
        Me.ChkBoxPermissions.UseVisualStyleBackColor = True
        '
        'ChkboxRelations
        '
        Me.ChkboxRelations.AutoSize = True
        Me.ChkboxRelations.Checked = True
        Me.ChkboxRelations.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkboxRelations.Location = New System.Drawing.Point(210, 58)
        Me.ChkboxRelations.Name = "ChkboxRelations"
        Me.ChkboxRelations.Size = New System.Drawing.Size(104, 17)
        Me.ChkboxRelations.TabIndex = 19
        Me.ChkboxRelations.Text = "Check Relations"
        Me.ToolTip1.SetToolTip(Me.ChkboxRelations, "Check Relations: Will atempt to extract all the relational " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "comparisons from the code, and determine if the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "datatypes match, and that indexes" & _
                " are available. ")
        Me.ChkboxRelations.UseVisualStyleBackColor = True
        '
        'ChkBoxScans
        '
        Me.ChkBoxScans.AutoSize = True
        Me.ChkBoxScans.Checked = True
        Me.ChkBoxScans.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkBoxScans.Location = New System.Drawing.Point(331, 58)
        Me.ChkBoxScans.Name = "ChkBoxScans"
        Me.ChkBoxScans.Size = New System.Drawing.Size(90, 17)
        Me.ChkBoxScans.TabIndex = 20
        Me.ChkBoxScans.Text = "Check Scans"
        Me.ToolTip1.SetToolTip(Me.ChkBoxScans, resources.GetString("ChkBoxScans.ToolTip"))
        Me.ChkBoxScans.UseVisualStyleBackColor = True
        '
        'ChkBoxUpdates
        '
        Me.ChkBoxUpdates.AutoSize = True
        Me.ChkBoxUpdates.Location = New System.Drawing.Point(331, 79)
        Me.ChkBoxUpdates.Name = "ChkBoxUpdates"
        Me.ChkBoxUpdates.Size = New System.Drawing.Size(100, 17)
        Me.ChkBoxUpdates.TabIndex = 21
        Me.ChkBoxUpdates.Text = "Check Updates"
        Me.ToolTip1.SetToolTip(Me.ChkBoxUpdates, "Check Updates: Check the code for instructions that may alter" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "data. Use this check when deployi" & _
                "ng to databases that shoudl not" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be updated like replication servers. ")
        Me.ChkBoxUpdates.UseVisualStyleBackColor = True
        '
        'CmdClearErrors
        '
        Me.CmdClearErrors.Location = New System.Drawing.Point(51, 75)
        Me.CmdClearErrors.Name = "CmdClearErrors"
        Me.CmdClearErrors.Size = New System.Drawing.Size(153, 23)
        Me.CmdClearErrors.TabIndex = 22
        Me.CmdClearErrors.Text = "Clear Errors"
        Me.ToolTip1.SetToolTip(Me.CmdClearErrors, "Clear all messages and high lighted rows. ")
        Me.CmdClearErrors.UseVisualStyleBackColor = True
        '
        'cmdAddServer
        '
        Me.cmdAddServer.Location = New System.Drawing.Point(50, 50)
        Me.cmdAddServer.Name = "cmdAddServer"
        Me.cmdAddServer.Size = New System.Drawing.Size(73, 23)
        Me.cmdAddServer.TabIndex = 25
        Me.cmdAddServer.Text = "Add Server"
        Me.ToolTip1.SetToolTip(Me.cmdAddServer, "Add the currently listed server to the drop down list.")
        Me.cmdAddServer.UseVisualStyleBackColor = True
        '
        'CmdDropServer
        '
        Me.CmdDropServer.Location = New System.Drawing.Point(129, 50)
        Me.CmdDropServer.Name = "CmdDropServer"
        Me.CmdDropServer.Size = New System.Drawing.Size(75, 23)
        Me.CmdDropServer.TabIndex = 26
        Me.CmdDropServer.Text = "Drop Server"
        Me.ToolTip1.SetToolTip(Me.CmdDropServer, "Drop the currently listed server from the drop down list.")
        Me.CmdDropServer.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.MaximumSize = New System.Drawing.Size(200, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(200, 24)
        Me.MenuStrip1.TabIndex = 23
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'CboServer
        '
        Me.CboServer.AllowDrop = True
        Me.CboServer.CausesValidation = False
        Me.CboServer.FormattingEnabled = True
        Me.CboServer.Location = New System.Drawing.Point(51, 25)
        Me.CboServer.Name = "CboServer"
        Me.CboServer.Size = New System.Drawing.Size(153, 21)
        Me.CboServer.TabIndex = 24
        '
        'QueryAnalytics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1157, 621)
        Me.Controls.Add(Me.CmdDropServer)
        Me.Controls.Add(Me.cmdAddServer)
        Me.Controls.Add(Me.CboServer)
        Me.Controls.Add(Me.CmdClearErrors)
        Me.Controls.Add(Me.ChkBoxUpdates)
        Me.Controls.Add(Me.ChkBoxScans)
        Me.Controls.Add(Me.ChkboxRelations)
        Me.Controls.Add(Me.ChkBoxPermissions)
        Me.Controls.Add(Me.ChkboxRules)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.DG_Relations)
        Me.Controls.Add(Me.DG_Variables)
        Me.Controls.Add(Me.DG_Columns)
        Me.Controls.Add(Me.DG_Indexes)
        Me.Controls.Add(Me.DG_TableNames)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.TxtLineNumber)
        Me.Controls.Add(Me.CboDatabase)
        Me.Controls.Add(Me.CmdConnect)
        Me.Controls.Add(Me.CmdQAAll)
        Me.Controls.Add(Me.RichTextBox2)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "QueryAnalytics"
        Me.Text = "WELVATO Query Analytics"
        CType(Me.DG_TableNames, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG_Indexes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG_Columns, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG_Variables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG_Relations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
