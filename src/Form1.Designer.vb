<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.GridControl_Viewer = New DevExpress.XtraGrid.GridControl()
        Me.GridView_Viewer = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupControl_Advanced_Viewer = New DevExpress.XtraEditors.GroupControl()
        Me.lbl_Values_Viewer = New DevExpress.XtraEditors.LabelControl()
        Me.lbl_Titles_Viewer = New DevExpress.XtraEditors.LabelControl()
        Me.btnOpenEVTXFileView = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl_Viewer_ViewOptions = New DevExpress.XtraEditors.GroupControl()
        Me.chkboxConditionalFormatting_Viewer = New System.Windows.Forms.CheckBox()
        Me.chkboxMergeCells_Viewer = New System.Windows.Forms.CheckBox()
        Me.comboEventLog_Viewer = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.lblFilenameViewer = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        CType(Me.GridControl_Viewer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView_Viewer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl_Advanced_Viewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl_Advanced_Viewer.SuspendLayout()
        CType(Me.GroupControl_Viewer_ViewOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl_Viewer_ViewOptions.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl_Viewer
        '
        Me.GridControl_Viewer.Location = New System.Drawing.Point(386, 12)
        Me.GridControl_Viewer.MainView = Me.GridView_Viewer
        Me.GridControl_Viewer.Name = "GridControl_Viewer"
        Me.GridControl_Viewer.Size = New System.Drawing.Size(748, 244)
        Me.GridControl_Viewer.TabIndex = 0
        Me.GridControl_Viewer.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView_Viewer})
        '
        'GridView_Viewer
        '
        Me.GridView_Viewer.GridControl = Me.GridControl_Viewer
        Me.GridView_Viewer.Name = "GridView_Viewer"
        '
        'GroupControl_Advanced_Viewer
        '
        Me.GroupControl_Advanced_Viewer.Controls.Add(Me.lbl_Values_Viewer)
        Me.GroupControl_Advanced_Viewer.Controls.Add(Me.lbl_Titles_Viewer)
        Me.GroupControl_Advanced_Viewer.Location = New System.Drawing.Point(386, 263)
        Me.GroupControl_Advanced_Viewer.Name = "GroupControl_Advanced_Viewer"
        Me.GroupControl_Advanced_Viewer.Size = New System.Drawing.Size(748, 267)
        Me.GroupControl_Advanced_Viewer.TabIndex = 1
        Me.GroupControl_Advanced_Viewer.Text = "Advanced"
        '
        'lbl_Values_Viewer
        '
        Me.lbl_Values_Viewer.Location = New System.Drawing.Point(208, 39)
        Me.lbl_Values_Viewer.Name = "lbl_Values_Viewer"
        Me.lbl_Values_Viewer.Size = New System.Drawing.Size(85, 13)
        Me.lbl_Values_Viewer.TabIndex = 1
        Me.lbl_Values_Viewer.Text = "lbl_Values_Viewer"
        '
        'lbl_Titles_Viewer
        '
        Me.lbl_Titles_Viewer.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Titles_Viewer.Appearance.Options.UseFont = True
        Me.lbl_Titles_Viewer.Location = New System.Drawing.Point(12, 39)
        Me.lbl_Titles_Viewer.Name = "lbl_Titles_Viewer"
        Me.lbl_Titles_Viewer.Size = New System.Drawing.Size(96, 13)
        Me.lbl_Titles_Viewer.TabIndex = 0
        Me.lbl_Titles_Viewer.Text = "lbl_Titles_Viewer"
        '
        'btnOpenEVTXFileView
        '
        Me.btnOpenEVTXFileView.Location = New System.Drawing.Point(21, 128)
        Me.btnOpenEVTXFileView.Name = "btnOpenEVTXFileView"
        Me.btnOpenEVTXFileView.Size = New System.Drawing.Size(50, 23)
        Me.btnOpenEVTXFileView.TabIndex = 54
        Me.btnOpenEVTXFileView.Text = "Open"
        '
        'GroupControl_Viewer_ViewOptions
        '
        Me.GroupControl_Viewer_ViewOptions.Controls.Add(Me.chkboxConditionalFormatting_Viewer)
        Me.GroupControl_Viewer_ViewOptions.Controls.Add(Me.chkboxMergeCells_Viewer)
        Me.GroupControl_Viewer_ViewOptions.Location = New System.Drawing.Point(12, 226)
        Me.GroupControl_Viewer_ViewOptions.Name = "GroupControl_Viewer_ViewOptions"
        Me.GroupControl_Viewer_ViewOptions.Size = New System.Drawing.Size(368, 92)
        Me.GroupControl_Viewer_ViewOptions.TabIndex = 58
        Me.GroupControl_Viewer_ViewOptions.Text = "View Options"
        '
        'chkboxConditionalFormatting_Viewer
        '
        Me.chkboxConditionalFormatting_Viewer.AutoSize = True
        Me.chkboxConditionalFormatting_Viewer.Location = New System.Drawing.Point(21, 60)
        Me.chkboxConditionalFormatting_Viewer.Name = "chkboxConditionalFormatting_Viewer"
        Me.chkboxConditionalFormatting_Viewer.Size = New System.Drawing.Size(134, 17)
        Me.chkboxConditionalFormatting_Viewer.TabIndex = 52
        Me.chkboxConditionalFormatting_Viewer.Text = "Conditional Formatting"
        Me.chkboxConditionalFormatting_Viewer.UseVisualStyleBackColor = True
        '
        'chkboxMergeCells_Viewer
        '
        Me.chkboxMergeCells_Viewer.AutoSize = True
        Me.chkboxMergeCells_Viewer.Location = New System.Drawing.Point(21, 37)
        Me.chkboxMergeCells_Viewer.Name = "chkboxMergeCells_Viewer"
        Me.chkboxMergeCells_Viewer.Size = New System.Drawing.Size(81, 17)
        Me.chkboxMergeCells_Viewer.TabIndex = 50
        Me.chkboxMergeCells_Viewer.Text = "Merge Cells"
        Me.chkboxMergeCells_Viewer.UseVisualStyleBackColor = True
        '
        'comboEventLog_Viewer
        '
        Me.comboEventLog_Viewer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEventLog_Viewer.FormattingEnabled = True
        Me.comboEventLog_Viewer.Location = New System.Drawing.Point(21, 59)
        Me.comboEventLog_Viewer.Name = "comboEventLog_Viewer"
        Me.comboEventLog_Viewer.Size = New System.Drawing.Size(326, 21)
        Me.comboEventLog_Viewer.TabIndex = 59
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(303, 13)
        Me.Label1.TabIndex = 60
        Me.Label1.Text = "The drop down menu lists all .evtx files located in C:\Windows"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 102)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(263, 13)
        Me.Label2.TabIndex = 61
        Me.Label2.Text = "Alternatively click Open to select a different .evtx file"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.lblFilenameViewer)
        Me.GroupControl1.Controls.Add(Me.Label1)
        Me.GroupControl1.Controls.Add(Me.Label2)
        Me.GroupControl1.Controls.Add(Me.btnOpenEVTXFileView)
        Me.GroupControl1.Controls.Add(Me.comboEventLog_Viewer)
        Me.GroupControl1.Location = New System.Drawing.Point(15, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(365, 208)
        Me.GroupControl1.TabIndex = 59
        Me.GroupControl1.Text = "Log Selection"
        '
        'lblFilenameViewer
        '
        Me.lblFilenameViewer.AutoSize = True
        Me.lblFilenameViewer.Location = New System.Drawing.Point(18, 176)
        Me.lblFilenameViewer.Name = "lblFilenameViewer"
        Me.lblFilenameViewer.Size = New System.Drawing.Size(75, 13)
        Me.lblFilenameViewer.TabIndex = 62
        Me.lblFilenameViewer.Text = "Selected Log: "
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(9, 522)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(108, 13)
        Me.LinkLabel1.TabIndex = 79
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "© TormeBex"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1149, 544)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.GroupControl_Viewer_ViewOptions)
        Me.Controls.Add(Me.GroupControl_Advanced_Viewer)
        Me.Controls.Add(Me.GridControl_Viewer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Event Viewer (PE)"
        CType(Me.GridControl_Viewer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView_Viewer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl_Advanced_Viewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl_Advanced_Viewer.ResumeLayout(False)
        Me.GroupControl_Advanced_Viewer.PerformLayout()
        CType(Me.GroupControl_Viewer_ViewOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl_Viewer_ViewOptions.ResumeLayout(False)
        Me.GroupControl_Viewer_ViewOptions.PerformLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GridControl_Viewer As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView_Viewer As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GroupControl_Advanced_Viewer As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lbl_Values_Viewer As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lbl_Titles_Viewer As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnOpenEVTXFileView As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl_Viewer_ViewOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkboxConditionalFormatting_Viewer As System.Windows.Forms.CheckBox
    Friend WithEvents chkboxMergeCells_Viewer As System.Windows.Forms.CheckBox
    Friend WithEvents comboEventLog_Viewer As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents lblFilenameViewer As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel

End Class
