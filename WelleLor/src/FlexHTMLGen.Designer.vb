<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlexHTMLGen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FlexHTMLGen))
        Me.txTime = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txColumns = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.dgImages = New System.Windows.Forms.DataGridView
        Me.Image = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label4 = New System.Windows.Forms.Label
        Me.txHTML = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txDescription = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txHeader = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txFile = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txTitle = New System.Windows.Forms.TextBox
        Me.cmdOpen = New System.Windows.Forms.Button
        CType(Me.dgImages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txTime
        '
        Me.txTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txTime.Location = New System.Drawing.Point(404, 451)
        Me.txTime.Name = "txTime"
        Me.txTime.Size = New System.Drawing.Size(94, 20)
        Me.txTime.TabIndex = 8
        Me.txTime.Text = "15"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(240, 454)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(151, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Auto-refreshing interval time (s)"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(284, 492)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(92, 24)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(402, 492)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(240, 428)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(135, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Number of images per rows"
        '
        'txColumns
        '
        Me.txColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txColumns.Location = New System.Drawing.Point(404, 425)
        Me.txColumns.Name = "txColumns"
        Me.txColumns.Size = New System.Drawing.Size(94, 20)
        Me.txColumns.TabIndex = 7
        Me.txColumns.Text = "2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 125)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Images"
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(404, 382)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(94, 24)
        Me.cmdAdd.TabIndex = 6
        Me.cmdAdd.Text = "Add Images"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'dgImages
        '
        Me.dgImages.AllowUserToAddRows = False
        Me.dgImages.AllowUserToDeleteRows = False
        Me.dgImages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgImages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Image, Me.Description})
        Me.dgImages.Location = New System.Drawing.Point(14, 141)
        Me.dgImages.Name = "dgImages"
        Me.dgImages.Size = New System.Drawing.Size(484, 235)
        Me.dgImages.TabIndex = 4
        '
        'Image
        '
        Me.Image.HeaderText = "Image"
        Me.Image.Name = "Image"
        Me.Image.ReadOnly = True
        Me.Image.Width = 180
        '
        'Description
        '
        Me.Description.HeaderText = "Description (show on webpage)"
        Me.Description.Name = "Description"
        Me.Description.Width = 230
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 382)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(342, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "(Select entire row and press ""Delete"" key to remove image from the list)"
        '
        'txHTML
        '
        Me.txHTML.Location = New System.Drawing.Point(15, 413)
        Me.txHTML.Multiline = True
        Me.txHTML.Name = "txHTML"
        Me.txHTML.Size = New System.Drawing.Size(170, 97)
        Me.txHTML.TabIndex = 11
        Me.txHTML.Text = resources.GetString("txHTML.Text")
        Me.txHTML.Visible = False
        Me.txHTML.WordWrap = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Page Description"
        '
        'txDescription
        '
        Me.txDescription.Location = New System.Drawing.Point(113, 69)
        Me.txDescription.Name = "txDescription"
        Me.txDescription.Size = New System.Drawing.Size(382, 20)
        Me.txDescription.TabIndex = 2
        Me.txDescription.Text = "..."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 98)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Header"
        '
        'txHeader
        '
        Me.txHeader.Location = New System.Drawing.Point(113, 98)
        Me.txHeader.Name = "txHeader"
        Me.txHeader.Size = New System.Drawing.Size(382, 20)
        Me.txHeader.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(91, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Report file's name"
        '
        'txFile
        '
        Me.txFile.Location = New System.Drawing.Point(113, 12)
        Me.txFile.Name = "txFile"
        Me.txFile.Size = New System.Drawing.Size(294, 20)
        Me.txFile.TabIndex = 0
        Me.txFile.Text = "..."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 46)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(27, 13)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Title"
        '
        'txTitle
        '
        Me.txTitle.Location = New System.Drawing.Point(113, 43)
        Me.txTitle.Name = "txTitle"
        Me.txTitle.Size = New System.Drawing.Size(382, 20)
        Me.txTitle.TabIndex = 1
        Me.txTitle.Text = "FENROTOR FlexReport Summary"
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(413, 9)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(82, 24)
        Me.cmdOpen.TabIndex = 5
        Me.cmdOpen.Text = "Open other"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'FlexHTMLGen
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(507, 522)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txTitle)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txFile)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txHeader)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txDescription)
        Me.Controls.Add(Me.txHTML)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.dgImages)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txColumns)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txTime)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FlexHTMLGen"
        Me.ShowIcon = False
        Me.Text = "FENROTOR FlexReport HTML Creator"
        CType(Me.dgImages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txTime As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txColumns As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents dgImages As System.Windows.Forms.DataGridView
    Friend WithEvents Image As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txHTML As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txHeader As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txFile As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txTitle As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpen As System.Windows.Forms.Button

End Class
