<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FasteTeksterValg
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
        Me.flpTekster = New System.Windows.Forms.FlowLayoutPanel()
        Me.tbTekst = New System.Windows.Forms.TextBox()
        Me.btnNy = New System.Windows.Forms.Button()
        Me.btnLagre = New System.Windows.Forms.Button()
        Me.btnSlett = New System.Windows.Forms.Button()
        Me.btnAvbryt = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'flpTekster
        '
        Me.flpTekster.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpTekster.AutoScroll = True
        Me.flpTekster.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpTekster.Location = New System.Drawing.Point(6, 6)
        Me.flpTekster.Name = "flpTekster"
        Me.flpTekster.Size = New System.Drawing.Size(538, 300)
        Me.flpTekster.TabIndex = 0
        Me.flpTekster.WrapContents = False
        '
        'tbTekst
        '
        Me.tbTekst.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTekst.Location = New System.Drawing.Point(6, 312)
        Me.tbTekst.MaxLength = 804
        Me.tbTekst.Multiline = True
        Me.tbTekst.Name = "tbTekst"
        Me.tbTekst.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbTekst.Size = New System.Drawing.Size(538, 60)
        Me.tbTekst.TabIndex = 1
        '
        'btnNy
        '
        Me.btnNy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNy.Location = New System.Drawing.Point(6, 380)
        Me.btnNy.Name = "btnNy"
        Me.btnNy.Size = New System.Drawing.Size(75, 23)
        Me.btnNy.TabIndex = 2
        Me.btnNy.Text = "Ny"
        Me.btnNy.UseVisualStyleBackColor = True
        '
        'btnLagre
        '
        Me.btnLagre.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLagre.Location = New System.Drawing.Point(87, 380)
        Me.btnLagre.Name = "btnLagre"
        Me.btnLagre.Size = New System.Drawing.Size(75, 23)
        Me.btnLagre.TabIndex = 3
        Me.btnLagre.Text = "Lagre"
        Me.btnLagre.UseVisualStyleBackColor = True
        '
        'btnSlett
        '
        Me.btnSlett.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSlett.Enabled = False
        Me.btnSlett.Location = New System.Drawing.Point(168, 380)
        Me.btnSlett.Name = "btnSlett"
        Me.btnSlett.Size = New System.Drawing.Size(75, 23)
        Me.btnSlett.TabIndex = 4
        Me.btnSlett.Text = "Slett"
        Me.btnSlett.UseVisualStyleBackColor = True
        '
        'btnAvbryt
        '
        Me.btnAvbryt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAvbryt.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAvbryt.Location = New System.Drawing.Point(469, 380)
        Me.btnAvbryt.Name = "btnAvbryt"
        Me.btnAvbryt.Size = New System.Drawing.Size(75, 23)
        Me.btnAvbryt.TabIndex = 5
        Me.btnAvbryt.Text = "Avbryt"
        Me.btnAvbryt.UseVisualStyleBackColor = True
        '
        'FasteTeksterValg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnAvbryt
        Me.ClientSize = New System.Drawing.Size(550, 410)
        Me.Controls.Add(Me.btnAvbryt)
        Me.Controls.Add(Me.btnSlett)
        Me.Controls.Add(Me.btnLagre)
        Me.Controls.Add(Me.btnNy)
        Me.Controls.Add(Me.tbTekst)
        Me.Controls.Add(Me.flpTekster)
        Me.MinimizeBox = False
        Me.Name = "FasteTeksterValg"
        Me.Text = "Faste tekster"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents flpTekster As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents tbTekst As System.Windows.Forms.TextBox
    Friend WithEvents btnNy As System.Windows.Forms.Button
    Friend WithEvents btnLagre As System.Windows.Forms.Button
    Friend WithEvents btnSlett As System.Windows.Forms.Button
    Friend WithEvents btnAvbryt As System.Windows.Forms.Button
End Class
