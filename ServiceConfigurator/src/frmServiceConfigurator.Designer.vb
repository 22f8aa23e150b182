<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmServiceConfigurator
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmServiceConfigurator))
        Me.GrpSql = New System.Windows.Forms.GroupBox
        Me.btnConnectServer = New System.Windows.Forms.Button
        Me.btnRefreshServer = New System.Windows.Forms.Button
        Me.txtPswd = New System.Windows.Forms.TextBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.CmbDBName = New System.Windows.Forms.ComboBox
        Me.cmbDataServer = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.rdbWindows = New System.Windows.Forms.RadioButton
        Me.rdbSQL = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.rdbMsAccess = New System.Windows.Forms.RadioButton
        Me.RdbSQLServer = New System.Windows.Forms.RadioButton
        Me.GrpAccess = New System.Windows.Forms.GroupBox
        Me.Btn_BrowseFile = New System.Windows.Forms.Button
        Me.txtDBName = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.btnConfigure = New System.Windows.Forms.Button
        Me.btnTestConnection = New System.Windows.Forms.Button
        Me.btn_Cancel = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GrpSql.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GrpAccess.SuspendLayout()
        Me.SuspendLayout()
        '
        'GrpSql
        '
        Me.GrpSql.Controls.Add(Me.btnConnectServer)
        Me.GrpSql.Controls.Add(Me.btnRefreshServer)
        Me.GrpSql.Controls.Add(Me.txtPswd)
        Me.GrpSql.Controls.Add(Me.txtUserID)
        Me.GrpSql.Controls.Add(Me.CmbDBName)
        Me.GrpSql.Controls.Add(Me.cmbDataServer)
        Me.GrpSql.Controls.Add(Me.Label6)
        Me.GrpSql.Controls.Add(Me.Label5)
        Me.GrpSql.Controls.Add(Me.Label4)
        Me.GrpSql.Controls.Add(Me.Label3)
        Me.GrpSql.Controls.Add(Me.rdbWindows)
        Me.GrpSql.Controls.Add(Me.rdbSQL)
        Me.GrpSql.Controls.Add(Me.Label2)
        Me.GrpSql.Location = New System.Drawing.Point(15, 15)
        Me.GrpSql.Name = "GrpSql"
        Me.GrpSql.Size = New System.Drawing.Size(346, 211)
        Me.GrpSql.TabIndex = 1
        Me.GrpSql.TabStop = False
        Me.GrpSql.Text = "SQL Server"
        '
        'btnConnectServer
        '
        Me.btnConnectServer.Location = New System.Drawing.Point(239, 182)
        Me.btnConnectServer.Name = "btnConnectServer"
        Me.btnConnectServer.Size = New System.Drawing.Size(97, 22)
        Me.btnConnectServer.TabIndex = 7
        Me.btnConnectServer.Text = "Load DB Names"
        Me.btnConnectServer.UseVisualStyleBackColor = True
        '
        'btnRefreshServer
        '
        Me.btnRefreshServer.Location = New System.Drawing.Point(125, 181)
        Me.btnRefreshServer.Name = "btnRefreshServer"
        Me.btnRefreshServer.Size = New System.Drawing.Size(108, 23)
        Me.btnRefreshServer.TabIndex = 6
        Me.btnRefreshServer.Text = "Load SQL Servers"
        Me.btnRefreshServer.UseVisualStyleBackColor = True
        '
        'txtPswd
        '
        Me.txtPswd.Location = New System.Drawing.Point(125, 158)
        Me.txtPswd.Name = "txtPswd"
        Me.txtPswd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPswd.Size = New System.Drawing.Size(211, 20)
        Me.txtPswd.TabIndex = 5
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(125, 127)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(211, 20)
        Me.txtUserID.TabIndex = 4
        '
        'CmbDBName
        '
        Me.CmbDBName.FormattingEnabled = True
        Me.CmbDBName.Location = New System.Drawing.Point(126, 48)
        Me.CmbDBName.Name = "CmbDBName"
        Me.CmbDBName.Size = New System.Drawing.Size(211, 21)
        Me.CmbDBName.Sorted = True
        Me.CmbDBName.TabIndex = 1
        '
        'cmbDataServer
        '
        Me.cmbDataServer.FormattingEnabled = True
        Me.cmbDataServer.Location = New System.Drawing.Point(126, 18)
        Me.cmbDataServer.Name = "cmbDataServer"
        Me.cmbDataServer.Size = New System.Drawing.Size(211, 21)
        Me.cmbDataServer.Sorted = True
        Me.cmbDataServer.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(5, 158)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 15)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Password"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(5, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(86, 15)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "User ID"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Database Name "
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(5, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Server Name"
        '
        'rdbWindows
        '
        Me.rdbWindows.AutoSize = True
        Me.rdbWindows.Location = New System.Drawing.Point(136, 98)
        Me.rdbWindows.Name = "rdbWindows"
        Me.rdbWindows.Size = New System.Drawing.Size(140, 17)
        Me.rdbWindows.TabIndex = 3
        Me.rdbWindows.Text = "Windows Authentication"
        Me.rdbWindows.UseVisualStyleBackColor = True
        '
        'rdbSQL
        '
        Me.rdbSQL.AutoSize = True
        Me.rdbSQL.Checked = True
        Me.rdbSQL.Location = New System.Drawing.Point(136, 78)
        Me.rdbSQL.Name = "rdbSQL"
        Me.rdbSQL.Size = New System.Drawing.Size(117, 17)
        Me.rdbSQL.TabIndex = 2
        Me.rdbSQL.TabStop = True
        Me.rdbSQL.Text = "SQL Authentication"
        Me.rdbSQL.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 15)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Authentication"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rdbMsAccess)
        Me.GroupBox3.Controls.Add(Me.RdbSQLServer)
        Me.GroupBox3.Location = New System.Drawing.Point(367, 15)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(353, 63)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Database"
        '
        'rdbMsAccess
        '
        Me.rdbMsAccess.AutoSize = True
        Me.rdbMsAccess.Checked = True
        Me.rdbMsAccess.Location = New System.Drawing.Point(120, 19)
        Me.rdbMsAccess.Name = "rdbMsAccess"
        Me.rdbMsAccess.Size = New System.Drawing.Size(79, 17)
        Me.rdbMsAccess.TabIndex = 1
        Me.rdbMsAccess.TabStop = True
        Me.rdbMsAccess.Text = "MS Access"
        Me.rdbMsAccess.UseVisualStyleBackColor = True
        '
        'RdbSQLServer
        '
        Me.RdbSQLServer.AutoSize = True
        Me.RdbSQLServer.Checked = True
        Me.RdbSQLServer.Location = New System.Drawing.Point(16, 19)
        Me.RdbSQLServer.Name = "RdbSQLServer"
        Me.RdbSQLServer.Size = New System.Drawing.Size(80, 17)
        Me.RdbSQLServer.TabIndex = 0
        Me.RdbSQLServer.TabStop = True
        Me.RdbSQLServer.Text = "SQL Server"
        Me.RdbSQLServer.UseVisualStyleBackColor = True
        '
        'GrpAccess
        '
        Me.GrpAccess.Controls.Add(Me.Btn_BrowseFile)
        Me.GrpAccess.Controls.Add(Me.txtDBName)
        Me.GrpAccess.Controls.Add(Me.Label7)
        Me.GrpAccess.Location = New System.Drawing.Point(367, 84)
        Me.GrpAccess.Name = "GrpAccess"
        Me.GrpAccess.Size = New System.Drawing.Size(353, 67)
        Me.GrpAccess.TabIndex = 3
        Me.GrpAccess.TabStop = False
        Me.GrpAccess.Text = "MS Access"
        '
        'Btn_BrowseFile
        '
        Me.Btn_BrowseFile.Location = New System.Drawing.Point(313, 24)
        Me.Btn_BrowseFile.Name = "Btn_BrowseFile"
        Me.Btn_BrowseFile.Size = New System.Drawing.Size(30, 24)
        Me.Btn_BrowseFile.TabIndex = 1
        Me.Btn_BrowseFile.Text = "..."
        Me.Btn_BrowseFile.UseVisualStyleBackColor = True
        '
        'txtDBName
        '
        Me.txtDBName.Location = New System.Drawing.Point(100, 26)
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(211, 20)
        Me.txtDBName.TabIndex = 0
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(11, 29)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 15)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Database Name"
        '
        'btnConfigure
        '
        Me.btnConfigure.Location = New System.Drawing.Point(433, 201)
        Me.btnConfigure.Name = "btnConfigure"
        Me.btnConfigure.Size = New System.Drawing.Size(75, 25)
        Me.btnConfigure.TabIndex = 0
        Me.btnConfigure.Text = "Configure"
        Me.btnConfigure.UseVisualStyleBackColor = True
        '
        'btnTestConnection
        '
        Me.btnTestConnection.Location = New System.Drawing.Point(514, 201)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(121, 25)
        Me.btnTestConnection.TabIndex = 1
        Me.btnTestConnection.Text = "Test DB Connection"
        Me.btnTestConnection.UseVisualStyleBackColor = True
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Location = New System.Drawing.Point(641, 201)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(79, 25)
        Me.btn_Cancel.TabIndex = 2
        Me.btn_Cancel.Text = "Exit"
        Me.btn_Cancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmServiceConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(739, 243)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btnTestConnection)
        Me.Controls.Add(Me.btnConfigure)
        Me.Controls.Add(Me.GrpAccess)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GrpSql)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmServiceConfigurator"
        Me.Text = "Database Service Configurator"
        Me.GrpSql.ResumeLayout(False)
        Me.GrpSql.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GrpAccess.ResumeLayout(False)
        Me.GrpAccess.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GrpSql As System.Windows.Forms.GroupBox
    Friend WithEvents rdbWindows As System.Windows.Forms.RadioButton
    Friend WithEvents rdbSQL As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPswd As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Private WithEvents CmbDBName As System.Windows.Forms.ComboBox
    Private WithEvents cmbDataServer As System.Windows.Forms.ComboBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rdbMsAccess As System.Windows.Forms.RadioButton
    Friend WithEvents RdbSQLServer As System.Windows.Forms.RadioButton
    Friend WithEvents GrpAccess As System.Windows.Forms.GroupBox
    Private WithEvents Btn_BrowseFile As System.Windows.Forms.Button
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents btnConfigure As System.Windows.Forms.Button
    Private WithEvents btnTestConnection As System.Windows.Forms.Button
    Private WithEvents btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private WithEvents btnConnectServer As System.Windows.Forms.Button
    Private WithEvents btnRefreshServer As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
