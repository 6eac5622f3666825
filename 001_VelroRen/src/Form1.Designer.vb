<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.btnAddSmsNumber = New System.Windows.Forms.Button()
        Me.lnkSendSms = New System.Windows.Forms.LinkLabel()
        Me.tbSmsMsg = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.tbSmsNumbers = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.LinkLabel1)
        Me.GroupBox1.Controls.Add(Me.btnAddSmsNumber)
        Me.GroupBox1.Controls.Add(Me.lnkSendSms)
        Me.GroupBox1.Controls.Add(Me.tbSmsMsg)
        Me.GroupBox1.Controls.Add(Me.PictureBox2)
        Me.GroupBox1.Controls.Add(Me.tbSmsNumbers)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(521, 256)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "SMS"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Image = My.Resources.Resources.server
        Me.LinkLabel1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel1.Location = New System.Drawing.Point(242, 155)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(111, 24)
        Me.LinkLabel1.TabIndex = 6
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Endre innstillinger"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAddSmsNumber
        '
        Me.btnAddSmsNumber.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.btnAddSmsNumber.FlatAppearance.BorderSize = 0
        Me.btnAddSmsNumber.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
        Me.btnAddSmsNumber.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.btnAddSmsNumber.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddSmsNumber.Image = My.Resources.Resources.phone_add
        Me.btnAddSmsNumber.Location = New System.Drawing.Point(35, 15)
        Me.btnAddSmsNumber.Name = "btnAddSmsNumber"
        Me.btnAddSmsNumber.Size = New System.Drawing.Size(23, 24)
        Me.btnAddSmsNumber.TabIndex = 0
        Me.btnAddSmsNumber.UseVisualStyleBackColor = True
        '
        'lnkSendSms
        '
        Me.lnkSendSms.Image = My.Resources.Resources.email_go
        Me.lnkSendSms.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lnkSendSms.Location = New System.Drawing.Point(372, 155)
        Me.lnkSendSms.Name = "lnkSendSms"
        Me.lnkSendSms.Size = New System.Drawing.Size(80, 24)
        Me.lnkSendSms.TabIndex = 5
        Me.lnkSendSms.TabStop = True
        Me.lnkSendSms.Text = "send SMS"
        Me.lnkSendSms.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbSmsMsg
        '
        Me.tbSmsMsg.Location = New System.Drawing.Point(64, 82)
        Me.tbSmsMsg.MaxLength = 804
        Me.tbSmsMsg.Multiline = True
        Me.tbSmsMsg.Name = "tbSmsMsg"
        Me.tbSmsMsg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbSmsMsg.Size = New System.Drawing.Size(388, 70)
        Me.tbSmsMsg.TabIndex = 2
        Me.tbSmsMsg.Text = "[meldingstekst]"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.pencil_add
        Me.PictureBox2.Location = New System.Drawing.Point(37, 82)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(24, 19)
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'tbSmsNumbers
        '
        Me.tbSmsNumbers.Location = New System.Drawing.Point(64, 19)
        Me.tbSmsNumbers.Name = "tbSmsNumbers"
        Me.tbSmsNumbers.Size = New System.Drawing.Size(388, 20)
        Me.tbSmsNumbers.TabIndex = 1
        Me.tbSmsNumbers.Text = "[Mobiltelefon nummer mottaker]"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(64, 53)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Velg tekst"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 280)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "LordeVan SMS Meldingsenter"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddSmsNumber As System.Windows.Forms.Button
    Friend WithEvents lnkSendSms As System.Windows.Forms.LinkLabel
    Friend WithEvents tbSmsMsg As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents tbSmsNumbers As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Button1 As Button
End Class
