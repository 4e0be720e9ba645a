Partial Class Setup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tbxDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents tbxUserName As System.Windows.Forms.TextBox
    Friend WithEvents tbxPassword As System.Windows.Forms.TextBox
    Private WithEvents lblAdminCredentials As System.Windows.Forms.Label
    Friend WithEvents btnSubmit As System.Windows.Forms.Button
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblAdminCredentials = New System.Windows.Forms.Label
        Me.lblDomain = New System.Windows.Forms.Label
        Me.tbxDomain = New System.Windows.Forms.TextBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.tbxUserName = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.tbxPassword = New System.Windows.Forms.TextBox
        Me.lblWarning = New System.Windows.Forms.Label
        Me.btnSubmit = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblAdminCredentials
        '
        Me.lblAdminCredentials.Location = New System.Drawing.Point(16, 16)
        Me.lblAdminCredentials.Name = "lblAdminCredentials"
        Me.lblAdminCredentials.Size = New System.Drawing.Size(360, 32)
        Me.lblAdminCredentials.TabIndex = 0
        Me.lblAdminCredentials.Text = "Enter the credentials of a content server administrator to import the sample data."
        '
        'lblDomain
        '
        Me.lblDomain.Location = New System.Drawing.Point(16, 60)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(100, 20)
        Me.lblDomain.TabIndex = 1
        Me.lblDomain.Text = "Domain:"
        '
        'tbxDomain
        '
        Me.tbxDomain.Location = New System.Drawing.Point(120, 58)
        Me.tbxDomain.Name = "tbxDomain"
        Me.tbxDomain.Size = New System.Drawing.Size(256, 20)
        Me.tbxDomain.TabIndex = 2
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(16, 92)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(100, 20)
        Me.lblUserName.TabIndex = 3
        Me.lblUserName.Text = "User name:"
        '
        'tbxUserName
        '
        Me.tbxUserName.Location = New System.Drawing.Point(120, 90)
        Me.tbxUserName.Name = "tbxUserName"
        Me.tbxUserName.Size = New System.Drawing.Size(256, 20)
        Me.tbxUserName.TabIndex = 4
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(16, 124)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(100, 20)
        Me.lblPassword.TabIndex = 5
        Me.lblPassword.Text = "Password:"
        '
        'tbxPassword
        '
        Me.tbxPassword.Location = New System.Drawing.Point(120, 122)
        Me.tbxPassword.Name = "tbxPassword"
        Me.tbxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxPassword.Size = New System.Drawing.Size(256, 20)
        Me.tbxPassword.TabIndex = 6
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(16, 156)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(360, 32)
        Me.lblWarning.TabIndex = 7
        Me.lblWarning.Text = "The import can take several minutes. Do not close this window until it has finished."
        '
        'btnSubmit
        '
        Me.btnSubmit.Location = New System.Drawing.Point(216, 200)
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.Size = New System.Drawing.Size(75, 23)
        Me.btnSubmit.TabIndex = 8
        Me.btnSubmit.Text = "Submit"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(301, 200)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'Setup
        '
        Me.AcceptButton = Me.btnSubmit
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(392, 240)
        Me.Controls.Add(Me.lblAdminCredentials)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.tbxDomain)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.tbxUserName)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.tbxPassword)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.btnSubmit)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "Setup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WoodgroveInternational Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
