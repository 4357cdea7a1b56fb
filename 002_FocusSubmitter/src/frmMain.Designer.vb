<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.cmbManualsubmit = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnMark = New System.Windows.Forms.Button()
        Me.btnSign = New System.Windows.Forms.Button()
        Me.btnKeyPass = New System.Windows.Forms.Button()
        Me.picRefresh = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.jobGrid = New System.Windows.Forms.DataGridView()
        Me.cmbYear = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBrName = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbModule = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblCoName = New System.Windows.Forms.Label()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picRefresh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.jobGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtUserName)
        Me.GroupBox1.Controls.Add(Me.cmbManualsubmit)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.btnMark)
        Me.GroupBox1.Controls.Add(Me.btnSign)
        Me.GroupBox1.Controls.Add(Me.btnKeyPass)
        Me.GroupBox1.Controls.Add(Me.picRefresh)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.jobGrid)
        Me.GroupBox1.Controls.Add(Me.cmbYear)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtBrName)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmbModule)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.lblVersion)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 44)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1295, 474)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(805, 17)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.ReadOnly = True
        Me.txtUserName.Size = New System.Drawing.Size(191, 22)
        Me.txtUserName.TabIndex = 45
        '
        'cmbManualsubmit
        '
        Me.cmbManualsubmit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbManualsubmit.FormattingEnabled = True
        Me.cmbManualsubmit.Items.AddRange(New Object() {"YES", "NO"})
        Me.cmbManualsubmit.Location = New System.Drawing.Point(1148, 17)
        Me.cmbManualsubmit.Name = "cmbManualsubmit"
        Me.cmbManualsubmit.Size = New System.Drawing.Size(107, 24)
        Me.cmbManualsubmit.TabIndex = 44
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(1036, 21)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 17)
        Me.Label6.TabIndex = 43
        Me.Label6.Text = "Manual Submit :"
        '
        'btnMark
        '
        Me.btnMark.Enabled = False
        Me.btnMark.Location = New System.Drawing.Point(923, 421)
        Me.btnMark.Name = "btnMark"
        Me.btnMark.Size = New System.Drawing.Size(173, 34)
        Me.btnMark.TabIndex = 40
        Me.btnMark.Text = "Mark as Submitted"
        Me.btnMark.UseVisualStyleBackColor = True
        '
        'btnSign
        '
        Me.btnSign.Enabled = False
        Me.btnSign.Location = New System.Drawing.Point(1102, 421)
        Me.btnSign.Name = "btnSign"
        Me.btnSign.Size = New System.Drawing.Size(173, 34)
        Me.btnSign.TabIndex = 39
        Me.btnSign.Text = "Sign && Submit"
        Me.btnSign.UseVisualStyleBackColor = True
        '
        'btnKeyPass
        '
        Me.btnKeyPass.Location = New System.Drawing.Point(19, 421)
        Me.btnKeyPass.Name = "btnKeyPass"
        Me.btnKeyPass.Size = New System.Drawing.Size(173, 34)
        Me.btnKeyPass.TabIndex = 38
        Me.btnKeyPass.Text = "Digital Key Password"
        Me.btnKeyPass.UseVisualStyleBackColor = True
        '
        'picRefresh
        '
        Me.picRefresh.Image = CType(resources.GetObject("picRefresh.Image"), System.Drawing.Image)
        Me.picRefresh.Location = New System.Drawing.Point(1002, 19)
        Me.picRefresh.Name = "picRefresh"
        Me.picRefresh.Size = New System.Drawing.Size(27, 25)
        Me.picRefresh.TabIndex = 37
        Me.picRefresh.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(752, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 17)
        Me.Label2.TabIndex = 35
        Me.Label2.Text = "User :"
        '
        'jobGrid
        '
        Me.jobGrid.AllowUserToAddRows = False
        Me.jobGrid.AllowUserToDeleteRows = False
        Me.jobGrid.AllowUserToResizeColumns = False
        Me.jobGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.jobGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.jobGrid.Location = New System.Drawing.Point(19, 62)
        Me.jobGrid.Name = "jobGrid"
        Me.jobGrid.RowHeadersVisible = False
        Me.jobGrid.RowHeadersWidth = 51
        Me.jobGrid.Size = New System.Drawing.Size(1256, 353)
        Me.jobGrid.TabIndex = 34
        '
        'cmbYear
        '
        Me.cmbYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbYear.FormattingEnabled = True
        Me.cmbYear.Location = New System.Drawing.Point(652, 17)
        Me.cmbYear.Name = "cmbYear"
        Me.cmbYear.Size = New System.Drawing.Size(84, 24)
        Me.cmbYear.TabIndex = 33
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(602, 21)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 17)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "Year :"
        '
        'txtBrName
        '
        Me.txtBrName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtBrName.FormattingEnabled = True
        Me.txtBrName.Location = New System.Drawing.Point(336, 17)
        Me.txtBrName.Name = "txtBrName"
        Me.txtBrName.Size = New System.Drawing.Size(257, 24)
        Me.txtBrName.TabIndex = 31
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(268, 21)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 17)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Branch :"
        '
        'cmbModule
        '
        Me.cmbModule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbModule.FormattingEnabled = True
        Me.cmbModule.Items.AddRange(New Object() {"Export", "Exp Amendment", "Exp GR", "Import", "Imp Amendment", "Imp Query"})
        Me.cmbModule.Location = New System.Drawing.Point(77, 17)
        Me.cmbModule.Name = "cmbModule"
        Me.cmbModule.Size = New System.Drawing.Size(184, 24)
        Me.cmbModule.TabIndex = 29
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 21)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 17)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Module :"
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(-2, 456)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(1257, 17)
        Me.lblVersion.TabIndex = 42
        Me.lblVersion.Text = "Version :"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(-1, 424)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(1256, 27)
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "© Contoso Systems"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoName
        '
        Me.lblCoName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCoName.Location = New System.Drawing.Point(20, 7)
        Me.lblCoName.Name = "lblCoName"
        Me.lblCoName.Size = New System.Drawing.Size(1281, 27)
        Me.lblCoName.TabIndex = 42
        Me.lblCoName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(32, 521)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(1273, 28)
        Me.lblProgress.TabIndex = 43
        Me.lblProgress.Text = "..."
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1317, 558)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.lblCoName)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Focus Submitter"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.picRefresh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.jobGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnMark As System.Windows.Forms.Button
    Friend WithEvents btnSign As System.Windows.Forms.Button
    Friend WithEvents btnKeyPass As System.Windows.Forms.Button
    Friend WithEvents picRefresh As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents jobGrid As System.Windows.Forms.DataGridView
    Friend WithEvents cmbYear As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtBrName As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbModule As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblCoName As System.Windows.Forms.Label
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents cmbManualsubmit As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox

End Class
