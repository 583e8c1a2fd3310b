<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLicenseEntry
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLicenseEntry))
        Me.txtLicensedTo = New System.Windows.Forms.TextBox
        Me.lblLicensedTo = New System.Windows.Forms.Label
        Me.txtLicensecode = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtInfo = New System.Windows.Forms.TextBox
        Me.btnOrder = New System.Windows.Forms.Button
        Me.lblOrderURL = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtLicensedTo
        '
        Me.txtLicensedTo.Location = New System.Drawing.Point(86, 75)
        Me.txtLicensedTo.Name = "txtLicensedTo"
        Me.txtLicensedTo.Size = New System.Drawing.Size(342, 20)
        Me.txtLicensedTo.TabIndex = 0
        '
        'lblLicensedTo
        '
        Me.lblLicensedTo.AutoSize = True
        Me.lblLicensedTo.Location = New System.Drawing.Point(6, 78)
        Me.lblLicensedTo.Name = "lblLicensedTo"
        Me.lblLicensedTo.Size = New System.Drawing.Size(65, 13)
        Me.lblLicensedTo.TabIndex = 5
        Me.lblLicensedTo.Text = "Licensed to:"
        '
        'txtLicensecode
        '
        Me.txtLicensecode.Location = New System.Drawing.Point(86, 101)
        Me.txtLicensecode.Name = "txtLicensecode"
        Me.txtLicensecode.Size = New System.Drawing.Size(342, 20)
        Me.txtLicensecode.TabIndex = 7
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(6, 104)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(74, 13)
        Me.label1.TabIndex = 6
        Me.label1.Text = "License code:"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(9, 136)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 8
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(90, 136)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtInfo
        '
        Me.txtInfo.BackColor = System.Drawing.SystemColors.Info
        Me.txtInfo.Enabled = False
        Me.txtInfo.Location = New System.Drawing.Point(0, 0)
        Me.txtInfo.Multiline = True
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.Size = New System.Drawing.Size(441, 55)
        Me.txtInfo.TabIndex = 10
        Me.txtInfo.Text = "Enter here the license data sent to you after ordering your brireren produc" & _
            "t. Use cut and paste to prevent errors while entering the license to and code. "
        '
        'btnOrder
        '
        Me.btnOrder.Location = New System.Drawing.Point(174, 136)
        Me.btnOrder.Name = "btnOrder"
        Me.btnOrder.Size = New System.Drawing.Size(254, 23)
        Me.btnOrder.TabIndex = 11
        Me.btnOrder.Text = "Order license"
        Me.btnOrder.UseVisualStyleBackColor = True
        '
        'lblOrderURL
        '
        Me.lblOrderURL.AutoSize = True
        Me.lblOrderURL.Location = New System.Drawing.Point(12, 57)
        Me.lblOrderURL.Name = "lblOrderURL"
        Me.lblOrderURL.Size = New System.Drawing.Size(202, 13)
        Me.lblOrderURL.TabIndex = 12
        Me.lblOrderURL.Text = "http://www.licensing-shop.example/order.htm"
        Me.lblOrderURL.Visible = False
        '
        'FormLicenseEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 171)
        Me.Controls.Add(Me.btnOrder)
        Me.Controls.Add(Me.txtInfo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.txtLicensecode)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.lblLicensedTo)
        Me.Controls.Add(Me.txtLicensedTo)
        Me.Controls.Add(Me.lblOrderURL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FormLicenseEntry"
        Me.Text = "License entry form"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLicensedTo As System.Windows.Forms.TextBox
    Private WithEvents lblLicensedTo As System.Windows.Forms.Label
    Private WithEvents txtLicensecode As System.Windows.Forms.TextBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtInfo As System.Windows.Forms.TextBox
    Friend WithEvents btnOrder As System.Windows.Forms.Button
    Friend WithEvents lblOrderURL As System.Windows.Forms.Label
End Class
