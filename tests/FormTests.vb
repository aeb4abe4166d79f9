Imports System.IO
Imports <xmlns="http://schemas.microsoft.com/win/2004/08/events/event">

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job of the program, through Form1 as a user drives it.
''' </summary>
Public Class FormTests
    <Fact>
    Public Sub Start_ListsTheEvtxFilesOfTheLogsFolderByName()
        ' Besides the two logs, the folder gets a text file that is not a .evtx log, so the test
        ' also shows that only .evtx files reach the drop-down.
        Using Logs As New LogFolder()
            Logs.WriteLog("Application.evtx", LogFolder.EventXml(1000, 2, 1, "Application", "App", "WS01"))
            Logs.WriteLog("System.evtx", LogFolder.EventXml(7000, 2, 1, "System", "SCM", "WS01"))
            File.WriteAllText(Path.Combine(Logs.LogsFolder, "notes.txt"), "not a log")

            Using Form As Form1 = Logs.ShowForm()
                ' The names are sorted before comparing, so the test does not depend on the order
                ' in which the folder listing fills the drop-down.
                Assert.Equal({"Application.evtx", "System.evtx"}, Form.comboEventLog_Viewer.Items.Cast(Of String).OrderBy(Function(Name) Name))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PickingALog_ShowsItsEventsNewestFirst()
        Dim FileName As String = "Microsoft-Windows-Sample-Operational.evtx"
        Using Logs As New LogFolder()
            ' Six events are written oldest first, with levels 0 to 5 and minutes 1 to 6, so that
            ' each row of the newest-first grid can be predicted from its index.
            Logs.WriteLog(FileName,
                LogFolder.EventXml(100, 0, 1, "Setup", "Provider0", "PC0", "Detail=level zero"),
                LogFolder.EventXml(101, 1, 2, "Setup", "Provider1", "PC1", "a message"),
                LogFolder.EventXml(102, 2, 3, "Setup", "Provider2", "PC2"),
                LogFolder.EventXml(103, 3, 4, "Setup", "Provider3", "PC3"),
                LogFolder.EventXml(104, 4, 5, "Setup", "Provider4", "PC4"),
                LogFolder.EventXml(105, 5, 6, "Setup", "Provider5", "PC5"))

            Using Form As Form1 = Logs.ShowForm()
                LogFolder.Pick(Form, FileName)

                ' The expected level text is indexed by grid row, not by level. Row 0 is event 105
                ' with level 5 and shows nothing. Row 1 is level 4, shown as Information. Rows 2
                ' to 4 are levels 3, 2 and 1. Row 5 is level 0, which also shows as Information.
                Dim Levels() As String = {"", "Information", "Warning", "Error", "Critical", "Information"}
                For Row As Integer = 0 To 5
                    ' Row 0 holds the newest event, which was written at minute 6, so each row is
                    ' one minute older than the row above it.
                    Dim Minute As Integer = 6 - Row
                    Assert.Equal((105 - Row).ToString, LogFolder.CellText(Form, Row, "Id"))
                    Assert.Equal("Provider" & (5 - Row), LogFolder.CellText(Form, Row, "ProviderName"))
                    Assert.Equal("PC" & (5 - Row), LogFolder.CellText(Form, Row, "MachineName"))
                    ' The grid shows the UTC time converted to the machine's local zone, so row 0
                    ' expects 12:06 UTC after ToLocalTime, in the day/month/year format.
                    Assert.Equal(New Date(2024, 5, 3, 12, Minute, 0, DateTimeKind.Utc).ToLocalTime.ToString("dd/MM/yyyy HH:mm:ss"), LogFolder.CellText(Form, Row, "TimeCreated"))
                    Assert.Equal(Levels(Row), LogFolder.CellText(Form, Row, "Level_DisplayName"))
                Next
                ' No seventh row means the grid holds exactly the six events written.
                Assert.Null(Form.GridView_Viewer.GetRow(6))
                ' Row 4 is event 101, whose data value has no name, so the message is just that
                ' value.
                Assert.Equal("a message", LogFolder.CellText(Form, 4, "Message"))
                ' Row 5 is event 100, whose data item is named, so the message shows it as "Name:
                ' value".
                Assert.Equal("Detail: level zero", LogFolder.CellText(Form, 5, "Message"))
                ' The full path is the 32-character link folder plus the 41-character file name,
                ' 73 characters in all. It is cut to 22 leading characters, " ... " and 22
                ' trailing characters, the same shape ReturnShortString gives for a limit of 50 in
                ' RuleTests.
                Assert.Equal("Selected Log: C:\Windows\System32\wi ... ample-Operational.evtx", Form.lblFilenameViewer.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ConditionalFormatting_ColoursTheLevelCellsWhileTicked()
        Using Logs As New LogFolder()
            Logs.WriteLog("System.evtx",
                LogFolder.EventXml(1, 4, 1, "System", "P", "PC"),
                LogFolder.EventXml(2, 3, 2, "System", "P", "PC"),
                LogFolder.EventXml(3, 2, 3, "System", "P", "PC"),
                LogFolder.EventXml(4, 1, 4, "System", "P", "PC"),
                LogFolder.EventXml(5, 4, 5, "System", "P", "PC"))

            Using Form As Form1 = Logs.ShowForm()
                LogFolder.Pick(Form, "System.evtx")
                ' Row 0 has the focus, which shows in the selection colour.
                Dim Colours() As Color = {Color.Empty, Color.IndianRed, Color.Orange, Color.Yellow, Color.LightGreen}

                ' Newest first, rows 1 to 4 hold levels 1, 2, 3 and 4. Ticking the box should
                ' paint them IndianRed, Orange, Yellow and LightGreen. Row 0 is skipped because it
                ' has the focus.
                Form.chkboxConditionalFormatting_Viewer.Checked = True
                For Row As Integer = 1 To 4
                    ' ToArgb compares only the colour values. A named Color such as Color.Orange
                    ' is not Equal to the unnamed colour that GetPixel returns, even when the
                    ' values match.
                    Assert.Equal(Colours(Row).ToArgb, LevelCellColour(Form, Row).ToArgb)
                Next

                Form.chkboxConditionalFormatting_Viewer.Checked = False
                For Row As Integer = 1 To 4
                    ' Once the box is unticked, none of rows 1 to 4 may keep its level colour.
                    Assert.NotEqual(Colours(Row).ToArgb, LevelCellColour(Form, Row).ToArgb)
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The colour the grid paints beside the text of a Level cell.
    ''' </summary>
    Private Function LevelCellColour(form As Form1, row As Integer) As Color
        Dim Grid As DataGridView = form.GridView_Viewer.Grid
        ' The cell rectangle is in the grid's own coordinates, which match the bitmap because the
        ' whole grid is drawn from its top-left corner.
        Dim Cell As Rectangle = Grid.GetCellDisplayRectangle(Grid.Columns("Level_DisplayName").Index, row, False)
        Using Picture As New Bitmap(Grid.Width, Grid.Height)
            Grid.DrawToBitmap(Picture, New Rectangle(0, 0, Grid.Width, Grid.Height))
            ' The pixel is sampled 4 pixels inside the cell's right edge, halfway down, to the
            ' right of the cell's text, so it shows the painted background.
            Return Picture.GetPixel(Cell.Right - 4, Cell.Top + Cell.Height \ 2)
        End Using
    End Function

    <Fact>
    Public Sub MergeCells_BlanksARepeatedNeighbourWhileTicked()
        Using Logs As New LogFolder()
            Logs.WriteLog("System.evtx",
                LogFolder.EventXml(1, 4, 1, "System", "P", "SRV01"),
                LogFolder.EventXml(2, 4, 2, "System", "P", "SRV01"))

            Using Form As Form1 = Logs.ShowForm()
                LogFolder.Pick(Form, "System.evtx")

                ' Both events come from SRV01, so with merging on, the second row's MachineName
                ' cell is blanked under the first.
                Form.chkboxMergeCells_Viewer.Checked = True
                Assert.True(Form.GridView_Viewer.OptionsView.AllowCellMerge)
                Assert.Equal("", LogFolder.CellText(Form, 1, "MachineName"))

                Form.chkboxMergeCells_Viewer.Checked = False
                Assert.False(Form.GridView_Viewer.OptionsView.AllowCellMerge)
                Assert.Equal("SRV01", LogFolder.CellText(Form, 1, "MachineName"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FocusingAnEvent_FillsTheAdvancedPanelAndSetsTheColumns()
        Dim NoKeywords As XElement = LogFolder.EventXml(4774, 0, 0, "Security", "Microsoft-Windows-Security-Auditing", "DC01")
        ' With keywords set to 0x0, this event's Keywords line reads None. The events built with
        ' the default keywords read Audit Success.
        NoKeywords.<System>.<Keywords>.Value = "0x0"
        Using Logs As New LogFolder()
            Logs.WriteLog("Mixed.evtx", NoKeywords,
                LogFolder.EventXml(7036, 4, 1, "System", "Service Control Manager", "SRV01", "param1=Spooler"),
                LogFolder.EventXml(4624, 0, 2, "Security", "Microsoft-Windows-Security-Auditing", "DC01",
                    "SubjectUserName=DC01$", "TargetUserName=alice", "TargetLogonId=999", "LogonType=10",
                    "LogonProcessName=User32", "WorkstationName=WS01", "IpAddress=192.0.2.15", "IpPort=50122"))

            Using Form As Form1 = Logs.ShowForm()
                LogFolder.Pick(Form, "Mixed.evtx")

                ' The newest event, the logon, has the focus once the grid is bound.
                Assert.Equal("Task:|Keywords:|Short Message:|Target User: |Target Logon ID:|Logon Type: |Logon Process Name: |Workstation Name: |IP Address: |IP Port: |", Form.lbl_Titles_Viewer.Text.Replace(Environment.NewLine, "|"))
                ' TargetLogonId 999 is shown in hex as 0x3E7 (3×256 + 14×16 + 7), and logon type
                ' 10 is named RemoteInteractive.
                Assert.Equal("None|Audit Success|Successfully logged on|alice|0x3E7|RemoteInteractive|User32|WS01|192.0.2.15|50122|", Form.lbl_Values_Viewer.Text.Replace(Environment.NewLine, "|"))
                ' With a Security event focused, the Level and Provider columns are hidden.
                Assert.False(Form.GridView_Viewer.Columns("Level_DisplayName").Visible)
                Assert.False(Form.GridView_Viewer.Columns("ProviderName").Visible)

                ' Row 1 is the System event 7036. It gets only the Task line, and every column is
                ' shown again in its default order, TimeCreated first and Message last.
                Form.GridView_Viewer.FocusedRowHandle = 1
                Assert.Equal("Task:|", Form.lbl_Titles_Viewer.Text.Replace(Environment.NewLine, "|"))
                Dim FieldNames() As String = {"TimeCreated", "Id", "ProviderName", "Level_DisplayName", "MachineName", "Message"}
                For Index As Integer = 0 To 5
                    Assert.Equal(Index, Form.GridView_Viewer.Columns(FieldNames(Index)).VisibleIndex)
                Next

                ' A Security event with no keyword names keeps each title beside its value.
                Form.GridView_Viewer.FocusedRowHandle = 2
                ' Row 2 is the oldest event, 4774, whose keywords were set to 0x0.
                Assert.Equal("Task:|Keywords:|Short Message:|", Form.lbl_Titles_Viewer.Text.Replace(Environment.NewLine, "|"))
                Assert.Equal("None|None|An account was mapped for logon|", Form.lbl_Values_Viewer.Text.Replace(Environment.NewLine, "|"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ErrorPaths_AMissingLogAnUnreadableLogAndAMissingSummaryField()
        Using Logs As New LogFolder()
            Logs.WriteLog("Gone.evtx", LogFolder.EventXml(1, 4, 1, "System", "P", "PC"))
            ' A file of 4096 zero bytes carries the .evtx name but cannot be read as a log.
            File.WriteAllBytes(Path.Combine(Logs.LogsFolder, "Broken.evtx"), New Byte(4095) {})
            Logs.WriteLog("Security.evtx", LogFolder.EventXml(4719, 0, 1, "Security", "Microsoft-Windows-Security-Auditing", "DC01",
                "SubjectUserSid=S-1-5-18", "SubjectUserName=DC01$"))

            Using Form As Form1 = Logs.ShowForm()
                ' A log deleted after it was listed is reported on the console only: no message
                ' box holds up the load, and the grid stays empty.
                File.Delete(Path.Combine(Logs.LogsFolder, "Gone.evtx"))
                LogFolder.Pick(Form, "Gone.evtx")
                Assert.Null(Form.GridView_Viewer.GetRow(0))
                Assert.Equal("", Form.lbl_Values_Viewer.Text)

                ' The summary reads Subject Logon ID by position, past the end of this event's
                ' values: it ends with the error line.
                LogFolder.Pick(Form, "Security.evtx")
                ' The earlier load of Gone.evtx already left a non-empty DataSource, so Pick may
                ' return at once. Waiting for row 0 makes sure the Security log itself has been
                ' bound.
                LogFolder.WaitFor(Function() Form.GridView_Viewer.GetRow(0) IsNot Nothing)
                ' RemoveEmptyEntries drops the empty piece after the final newline, so Values(4)
                ' is the fifth line of the summary.
                Dim Values() As String = Form.lbl_Values_Viewer.Text.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                ' The first four lines are the Keywords, Short Message and SubjectUserName values.
                ' Only the Subject Logon ID read fails.
                Assert.Equal({"None", "Audit Success", "System audit policy was changed", "DC01$"}, Values.Take(4))
                Assert.StartsWith("Error - ", Values(4))

                ' An unreadable log holds its load at Form1's message box. Meanwhile the grid shows
                ' none of the list being refilled, and once the box is closed the drop-down and Open
                ' work again.
                Form.comboEventLog_Viewer.SelectedItem = "Broken.evtx"
                ' Two open forms means Form1 plus the message box raised by the failed read.
                LogFolder.WaitFor(Function() Application.OpenForms.Count = 2)
                Dim Box As Form = Application.OpenForms(1)
                Assert.Equal("MessageBoxForm", Box.GetType.Name)
                Assert.Null(Form.GridView_Viewer.GetRow(0))
                ' Invoke runs Close on the thread that owns the box.
                Box.Invoke(Sub() Box.Close())
                ' After the box closes, the load goes on and binds a data source again.
                LogFolder.WaitFor(Function() Form.GridControl_Viewer.DataSource IsNot Nothing)
                ' The drop-down and the Open button, held during the load, must both be enabled
                ' once it ends.
                Assert.True(Form.comboEventLog_Viewer.Enabled AndAlso Form.btnOpenEVTXFileView.Enabled)
            End Using
        End Using
    End Sub
End Class
