<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnShowGroups = New System.Windows.Forms.Button()
        Me.txtbxDomain = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxGroups = New System.Windows.Forms.ComboBox()
        Me.cbxOUs = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnPopulateGroup = New System.Windows.Forms.Button()
        Me.pbMain = New System.Windows.Forms.ProgressBar()
        Me.chkbxEmail = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnShowGroups
        '
        Me.btnShowGroups.Location = New System.Drawing.Point(365, 40)
        Me.btnShowGroups.Name = "btnShowGroups"
        Me.btnShowGroups.Size = New System.Drawing.Size(148, 23)
        Me.btnShowGroups.TabIndex = 0
        Me.btnShowGroups.Text = "Show Groups"
        Me.btnShowGroups.UseVisualStyleBackColor = True
        '
        'txtbxDomain
        '
        Me.txtbxDomain.Location = New System.Drawing.Point(12, 43)
        Me.txtbxDomain.Name = "txtbxDomain"
        Me.txtbxDomain.Size = New System.Drawing.Size(332, 20)
        Me.txtbxDomain.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Domain (FQDN):"
        '
        'cbxGroups
        '
        Me.cbxGroups.FormattingEnabled = True
        Me.cbxGroups.Location = New System.Drawing.Point(282, 119)
        Me.cbxGroups.Name = "cbxGroups"
        Me.cbxGroups.Size = New System.Drawing.Size(231, 21)
        Me.cbxGroups.TabIndex = 3
        '
        'cbxOUs
        '
        Me.cbxOUs.FormattingEnabled = True
        Me.cbxOUs.Location = New System.Drawing.Point(15, 119)
        Me.cbxOUs.Name = "cbxOUs"
        Me.cbxOUs.Size = New System.Drawing.Size(213, 21)
        Me.cbxOUs.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Select OU (Source):"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(279, 103)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Select Group (Dest.):"
        '
        'btnPopulateGroup
        '
        Me.btnPopulateGroup.Location = New System.Drawing.Point(365, 186)
        Me.btnPopulateGroup.Name = "btnPopulateGroup"
        Me.btnPopulateGroup.Size = New System.Drawing.Size(148, 23)
        Me.btnPopulateGroup.TabIndex = 7
        Me.btnPopulateGroup.Text = "Populate Group"
        Me.btnPopulateGroup.UseVisualStyleBackColor = True
        '
        'pbMain
        '
        Me.pbMain.Location = New System.Drawing.Point(15, 186)
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(309, 23)
        Me.pbMain.TabIndex = 8
        '
        'chkbxEmail
        '
        Me.chkbxEmail.AutoSize = True
        Me.chkbxEmail.Location = New System.Drawing.Point(12, 146)
        Me.chkbxEmail.Name = "chkbxEmail"
        Me.chkbxEmail.Size = New System.Drawing.Size(251, 17)
        Me.chkbxEmail.TabIndex = 9
        Me.chkbxEmail.Text = "Only Select Users with A Defined Email Address"
        Me.chkbxEmail.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(525, 243)
        Me.Controls.Add(Me.chkbxEmail)
        Me.Controls.Add(Me.pbMain)
        Me.Controls.Add(Me.btnPopulateGroup)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbxOUs)
        Me.Controls.Add(Me.cbxGroups)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtbxDomain)
        Me.Controls.Add(Me.btnShowGroups)
        Me.Name = "frmMain"
        Me.Text = "AD - OU --> Group"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnShowGroups As System.Windows.Forms.Button
    Friend WithEvents txtbxDomain As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbxGroups As System.Windows.Forms.ComboBox
    Friend WithEvents cbxOUs As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnPopulateGroup As System.Windows.Forms.Button
    Friend WithEvents pbMain As System.Windows.Forms.ProgressBar
    Friend WithEvents chkbxEmail As System.Windows.Forms.CheckBox

End Class
