<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.team1dropdown = New System.Windows.Forms.ComboBox
        Me.team1transferbutton = New System.Windows.Forms.Button
        Me.team1dismissbutton = New System.Windows.Forms.Button
        Me.team1nominatebutton = New System.Windows.Forms.Button
        Me.team1jerseynumbersdropdown = New System.Windows.Forms.ComboBox
        Me.team1jerseynumberlabel = New System.Windows.Forms.Label
        Me.opendbbutton = New System.Windows.Forms.Button
        Me.savedbbutton = New System.Windows.Forms.Button
        Me.Team1GroupBox = New System.Windows.Forms.GroupBox
        Me.playerlist1 = New System.Windows.Forms.DataGridView
        Me.Nr = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Playername = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Position = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.positionid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.playerid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProgressbarTextLabel = New System.Windows.Forms.Label
        Me.Team2GroupBox = New System.Windows.Forms.GroupBox
        Me.team2dropdown = New System.Windows.Forms.ComboBox
        Me.playerlist2 = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.team2transferbutton = New System.Windows.Forms.Button
        Me.team2jerseynumberlabel = New System.Windows.Forms.Label
        Me.team2dismissbutton = New System.Windows.Forms.Button
        Me.team2jerseynumbersdropdown = New System.Windows.Forms.ComboBox
        Me.team2nominatebutton = New System.Windows.Forms.Button
        Me.helpbutton = New System.Windows.Forms.Button
        Me.myfhleditingbutton = New System.Windows.Forms.Button
        Me.Werbungpanel = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.titellable = New System.Windows.Forms.Label
        Me.regenerateformationsbutton = New System.Windows.Forms.Button
        Me.Team1GroupBox.SuspendLayout()
        CType(Me.playerlist1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Team2GroupBox.SuspendLayout()
        CType(Me.playerlist2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Werbungpanel.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'team1dropdown
        '
        Me.team1dropdown.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team1dropdown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.team1dropdown.FormattingEnabled = True
        Me.team1dropdown.Location = New System.Drawing.Point(16, 19)
        Me.team1dropdown.Name = "team1dropdown"
        Me.team1dropdown.Size = New System.Drawing.Size(251, 21)
        Me.team1dropdown.TabIndex = 104
        '
        'team1transferbutton
        '
        Me.team1transferbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team1transferbutton.Location = New System.Drawing.Point(273, 19)
        Me.team1transferbutton.Name = "team1transferbutton"
        Me.team1transferbutton.Size = New System.Drawing.Size(75, 23)
        Me.team1transferbutton.TabIndex = 107
        Me.team1transferbutton.Text = "Transfer"
        Me.team1transferbutton.UseVisualStyleBackColor = False
        '
        'team1dismissbutton
        '
        Me.team1dismissbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team1dismissbutton.Location = New System.Drawing.Point(273, 77)
        Me.team1dismissbutton.Name = "team1dismissbutton"
        Me.team1dismissbutton.Size = New System.Drawing.Size(75, 23)
        Me.team1dismissbutton.TabIndex = 108
        Me.team1dismissbutton.Text = "Dismiss"
        Me.team1dismissbutton.UseVisualStyleBackColor = False
        '
        'team1nominatebutton
        '
        Me.team1nominatebutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team1nominatebutton.Location = New System.Drawing.Point(273, 48)
        Me.team1nominatebutton.Name = "team1nominatebutton"
        Me.team1nominatebutton.Size = New System.Drawing.Size(75, 23)
        Me.team1nominatebutton.TabIndex = 109
        Me.team1nominatebutton.Text = "Copy"
        Me.team1nominatebutton.UseVisualStyleBackColor = False
        '
        'team1jerseynumbersdropdown
        '
        Me.team1jerseynumbersdropdown.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team1jerseynumbersdropdown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.team1jerseynumbersdropdown.FormattingEnabled = True
        Me.team1jerseynumbersdropdown.Location = New System.Drawing.Point(16, 77)
        Me.team1jerseynumbersdropdown.Name = "team1jerseynumbersdropdown"
        Me.team1jerseynumbersdropdown.Size = New System.Drawing.Size(47, 21)
        Me.team1jerseynumbersdropdown.TabIndex = 110
        '
        'team1jerseynumberlabel
        '
        Me.team1jerseynumberlabel.AutoSize = True
        Me.team1jerseynumberlabel.Location = New System.Drawing.Point(69, 82)
        Me.team1jerseynumberlabel.Name = "team1jerseynumberlabel"
        Me.team1jerseynumberlabel.Size = New System.Drawing.Size(77, 13)
        Me.team1jerseynumberlabel.TabIndex = 111
        Me.team1jerseynumberlabel.Text = "Jersey number"
        '
        'opendbbutton
        '
        Me.opendbbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.opendbbutton.Location = New System.Drawing.Point(12, 12)
        Me.opendbbutton.Name = "opendbbutton"
        Me.opendbbutton.Size = New System.Drawing.Size(108, 23)
        Me.opendbbutton.TabIndex = 112
        Me.opendbbutton.Text = "Open database"
        Me.opendbbutton.UseVisualStyleBackColor = False
        '
        'savedbbutton
        '
        Me.savedbbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.savedbbutton.Location = New System.Drawing.Point(126, 12)
        Me.savedbbutton.Name = "savedbbutton"
        Me.savedbbutton.Size = New System.Drawing.Size(108, 23)
        Me.savedbbutton.TabIndex = 113
        Me.savedbbutton.Text = "Save database"
        Me.savedbbutton.UseVisualStyleBackColor = False
        '
        'Team1GroupBox
        '
        Me.Team1GroupBox.Controls.Add(Me.team1dropdown)
        Me.Team1GroupBox.Controls.Add(Me.playerlist1)
        Me.Team1GroupBox.Controls.Add(Me.team1transferbutton)
        Me.Team1GroupBox.Controls.Add(Me.team1jerseynumberlabel)
        Me.Team1GroupBox.Controls.Add(Me.team1dismissbutton)
        Me.Team1GroupBox.Controls.Add(Me.team1jerseynumbersdropdown)
        Me.Team1GroupBox.Controls.Add(Me.team1nominatebutton)
        Me.Team1GroupBox.Location = New System.Drawing.Point(12, 59)
        Me.Team1GroupBox.Name = "Team1GroupBox"
        Me.Team1GroupBox.Size = New System.Drawing.Size(360, 495)
        Me.Team1GroupBox.TabIndex = 114
        Me.Team1GroupBox.TabStop = False
        Me.Team1GroupBox.Text = "Team1"
        '
        'playerlist1
        '
        Me.playerlist1.AllowUserToAddRows = False
        Me.playerlist1.AllowUserToDeleteRows = False
        Me.playerlist1.AllowUserToResizeRows = False
        Me.playerlist1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.playerlist1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.playerlist1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.playerlist1.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.playerlist1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.playerlist1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.playerlist1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.playerlist1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.playerlist1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.playerlist1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Nr, Me.Playername, Me.Position, Me.ID, Me.positionid, Me.playerid})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.playerlist1.DefaultCellStyle = DataGridViewCellStyle2
        Me.playerlist1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.playerlist1.GridColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.playerlist1.Location = New System.Drawing.Point(16, 106)
        Me.playerlist1.Name = "playerlist1"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.playerlist1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.playerlist1.RowHeadersVisible = False
        Me.playerlist1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.playerlist1.ShowCellErrors = False
        Me.playerlist1.ShowCellToolTips = False
        Me.playerlist1.ShowEditingIcon = False
        Me.playerlist1.ShowRowErrors = False
        Me.playerlist1.Size = New System.Drawing.Size(332, 377)
        Me.playerlist1.TabIndex = 106
        '
        'Nr
        '
        Me.Nr.FillWeight = 30.81599!
        Me.Nr.HeaderText = "Nr."
        Me.Nr.Name = "Nr"
        '
        'Playername
        '
        Me.Playername.FillWeight = 223.4987!
        Me.Playername.HeaderText = "Name"
        Me.Playername.Name = "Playername"
        '
        'Position
        '
        Me.Position.FillWeight = 45.68528!
        Me.Position.HeaderText = "Position"
        Me.Position.Name = "Position"
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        '
        'positionid
        '
        Me.positionid.HeaderText = "positionid"
        Me.positionid.Name = "positionid"
        Me.positionid.Visible = False
        '
        'playerid
        '
        Me.playerid.HeaderText = "playerid"
        Me.playerid.Name = "playerid"
        Me.playerid.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar.Location = New System.Drawing.Point(8, 2)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(143, 16)
        Me.ProgressBar.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ProgressbarTextLabel)
        Me.Panel1.Controls.Add(Me.ProgressBar)
        Me.Panel1.Location = New System.Drawing.Point(0, 563)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(774, 22)
        Me.Panel1.TabIndex = 115
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(304, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(463, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "© Copyright 2012 - 2012 | Programmed by Alex | http://www.league-portal.example | Hosted by ht" & _
            "tp://webhosting-provider.example"
        '
        'ProgressbarTextLabel
        '
        Me.ProgressbarTextLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressbarTextLabel.AutoSize = True
        Me.ProgressbarTextLabel.Location = New System.Drawing.Point(157, 4)
        Me.ProgressbarTextLabel.Name = "ProgressbarTextLabel"
        Me.ProgressbarTextLabel.Size = New System.Drawing.Size(0, 13)
        Me.ProgressbarTextLabel.TabIndex = 2
        '
        'Team2GroupBox
        '
        Me.Team2GroupBox.Controls.Add(Me.team2dropdown)
        Me.Team2GroupBox.Controls.Add(Me.playerlist2)
        Me.Team2GroupBox.Controls.Add(Me.team2transferbutton)
        Me.Team2GroupBox.Controls.Add(Me.team2jerseynumberlabel)
        Me.Team2GroupBox.Controls.Add(Me.team2dismissbutton)
        Me.Team2GroupBox.Controls.Add(Me.team2jerseynumbersdropdown)
        Me.Team2GroupBox.Controls.Add(Me.team2nominatebutton)
        Me.Team2GroupBox.Location = New System.Drawing.Point(399, 59)
        Me.Team2GroupBox.Name = "Team2GroupBox"
        Me.Team2GroupBox.Size = New System.Drawing.Size(360, 495)
        Me.Team2GroupBox.TabIndex = 116
        Me.Team2GroupBox.TabStop = False
        Me.Team2GroupBox.Text = "Team2"
        '
        'team2dropdown
        '
        Me.team2dropdown.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team2dropdown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.team2dropdown.FormattingEnabled = True
        Me.team2dropdown.Location = New System.Drawing.Point(97, 21)
        Me.team2dropdown.Name = "team2dropdown"
        Me.team2dropdown.Size = New System.Drawing.Size(251, 21)
        Me.team2dropdown.TabIndex = 104
        '
        'playerlist2
        '
        Me.playerlist2.AllowUserToAddRows = False
        Me.playerlist2.AllowUserToDeleteRows = False
        Me.playerlist2.AllowUserToOrderColumns = True
        Me.playerlist2.AllowUserToResizeColumns = False
        Me.playerlist2.AllowUserToResizeRows = False
        Me.playerlist2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.playerlist2.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.playerlist2.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.playerlist2.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.playerlist2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.playerlist2.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised
        Me.playerlist2.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.playerlist2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.playerlist2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.playerlist2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.playerlist2.DefaultCellStyle = DataGridViewCellStyle5
        Me.playerlist2.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.playerlist2.GridColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.playerlist2.Location = New System.Drawing.Point(16, 106)
        Me.playerlist2.Name = "playerlist2"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.playerlist2.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.playerlist2.RowHeadersVisible = False
        Me.playerlist2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.playerlist2.ShowCellErrors = False
        Me.playerlist2.ShowCellToolTips = False
        Me.playerlist2.ShowEditingIcon = False
        Me.playerlist2.ShowRowErrors = False
        Me.playerlist2.Size = New System.Drawing.Size(332, 377)
        Me.playerlist2.TabIndex = 106
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.FillWeight = 30.81599!
        Me.DataGridViewTextBoxColumn1.HeaderText = "Nr."
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Visible = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.FillWeight = 223.4987!
        Me.DataGridViewTextBoxColumn2.HeaderText = "Name"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.FillWeight = 45.68528!
        Me.DataGridViewTextBoxColumn3.HeaderText = "Position"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "ID"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Visible = False
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "positionid"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.Visible = False
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "playerid"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.Visible = False
        '
        'team2transferbutton
        '
        Me.team2transferbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team2transferbutton.Location = New System.Drawing.Point(16, 21)
        Me.team2transferbutton.Name = "team2transferbutton"
        Me.team2transferbutton.Size = New System.Drawing.Size(75, 23)
        Me.team2transferbutton.TabIndex = 107
        Me.team2transferbutton.Text = "Transfer"
        Me.team2transferbutton.UseVisualStyleBackColor = False
        '
        'team2jerseynumberlabel
        '
        Me.team2jerseynumberlabel.AutoSize = True
        Me.team2jerseynumberlabel.Location = New System.Drawing.Point(218, 87)
        Me.team2jerseynumberlabel.Name = "team2jerseynumberlabel"
        Me.team2jerseynumberlabel.Size = New System.Drawing.Size(77, 13)
        Me.team2jerseynumberlabel.TabIndex = 111
        Me.team2jerseynumberlabel.Text = "Jersey number"
        '
        'team2dismissbutton
        '
        Me.team2dismissbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team2dismissbutton.Location = New System.Drawing.Point(16, 79)
        Me.team2dismissbutton.Name = "team2dismissbutton"
        Me.team2dismissbutton.Size = New System.Drawing.Size(75, 23)
        Me.team2dismissbutton.TabIndex = 108
        Me.team2dismissbutton.Text = "Dismiss"
        Me.team2dismissbutton.UseVisualStyleBackColor = False
        '
        'team2jerseynumbersdropdown
        '
        Me.team2jerseynumbersdropdown.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team2jerseynumbersdropdown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.team2jerseynumbersdropdown.FormattingEnabled = True
        Me.team2jerseynumbersdropdown.Location = New System.Drawing.Point(301, 82)
        Me.team2jerseynumbersdropdown.Name = "team2jerseynumbersdropdown"
        Me.team2jerseynumbersdropdown.Size = New System.Drawing.Size(47, 21)
        Me.team2jerseynumbersdropdown.TabIndex = 110
        '
        'team2nominatebutton
        '
        Me.team2nominatebutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.team2nominatebutton.Location = New System.Drawing.Point(16, 50)
        Me.team2nominatebutton.Name = "team2nominatebutton"
        Me.team2nominatebutton.Size = New System.Drawing.Size(75, 23)
        Me.team2nominatebutton.TabIndex = 109
        Me.team2nominatebutton.Text = "Copy"
        Me.team2nominatebutton.UseVisualStyleBackColor = False
        '
        'helpbutton
        '
        Me.helpbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.helpbutton.Location = New System.Drawing.Point(651, 12)
        Me.helpbutton.Name = "helpbutton"
        Me.helpbutton.Size = New System.Drawing.Size(108, 23)
        Me.helpbutton.TabIndex = 118
        Me.helpbutton.Text = "Help"
        Me.helpbutton.UseVisualStyleBackColor = False
        '
        'myfhleditingbutton
        '
        Me.myfhleditingbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.myfhleditingbutton.Location = New System.Drawing.Point(537, 12)
        Me.myfhleditingbutton.Name = "myfhleditingbutton"
        Me.myfhleditingbutton.Size = New System.Drawing.Size(108, 23)
        Me.myfhleditingbutton.TabIndex = 117
        Me.myfhleditingbutton.Text = "MyMELVIFEN-Editing"
        Me.myfhleditingbutton.UseVisualStyleBackColor = False
        '
        'Werbungpanel
        '
        Me.Werbungpanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.Werbungpanel.Controls.Add(Me.Label2)
        Me.Werbungpanel.Controls.Add(Me.PictureBox5)
        Me.Werbungpanel.Controls.Add(Me.titellable)
        Me.Werbungpanel.Location = New System.Drawing.Point(9, 41)
        Me.Werbungpanel.Name = "Werbungpanel"
        Me.Werbungpanel.Size = New System.Drawing.Size(750, 513)
        Me.Werbungpanel.TabIndex = 120
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(172, 318)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(443, 50)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "Have fun using this programm!!!"
        '
        'PictureBox5
        '
        Me.PictureBox5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox5.ErrorImage = Nothing
        Me.PictureBox5.Image = My.Resources.Resources.logo
        Me.PictureBox5.InitialImage = Nothing
        Me.PictureBox5.Location = New System.Drawing.Point(288, 33)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(161, 178)
        Me.PictureBox5.TabIndex = 23
        Me.PictureBox5.TabStop = False
        '
        'titellable
        '
        Me.titellable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.titellable.AutoSize = True
        Me.titellable.Font = New System.Drawing.Font("Microsoft Sans Serif", 25.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.titellable.ForeColor = System.Drawing.Color.RoyalBlue
        Me.titellable.Location = New System.Drawing.Point(200, 218)
        Me.titellable.Name = "titellable"
        Me.titellable.Size = New System.Drawing.Size(384, 39)
        Me.titellable.TabIndex = 28
        Me.titellable.Text = "Welcome to the MELVIFEN-Transfer-Manager"
        '
        'regenerateformationsbutton
        '
        Me.regenerateformationsbutton.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.regenerateformationsbutton.Location = New System.Drawing.Point(319, 12)
        Me.regenerateformationsbutton.Name = "regenerateformationsbutton"
        Me.regenerateformationsbutton.Size = New System.Drawing.Size(150, 23)
        Me.regenerateformationsbutton.TabIndex = 121
        Me.regenerateformationsbutton.Text = "Regenerate Formationsdata"
        Me.regenerateformationsbutton.UseVisualStyleBackColor = False
        Me.regenerateformationsbutton.Visible = False
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(771, 584)
        Me.Controls.Add(Me.regenerateformationsbutton)
        Me.Controls.Add(Me.helpbutton)
        Me.Controls.Add(Me.myfhleditingbutton)
        Me.Controls.Add(Me.Team2GroupBox)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Team1GroupBox)
        Me.Controls.Add(Me.savedbbutton)
        Me.Controls.Add(Me.opendbbutton)
        Me.Controls.Add(Me.Werbungpanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Main"
        Me.Text = "view.Databaseversion 3.0"
        Me.Team1GroupBox.ResumeLayout(False)
        Me.Team1GroupBox.PerformLayout()
        CType(Me.playerlist1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Team2GroupBox.ResumeLayout(False)
        Me.Team2GroupBox.PerformLayout()
        CType(Me.playerlist2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Werbungpanel.ResumeLayout(False)
        Me.Werbungpanel.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents team1dropdown As System.Windows.Forms.ComboBox
    Friend WithEvents team1transferbutton As System.Windows.Forms.Button
    Friend WithEvents team1dismissbutton As System.Windows.Forms.Button
    Friend WithEvents team1nominatebutton As System.Windows.Forms.Button
    Friend WithEvents team1jerseynumbersdropdown As System.Windows.Forms.ComboBox
    Friend WithEvents team1jerseynumberlabel As System.Windows.Forms.Label
    Friend WithEvents opendbbutton As System.Windows.Forms.Button
    Friend WithEvents savedbbutton As System.Windows.Forms.Button
    Friend WithEvents Team1GroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents playerlist1 As System.Windows.Forms.DataGridView
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ProgressbarTextLabel As System.Windows.Forms.Label
    Friend WithEvents Team2GroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents team2dropdown As System.Windows.Forms.ComboBox
    Friend WithEvents playerlist2 As System.Windows.Forms.DataGridView
    Friend WithEvents team2transferbutton As System.Windows.Forms.Button
    Friend WithEvents team2jerseynumberlabel As System.Windows.Forms.Label
    Friend WithEvents team2dismissbutton As System.Windows.Forms.Button
    Friend WithEvents team2jerseynumbersdropdown As System.Windows.Forms.ComboBox
    Friend WithEvents team2nominatebutton As System.Windows.Forms.Button
    Friend WithEvents helpbutton As System.Windows.Forms.Button
    Friend WithEvents myfhleditingbutton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Werbungpanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents titellable As System.Windows.Forms.Label
    Friend WithEvents regenerateformationsbutton As System.Windows.Forms.Button
    Friend WithEvents Nr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Playername As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Position As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents positionid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents playerid As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
