<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddinStartForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinStartForm))
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblIntrotext = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.grpHelpProvider = New System.Windows.Forms.GroupBox
        Me.chkExternal = New System.Windows.Forms.CheckBox
        Me.chkAddHelpProvider = New System.Windows.Forms.CheckBox
        Me.btnSelect = New System.Windows.Forms.Button
        Me.txtHelpProvider = New System.Windows.Forms.TextBox
        Me.lblHelpProvider = New System.Windows.Forms.Label
        Me.radBrowserHelp = New System.Windows.Forms.RadioButton
        Me.radCHM = New System.Windows.Forms.RadioButton
        Me.grpWhereToGenerate = New System.Windows.Forms.GroupBox
        Me.btnWhereToGenerate = New System.Windows.Forms.Button
        Me.txtWhereToGenerate = New System.Windows.Forms.TextBox
        Me.btnNewHelpProject = New System.Windows.Forms.Button
        Me.radDropInFolder = New System.Windows.Forms.RadioButton
        Me.radExistingHelpProject = New System.Windows.Forms.RadioButton
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.LifeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.grpJavascript = New System.Windows.Forms.GroupBox()
        Me.btnShowJavascript = New System.Windows.Forms.Button()
        Me.txtFramePage = New System.Windows.Forms.TextBox()
        Me.lblFramePage = New System.Windows.Forms.Label()
        Me.chkAddJavascript = New System.Windows.Forms.CheckBox()
        Me.grpHelpProvider.SuspendLayout()
        Me.grpWhereToGenerate.SuspendLayout()
        Me.grpJavascript.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(10, 491)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(93, 42)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "Generate!"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblIntrotext
        '
        Me.lblIntrotext.BackColor = System.Drawing.SystemColors.Info
        Me.lblIntrotext.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIntrotext.Location = New System.Drawing.Point(1, 2)
        Me.lblIntrotext.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblIntrotext.Name = "lblIntrotext"
        Me.lblIntrotext.Size = New System.Drawing.Size(562, 84)
        Me.lblIntrotext.TabIndex = 0
        Me.lblIntrotext.Text = resources.GetString("lblIntrotext.Text")
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(111, 491)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 42)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(212, 491)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(4)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(93, 42)
        Me.btnHelp.TabIndex = 6
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'grpHelpProvider
        '
        Me.grpHelpProvider.Controls.Add(Me.chkExternal)
        Me.grpHelpProvider.Controls.Add(Me.chkAddHelpProvider)
        Me.grpHelpProvider.Controls.Add(Me.btnSelect)
        Me.grpHelpProvider.Controls.Add(Me.txtHelpProvider)
        Me.grpHelpProvider.Controls.Add(Me.lblHelpProvider)
        Me.grpHelpProvider.Controls.Add(Me.radBrowserHelp)
        Me.grpHelpProvider.Controls.Add(Me.radCHM)
        Me.grpHelpProvider.Location = New System.Drawing.Point(10, 335)
        Me.grpHelpProvider.Name = "grpHelpProvider"
        Me.grpHelpProvider.Size = New System.Drawing.Size(547, 136)
        Me.grpHelpProvider.TabIndex = 3
        Me.grpHelpProvider.TabStop = False
        Me.grpHelpProvider.Text = "Link Help to your Application"
        '
        'chkExternal
        '
        Me.chkExternal.AutoSize = True
        Me.chkExternal.Checked = True
        Me.chkExternal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExternal.Enabled = False
        Me.chkExternal.Location = New System.Drawing.Point(251, 73)
        Me.chkExternal.Name = "chkExternal"
        Me.chkExternal.Size = New System.Drawing.Size(110, 17)
        Me.chkExternal.TabIndex = 3
        Me.chkExternal.Text = "External (=http://)"
        Me.chkExternal.UseVisualStyleBackColor = True
        '
        'chkAddHelpProvider
        '
        Me.chkAddHelpProvider.AutoSize = True
        Me.chkAddHelpProvider.Location = New System.Drawing.Point(10, 21)
        Me.chkAddHelpProvider.Name = "chkAddHelpProvider"
        Me.chkAddHelpProvider.Size = New System.Drawing.Size(352, 17)
        Me.chkAddHelpProvider.TabIndex = 0
        Me.chkAddHelpProvider.Text = "&Automatically add Help Provider settings and code to your application"
        Me.chkAddHelpProvider.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        Me.btnSelect.Image = My.Resources.Resources.foldertext
        Me.btnSelect.Location = New System.Drawing.Point(495, 94)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(38, 28)
        Me.btnSelect.TabIndex = 6
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'txtHelpProvider
        '
        Me.txtHelpProvider.Location = New System.Drawing.Point(9, 98)
        Me.txtHelpProvider.Name = "txtHelpProvider"
        Me.txtHelpProvider.Size = New System.Drawing.Size(480, 22)
        Me.txtHelpProvider.TabIndex = 5
        Me.txtHelpProvider.Text = "e.g. http://www.company.com/help/"
        '
        'lblHelpProvider
        '
        Me.lblHelpProvider.AutoSize = True
        Me.lblHelpProvider.Location = New System.Drawing.Point(7, 79)
        Me.lblHelpProvider.Name = "lblHelpProvider"
        Me.lblHelpProvider.Size = New System.Drawing.Size(179, 16)
        Me.lblHelpProvider.TabIndex = 4
        Me.lblHelpProvider.Text = "CHM file or Web Help Folder"
        '
        'radBrowserHelp
        '
        Me.radBrowserHelp.AutoSize = True
        Me.radBrowserHelp.Location = New System.Drawing.Point(251, 47)
        Me.radBrowserHelp.Name = "radBrowserHelp"
        Me.radBrowserHelp.Size = New System.Drawing.Size(121, 17)
        Me.radBrowserHelp.TabIndex = 2
        Me.radBrowserHelp.TabStop = True
        Me.radBrowserHelp.Text = "&Browser Based Help"
        Me.radBrowserHelp.UseVisualStyleBackColor = True
        '
        'radCHM
        '
        Me.radCHM.AutoSize = True
        Me.radCHM.Location = New System.Drawing.Point(10, 47)
        Me.radCHM.Name = "radCHM"
        Me.radCHM.Size = New System.Drawing.Size(126, 17)
        Me.radCHM.TabIndex = 1
        Me.radCHM.TabStop = True
        Me.radCHM.Text = "&Compiled Help (CHM)"
        Me.radCHM.UseVisualStyleBackColor = True
        '
        'grpWhereToGenerate
        '
        Me.grpWhereToGenerate.Controls.Add(Me.btnWhereToGenerate)
        Me.grpWhereToGenerate.Controls.Add(Me.txtWhereToGenerate)
        Me.grpWhereToGenerate.Controls.Add(Me.btnNewHelpProject)
        Me.grpWhereToGenerate.Controls.Add(Me.radDropInFolder)
        Me.grpWhereToGenerate.Controls.Add(Me.radExistingHelpProject)
        Me.grpWhereToGenerate.Location = New System.Drawing.Point(10, 98)
        Me.grpWhereToGenerate.Name = "grpWhereToGenerate"
        Me.grpWhereToGenerate.Size = New System.Drawing.Size(547, 127)
        Me.grpWhereToGenerate.TabIndex = 1
        Me.grpWhereToGenerate.TabStop = False
        Me.grpWhereToGenerate.Text = "Where to add generated files"
        '
        'btnWhereToGenerate
        '
        Me.btnWhereToGenerate.Image = My.Resources.Resources.foldertext
        Me.btnWhereToGenerate.Location = New System.Drawing.Point(495, 51)
        Me.btnWhereToGenerate.Name = "btnWhereToGenerate"
        Me.btnWhereToGenerate.Size = New System.Drawing.Size(38, 28)
        Me.btnWhereToGenerate.TabIndex = 3
        Me.btnWhereToGenerate.UseVisualStyleBackColor = True
        '
        'txtWhereToGenerate
        '
        Me.txtWhereToGenerate.Location = New System.Drawing.Point(10, 55)
        Me.txtWhereToGenerate.Name = "txtWhereToGenerate"
        Me.txtWhereToGenerate.Size = New System.Drawing.Size(479, 22)
        Me.txtWhereToGenerate.TabIndex = 2
        '
        'btnNewHelpProject
        '
        Me.btnNewHelpProject.Location = New System.Drawing.Point(360, 85)
        Me.btnNewHelpProject.Name = "btnNewHelpProject"
        Me.btnNewHelpProject.Size = New System.Drawing.Size(173, 28)
        Me.btnNewHelpProject.TabIndex = 4
        Me.btnNewHelpProject.Text = "&New Help Project ..."
        Me.btnNewHelpProject.UseVisualStyleBackColor = True
        '
        'radDropInFolder
        '
        Me.radDropInFolder.AutoSize = True
        Me.radDropInFolder.Location = New System.Drawing.Point(250, 29)
        Me.radDropInFolder.Name = "radDropInFolder"
        Me.radDropInFolder.Size = New System.Drawing.Size(91, 17)
        Me.radDropInFolder.TabIndex = 1
        Me.radDropInFolder.Text = "Drop in &Folder"
        Me.radDropInFolder.UseVisualStyleBackColor = True
        '
        'radExistingHelpProject
        '
        Me.radExistingHelpProject.AutoSize = True
        Me.radExistingHelpProject.Location = New System.Drawing.Point(10, 29)
        Me.radExistingHelpProject.Name = "radExistingHelpProject"
        Me.radExistingHelpProject.Size = New System.Drawing.Size(122, 17)
        Me.radExistingHelpProject.TabIndex = 0
        Me.radExistingHelpProject.Text = "&Existing Help Project"
        Me.radExistingHelpProject.UseVisualStyleBackColor = True
        '
        'LifeTimer
        '
        Me.LifeTimer.Enabled = True
        Me.LifeTimer.Interval = 360000
        '
        'grpJavascript
        '
        Me.grpJavascript.Controls.Add(Me.btnShowJavascript)
        Me.grpJavascript.Controls.Add(Me.txtFramePage)
        Me.grpJavascript.Controls.Add(Me.lblFramePage)
        Me.grpJavascript.Controls.Add(Me.chkAddJavascript)
        Me.grpJavascript.Location = New System.Drawing.Point(10, 238)
        Me.grpJavascript.Name = "grpJavascript"
        Me.grpJavascript.Size = New System.Drawing.Size(547, 86)
        Me.grpJavascript.TabIndex = 2
        Me.grpJavascript.TabStop = False
        Me.grpJavascript.Text = "Browser Based Help Support"
        '
        'btnShowJavascript
        '
        Me.btnShowJavascript.Image = My.Resources.Resources.lookingglass16
        Me.btnShowJavascript.Location = New System.Drawing.Point(495, 44)
        Me.btnShowJavascript.Name = "btnShowJavascript"
        Me.btnShowJavascript.Size = New System.Drawing.Size(38, 28)
        Me.btnShowJavascript.TabIndex = 3
        Me.btnShowJavascript.UseVisualStyleBackColor = True
        '
        'txtFramePage
        '
        Me.txtFramePage.Location = New System.Drawing.Point(121, 48)
        Me.txtFramePage.Name = "txtFramePage"
        Me.txtFramePage.Size = New System.Drawing.Size(173, 22)
        Me.txtFramePage.TabIndex = 2
        Me.txtFramePage.Text = "help.htm"
        '
        'lblFramePage
        '
        Me.lblFramePage.AutoSize = True
        Me.lblFramePage.Location = New System.Drawing.Point(6, 51)
        Me.lblFramePage.Name = "lblFramePage"
        Me.lblFramePage.Size = New System.Drawing.Size(83, 16)
        Me.lblFramePage.TabIndex = 1
        Me.lblFramePage.Text = "Frame Page"
        '
        'chkAddJavascript
        '
        Me.chkAddJavascript.AutoSize = True
        Me.chkAddJavascript.Checked = True
        Me.chkAddJavascript.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAddJavascript.Location = New System.Drawing.Point(9, 21)
        Me.chkAddJavascript.Name = "chkAddJavascript"
        Me.chkAddJavascript.Size = New System.Drawing.Size(297, 17)
        Me.chkAddJavascript.TabIndex = 0
        Me.chkAddJavascript.Text = "Add Javascript to generated pages to open in frame page"
        Me.chkAddJavascript.UseVisualStyleBackColor = True
        '
        'AddinStartForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(566, 546)
        Me.Controls.Add(Me.grpJavascript)
        Me.Controls.Add(Me.grpWhereToGenerate)
        Me.Controls.Add(Me.grpHelpProvider)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblIntrotext)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddinStartForm"
        Me.Text = "BrireRen Add-In"
        Me.TopMost = True
        Me.grpHelpProvider.ResumeLayout(False)
        Me.grpHelpProvider.PerformLayout()
        Me.grpWhereToGenerate.ResumeLayout(False)
        Me.grpWhereToGenerate.PerformLayout()
        Me.grpJavascript.ResumeLayout(False)
        Me.grpJavascript.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblIntrotext As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents grpHelpProvider As System.Windows.Forms.GroupBox
    Friend WithEvents radBrowserHelp As System.Windows.Forms.RadioButton
    Friend WithEvents radCHM As System.Windows.Forms.RadioButton
    Friend WithEvents txtHelpProvider As System.Windows.Forms.TextBox
    Friend WithEvents lblHelpProvider As System.Windows.Forms.Label
    Friend WithEvents grpWhereToGenerate As System.Windows.Forms.GroupBox
    Friend WithEvents radExistingHelpProject As System.Windows.Forms.RadioButton
    Friend WithEvents radDropInFolder As System.Windows.Forms.RadioButton
    Friend WithEvents btnNewHelpProject As System.Windows.Forms.Button
    Friend WithEvents chkAddHelpProvider As System.Windows.Forms.CheckBox
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents btnWhereToGenerate As System.Windows.Forms.Button
    Friend WithEvents txtWhereToGenerate As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LifeTimer As System.Windows.Forms.Timer
    Friend WithEvents chkExternal As System.Windows.Forms.CheckBox
    Friend WithEvents grpJavascript As System.Windows.Forms.GroupBox
    Friend WithEvents btnShowJavascript As System.Windows.Forms.Button
    Friend WithEvents txtFramePage As System.Windows.Forms.TextBox
    Friend WithEvents lblFramePage As System.Windows.Forms.Label
    Friend WithEvents chkAddJavascript As System.Windows.Forms.CheckBox

End Class
