''' <summary>
''' New Help Project through the start dialog: the Help Editor named in HelpEditorLocation.txt
''' (here a script in its place) gets the database name, and the .hhp path it prints becomes the
''' existing help project.
''' </summary>
Public Class AddinStartFormTests
    Implements IDisposable

    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "hgaddin2-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _oldAppData As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_appData, "BrireRen"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _appData)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldAppData)
    End Sub

    <Fact>
    Public Sub NewHelpProject_PathPrintedByEditor_BecomesExistingHelpProject()
        Dim hhp As String = Path.Combine(_appData, "Sample DB.hhp")
        File.WriteAllText(hhp, "[OPTIONS]" & vbCrLf & "Compiled file=Sample DB.chm" & vbCrLf)
        Dim editor As String = Path.Combine(_appData, "HelpEditor")
        File.WriteAllText(editor, "#!/bin/sh" & vbLf & "printf '%s' ""$*"" > """ & _appData & "/args.txt""" & vbLf & "printf '%s' """ & hhp & """" & vbLf)
        Diagnostics.Process.Start("chmod", "+x """ & editor & """").WaitForExit()
        File.WriteAllText(Path.Combine(_appData, "BrireRen", "HelpEditorLocation.txt"), editor)

        Using form As New Global.hgaddin2.AddinStartForm()
            form.ProjectName = "Sample ""DB"""
            form.Show()
            CType(form.Controls.Find("btnNewHelpProject", True)(0), Button).PerformClick()
            Assert.Equal("onlycreatenewhelpproject:Sample DB", File.ReadAllText(Path.Combine(_appData, "args.txt")))
            Assert.Equal(hhp, form.HelpProjectFile)
            Assert.Equal("Sample DB.chm", form.HelpProvider)
        End Using
    End Sub
End Class
