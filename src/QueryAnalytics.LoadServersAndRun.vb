' Checks a trial deadline and a machine-bound key stored in an INI file beside the executable,
' keeps the server list held in that same file, and runs the query-checking pipeline. The load
' handler reads the file once for both the key and the server names. The add and drop handlers
' rewrite the file and then call LoadDropDowns to rebuild the combo box from it. Check Code resets
' the shared arrays, counters and DataTables, then calls the analysis steps in a fixed order, each
' gated by its checkbox, with UpdateProgress reporting between them.
Imports System.Management
Imports System.Reflection
Imports System.IO

Partial Public Class QueryAnalytics
    Inherits System.Windows.Forms.Form

    Private Sub DIABSQLCodeCheck_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DropDeadDate = "12/30/2013"
        ' From fourteen days before the deadline onward, only a warning appears. Once the deadline
        ' has passed, the second check shows a message and End stops the whole application.
        If Now() > DropDeadDate.AddDays(-14) Then
            MsgBox("This BETA trial test period will end on 12/30/2013." + Chr(13) + Chr(10) + "Please contact WELVATO support for a new key and upgrading to a registered version.", MsgBoxStyle.OkOnly, "Warning")
        End If

        If Now() > DropDeadDate Then
            MsgBox("We are sorry but your BETA trial period is over." + Chr(13) + Chr(10) + "Please contact WELVATO support for a new key and upgrading to a registered version.", MsgBoxStyle.OkOnly, "Sorry")
            End
        End If

        Dim flgKeyFound As Boolean = False
        'Get the serial number items
        Dim managementClass As New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
        Dim managementClass1 As New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")

        ' Each returned object overwrites the field, so if the query yields several, the last
        ' one's values are kept.
        For Each managementObject As ManagementObject In managementClass.Get()
            m_strSer = managementObject("SerialNumber").ToString
        Next

        For Each managementObject As ManagementObject In managementClass1.Get()
            m_strManufacturer = managementObject("manufacturer").ToString
            m_StrModel = managementObject("model").ToString
            m_strSystemType = managementObject("systemtype").ToString
            m_strNumProcessors = managementObject("NumberofLogicalProcessors").ToString
        Next

        ' The key is a plain concatenation of the five values with no separators, and it must
        ' equal the decrypted Key1 value character for character.
        Me.strUserkey = m_strManufacturer + m_StrModel + m_strSystemType + m_strSer + m_strNumProcessors

        'Control the file structure should be 
        '    Key1=NONSENSEHERE
        'Everything else is ignored but should remain for future use.

        g_strINIFilePath = System.AppDomain.CurrentDomain.BaseDirectory + "WELVATO_Analytics.INI"

        Try
            'Open a reader
            If File.Exists(g_strINIFilePath) Then
                Using r As StreamReader = New StreamReader(g_strINIFilePath)
                    Dim strLine As String
                    Dim strKey1 As String
                    Dim Scrambler As New WELVATOScrambleIT(Decryptpassword)

                    Do
                        strLine = r.ReadLine()
                        If strLine Is Nothing Then Exit Do
                        ' Substring(5) skips the five characters of "Key1=", and the rest is
                        ' decrypted with the scrambler built from Decryptpassword. A line that is
                        ' exactly "Key1" makes Substring(5) throw, which lands in the Catch.
                        If strLine.StartsWith("Key1") AndAlso (strLine.Substring(5) <> "") Then
                            strKey1 = Scrambler.DecryptData(strLine.Substring(5))
                            If strKey1 = strUserkey Then
                                flgKeyFound = True
                            Else
                                r.Close()
                                r.Dispose()
                                MsgBox("You current key is not valid. " + Chr(13) + Chr(10) + _
                                          "You will now be prompted to enter the correct key.", , "Invalid Key")
                                Dim frm As New Validate_Form
                                frm.ShowDialog()
                                Me.Close()
                            End If
                        End If

                        ' Because of the ElseIf, the section header itself is not added, while
                        ' every non-empty line after it is. blnStartServers is not reset here,
                        ' unlike in LoadDropDowns.
                        If strLine.StartsWith("[SERVERS]") Then
                            blnStartServers = True
                        ElseIf blnStartServers = True AndAlso strLine.Length > 0 Then
                            CboServer.Items.Add(strLine.ToString)
                        End If
                    Loop While strLine IsNot Nothing
                    r.Close()
                    ' The flag also stays False when there is no Key1 line or its value is empty,
                    ' so both cases lead to the key prompt too.
                    If flgKeyFound = False Then
                        MsgBox("You current key is not valid. " + Chr(13) + Chr(10) + _
                                  "You will now be prompted to enter the correct key.", , "Invalid Key")
                        Dim frm As New Validate_Form
                        frm.ShowDialog()
                        Me.Close()
                    End If

                End Using
            Else
                MsgBox("Looks like this is your first run. " + Chr(13) + Chr(10) + _
                   "You will now be prompted to enter your password.", , "Invalid Key")
                Dim frm As New Validate_Form
                frm.ShowDialog()
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox("Failure reading the configuration file." + Chr(13) + _
                   Chr(10) + "ERROR: " + ex.Message)
            Me.Close()
        End Try

        ' The title shows the entry assembly's version, as four dot-separated parts.
        Me.Text = "WELVATO Query Analytics Ver:" + Assembly.GetEntryAssembly().GetName.Version.ToString + "   "
        CmdConnect.Enabled = False

    End Sub
    ''' <summary>
    ''' Appends the typed name to the end of the file, so it only reads back as a server while
    ''' [SERVERS] is the last section. LoadDropDowns then reloads the list from disk.
    ''' </summary>
    Private Sub CmdAddserver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddServer.Click

        Dim stwtr As System.IO.StreamWriter

        ' With nothing typed, the handler returns without opening the file.
        If CboServer.Text = "" Then
            Return
        End If

        stwtr = File.AppendText(g_strINIFilePath)

        stwtr.WriteLine(CboServer.Text)
        stwtr.Close()
        stwtr.Dispose()

        LoadDropDowns()


    End Sub
   
    ''' <summary>
    ''' Drops every line anywhere in the file whose full text equals the combo box text, not only
    ''' lines in the server section, then recreates the file from the lines that are left.
    ''' </summary>
    Private Sub CmdDropServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDropServer.Click

        ' One slot for each line of the file, and one more for the copy loop's read past the last
        ' kept line.
        Dim SaveArray(IO.File.ReadAllLines(g_strINIFilePath).Length, 0) As String
        Dim line As String
        Dim loopcount As Integer = 0
        Dim copycount As Integer
        Dim sr As IO.StreamReader = IO.File.OpenText(g_strINIFilePath)

        line = sr.ReadLine
        Do While Not (line Is Nothing)

            If Not (line = CboServer.Text) Then
                SaveArray(loopcount, 0) = line
                loopcount = loopcount + 1
            End If

            line = sr.ReadLine
        Loop
        sr.Close()
        sr.Dispose()

        Dim wtr As IO.StreamWriter
        wtr = File.CreateText(g_strINIFilePath)


        ' Slot loopcount was never filled, and in VB a Nothing string compares equal to "", so the
        ' test skips it along with any blank lines. For example, a five-line file with one match
        ' leaves slots 0 to 3 filled; the loop also visits slot 4 and writes nothing for it.
        For copycount = 0 To loopcount
            If Not SaveArray(copycount, 0) = vbCrLf And Not SaveArray(copycount, 0) = "" Then
                wtr.WriteLine(SaveArray(copycount, 0))
            End If
        Next

        ' Blank lines were dropped above, so the rewritten file always ends with exactly one empty
        ' line.
        wtr.WriteLine()
        wtr.Close()

        wtr.Dispose()
        CboServer.Text = ""

        LoadDropDowns()


    End Sub

    ''' <summary>
    ''' Rebuilds the combo box from the file. It first clears blnStartServers, which the load
    ''' handler also sets, so each call starts outside the server section.
    ''' </summary>
    Private Sub LoadDropDowns()

        Dim line As String

        blnStartServers = False

        CboServer.Items.Clear()

        Dim sr As IO.StreamReader = IO.File.OpenText(g_strINIFilePath)

        line = sr.ReadLine
        Do While Not (line Is Nothing)

            ' The add test runs before the header test, so the [SERVERS] line itself is never
            ' added, only the lines after it.
            If blnStartServers = True Then
                If (line.Length > 0) And Not (line = vbCrLf) Then
                    CboServer.Items.Add(line)
                End If
            End If

            If line.StartsWith("[SERVERS]") Then
                blnStartServers = True
            End If

            line = sr.ReadLine
        Loop
        sr.Close()
        sr.Dispose()

    End Sub

    Private Sub CmdQAAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdQAAll.Click

        'First things first Keep that fucking connection alive!
        Try
            ' Close then Open renews the connection before the run. On failure, nothing has been
            ' reset yet and the button is still enabled, so the user can simply retry.
            cn.Close()
            cn.Open()
        Catch ex As Exception
            MsgBox("There was a problem renewing the connecting to the server. Please try again." + Chr(10) + "ERROR: " + ex.Message, , "ERROR")
            Return
        End Try

        ' UpdateProgress's DoEvents lets clicks through, so Check Code is off until this run ends.
        CmdQAAll.Enabled = False
        ProgressBar1.Value = 0

        RichTextBox2.Clear()
        ' HiLightLineNumber's cached position belongs to the text of the run before.
        PrevLine = 0
        PrevIndex = 0
        ' Every run starts from freshly sized arrays and new tables, and the counters beside them
        ' return to zero, so the analysis steps fill from index 0. The bounds given here are the
        ' fixed capacities for one run.
        ReDim Table_Names_Array(250, 2)

        ReDim Variable_Array(500, 2)
        VariableCnt = 0

        dtv = New DataTable
        dtv.Columns.Add("Variable Name", System.Type.GetType("System.String"))
        dtv.Columns.Add("Variable Type", System.Type.GetType("System.String"))
        dtv.Columns.Add("Line Number", System.Type.GetType("System.Int32"))

        dt = New DataTable
        dt.Columns.Add("TableName", System.Type.GetType("System.String"))
        dt.Columns.Add("Alias", System.Type.GetType("System.String"))
        dt.Columns.Add("Line Number", System.Type.GetType("System.Int32"))

        '' Redim the joined column array
        ReDim Joined_Columns_Array(250, 2)

        dtr = New DataTable
        dtr.Columns.Add("Left Variable", System.Type.GetType("System.String"))
        dtr.Columns.Add("Right Variable", System.Type.GetType("System.String"))
        dtr.Columns.Add("Line Number", System.Type.GetType("System.Int32"))
        RelationCount = 0

        dtx = New DataTable
        dtx.Columns.Add("Table Name", System.Type.GetType("System.String"))
        dtx.Columns.Add("Index Name", System.Type.GetType("System.String"))
        dtx.Columns.Add("Column Name", System.Type.GetType("System.String"))

        ReDim Indexed_Columns_Array(500, 3)
        IdxRecCount = 0
        ' UsedIndexListing and UsedTableListing are both reset to the same starting value on every
        ' run.
        UsedIndexListing = "ZZZ"


        dtc = New DataTable
        dtc.Columns.Add("Table Name", System.Type.GetType("System.String"))
        dtc.Columns.Add("Column Name", System.Type.GetType("System.String"))
        dtc.Columns.Add("Data Type", System.Type.GetType("System.String"))

        ReDim Columns_Array(5000, 3)
        ColRecCount = 0

        UsedTableListing = "ZZZ"

        ReDim TableScan_Array(100, 3)
        ScanCount = 0

        dtTextBox = New DataTable
        dtTextBox.Columns.Add("Line Number", System.Type.GetType("System.Int32"))
        dtTextBox.Columns.Add("Error Text", System.Type.GetType("System.String"))

        UpdateProgress(10, "Cleaning the Code")

        CleanCode()
        ' When NoProcessFlag is True after CleanCode, the run stops here. The button has to be
        ' re-enabled because it was switched off above.
        If NoProcessFlag = True Then
            CmdQAAll.Enabled = True
            Return
        End If
        'Get the temp table columns
        GetTempTableColumns()


        ' Each optional step runs only when its box is ticked, so the bar can jump. For example,
        ' with only scans chosen it goes 10, then 84, then 96.
        If ChkboxRelations.Checked = True Then
            LblStatus.Text = "Splitting Procedures."
            UpdateProgress(15, "Splitting Procedures")
            SplitProcedures()

            UpdateProgress(80, "Comparing Relations")
            CompareRelations()
        End If
        If ChkBoxScans.Checked = True Then
            UpdateProgress(84, "Searching for Table Scans")
            ScanCount = 0
            ScanForTableScans()
        End If

        If ChkboxRules.Checked = True Then
            UpdateProgress(88, "Checking Rules")
            ChkRules()
        End If

        If ChkBoxPermissions.Checked = True Then
            UpdateProgress(90, "Checking Permissions")
            ChkPermissions()
        End If

        If ChkBoxUpdates.Checked = True Then
            UpdateProgress(93, "Checking For Updates")
            ChkForUpdates()
        End If

    
        UpdateProgress(96, "Loading TextData for Display")
        ' The display is loaded whichever steps were chosen, including when none were.
        LoadTextBox2()

        UpdateProgress(100, "Done")
        CmdQAAll.Enabled = True
        LblStatus.Text = "Scroll through the upper text box and look for errors. Place your cursor on a line to get the line number."

        Refresh()

        Return


    End Sub


    ''' <summary>
    ''' Sets the bar and label, then DoEvents processes pending window messages so both repaint
    ''' while the analysis keeps the UI thread busy.
    ''' </summary>
    Private Sub UpdateProgress(ByVal barvalue As Integer, ByVal Label As String)
        ProgressBar1.Value = barvalue
        LblStatus.Text = Label
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
