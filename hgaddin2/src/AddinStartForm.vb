' Runs a Windows Forms dialog that gathers three things: where to generate output (an existing
' .hhp help project or a drop-in folder), whether to add a help provider (a compiled CHM file or
' browser-based help), and an optional frame page for a JavaScript snippet. Changes to the radio
' buttons and checkboxes flow through grpWhereToGenerate_CheckedChanged,
' EnOrDisablegrpHelpProvider and radCHMorBrowserBased_CheckedChanged, and each path that can
' change validity ends in EnableOK, which gates the OK button. After DialogResult is OK, callers
' read the choices through the public properties, whose getters return empty or False when the
' matching controls are disabled or unchecked. The frame page is kept in step with a per-user
' jsopenframe.txt file: SetFramePage and CorrectFramePage read it, and CorrectJavaScript writes
' the edited value back when OK is pressed. While an external process runs, the form is moved off
' screen and LifeTimer, which closes the form when it ticks, is paused.
Imports System.IO
Imports System.Text.RegularExpressions

Public Class AddinStartForm
    ''' <summary>
    ''' Read only by CreateNewHelpProject, which strips its double quotes before passing it on a
    ''' command line.
    ''' </summary>
    Dim _projectName As String = String.Empty

    Property ProjectName() As String
        Get
            Return _projectName
        End Get
        Set(ByVal value As String)
            _projectName = value
        End Set
    End Property


    ''' <summary>
    ''' The getter also requires the checkbox to be enabled, so a checked box still reports False
    ''' until an existing help project is chosen.
    ''' </summary>
    Property AddHelpProvider() As Boolean
        Get
            Return chkAddHelpProvider.Enabled AndAlso chkAddHelpProvider.Checked
        End Get
        Set(ByVal value As Boolean)
            chkAddHelpProvider.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' The getter yields text only for an enabled box naming an existing file. The setter checks
    ''' the existing-project radio first so its handler enables the box; the text assignment then
    ''' fires txtWhereToGenerate_TextChanged, which fills in the compiled file name.
    ''' </summary>
    Property HelpProjectFile() As String
        Get
            If txtWhereToGenerate.Enabled AndAlso _
                (File.Exists(txtWhereToGenerate.Text)) Then
                Return txtWhereToGenerate.Text
            Else
                Return String.Empty
            End If
        End Get

        Set(ByVal value As String)
            radExistingHelpProject.Checked = True
            txtWhereToGenerate.Text = value
        End Set
    End Property

    ''' <summary>
    ''' For a help project path this returns the containing folder, e.g. "C:\docs\proj.hhp" gives
    ''' "C:\docs". A folder path is returned trimmed as is, and the result is empty while the box is
    ''' disabled.
    ''' </summary>
    Property RootFolder() As String
        Get
            Dim sPath As String = String.Empty
            If (txtWhereToGenerate.Enabled) Then
                sPath = txtWhereToGenerate.Text.Trim
                If File.Exists(sPath) Then
                    sPath = System.IO.Path.GetDirectoryName(sPath)
                End If
            End If
            Return sPath
        End Get

        Set(ByVal value As String)
            txtWhereToGenerate.Text = value
        End Set
    End Property


    ''' <summary>
    ''' Uses the non-short-circuit And, so AddHelpProvider is evaluated even when the text box is
    ''' disabled; the text is returned only when both are true.
    ''' </summary>
    Property HelpProvider() As String
        Get
            If (txtHelpProvider.Enabled And AddHelpProvider) Then
                Return txtHelpProvider.Text
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            txtHelpProvider.Text = Value
        End Set
    End Property


    Property AddJavaScript() As Boolean
        Get
            Return chkAddJavascript.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkAddJavascript.Checked = Value
        End Set
    End Property
    ''' <summary>
    ''' Depends only on the checkbox's Checked state, not on whether the JavaScript group is
    ''' enabled.
    ''' </summary>
    Property FramePage() As String
        Get
            If (chkAddJavascript.Checked) Then
                Return txtFramePage.Text
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            txtFramePage.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Everything starts disabled until a location radio is picked. DisablegrpHelpProvider also
    ''' sets the provider controls' enabled state, and SetFramePage preloads the frame page from the
    ''' JavaScript file.
    ''' </summary>
    Private Sub AddinStartForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        grpJavascript.Enabled = False
        chkAddHelpProvider.Enabled = False
        txtWhereToGenerate.Enabled = False
        btnWhereToGenerate.Enabled = False
        btnOK.Enabled = False
        txtHelpProvider.Text = ""
        Me.DisablegrpHelpProvider()
        SetFramePage()
    End Sub

    Private Function HelpEditorInstalled() As Boolean
        ' Treats a non-empty editor path as proof that the help editor is installed.
        Return (Utils.HelpEditorPath().Length > 0)
    End Function

    ''' <summary>
    ''' With the editor present, a returned path that exists switches the dialog to existing-project
    ''' mode. Setting the text fires TextChanged, which reads the project's compiled file name.
    ''' Otherwise the user is offered the download page, opened with xdg-open on Unix and with
    ''' Help.ShowHelp elsewhere.
    ''' </summary>
    Private Sub btnNewHelpProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewHelpProject.Click

        'Running the Add-In without BrireRen Editor installed
        If (HelpEditorInstalled) Then
            Dim sHHP As String = CreateNewHelpProject()

            If (File.Exists(sHHP)) Then
                radExistingHelpProject.Checked = True
                txtWhereToGenerate.Text = sHHP
            End If

        ElseIf (MsgBoxResult.Ok = MsgBox("This feature is only available with the BrireRen full version, not if you only installed the add-in." & _
                          Environment.NewLine & _
                          "Do you want to download the BrireRen full version?", _
                          CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Question, MsgBoxStyle))) Then
            If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", "http://www.vendor.example/download.htm") Else Help.ShowHelp(Me, "http://www.vendor.example/download.htm")
        End If

    End Sub

    Private Sub EnablegrpHelpProvider()
        EnOrDisablegrpHelpProvider(True)
    End Sub
    Private Sub DisablegrpHelpProvider()
        EnOrDisablegrpHelpProvider(False)
    End Sub
    ''' <summary>
    ''' Works in two passes. If the checkbox disagrees with bEnable, setting Checked fires
    ''' chkAddHelpProvider_CheckedChanged, which calls back here with a matching state and reaches
    ''' the Else branch. Only that second pass changes the controls' enabled state.
    ''' </summary>
    Private Sub EnOrDisablegrpHelpProvider(ByVal bEnable As Boolean)
        If (chkAddHelpProvider.Checked <> bEnable) Then
            chkAddHelpProvider.Checked = bEnable

        Else
            ' Defaults to CHM when no provider type is chosen; this fires radCHM_CheckedChanged,
            ' which fills in the provider text.
            If (Not radCHM.Checked And Not radBrowserHelp.Checked) Then
                radCHM.Checked = True
            End If
            radCHM.Enabled = bEnable
            radBrowserHelp.Enabled = bEnable
            lblHelpProvider.Enabled = bEnable
            ' The external checkbox applies only to browser-based help.
            chkExternal.Enabled = bEnable And radBrowserHelp.Checked
            txtHelpProvider.Enabled = bEnable
            btnSelect.Enabled = bEnable
        End If
    End Sub

    Private Sub radExistingHelpProject_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radExistingHelpProject.CheckedChanged
        grpWhereToGenerate_CheckedChanged()
    End Sub

    Private Sub radDropInFolder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radDropInFolder.CheckedChanged
        grpWhereToGenerate_CheckedChanged()
    End Sub

    ''' <summary>
    ''' Both location radios route here, so a switch runs it twice, once for the radio being cleared
    ''' and once for the one being set; each run reads the current state. An existing project forces
    ''' JavaScript on, a drop-in folder forces it off, and the provider group is usable only for an
    ''' existing project.
    ''' </summary>
    Private Sub grpWhereToGenerate_CheckedChanged()

        txtWhereToGenerate.Enabled = True
        btnWhereToGenerate.Enabled = True

        If (radDropInFolder.Checked) Then
            chkAddJavascript.Checked = False
        End If

        If (radExistingHelpProject.Checked) Then
            chkAddJavascript.Checked = True

        End If

        chkAddHelpProvider.Enabled = radExistingHelpProject.Checked
        EnOrDisablegrpHelpProvider(radExistingHelpProject.Checked)
        EnableOK()

    End Sub

    Private Sub chkAddHelpProvider_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddHelpProvider.CheckedChanged
        EnOrDisablegrpHelpProvider(chkAddHelpProvider.Checked)
        EnableOK()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The edited frame page is written into the JavaScript file before the dialog closes with OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If (Me.AddJavaScript) Then
            CorrectJavaScript()
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub radCHM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radCHM.CheckedChanged
        radCHMorBrowserBased_CheckedChanged()
    End Sub

    Private Sub radBrowserHelp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radBrowserHelp.CheckedChanged
        radCHMorBrowserBased_CheckedChanged()
    End Sub

    Private Sub radCHMorBrowserBased_CheckedChanged()
        If (radCHM.Checked) Then
            chkExternal.Enabled = False
            lblHelpProvider.Text = "CHM file"
            txtHelpProvider.Text = ".chm"
            If (radExistingHelpProject.Checked AndAlso _
                File.Exists(Me.HelpProjectFile)) Then
                ' Takes the project's "Compiled file" value and keeps only its file name.
                txtHelpProvider.Text = System.IO.Path.GetFileName(Utils.GetValueFromHHP(HelpProjectFile, "Compiled file"))
            End If
            btnSelect.Enabled = True
        Else
            chkExternal.Enabled = True
            lblHelpProvider.Text = "Web Help Folder"
            If (chkExternal.Checked) Then
                txtHelpProvider.Text = "e.g. http://www.company.com/help/"
                btnSelect.Enabled = False
            Else
                txtHelpProvider.Text = "e.g. file://hostname/folder/help/"
                btnSelect.Enabled = False
            End If
        End If
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Dim Dialog As New OpenFileDialog()
        Dialog.Multiselect = False
        Dialog.Filter = "Compiled HTML Help files (chm)|*.chm"

        If (Dialog.ShowDialog() = DialogResult.OK) Then
            Dim sFile As String = Dialog.FileName
            txtHelpProvider.Text = System.IO.Path.GetFileName(sFile)
        End If
    End Sub

    ''' <summary>
    ''' Any location text enables the JavaScript group. With an existing project file, the provider
    ''' name is refreshed from its compiled file entry.
    ''' </summary>
    Private Sub txtWhereToGenerate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWhereToGenerate.TextChanged
        grpJavascript.Enabled = True
        If (radExistingHelpProject.Checked And _
            File.Exists(txtWhereToGenerate.Text)) Then
            txtHelpProvider.Text = System.IO.Path.GetFileName(Utils.GetValueFromHHP(HelpProjectFile, "Compiled file"))
        End If
        EnableOK()
    End Sub

    ''' <summary>
    ''' A help project must be an existing file; a drop-in location must be an existing directory.
    ''' </summary>
    Private Function ValidWhereToGenerate() As Boolean
        If (radExistingHelpProject.Checked) Then
            Return File.Exists(txtWhereToGenerate.Text)
        Else
            Return Directory.Exists(txtWhereToGenerate.Text)
        End If
    End Function

    Sub EnableOK()
        btnOK.Enabled = ValidWhereToGenerate() And (
                                    Not chkAddHelpProvider.Checked Or (
                                    radBrowserHelp.Checked And ((
                                                                    chkExternal.Checked And
                                                                        txtHelpProvider.Text.StartsWith("http://")) Or (
                                                                    Not chkExternal.Checked And
                                                                        txtHelpProvider.Text.StartsWith("file://"))
                                                               )) Or
                                    radCHM.Checked And txtHelpProvider.Text.ToLower.EndsWith(".chm") And
                                        txtHelpProvider.Text.Length > 4)

    End Sub

    ''' <summary>
    ''' The picker depends on the mode. Assigning the text fires TextChanged, which reruns EnableOK.
    ''' </summary>
    Private Sub btnWhereToGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWhereToGenerate.Click

        If (Me.radExistingHelpProject.Checked) Then
            Dim dialog As New OpenFileDialog()
            dialog.Multiselect = False
            dialog.Filter = "Help project (hhp)|*.hhp"

            If (dialog.ShowDialog() = DialogResult.OK) Then
                txtWhereToGenerate.Text = dialog.FileName
            End If
        Else
            With FolderBrowserDialog1
                ' Show the FolderBrowserDialog.
                Dim result As DialogResult = .ShowDialog()

                If (result = DialogResult.OK) Then
                    txtWhereToGenerate.Text = .SelectedPath
                End If
            End With
        End If
    End Sub


    Private Sub txtHelpProvider_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHelpProvider.TextChanged
        EnableOK()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", "http://www.vendor.example/help/AddinStartForm.htm") Else Help.ShowHelp(Me, "http://www.vendor.example/help/AddinStartForm.htm")

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the form when the timer ticks. Code that runs external processes disables the timer
    ''' meanwhile.
    ''' </summary>
    Private Sub LifeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LifeTimer.Tick
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts the help editor with onlycreatenewhelpproject:"name" and takes its whole standard
    ''' output as the new project path. Quotes are stripped from the name so the argument stays a
    ''' single quoted token. The form is moved to x = -20000 so it is out of view, and DoEvents lets
    ''' it repaint there. Afterwards its position is restored, it is activated and the timer
    ''' resumes.
    ''' </summary>
    Private Function CreateNewHelpProject() As String
        Dim sHHP As String = String.Empty

        Dim ProcessInfo As New System.Diagnostics.ProcessStartInfo
        ProcessInfo.FileName = Utils.HelpEditorPath
        ProcessInfo.Arguments = "onlycreatenewhelpproject:""" & Replace(_projectName, """", "") & """"
        ProcessInfo.UseShellExecute = False
        ProcessInfo.RedirectStandardOutput = True

        Dim iLeft As Integer = Me.Left
        LifeTimer.Enabled = False
        Me.Left = -20000
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Using Process As Process = System.Diagnostics.Process.Start(ProcessInfo)
            ' Output is read to the end before WaitForExit so that a full output pipe cannot block
            ' the child process while this thread waits.
            Using StandardOutput As StreamReader = Process.StandardOutput
                sHHP = StandardOutput.ReadToEnd
            End Using
            ' Wait for Exit message.
            Process.WaitForExit()
        End Using
        Application.DoEvents()
        Me.Left = iLeft
        Application.DoEvents()
        Me.Activate()
        LifeTimer.Enabled = True

        Return sHHP
    End Function

    ''' <summary>
    ''' Returns the path of jsopenframe.txt in a per-user application data folder. A missing file is
    ''' seeded from the help editor folder first, then from the add-in folder, and created empty as
    ''' a last resort. Exceptions are swallowed, so the result may be empty or name a missing file;
    ''' every caller checks File.Exists.
    ''' </summary>
    Private Function GetJavaScriptFile() As String

        Dim sFile As String = String.Empty
        Try
            Dim sConfigFolder As String = System.IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "BrireRen")
            If (Not Directory.Exists(sConfigFolder)) Then
                Directory.CreateDirectory(sConfigFolder)
            End If
            sFile = System.IO.Path.Combine(sConfigFolder, "jsopenframe.txt")
            If (Not File.Exists(sFile)) Then
                If (File.Exists(System.IO.Path.Combine(Utils.HelpEditorFolder, "jsopenframe.txt"))) Then
                    File.Copy(System.IO.Path.Combine(Utils.HelpEditorFolder, "jsopenframe.txt"), sFile)
                ElseIf (File.Exists(System.IO.Path.Combine(Utils.Hgaddin2Path, "jsopenframe.txt"))) Then
                    File.Copy(System.IO.Path.Combine(Utils.Hgaddin2Path, "jsopenframe.txt"), sFile)
                End If
            End If
            If (Not File.Exists(sFile)) Then
                ' Disposing the stream at once releases the handle so later readers can open the
                ' file.
                File.Create(sFile).Dispose()
            End If
        Catch ex As Exception

        End Try
        Return sFile
    End Function
    ''' <summary>
    ''' Opens the JavaScript file in a text editor (xdg-open on Unix) and waits up to 600000 ms,
    ''' i.e. ten minutes. CorrectFramePage then reloads the frame page from the possibly edited
    ''' file.
    ''' </summary>
    Private Sub btnShowJavascript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowJavascript.Click

        Dim sFile As String = GetJavaScriptFile()

        Dim Notepad As System.Diagnostics.Process = New System.Diagnostics.Process
        Dim Notepa As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo("notepad.exe")
        Notepa.Arguments = sFile
        Notepa.UseShellExecute = True
        ' Mono cannot start Notepad: on Unix the desktop's opener (xdg-open) takes the file.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Notepa = New ProcessStartInfo("xdg-open", """" & sFile & """")
        Notepad.StartInfo = Notepa
        Dim iLeft As Integer = Me.Left
        LifeTimer.Enabled = False
        Me.Left = -20000
        Application.DoEvents()
        Notepad.Start()
        Notepad.WaitForExit(600000)
        Notepad.Close()
        Me.Left = iLeft
        Application.DoEvents()
        LifeTimer.Enabled = True
        CorrectFramePage()
    End Sub

    Private Sub chkExternal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExternal.CheckedChanged
        radCHMorBrowserBased_CheckedChanged()
        EnableOK()
    End Sub

    Private Sub chkAddJavascript_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddJavascript.CheckedChanged
        EnableBrowserBasedHelpSupport(chkAddJavascript.Checked)
    End Sub
    ''' <summary>
    ''' Toggles the frame page controls together with the JavaScript checkbox.
    ''' </summary>
    Private Sub EnableBrowserBasedHelpSupport(ByVal bEnable As Boolean)
        lblFramePage.Enabled = bEnable
        txtFramePage.Enabled = bEnable
        btnShowJavascript.Enabled = bEnable
    End Sub

    Private Sub SetFramePage()

        Dim sValue As String = String.Empty

        Dim sFile As String = GetJavaScriptFile()
        If (File.Exists(sFile)) Then
            Using file As StreamReader = New StreamReader(sFile)

                Dim sFileContent As String = file.ReadToEnd
                ' The lookbehind and lookahead exclude location.replace(" and the ? from the
                ' match, and the lazy .*? keeps it to the shortest run. For example,
                ' location.replace("main.htm?topic=1") yields "main.htm".
                Dim sPattern As String = "(?<=location.replace\("")" & ".*?" & "(?=\?)"


                If (Regex.IsMatch(sFileContent, sPattern)) Then
                    sValue = Regex.Match(sFileContent, sPattern).Value
                End If
            End Using
        End If

        ' A blank or whitespace-only match leaves the current text unchanged.
        If (sValue.Trim.Length > 0) Then
            txtFramePage.Text = sValue
        End If

    End Sub
    ''' <summary>
    ''' After an external edit, the frame page in the file takes precedence over the text box
    ''' whenever it is non-empty and differs.
    ''' </summary>
    Private Sub CorrectFramePage()

        Dim sFramePage As String = txtFramePage.Text

        Dim Pattern As String = "(?<=location.replace\("")" & ".*?" & "(?=\?)"

        Dim sValue As String = String.Empty
        Dim sFileContent As String = String.Empty

        Dim sFile As String = GetJavaScriptFile()
        If (File.Exists(sFile)) Then
            Using file As StreamReader = New StreamReader(sFile)
                sFileContent = file.ReadToEnd
                If (Regex.IsMatch(sFileContent, Pattern)) Then
                    sValue = Regex.Match(sFileContent, Pattern).Value
                End If
            End Using
        End If
        If (sValue.Length > 0) And (sValue <> sFramePage) Then
            txtFramePage.Text = sValue
        End If

    End Sub

    Private Sub CorrectJavaScript()

        Dim sFramePage As String = txtFramePage.Text
        ' A frame page without ".htm" in any letter case (".html" also matches) leaves the file
        ' untouched.
        If (Not sFramePage.ToLower.Contains(".htm")) Then
            Exit Sub
        End If
        Dim Pattern As String = "(?<=location.replace\("")" & ".*?" & "(?=\?)"

        Dim sValue As String = String.Empty
        Dim sFileContent As String = String.Empty

        Dim sFile As String = GetJavaScriptFile()
        If (File.Exists(sFile)) Then
            Using file As StreamReader = New StreamReader(sFile)
                sFileContent = file.ReadToEnd
                If (Regex.IsMatch(sFileContent, Pattern)) Then
                    sValue = Regex.Match(sFileContent, Pattern).Value
                End If
            End Using
        End If

        If (sValue.Length > 0) And (sValue <> sFramePage) Then
            ' Regex.Replace rewrites every match, so each location.replace target in the file
            ' becomes the new frame page, not just the first one found.
            sFileContent = Regex.Replace(sFileContent, Pattern, sFramePage)
            ' StreamWriter opened on a path overwrites the file rather than appending.
            Using file As StreamWriter = New StreamWriter(sFile)
                file.Write(sFileContent)
                file.Flush()
                file.Close()
            End Using
        End If


    End Sub


    ''' <summary>
    ''' F1 opens the same help page as btnHelp, and failures are shown the same way.
    ''' </summary>
    Private Sub AddinStartForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (e.KeyCode = Keys.F1) Then
            Try
                If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", "http://www.vendor.example/help/AddinStartForm.htm") Else Help.ShowHelp(Me, "http://www.vendor.example/help/AddinStartForm.htm")

            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
        End If
    End Sub
End Class
