<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FastTekstDisplay
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.btnEndre = New System.Windows.Forms.Button()
        Me.btnVelg = New System.Windows.Forms.Button()
        Me.lblMldTxt = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnEndre
        '
        Me.btnEndre.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEndre.FlatAppearance.BorderSize = 0
        Me.btnEndre.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEndre.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.btnEndre.Location = New System.Drawing.Point(460, 6)
        Me.btnEndre.Name = "btnEndre"
        Me.btnEndre.Size = New System.Drawing.Size(46, 47)
        Me.btnEndre.TabIndex = 5
        Me.btnEndre.Text = "Endre"
        Me.btnEndre.UseVisualStyleBackColor = True
        '
        'btnVelg
        '
        Me.btnVelg.Location = New System.Drawing.Point(3, 6)
        Me.btnVelg.Name = "btnVelg"
        Me.btnVelg.Size = New System.Drawing.Size(75, 47)
        Me.btnVelg.TabIndex = 4
        Me.btnVelg.Text = "Velg"
        Me.btnVelg.UseVisualStyleBackColor = True
        '
        'lblMldTxt
        '
        Me.lblMldTxt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMldTxt.AutoEllipsis = True
        Me.lblMldTxt.Location = New System.Drawing.Point(84, 6)
        Me.lblMldTxt.Name = "lblMldTxt"
        Me.lblMldTxt.Size = New System.Drawing.Size(370, 47)
        Me.lblMldTxt.TabIndex = 3
        Me.lblMldTxt.Text = "Label1"
        '
        'FastTekstDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnEndre)
        Me.Controls.Add(Me.btnVelg)
        Me.Controls.Add(Me.lblMldTxt)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FastTekstDisplay"
        Me.Size = New System.Drawing.Size(509, 58)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnEndre As System.Windows.Forms.Button
    Friend WithEvents btnVelg As System.Windows.Forms.Button
    Friend WithEvents lblMldTxt As System.Windows.Forms.Label

End Class
