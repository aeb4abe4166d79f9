' Lets a user pick a Windows event log file, either by name from the system log folder or from
' anywhere through an open dialog. Every record is read newest first on a worker thread into one
' shared list, and that list is shown in a DevExpress grid. Time, ID, source and computer bind
' straight to record properties. Level text and the formatted message are supplied per row by an
' unbound-column handler that looks records up in the same list by index. Focusing a row fills two
' side-by-side labels; Security rows also get event-specific details, made readable by lookup
' helpers for logon types, access masks, SIDs, status codes, audit categories and policy codes.
Imports System.Diagnostics.Eventing.Reader
Imports System.Globalization
Imports System.Text
Imports System.Threading
Imports DevExpress.Data
Imports DevExpress.Utils.Filtering.Internal
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraSplashScreen
Imports System.Net
Imports System.Security.Principal
Imports System.Text.RegularExpressions
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Handle of the overlay shown while the Open button's load runs. Only that handler assigns it,
    ''' and CloseProgressPanel does nothing while it is Nothing.
    ''' </summary>
    Dim OverlayHandle As IOverlaySplashScreenHandle = Nothing
    ''' <summary>
    ''' The single list shared by every load. RunQueryFile clears and refills it, PopulateGrid binds
    ''' it to the grid, and the Message column reads records from it by list-source index. Its order
    ''' must therefore stay the grid's row order for as long as it is bound.
    ''' </summary>
    Dim EventViewerResultsCollection As List(Of EventRecord) = New List(Of EventRecord)()
    ''' <summary>
    ''' Full path of the log file to read. RunQueryFile takes the path from this field rather than
    ''' from a parameter, so both load handlers set it before they start the read.
    ''' </summary>
    Dim LogToSearch As String = ""
    ''' <summary>
    ''' Structured XML query built from LogToSearch by the load handlers and passed to RunQueryFile
    ''' on each load.
    ''' </summary>
    Dim Query As String = ""

    ''' <summary>
    ''' Sets up the grid once: four columns bound to record properties, two unbound text columns, a
    ''' popup editor for messages, a navigator without editing buttons, and four level colour rules
    ''' that stay off until the check box turns them on. Last, it fills the drop-down with the log
    ''' files found in the system log folder.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False

        ' The detail labels stay empty until a row gains focus.
        lbl_Titles_Viewer.Text = ""
        lbl_Values_Viewer.Text = ""

        ' Sets US English culture on the UI thread, which governs default number and date text
        ' produced there. The time column is not affected, because it carries its own day-first
        ' pattern.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        ' The field name passed to AddField is matched against the bound EventRecord's properties,
        ' so TimeCreated, Id, ProviderName and MachineName fill themselves from each record.
        Dim ColTimeCreated As DevExpress.XtraGrid.Columns.GridColumn = GridView_Viewer.Columns.AddField("TimeCreated")
        ColTimeCreated.Caption = "Time Created"
        ColTimeCreated.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        ColTimeCreated.DisplayFormat.FormatString = "dd/MM/yyyy HH:mm:ss"
        ColTimeCreated.Width = 120
        ColTimeCreated.MaxWidth = 120
        ColTimeCreated.OptionsColumn.AllowEdit = False
        ' With AllowShowHide off, the time and ID columns cannot be hidden through the column
        ' menu. The other columns can be, and the row-focus handler hides and reshows Level and
        ' Source by code.
        ColTimeCreated.OptionsColumn.AllowShowHide = False
        ColTimeCreated.Visible = True

        Dim ColId As DevExpress.XtraGrid.Columns.GridColumn = GridView_Viewer.Columns.AddField("Id")
        ColId.Caption = "Event ID"
        ColId.Width = 60
        ColId.MaxWidth = 60
        ColId.OptionsColumn.AllowEdit = False
        ColId.OptionsColumn.AllowShowHide = False
        ColId.Visible = True

        Dim ColProviderName As DevExpress.XtraGrid.Columns.GridColumn = GridView_Viewer.Columns.AddField("ProviderName")
        ColProviderName.Caption = "Source"
        ColProviderName.Width = 190
        ColProviderName.MaxWidth = 190
        ColProviderName.OptionsColumn.AllowEdit = False
        ColProviderName.Visible = True

        ' Marked unbound, so the grid asks CustomUnboundColumnData for every cell. That handler
        ' turns the numeric level into the text the colour rules compare against.
        Dim ColLevel As DevExpress.XtraGrid.Columns.GridColumn = GridView_Viewer.Columns.AddField("Level_DisplayName")
        ColLevel.Caption = "Level"
        ColLevel.Width = 80
        ColLevel.MaxWidth = 80
        ColLevel.OptionsColumn.AllowEdit = False
        ColLevel.Visible = True
        ColLevel.UnboundType = UnboundColumnType.String

        Dim ColMachineName As DevExpress.XtraGrid.Columns.GridColumn = GridView_Viewer.Columns.AddField("MachineName")
        ColMachineName.Caption = "Computer"
        ColMachineName.Width = 120
        ColMachineName.MaxWidth = 120
        ColMachineName.OptionsColumn.AllowEdit = False
        ColMachineName.Visible = True

        ' Also unbound: the formatted message is produced per row, only when the grid asks for it
        ' in CustomUnboundColumnData.
        Dim ColMessage As DevExpress.XtraGrid.Columns.GridColumn = GridView_Viewer.Columns.AddField("Message")
        ColMessage.Caption = "Message"
        ColMessage.Width = 60
        ColMessage.Visible = True
        ColMessage.UnboundType = UnboundColumnType.String

        ' A read-only memo editor with a popup, so a long message can be opened in a 550 by 400
        ' window without allowing any edit.
        Dim meEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoExEdit()
        meEdit.ReadOnly = True
        meEdit.ScrollBars = ScrollBars.Vertical
        meEdit.PopupFormSize = New Size(550, 400)
        meEdit.PopupFormMinSize = New Size(550, 400)

        GridControl_Viewer.RepositoryItems.Add(meEdit)
        ColMessage.ColumnEdit = meEdit

        ' The navigator stays for moving between rows; only its editing buttons are hidden below.
        GridControl_Viewer.UseEmbeddedNavigator = True
        ' Obtain the DevExpress.XtraEditors.EmbeddedNavigator component.
        Dim gridNav As ControlNavigator = GridControl_Viewer.EmbeddedNavigator
        ' Hide the editing buttons of the navigator.
        With gridNav
            ' BeginUpdate and EndUpdate batch the five visibility changes into one refresh.
            ' Putting EndUpdate in the Finally restores normal updating even if one of the changes
            ' throws.
            .Buttons.BeginUpdate()
            Try
                .Buttons.Append.Visible = False
                .Buttons.Remove.Visible = False
                .Buttons.Edit.Visible = False
                .Buttons.EndEdit.Visible = False
                .Buttons.CancelEdit.Visible = False
            Finally
                .Buttons.EndUpdate()
            End Try
        End With

        ' Gives alternating row shading and a per-group record count when the user groups by a
        ' column. The focused row is marked as a whole rather than by its single focused cell.
        GridView_Viewer.OptionsView.EnableAppearanceEvenRow = True
        GridView_Viewer.OptionsView.EnableAppearanceOddRow = True
        GridView_Viewer.GroupSummary.Add(DevExpress.Data.SummaryItemType.Count, String.Empty)
        GridView_Viewer.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView_Viewer.FocusRectStyle = DrawFocusRectStyle.RowFullFocus

        ' Each of the four value rules colours the Level cell when its text equals Critical,
        ' Error, Warning or Information. These strings must stay identical to what GetLevelText
        ' returns, or the matching rule never fires.
        Dim BtnFormatCriticalRule As New DevExpress.XtraGrid.GridFormatRule()
        Dim BtnFormatCriticalCondition As New DevExpress.XtraEditors.FormatConditionRuleValue()
        BtnFormatCriticalRule.Column = ColLevel
        BtnFormatCriticalCondition.Appearance.BackColor = Color.IndianRed
        BtnFormatCriticalCondition.Condition = FormatCondition.Equal
        BtnFormatCriticalCondition.Value1 = "Critical"
        BtnFormatCriticalRule.Rule = BtnFormatCriticalCondition

        GridView_Viewer.FormatRules.Add(BtnFormatCriticalRule)


        Dim BtnFormatErrorRule As New DevExpress.XtraGrid.GridFormatRule()
        Dim BtnFormatErrorCondition As New DevExpress.XtraEditors.FormatConditionRuleValue()
        BtnFormatErrorRule.Column = ColLevel
        BtnFormatErrorCondition.Appearance.BackColor = Color.Orange
        BtnFormatErrorCondition.Condition = FormatCondition.Equal
        BtnFormatErrorCondition.Value1 = "Error"
        BtnFormatErrorRule.Rule = BtnFormatErrorCondition

        GridView_Viewer.FormatRules.Add(BtnFormatErrorRule)

        Dim BtnFormatWarningRule As New DevExpress.XtraGrid.GridFormatRule()
        Dim BtnFormatWarningCondition As New DevExpress.XtraEditors.FormatConditionRuleValue()
        BtnFormatWarningRule.Column = ColLevel
        BtnFormatWarningCondition.Appearance.BackColor = Color.Yellow
        BtnFormatWarningCondition.Condition = FormatCondition.Equal
        BtnFormatWarningCondition.Value1 = "Warning"
        BtnFormatWarningRule.Rule = BtnFormatWarningCondition

        GridView_Viewer.FormatRules.Add(BtnFormatWarningRule)

        Dim BtnFormatInfoRule As New DevExpress.XtraGrid.GridFormatRule()
        Dim BtnFormatInfoCondition As New DevExpress.XtraEditors.FormatConditionRuleValue()
        BtnFormatInfoRule.Column = ColLevel
        BtnFormatInfoCondition.Appearance.BackColor = Color.LightGreen
        BtnFormatInfoCondition.Condition = FormatCondition.Equal
        BtnFormatInfoCondition.Value1 = "Information"
        BtnFormatInfoRule.Rule = BtnFormatInfoCondition

        GridView_Viewer.FormatRules.Add(BtnFormatInfoRule)

        ' All four rules start disabled; chkboxConditionalFormatting_Viewer switches them on and
        ' off together.
        For Each FormatRuleViewer As DevExpress.XtraGrid.GridFormatRule In GridView_Viewer.FormatRules
            FormatRuleViewer.Enabled = False
        Next

        ' Lists only the .evtx files directly inside the system log folder, not its subfolders.
        ' Only the bare file names go into the drop-down, and the selection handler joins them
        ' back onto the same folder path.
        Dim logFiles() As String = System.IO.Directory.GetFiles("C:\Windows\System32\winevt\logs\", "*.evtx", System.IO.SearchOption.TopDirectoryOnly)

        For Each logfilename As String In logFiles
            comboEventLog_Viewer.Items.Add(System.IO.Path.GetFileName(logfilename))
        Next

        ' DropDownList allows no typed text, so the selection handler only ever receives one of
        ' the listed names.
        comboEventLog_Viewer.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    ''' <summary>
    ''' Opens LogToSearch as a file with the given structured query and fills the passed list with
    ''' every matching record, newest first because of ReverseDirection. The list is cleared before
    ''' reading starts. A failed read therefore leaves it empty, or holding only the records read
    ''' before the failure, and the caller binds whatever is there.
    ''' </summary>
    Private Sub RunQueryFile(ByVal query As String, collectionname As List(Of EventRecord))
        Dim LogFile_Viewer As New EventLogQuery(LogToSearch, PathType.FilePath, query)
        collectionname.Clear()

        LogFile_Viewer.ReverseDirection = True
        Try
            ' Using disposes the reader once the loop ends, including when a read throws part-way
            ' through.
            Using objReader As New EventLogReader(LogFile_Viewer)
                ' read single entry from Event Reader.
                Dim aRecord As EventRecord = objReader.ReadEvent()

                ' ReadEvent returns Nothing once no record is left, which ends the loop; an empty
                ' log leaves the list empty.
                Do While (Not aRecord Is Nothing)
                    ' Add record to collection
                    collectionname.Add(aRecord)
                    aRecord = objReader.ReadEvent() 'Read next record 
                Loop
            End Using
        Catch ex As EventLogNotFoundException
            ' A log that cannot be found is only written to the console; the user sees no message
            ' box, just an empty grid.
            Console.WriteLine("Error While reading the Event logs")
        Catch ex As Exception
            ' Any other failure is reported to the user in a message box carrying the exception
            ' text.
            MessageBox.Show("An exception occured: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the grid to the list. The same list object is handed in on every load, so the source
    ''' is cleared first to make the grid drop the old binding before taking the list again.
    ''' </summary>
    Private Sub PopulateGrid(GridName As DevExpress.XtraGrid.GridControl, collectionname As List(Of EventRecord))
        ' Clear grid control datasource
        GridName.DataSource = Nothing
        GridName.DataSource = collectionname
    End Sub


    ''' <summary>
    ''' Supplies the two unbound columns. For Level_DisplayName, the record's Level goes through
    ''' GetLevelText. For Message, the row's list-source index fetches the record from
    ''' EventViewerResultsCollection and FormatDescription is called on it. This happens only for
    ''' rows the grid actually needs, and the index lookup is correct only because that same list is
    ''' the grid's data source.
    ''' </summary>
    Private Sub GridView_Viewer_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView_Viewer.CustomUnboundColumnData
        If e.Column.FieldName = "Level_DisplayName" AndAlso e.IsGetData AndAlso e.Column.UnboundExpression Is String.Empty Then
            ' e.Row is the bound EventRecord, so its Level is read late bound and may be Nothing.
            e.Value = GetLevelText(e.Row.Level)
        ElseIf e.Column.FieldName = "Message" Then
            If e.IsGetData Then
                ' If the index is out of range or formatting throws, the exception is swallowed
                ' and the cell is left without a value.
                Try
                    'Data on demand (load display data for each row when displayed).
                    e.Value = EventViewerResultsCollection(e.ListSourceRowIndex).FormatDescription
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges adjacent cells with equal values while the box is ticked, and stops merging when it
    ''' is cleared.
    ''' </summary>
    Private Sub chkboxMergeCells_Viewer_CheckedChanged(sender As Object, e As EventArgs) Handles chkboxMergeCells_Viewer.CheckedChanged

        If chkboxMergeCells_Viewer.Checked = True Then
            GridView_Viewer.OptionsView.AllowCellMerge = True
        Else
            GridView_Viewer.OptionsView.AllowCellMerge = False
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables all four level rules together. Levels for which GetLevelText returns
    ''' empty text match none of the rules and stay uncoloured.
    ''' </summary>
    Private Sub chkboxConditionalFormatting_Viewer_CheckedChanged(sender As Object, e As EventArgs) Handles chkboxConditionalFormatting_Viewer.CheckedChanged
        If chkboxConditionalFormatting_Viewer.Checked = True Then
            For Each FormatRuleViewer As DevExpress.XtraGrid.GridFormatRule In GridView_Viewer.FormatRules
                FormatRuleViewer.Enabled = True
            Next
        Else
            For Each FormatRuleViewer As DevExpress.XtraGrid.GridFormatRule In GridView_Viewer.FormatRules
                FormatRuleViewer.Enabled = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the two detail labels for the focused row. Titles and values are built as two texts
    ''' whose lines correspond by position, so each AppendLine on one builder is paired with one on
    ''' the other. Every row gets a Task line. Security rows also hide the Level and Source columns
    ''' and add Keywords plus the details from GetAdvancedFields, while rows of other logs restore
    ''' all six columns in their original order.
    ''' </summary>
    Private Sub GridView_Viewer_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView_Viewer.FocusedRowChanged
        Dim View As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(GridControl_Viewer.FocusedView, DevExpress.XtraGrid.Views.Grid.GridView)
        ' theRow is late bound, so TaskDisplayName, LogName and KeywordsDisplayNames are looked up
        ' on the EventRecord at run time. When no row is focused, GetRow gives Nothing and the
        ' labels keep their previous text.
        Dim theRow = View.GetRow(View.FocusedRowHandle)

        If (theRow IsNot Nothing) Then
            Dim AdvancedTitlesStrBuilder As New StringBuilder
            Dim AdvancedValuesStrBuilder As New StringBuilder

            AdvancedTitlesStrBuilder.AppendLine("Task:")
            ' Reading the task name can throw. A missing name and a failed read both print None,
            ' so the Task title always has a value line.
            Try
                If theRow.TaskDisplayName Is Nothing Then
                    AdvancedValuesStrBuilder.AppendLine("None")
                Else
                    AdvancedValuesStrBuilder.AppendLine(theRow.TaskDisplayName)
                End If

            Catch ex As Exception
                AdvancedValuesStrBuilder.AppendLine("None")
            End Try

            ' The test is an exact, case-sensitive comparison with the record's log name.
            If theRow.LogName = "Security" Then
                GridView_Viewer.Columns("Level_DisplayName").Visible = False
                GridView_Viewer.Columns("ProviderName").Visible = False
                Try
                    AdvancedTitlesStrBuilder.AppendLine("Keywords:")
                    AdvancedValuesStrBuilder.AppendLine(theRow.KeywordsDisplayNames(0))
                Catch ex As Exception
                    ' As for the task, keywords that cannot be named show "None", so the titles
                    ' below keep their values.
                    AdvancedValuesStrBuilder.AppendLine("None")
                End Try

                ' The event details come back as a separate title text and value text. They are
                ' appended after Keywords so their lines stay level with each other in the two
                ' labels.
                Dim Result As AdvancedFields = GetAdvancedFields(theRow)

                AdvancedTitlesStrBuilder.Append(Result.Titles)
                AdvancedValuesStrBuilder.Append(Result.Values)
            Else
                ' Rows of other logs bring back the two hidden columns and fix the order at
                ' positions 0 to 5: time, ID, source, level, computer, message.
                GridView_Viewer.Columns("TimeCreated").VisibleIndex = 0
                GridView_Viewer.Columns("Id").VisibleIndex = 1
                GridView_Viewer.Columns("ProviderName").Visible = True
                GridView_Viewer.Columns("ProviderName").VisibleIndex = 2
                GridView_Viewer.Columns("Level_DisplayName").Visible = True
                GridView_Viewer.Columns("Level_DisplayName").VisibleIndex = 3
                GridView_Viewer.Columns("MachineName").VisibleIndex = 4
                GridView_Viewer.Columns("Message").VisibleIndex = 5
            End If

            lbl_Titles_Viewer.Text = AdvancedTitlesStrBuilder.ToString
            lbl_Values_Viewer.Text = AdvancedValuesStrBuilder.ToString
        End If
    End Sub

    ''' <summary>
    ''' Maps a record level to the text shown in the Level column and compared by the colour rules.
    ''' Convert.ToUInt32 turns a missing level (Nothing) into 0, so it reads Information, the same
    ''' as 4. Values outside 0 to 4, such as 5, leave the result empty.
    ''' </summary>
    Private Function GetLevelText(ByVal value) As String
        Dim levelText As String = String.Empty
        Dim level As Integer = 0

        level = Convert.ToUInt32(value)
        Select Case level
            Case 0, 4
                levelText = "Information"
            Case 1
                levelText = "Critical"
            Case 2
                levelText = "Error"
            Case 3
                levelText = "Warning"
        End Select

        Return levelText
    End Function

    ''' <summary>
    ''' Turns a logon type code into a name. The string parameter is compared numerically with each
    ''' case, so "10" gives RemoteInteractive and "6", which has no case, gives a dash. Text that
    ''' cannot convert to a number throws, and GetAdvancedFields turns that into an error line.
    ''' </summary>
    Public Function LogonType(ByVal _LogonType As String)
        Select Case _LogonType
            Case 2
                Return ("Interactive")
            Case 3
                Return ("Network")
            Case 4
                Return ("Batch")
            Case 5
                Return ("Service")
            Case 7
                Return ("Unlock")
            Case 8
                Return ("NetworkClearText")
            Case 9
                Return ("NewCredentials")
            Case 10
                Return ("RemoteInteractive")
            Case 11
                Return ("CachedInteractive")
            Case Else
                Return ("-")
        End Select
    End Function

    ''' <summary>
    ''' Names a single access right from a mask. A value starting with 0x is cut down to its hex
    ''' digits; any other value is taken as a decimal number and converted with Hex. So "0x10000"
    ''' and "65536" both reach the "10000" case and give Delete. A mask with several bits, such as
    ''' 0x3, comes back as its bare digits "3". A zero-padded mask such as 0x00010000 is also
    ''' returned as its digits, since matching is on exact strings.
    ''' </summary>
    Public Function AccessMask(ByVal _AccessMask As String)
        If _AccessMask.StartsWith("0x") Then
            _AccessMask = _AccessMask.Remove(0, 2)
        Else
            _AccessMask = Hex(_AccessMask)
        End If

        Select Case _AccessMask
            Case "1" : Return ("ReadData (or ListDirectory)")
            Case "2" : Return ("WriteData (or AddFile)")
            Case "4" : Return ("AppendData (or AddSubdirectory)")
            Case "8" : Return ("ReadEA (ExtendedAttributes)")
            Case "10" : Return ("WriteEA (ExtendedAttributes)")
            Case "20" : Return ("Execute/Traverse")
            Case "40" : Return ("DeleteChild")
            Case "80" : Return ("ReadAttributes")
            Case "100" : Return ("WriteAttributes")
            Case "10000" : Return ("Delete")
            Case "20000" : Return ("Read Control")
            Case "40000" : Return ("Write DAC (Discretionary Access Control List)")
            Case "80000" : Return ("Write Owner")
            Case "100000" : Return ("Synchronize")
            Case "1000000" : Return ("ADS Right Access System Security")
            Case "80000000" : Return ("ADS Right Generic Read")
            Case "40000000" : Return ("ADS Right Generic Write")
            Case "20000000" : Return ("ADS Right Generic Execute")
            Case "10000000" : Return ("ADS Right Generic All")
            Case Else
                Return (_AccessMask)
        End Select
    End Function

    ''' <summary>
    ''' Turns text holding SIDs in braces into one account name per line. Each regex match runs from
    ''' an S of either case up to, but not including, the next closing brace, so "%{S-1-16-12288}"
    ''' yields S-1-16-12288. Each match is translated to an NT account. When that throws, the SIDs
    ''' listed below get fixed names, so this one would read Mandatory Label\High Mandatory Level,
    ''' and any other SID is returned back inside braces. With no match at all, the result is
    ''' Nothing.
    ''' </summary>
    Public Function SID(ByVal _SID As String)
        Dim SIDs As String = Nothing
        Dim result As MatchCollection = Regex.Matches(_SID, "(S.*?)(?=\})", RegexOptions.IgnoreCase)

        For Each _SIDFromRegex In result
            Try
                Dim sid_ As New SecurityIdentifier(_SIDFromRegex.ToString)
                ' Translate resolves the SID on the local system and throws when it cannot map it,
                ' which sends that SID to the fallback names.
                SIDs = SIDs & sid_.Translate(GetType(NTAccount)).ToString & vbCrLf
            Catch ex As Exception
                If _SIDFromRegex.ToString = "S-1-16-16384" Then
                    SIDs = SIDs & "Mandatory Label\System Mandatory Level" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-16-12288" Then
                    SIDs = SIDs & "Mandatory Label\High Mandatory Level" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-16-8448" Then
                    SIDs = SIDs & "Mandatory Label\Medium Plus Mandatory Level" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-16-8192" Then
                    SIDs = SIDs & "Mandatory Label\Medium Mandatory Level" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-16-0" Then
                    SIDs = SIDs & "Mandatory Label\Untrusted Mandatory Level" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-5-32-548" Then
                    SIDs = SIDs & "Account Operators" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-5-32-549" Then
                    SIDs = SIDs & "Server Operators" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-5-32-554" Then
                    SIDs = SIDs & "BUILTIN\Pre-Windows 2000 Compatible Access" & vbCrLf
                ElseIf _SIDFromRegex.ToString = "S-1-5-32-560" Then
                    SIDs = SIDs & "BUILTIN\Windows Authorization Access Group" & vbCrLf
                Else
                    SIDs = SIDs & "{" & _SIDFromRegex.ToString & "}" & vbCrLf
                End If
            End Try
        Next

        Return (SIDs)
    End Function

    ''' <summary>
    ''' Turns a logon failure sub-status into a message. Codes match exactly with the hex digits
    ''' after 0x in all upper or all lower case, so 0xC000006A and 0xc000006a both give the
    ''' bad-password text. Mixed case, or any code not listed, is returned unchanged.
    ''' </summary>
    Public Function SubStatus(ByVal _SubStatus As String)
        Select Case _SubStatus
            Case "0x0"
                Return ("OK")
            Case "0xC000005E", "0xc000005e"
                Return ("There are currently no logon servers available to service the logon request")
            Case "0xC0000064", "0xc0000064"
                Return ("User logon with misspelled or bad user account")
            Case "0xC000006A", "0xc000006a"
                Return ("User logon with misspelled or bad password")
            Case "0xC000006D", "0xc000006d"
                Return ("This is either due to a bad username or authentication information")
            Case "0xC000006E", "0xc000006e"
                Return ("Unknown user name or bad password")
            Case "0xC000006F", "0xc000006f"
                Return ("User logon outside authorized hours")
            Case "0xC0000070", "0xc0000070"
                Return ("User logon from unauthorized workstation")
            Case "0xC0000071", "0xc0000071"
                Return ("User logon with expired password")
            Case "0xC0000072", "0xc0000072"
                Return ("User logon to account disabled by administrator")
            Case "0xC0000073", "0xc0000073"
                Return ("An error occurred during logon")
            Case "0xC00000DC", "0xc00000dc"
                Return ("Indicates the Sam Server was in the wrong state to perform the desired operation")
            Case "0xC0000133", "0xc0000133"
                Return ("Clocks between DC and other computer too far out of sync")
            Case "0xC000015B", "0xc000015b"
                Return ("The user has not been granted the requested logon type at this machine")
            Case "0xC000018C", "0xc000018c"
                Return ("The logon request failed because the trust relationship between the primary domain and the trusted domain failed")
            Case "0xC0000192", "0xc0000192"
                Return ("An attempt was made to logon, but the Netlogon service was not started")
            Case "0xC0000193", "0xc0000193"
                Return ("User logon with expired account")
            Case "0xC0000224", "0xc0000224"
                Return ("User is required to change password at next logon")
            Case "0xC0000234", "0xc0000234"
                Return ("User logon with account locked")
            Case "0xC00002EE", "0xc00002ee"
                Return ("An Error occurred during Logon")
            Case "0xC0000413", "0xc0000413"
                Return ("The machine you are logging onto is protected by an authentication firewall. The specified account is not allowed to authenticate to the machine")
            Case Else
                Return (_SubStatus)
        End Select
    End Function

    ''' <summary>
    ''' Names an audit subcategory from text containing its GUID. The text is upper-cased before
    ''' each test, so lower-case GUIDs and surrounding braces still match. The cases are tried in
    ''' order and the first contained GUID wins; with no known GUID, the upper-cased text itself is
    ''' returned.
    ''' </summary>
    Public Function Category(ByVal _Category As String)
        Select Case True
            Case _Category.ToUpper.Contains("0CCE9210-69AE-11D9-BED3-505054503030")
                Return ("System > Security State Change")
            Case _Category.ToUpper.Contains("0CCE9211-69AE-11D9-BED3-505054503030")
                Return ("System > Security System Extension")
            Case _Category.ToUpper.Contains("0CCE9212-69AE-11D9-BED3-505054503030")
                Return ("System > System Integrity")
            Case _Category.ToUpper.Contains("0CCE9213-69AE-11D9-BED3-505054503030")
                Return ("System > IPsec Driver")
            Case _Category.ToUpper.Contains("0CCE9214-69AE-11D9-BED3-505054503030")
                Return ("System > Other System Events")
            Case _Category.ToUpper.Contains("0CCE9215-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Logon")
            Case _Category.ToUpper.Contains("0CCE9216-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Logoff")
            Case _Category.ToUpper.Contains("0CCE9217-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Account Lockout")
            Case _Category.ToUpper.Contains("0CCE9218-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > IPsec Main Mode")
            Case _Category.ToUpper.Contains("0CCE9219-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > IPsec Quick Mode")
            Case _Category.ToUpper.Contains("0CCE921A-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > IPsec Extended Mode")
            Case _Category.ToUpper.Contains("0CCE921B-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Special Logon")
            Case _Category.ToUpper.Contains("0CCE921C-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Other Logon/Logoff Events")
            Case _Category.ToUpper.Contains("0CCE9243-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Network Policy Server")
            Case _Category.ToUpper.Contains("0CCE9247-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > User / Device Claims")
            Case _Category.ToUpper.Contains("0CCE9249-69AE-11D9-BED3-505054503030")
                Return ("Logon/Logoff > Group Membership")
            Case _Category.ToUpper.Contains("0CCE921D-69AE-11D9-BED3-505054503030")
                Return ("Object Access > File System")
            Case _Category.ToUpper.Contains("0CCE921E-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Registry")
            Case _Category.ToUpper.Contains("0CCE921F-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Kernel Object")
            Case _Category.ToUpper.Contains("0CCE9220-69AE-11D9-BED3-505054503030")
                Return ("Object Access > SAM")
            Case _Category.ToUpper.Contains("0CCE9221-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Certification Services")
            Case _Category.ToUpper.Contains("0CCE9222-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Application Generated")
            Case _Category.ToUpper.Contains("0CCE9223-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Handle Manipulation")
            Case _Category.ToUpper.Contains("0CCE9224-69AE-11D9-BED3-505054503030")
                Return ("Object Access > File Share")
            Case _Category.ToUpper.Contains("0CCE9225-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Filtering Platform Packet Drop")
            Case _Category.ToUpper.Contains("0CCE9226-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Filtering Platform Connection")
            Case _Category.ToUpper.Contains("0CCE9227-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Other Object Access Events")
            Case _Category.ToUpper.Contains("0CCE9244-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Detailed File Share")
            Case _Category.ToUpper.Contains("0CCE9245-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Removable Storage")
            Case _Category.ToUpper.Contains("0CCE9246-69AE-11D9-BED3-505054503030")
                Return ("Object Access > Central Policy Staging")
            Case _Category.ToUpper.Contains("0CCE9228-69AE-11D9-BED3-505054503030")
                Return ("Privilege Use > Sensitive Privilege Use")
            Case _Category.ToUpper.Contains("0CCE9229-69AE-11D9-BED3-505054503030")
                Return ("Privilege Use > Non Sensitive Privilege Use")
            Case _Category.ToUpper.Contains("0CCE922A-69AE-11D9-BED3-505054503030")
                Return ("Privilege Use > Other Privilege Use Events")
            Case _Category.ToUpper.Contains("0CCE922B-69AE-11D9-BED3-505054503030")
                Return ("Detailed Tracking > Process Creation")
            Case _Category.ToUpper.Contains("0CCE922C-69AE-11D9-BED3-505054503030")
                Return ("Detailed Tracking > Process Termination ")
            Case _Category.ToUpper.Contains("0CCE922D-69AE-11D9-BED3-505054503030")
                Return ("Detailed Tracking > DPAPI Activity")
            Case _Category.ToUpper.Contains("0CCE922E-69AE-11D9-BED3-505054503030")
                Return ("Detailed Tracking > RPC Events")
            Case _Category.ToUpper.Contains("0CCE9248-69AE-11D9-BED3-505054503030")
                Return ("Detailed Tracking > Plug and Play Events")
            Case _Category.ToUpper.Contains("0CCE924A-69AE-11D9-BED3-505054503030")
                Return ("Detailed Tracking > Token Right Adjusted Events ")
            Case _Category.ToUpper.Contains("0CCE922F-69AE-11D9-BED3-505054503030")
                Return ("Policy Change > Audit Policy Change")
            Case _Category.ToUpper.Contains("0CCE9230-69AE-11D9-BED3-505054503030")
                Return ("Policy Change > Authentication Policy Change")
            Case _Category.ToUpper.Contains("0CCE9231-69AE-11D9-BED3-505054503030")
                Return ("Policy Change > Authorization Policy Change")
            Case _Category.ToUpper.Contains("0CCE9232-69AE-11D9-BED3-505054503030")
                Return ("Policy Change > MPSSVC Rule-Level Policy Change")
            Case _Category.ToUpper.Contains("0CCE9233-69AE-11D9-BED3-505054503030")
                Return ("Policy Change > Filtering Platform Policy Change")
            Case _Category.ToUpper.Contains("0CCE9234-69AE-11D9-BED3-505054503030")
                Return ("Policy Change > Other Policy Change Events")
            Case _Category.ToUpper.Contains("0CCE9235-69AE-11D9-BED3-505054503030")
                Return ("Account Management > User Account Management")
            Case _Category.ToUpper.Contains("0CCE9236-69AE-11D9-BED3-505054503030")
                Return ("Account Management > Computer Account Management")
            Case _Category.ToUpper.Contains("0CCE9237-69AE-11D9-BED3-505054503030")
                Return ("Account Management > Security Group Management")
            Case _Category.ToUpper.Contains("0CCE9238-69AE-11D9-BED3-505054503030")
                Return ("Account Management > Distribution Group Management")
            Case _Category.ToUpper.Contains("0CCE9239-69AE-11D9-BED3-505054503030")
                Return ("Account Management > Application Group Management")
            Case _Category.ToUpper.Contains("0CCE923A-69AE-11D9-BED3-505054503030")
                Return ("Account Management > Other Account Management Events")
            Case _Category.ToUpper.Contains("0CCE923B-69AE-11D9-BED3-505054503030")
                Return ("DS Access > Directory Service Access")
            Case _Category.ToUpper.Contains("0CCE923C-69AE-11D9-BED3-505054503030")
                Return ("DS Access > Directory Service Changes")
            Case _Category.ToUpper.Contains("0CCE923D-69AE-11D9-BED3-505054503030")
                Return ("DS Access > Directory Service Replication")
            Case _Category.ToUpper.Contains("0CCE923E-69AE-11D9-BED3-505054503030")
                Return ("DS Access > Detailed Directory Service Replication")
            Case _Category.ToUpper.Contains("0CCE923F-69AE-11D9-BED3-505054503030")
                Return ("Account Logon > Credential Validation")
            Case _Category.ToUpper.Contains("0CCE9240-69AE-11D9-BED3-505054503030")
                Return ("Account Logon > Kerberos Service Ticket Operations")
            Case _Category.ToUpper.Contains("0CCE9241-69AE-11D9-BED3-505054503030")
                Return ("Account Logon > Other Account Logon Events")
            Case _Category.ToUpper.Contains("0CCE9242-69AE-11D9-BED3-505054503030")
                Return ("Account Logon > Kerberos Authentication Service")
            Case Else
                Return (_Category.ToUpper)
        End Select

    End Function

    ''' <summary>
    ''' Summarises the audit policy change codes found in the text. The code maps 8448 to success
    ''' removed, 8449 to success added, 8450 to failure removed and 8451 to failure added. A success
    ''' and a failure change of different kinds, such as 8449 with 8450, are tested first and read
    ''' "Success Added, Failure Removed". Single changes are tested next, each excluding its partner,
    ''' so "%%8449, %%8451" gets "Success Added, Failure Added" from the pairs after them. Text
    ''' holding none of the codes is returned unchanged.
    ''' </summary>
    Public Function AuditPolicyChanges(ByVal _AuditPolicyChanges As String)
        ' Each test looks for the digits anywhere in the text, so "%%8448" counts as 8448.
        If _AuditPolicyChanges.Contains("8448") And _AuditPolicyChanges.Contains("8451") Then
            Return ("Success Removed, Failure Added")
        ElseIf _AuditPolicyChanges.Contains("8449") And _AuditPolicyChanges.Contains("8450") Then
            Return ("Success Added, Failure Removed")
        ElseIf _AuditPolicyChanges.Contains("8448") And Not _AuditPolicyChanges.Contains("8450") Then
            Return ("Success Removed")
        ElseIf _AuditPolicyChanges.Contains("8449") And Not _AuditPolicyChanges.Contains("8451") Then
            Return ("Success Added")
        ElseIf _AuditPolicyChanges.Contains("8450") And Not _AuditPolicyChanges.Contains("8448") Then
            Return ("Failure Removed")
        ElseIf _AuditPolicyChanges.Contains("8451") And Not _AuditPolicyChanges.Contains("8449") Then
            Return ("Failure Added")
        ElseIf _AuditPolicyChanges.Contains("8448") And _AuditPolicyChanges.Contains("8450") Then
            Return ("Success Removed, Failure Removed")
        ElseIf _AuditPolicyChanges.Contains("8449") And _AuditPolicyChanges.Contains("8451") Then
            Return ("Success Added, Failure Added")
        Else
            Return (_AuditPolicyChanges)
        End If
    End Function

    ''' <summary>
    ''' Reads one named field from a record's EventData by rendering the whole record to XML and
    ''' parsing it, so every call pays for a full render and parse. Names are qualified with the
    ''' event schema namespace because the rendered XML declares it as its default; plain names
    ''' would find nothing. Only a Data element whose Name attribute equals valuename counts. The
    ''' text is returned when exactly one matches, and no match or several matches give an empty
    ''' string.
    ''' </summary>
    Function RetrieveValueFromXML_EventData(ByVal record As EventRecord, ByVal valuename As String) As String
        Dim ns As XNamespace = "http://schemas.microsoft.com/win/2004/08/events/event"
        Dim parsed = XElement.Parse(record.ToXml())
        Dim elements As IEnumerable(Of XElement) = Nothing
        Try
            elements = parsed.Elements(ns + "EventData").Elements(ns + "Data").Where(Function(el) el.Attribute("Name") = valuename)
        Catch ex As Exception

        End Try

        If elements.Count = 1 Then
            Return elements(0).Value
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Builds event-specific detail lines for a Security record, chosen by event ID. Fields come
    ''' either by name through RetrieveValueFromXML_EventData or by position in the record's
    ''' Properties list, and a position must match that event's field order. An ID not listed adds
    ''' nothing. Any exception, such as a property index past the end, ends the list with one Error
    ''' line in the values. Because each title is appended before its value, that line lands beside
    ''' the title whose value failed.
    ''' </summary>
    Function GetAdvancedFields(ByVal row) As AdvancedFields
        Dim f As AdvancedFields
        Dim AdvancedTitlesStrBuilder As New StringBuilder
        Dim AdvancedValuesStrBuilder As New StringBuilder

        Try
            ' row is late bound, so Id and Properties are resolved at run time regardless of the
            ' casing written here.
            Select Case row.id
                Case 1102
                    ' Every listed event starts with a Short Message line holding fixed text,
                    ' followed by fields taken from the record.
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("The audit log was cleared")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' For the log-cleared event, positions 1 and 2 are read as the subject user
                    ' and domain.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Domain: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(2).value.ToString)
                Case 4616
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("The system time was changed" & vbTab)

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Process Name: ")
                    ' For the time-change event, position 7 is shown as the process name.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)
                Case 4624
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Successfully logged on")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4624 reads every field by name from the rendered XML, so a field a record
                    ' lacks shows as an empty line instead of throwing.
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "TargetUserName"))

                    AdvancedTitlesStrBuilder.AppendLine("Target Logon ID:")
                    ' Logon IDs are shown in hex. A value already starting with 0x is used as it
                    ' is; otherwise Hex converts the decimal text, so 999 becomes 0x3E7.
                    If RetrieveValueFromXML_EventData(row, "TargetLogonId").StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "TargetLogonId"))
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(RetrieveValueFromXML_EventData(row, "TargetLogonId")))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Logon Type: ")
                    ' The logon type passes through LogonType, so "2" shows as Interactive.
                    AdvancedValuesStrBuilder.AppendLine(LogonType(RetrieveValueFromXML_EventData(row, "LogonType")))

                    AdvancedTitlesStrBuilder.AppendLine("Logon Process Name: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "LogonProcessName"))

                    AdvancedTitlesStrBuilder.AppendLine("Workstation Name: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "WorkstationName"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Address: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpAddress"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Port: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpPort"))
                Case 4625
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Failed to logon")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "TargetUserName"))

                    AdvancedTitlesStrBuilder.AppendLine("Sub Status: ")
                    ' SubStatus turns the failure code into a sentence; a code it does not list is
                    ' shown as read.
                    AdvancedValuesStrBuilder.AppendLine(SubStatus(RetrieveValueFromXML_EventData(row, "SubStatus")))

                    AdvancedTitlesStrBuilder.AppendLine("Logon Type: ")
                    AdvancedValuesStrBuilder.AppendLine(LogonType(RetrieveValueFromXML_EventData(row, "LogonType")))

                    AdvancedTitlesStrBuilder.AppendLine("Logon Process Name: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "LogonProcessName"))

                    AdvancedTitlesStrBuilder.AppendLine("Workstation Name: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "WorkstationName"))

                    AdvancedTitlesStrBuilder.AppendLine("Process ID: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "ProcessId"))

                    AdvancedTitlesStrBuilder.AppendLine("Process Name: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "ProcessName"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Address:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpAddress"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Port:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpPort"))
                Case 4627
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Group membership information")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4627 reads by position: user at 5, logon ID at 7 under the hex rule, logon
                    ' type at 8, and the group list at 11.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(5).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Target Logon ID:")
                    If row.properties(7).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(7).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Logon Type: ")
                    AdvancedValuesStrBuilder.AppendLine(LogonType(row.properties(8).value.ToString))

                    AdvancedTitlesStrBuilder.AppendLine("Group Membership: ")
                    ' SID returns one line per group, each ending in a line break.
                    AdvancedValuesStrBuilder.AppendLine(SID(row.properties(11).value.ToString))
                Case 4634
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Account logged off")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4634 reads user, logon ID and logon type at positions 1, 3 and 4; 4647 below
                    ' uses the same positions 1 and 3.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Target Logon ID:")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Logon Type: ")
                    AdvancedValuesStrBuilder.AppendLine(LogonType(row.properties(4).value.ToString))
                Case 4647
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("User initiated log off")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Target Logon ID:")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If
                Case 4648
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A logon attempted using explicit credentials")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' 4648 reads by name, including the subject's logon ID under the hex rule and
                    ' the target server name.
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "SubjectUserName"))

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID: ")
                    If RetrieveValueFromXML_EventData(row, "SubjectLogonId").StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "SubjectLogonId"))
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(RetrieveValueFromXML_EventData(row, "SubjectLogonId")))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "TargetUserName"))

                    AdvancedTitlesStrBuilder.AppendLine("Target Server Name:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "TargetServerName"))

                    AdvancedTitlesStrBuilder.AppendLine("Process Name:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "ProcessName"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Address:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpAddress"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Port:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpPort"))
                Case 4656
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A handle to an object was requested")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' 4656, 4659 and 4662 share user at 1 and object name at 6. 4656 takes its
                    ' mask from position 11, while the other two take it from 10.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Object Name: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Access Mask: ")
                    ' The access mask passes through AccessMask; a mask with several bits shows as
                    ' its bare hex digits.
                    AdvancedValuesStrBuilder.AppendLine(AccessMask(row.properties(11).value.ToString))
                Case 4659
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A handle to an object was requested with intent to delete")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Object Name: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Access Mask: ")
                    AdvancedValuesStrBuilder.AppendLine(AccessMask(row.properties(10).value.ToString))
                Case 4662
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An operation was performed on an object")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Object Name: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Access Mask: ")
                    AdvancedValuesStrBuilder.AppendLine(AccessMask(row.properties(10).value.ToString))
                Case 4663
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An attempt was made to access an object")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' 4663 takes its process name from position 11 and its mask from 9.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Object Name: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Process Name: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(11).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Access Mask: ")
                    AdvancedValuesStrBuilder.AppendLine(AccessMask(row.properties(9).value.ToString))
                Case 4672
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Special privileges assigned to new logon")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID: ")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Privilege List:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4688
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A new process has been created")

                    AdvancedTitlesStrBuilder.AppendLine("New Process: ")
                    ' 4688 reads by name; the parent process ID comes from the field named
                    ' ProcessId.
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "NewProcessName"))

                    AdvancedTitlesStrBuilder.AppendLine("New Process ID: ")
                    If RetrieveValueFromXML_EventData(row, "NewProcessId").StartsWith("0x") Then
                        ' Process IDs are shown in decimal. Convert.ToInt32 with base 16 accepts
                        ' the 0x prefix, so 0x1a4 becomes 420, and a value without the prefix is
                        ' shown as read.
                        AdvancedValuesStrBuilder.AppendLine(Convert.ToInt32(RetrieveValueFromXML_EventData(row, "NewProcessId"), 16))
                    Else
                        AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "NewProcessId"))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Parent Process:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "ParentProcessName"))

                    AdvancedTitlesStrBuilder.AppendLine("Parent Process ID: ")
                    If RetrieveValueFromXML_EventData(row, "ProcessId").StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(Convert.ToInt32(RetrieveValueFromXML_EventData(row, "ProcessId"), 16))
                    Else
                        AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "ProcessId"))
                    End If
                Case 4719
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("System audit policy was changed")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID: ")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Category / Subcategory:")
                    ' Position 6 holds the subcategory GUID, named by Category; position 7 holds
                    ' the policy codes, summarised by AuditPolicyChanges.
                    AdvancedValuesStrBuilder.AppendLine(Category(row.properties(6).value.ToString))

                    AdvancedTitlesStrBuilder.AppendLine("Audit Policy Changes:")
                    AdvancedValuesStrBuilder.AppendLine(AuditPolicyChanges(row.properties(7).value.ToString))
                Case 4723
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An attempt was made to change an account's password")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4723, 4724, 4735, 4760 and 4767 all read the target at position 0 and the
                    ' subject at 4.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4724
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An attempt was made to reset an account's password")
                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)
                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4735
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A security-enabled local group was changed")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)
                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4738
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A user account was changed")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4738 reads the target at 1 and the subject at 5, and points to the message
                    ' body rather than listing the changed attributes.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(5).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Changes Made:")
                    AdvancedValuesStrBuilder.AppendLine("See message body")
                Case 4740
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A user account was locked out")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Computer Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)
                Case 4742
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A computer account was changed")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    ' A dash at position 17 sends the reader to the message body; any other value
                    ' is shown as the password-last-set text.
                    If row.properties(17).value.ToString = "-" Then
                        AdvancedTitlesStrBuilder.AppendLine("Changes Made:")
                        AdvancedValuesStrBuilder.AppendLine("See message body")
                    Else
                        AdvancedTitlesStrBuilder.AppendLine("Password Last Set:")
                        AdvancedValuesStrBuilder.AppendLine(row.properties(17).value.ToString)
                    End If
                Case 4760
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A security-disabled universal  group was changed")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4761
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A member was added to a security-disabled universal group")

                    AdvancedTitlesStrBuilder.AppendLine("User Added: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Group:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(2).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Account Used:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)
                Case 4767
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A user account was unlocked")
                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)
                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4768
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Kerberos authentication ticket requested")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4768 reads positions 0, 3, 9 and 10. 4769 below reads the same four fields
                    ' by name, and 4770 reads them at 0, 2, 6 and 7.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Service Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("IP Address: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(9).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("IP Port: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(10).value.ToString)
                Case 4769
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Kerberos service ticket requested")


                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "TargetUserName"))

                    AdvancedTitlesStrBuilder.AppendLine("Service Name:")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "ServiceName"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Address: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpAddress"))

                    AdvancedTitlesStrBuilder.AppendLine("IP Port: ")
                    AdvancedValuesStrBuilder.AppendLine(RetrieveValueFromXML_EventData(row, "IpPort"))
                Case 4770
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Kerberos service ticket renewed")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Service Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(2).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("IP Address: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("IP Port: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)
                ' For this ID only the short message is given.
                Case 4774
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An account was mapped for logon")
                Case 4776
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("The computer attempted to validate the credentials for an account")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Computer:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(2).value.ToString)
                Case 4797
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An attempt was made to query the existence of a blank password for an account")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID: ")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' The target user comes from position 5 and the computer from 4, the reverse
                    ' of the order in which they are shown.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(5).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Computer:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4798
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A user's local group membership was enumerated")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    ' 4798 and 4799 read the target at 0, process name at 8, process ID at 7
                    ' (decimal rule) and logon ID at 6 (hex rule).
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)
                    AdvancedTitlesStrBuilder.AppendLine("Caller Process Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(8).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Caller Process ID:")
                    If row.properties(7).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(Convert.ToInt32(row.properties(7).value.ToString, 16))
                    Else
                        AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID:")
                    If row.properties(6).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(6).value.ToString))
                    End If
                Case 4799
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A security-enabled local group membership was enumerated")

                    AdvancedTitlesStrBuilder.AppendLine("Target User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(0).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Caller Process Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(8).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Caller Process ID:")
                    If row.properties(7).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(Convert.ToInt32(row.properties(7).value.ToString, 16))
                    Else
                        AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID:")
                    If row.properties(6).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(6).value.ToString))
                    End If
                Case 4904
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An attempt was made to register a security event source")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' 4904 and 4905 share one layout: user at 1, logon ID at 3, source name at 4,
                    ' process ID at 6, process name at 7.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID:")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Process ID:")
                    If row.properties(6).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(Convert.ToInt32(row.properties(6).value.ToString, 16))
                    Else
                        AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Process Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Audit Source Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 4905
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("An attempt was made to unregister a security event source")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID:")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Process ID:")
                    If row.properties(6).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(Convert.ToInt32(row.properties(6).value.ToString, 16))
                    Else
                        AdvancedValuesStrBuilder.AppendLine(row.properties(6).value.ToString)
                    End If

                    AdvancedTitlesStrBuilder.AppendLine("Process Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Audit Source Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(4).value.ToString)
                Case 6272
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Network Policy Server granted access to a user")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' The three network policy events read the user at 1. 6272 adds the FQDN at 3
                    ' and the IP at 16, 6273 adds the reason at 25, and 6278 adds only the FQDN.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("FQDN:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("IP Address:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(16).value.ToString)
                Case 6273
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Network Policy Server denied access to a user")


                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Reason:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(25).value.ToString)
                Case 6278
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("Network Policy Server granted full access to a user because the host met the defined health policy")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("FQDN:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                Case 6416
                    AdvancedTitlesStrBuilder.AppendLine("Short Message:")
                    AdvancedValuesStrBuilder.AppendLine("A new external device was recognized by the system")

                    AdvancedTitlesStrBuilder.AppendLine("Subject User: ")
                    ' 6416 reads the user at 1, logon ID at 3, device name at 5 and class name at
                    ' 7.
                    AdvancedValuesStrBuilder.AppendLine(row.properties(1).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Subject Logon ID:")
                    If row.properties(3).value.ToString.StartsWith("0x") Then
                        AdvancedValuesStrBuilder.AppendLine(row.properties(3).value.ToString)
                    Else
                        AdvancedValuesStrBuilder.AppendLine("0x" & Hex(row.properties(3).value.ToString))
                    End If


                    AdvancedTitlesStrBuilder.AppendLine("Device Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(5).value.ToString)

                    AdvancedTitlesStrBuilder.AppendLine("Class Name:")
                    AdvancedValuesStrBuilder.AppendLine(row.properties(7).value.ToString)
            End Select

        Catch ex As Exception
            ' Only the values builder gets the error line; the remaining titles and values for
            ' this event are skipped.
            AdvancedValuesStrBuilder.AppendLine("Error - " & ex.Message)
        End Try

        ' Both texts are returned even when empty, so the caller appends them without checks.
        f = New AdvancedFields()
        f.Titles = AdvancedTitlesStrBuilder.ToString
        f.Values = AdvancedValuesStrBuilder.ToString

        Return f
    End Function

    ''' <summary>
    ''' Shortens a string by keeping its start and its end around " ... ". Nothing gives an empty
    ''' string, and a string no longer than maxLength is returned whole. With maxLength 50, an
    ''' 80-character path keeps its first 22 characters, adds the five characters of " ... ", and
    ''' keeps the last 22 from index 58, giving 49 characters.
    ''' </summary>
    Shared Function ReturnShortString(str As String, maxLength As Integer) As String
        Dim newLeftCutoff As Integer
        Dim newRightCutoff As Integer

        If str Is Nothing Then
            Return ""
        End If

        If str.Length <= maxLength Then
            Return str
        End If

        ' maxLength / 2 - 2.5 is a Double. Assigning it to an Integer rounds half to even, like
        ' CInt on the next line, so 22.5 becomes 22 on both sides.
        newLeftCutoff = maxLength / 2 - 2.5
        newRightCutoff = str.Length - CInt(maxLength / 2 - 2.5)
        Dim sb As New StringBuilder
        sb.Append(str.Substring(0, newLeftCutoff) + " ... " + str.Substring(newRightCutoff))

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Opens the link's web page by handing its address to the shell.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.tormebex.co.uk/")
    End Sub

    ''' <summary>
    ''' Shows the DevExpress overlay over the given control and returns its handle, which must be
    ''' passed to CloseProgressPanel to remove the overlay.
    ''' </summary>
    Private Function ShowProgressPanel(ByVal ControlName As Control) As IOverlaySplashScreenHandle
        Return SplashScreenManager.ShowOverlayForm(ControlName)
    End Function

    Private Sub CloseProgressPanel(ByVal handle As IOverlaySplashScreenHandle)
        If Not handle Is Nothing Then
            SplashScreenManager.CloseOverlayForm(handle)
        End If
    End Sub

    ''' <summary>
    ''' Loads the log chosen in the drop-down. The name is joined to the system log folder, shown
    ''' shortened in the label with the full path as its tooltip, and wrapped into a query that
    ''' selects every event from that file. Unlike the Open button, this handler shows no overlay
    ''' while reading.
    ''' </summary>
    Private Async Sub comboEventLog_Viewer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboEventLog_Viewer.SelectedIndexChanged
        ' SelectedItem is Nothing when the selection is cleared, and then nothing is loaded.
        If comboEventLog_Viewer.SelectedItem IsNot Nothing Then
            LogToSearch = "C:\Windows\System32\winevt\logs\" & comboEventLog_Viewer.SelectedItem.ToString
            lblFilenameViewer.Text = "Selected Log: " & ReturnShortString(LogToSearch, 50)

            ToolTip1.SetToolTip(lblFilenameViewer, LogToSearch)

            ' Escape turns characters such as & or an apostrophe in the path into XML entities, so
            ' the query stays well-formed. The Select of * takes every event.
            Query = "<QueryList>
                        <Query Id='0' Path='file://" & System.Security.SecurityElement.Escape(LogToSearch) & "'>
                            <Select Path='file://" & System.Security.SecurityElement.Escape(LogToSearch) & "'>
                            *
                            </Select>
                        </Query>
                    </QueryList>"

            ' The read runs off the UI thread so the form keeps responding. As for Open, the grid is
            ' unbound and both ways to load are disabled until the read has finished, so no second
            ' load fills the same list at the same time.
            comboEventLog_Viewer.Enabled = False
            btnOpenEVTXFileView.Enabled = False
            GridControl_Viewer.DataSource = Nothing

            ' RunQueryFile reads LogToSearch, set above, and refills the shared list on a worker
            ' thread. The Await resumes on the UI thread, where the grid may be touched.
            Await Task.Run(Sub() Me.RunQueryFile(Query, EventViewerResultsCollection))

            ' Binding happens only after the read has finished, so the Message lookups by index
            ' see the complete list.
            PopulateGrid(GridControl_Viewer, EventViewerResultsCollection)
            comboEventLog_Viewer.Enabled = True
            btnOpenEVTXFileView.Enabled = True
            ' Focus is handed to the grid so its rows can be moved through with the keyboard at
            ' once.
            GridView_Viewer.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Loads a log file picked through an open dialog that starts in the system log folder. It uses
    ''' the same query shape, shared list and rebinding as the drop-down, plus an overlay over the
    ''' form during the read.
    ''' </summary>
    Private Async Sub btnOpenEVTXFileView_Click(sender As Object, e As EventArgs) Handles btnOpenEVTXFileView.Click
        Dim Log As OpenFileDialog = New OpenFileDialog

        ' Define title of OSD windows
        Log.Title = "Choose file To open"

        ' Set initial directory for OSD
        Log.InitialDirectory = "C:\Windows\System32\winevt\Logs"

        ' Set file type filters
        Log.Filter = "Event Log (*.evtx)|*.evtx"

        ' Ensure that only the correct filter name is used
        Log.FilterIndex = 2

        ' Before exit return to current directory 
        Log.RestoreDirectory = True

        ' Open the selected file
        If Log.ShowDialog() = DialogResult.OK Then
            ' Any chosen path, not only one in the system folder, becomes the file RunQueryFile
            ' opens.
            LogToSearch = Log.FileName

            lblFilenameViewer.Text = "Selected Log: " & ReturnShortString(LogToSearch, 50)

            ToolTip1.SetToolTip(lblFilenameViewer, LogToSearch)

            ' Same query text as the drop-down builds, with the chosen path escaped into both Path
            ' attributes.
            Query = "<QueryList>
                        <Query Id='0' Path='file://" & System.Security.SecurityElement.Escape(LogToSearch) & "'>
                            <Select Path='file://" & System.Security.SecurityElement.Escape(LogToSearch) & "'>
                            *
                            </Select>
                        </Query>
                    </QueryList>"

            ' Disabling Open and the drop-down during the read keeps a second load from filling the
            ' same list at the same time. The overlay covers the form until the grid is bound again.
            btnOpenEVTXFileView.Enabled = False
            comboEventLog_Viewer.Enabled = False
            OverlayHandle = ShowProgressPanel(Me)

            GridControl_Viewer.DataSource = Nothing

            ' The same worker-thread read the drop-down uses; the Await returns to the UI thread
            ' before the grid is bound.
            Await Task.Run(Sub() Me.RunQueryFile(Query, EventViewerResultsCollection))

            PopulateGrid(GridControl_Viewer, EventViewerResultsCollection)

            ' The overlay is closed and the controls re-enabled only after the grid has been
            ' rebound.
            CloseProgressPanel(OverlayHandle)
            btnOpenEVTXFileView.Enabled = True
            comboEventLog_Viewer.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Carrier returned by GetAdvancedFields: one text for the title label and one for the value
    ''' label, whose lines correspond by position.
    ''' </summary>
    Class AdvancedFields
        Public Titles As String
        Public Values As String
    End Class
End Class
