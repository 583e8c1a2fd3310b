Imports System.Text.RegularExpressions
Imports hgLicense

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test works on its own per-user folder (XDG_CONFIG_HOME is the application data folder
''' under Mono), so the licence file starts fresh.
''' </summary>
Public Class UtilsTests
    Implements IDisposable

    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "hgaddin2-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Saves the caller's XDG_CONFIG_HOME so that Dispose can put it back, because the constructor
    ''' changes a process-wide variable.
    ''' </summary>
    Private ReadOnly _oldAppData As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Directory.CreateDirectory(_appData)
        ' Pointing XDG_CONFIG_HOME at the fresh folder makes ApplicationData resolve there, so the
        ' licence file that Utils builds lands in a folder that no other test shares.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _appData)
        ' Fails at once if the runtime does not take ApplicationData from XDG_CONFIG_HOME, instead
        ' of letting the tests read and write the real per-user licence file.
        Assert.Equal(_appData, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Puts back the earlier value; when there was none, passing Nothing removes the variable
        ' again.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldAppData)
    End Sub

    Private ReadOnly Property LicenseFile As String
        Get
            ' This is the same path that Utils.LicenseFile builds: the BrireRen subfolder under
            ' the application data folder, then brireren_licenses.xml.
            Return Path.Combine(_appData, "BrireRen", "brireren_licenses.xml")
        End Get
    End Property

    <Fact>
    Public Sub CheckLicense_FreshLicenceFile_GrantsTrial()
        ' On an empty folder the first check writes the licence file and starts the trial, so it
        ' returns True without showing a message box.
        Assert.True(Global.hgaddin2.Utils.CheckLicense(License.ProgramBrireRenAccess))
        ' The trial's end is today plus 30 days, written with a two-digit year as yy-MM-dd.
        Dim until As String = DateTime.Today.AddDays(30).ToString("yy-MM-dd")
        Assert.Contains("licensedto=""Trial Until " & until & """", File.ReadAllText(LicenseFile))
    End Sub

    <Fact>
    Public Sub CheckLicense_ExpiredTrial_Refused()
        ' The first check creates the trial entry, so there is an entry to edit.
        Assert.True(Global.hgaddin2.Utils.CheckLicense(License.ProgramBrireRenAccess))
        ' Replaces the trial's end with a date that the next check treats as expired.
        File.WriteAllText(LicenseFile, Regex.Replace(File.ReadAllText(LicenseFile), "Trial Until \d\d-\d\d-\d\d", "Trial Until 20-01-01"))

        ' The closer must exist before the refused check, because the warning box would otherwise
        ' block the test; Nothing means no form is spared.
        Using closer As New MessageBoxCloser(Nothing)
            Assert.False(Global.hgaddin2.Utils.CheckLicense(License.ProgramBrireRenAccess))
            ' Shown holds the warning box, which proves that the refusal was shown to the user.
            Assert.NotEmpty(closer.Shown)
        End Using
        ' A refused check leaves the edited entry as it was, so an expired trial is not restarted.
        Assert.Contains("Trial Until 20-01-01", File.ReadAllText(LicenseFile))
    End Sub

    ''' <summary>
    ''' The cases cover key matching that ignores case, a backslash in a value turned into the
    ''' platform separator, and a key found only outside [OPTIONS], which gives "".
    ''' </summary>
    <Theory>
    <InlineData("Compiled file", "help.chm")>
    <InlineData("INDEX FILE", "sub/Index.hhk")>
    <InlineData("Default Window", "")>
    Public Sub GetValueFromHHP_ReturnsFullPathBesideProject(key As String, expected As String)
        Dim hhp As String = Path.Combine(_appData, "project.hhp")
        File.WriteAllText(hhp, "[OPTIONS]" & vbCrLf & "Compatibility=1.1 or later" & vbCrLf & "Compiled file=help.chm" & vbCrLf &
                          "Contents file=Table of Contents.hhc" & vbCrLf & "Index file=sub\Index.hhk" & vbCrLf & vbCrLf &
                          "[FILES]" & vbCrLf & "Default Window=a.htm" & vbCrLf)
        ' The expected values are relative, so a non-empty one is made absolute beside
        ' project.hhp. For example, "sub/Index.hhk" becomes _appData/sub/Index.hhk.
        If expected.Length > 0 Then
            expected = Path.Combine(_appData, expected)
        End If
        Assert.Equal(expected, Global.hgaddin2.Utils.GetValueFromHHP(hhp, key))
    End Sub

    <Fact>
    Public Sub LicenseEntryForm_InvalidCode_StaysOpenAndStoresNothing()
        ' An entry for the product the code names, here an expired trial, does not make the code count.
        Directory.CreateDirectory(Path.GetDirectoryName(LicenseFile))
        ' The file already holds an entry for the product that the code names, yet the form must
        ' still reject the code and leave the file untouched.
        File.WriteAllText(LicenseFile, "<licenses><license product=""" & License.ProductBrireRenAccessName & """ licensedto=""Trial Until 20-01-01"" licensecode=""expired"" /></licenses>")
        Using form As New licentry.FormLicenseEntry()
            form.Show()
            form.txtLicensedTo.Text = "Test User"
            form.Controls("txtLicensecode").Text = "HGMA4TPS1HLPGNnot-a-valid-code"
            ' The form under test is kept, so only the error box gets closed.
            Using closer As New MessageBoxCloser(form)
                form.btnOk.PerformClick()
                Assert.NotEmpty(closer.Shown)
            End Using
            ' After a rejected code the entry form stays open, so the user can correct the code.
            Assert.True(form.Visible)
        End Using
        ' The entered name never reaches the licence file.
        Assert.DoesNotContain("Test User", File.ReadAllText(LicenseFile))
    End Sub
End Class

''' <summary>
''' Closes every other form that gets a message while it is active: under Mono a message box is
''' not in Application.OpenForms.
''' </summary>
Friend Class MessageBoxCloser
    Implements IMessageFilter, IDisposable

    ''' <summary>
    ''' The form under test, which is never recorded or closed.
    ''' </summary>
    Private ReadOnly _keep As Form
    Private ReadOnly _timer As New Timer With {.Interval = 300}
    ''' <summary>
    ''' Holds each form other than _keep that got a message while the filter was installed, each one
    ''' once.
    ''' </summary>
    Public ReadOnly Shown As New List(Of Form)

    Public Sub New(keep As Form)
        _keep = keep
        Application.AddMessageFilter(Me)
        ' A Windows Forms timer ticks on the UI thread, so it still fires inside a message box's
        ' modal loop and closes the recorded forms that are still visible.
        AddHandler _timer.Tick, Sub() Shown.Where(Function(f) Not f.IsDisposed AndAlso f.Visible).ToList().ForEach(Sub(f) f.Close())
        _timer.Start()
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Dim c As Control = Control.FromHandle(m.HWnd)
        ' Messages for windows that no control owns map to no form and are ignored.
        Dim f As Form = If(c Is Nothing, Nothing, c.FindForm())
        If f IsNot Nothing AndAlso f IsNot _keep AndAlso Not Shown.Contains(f) Then Shown.Add(f)
        ' Returning False lets every message reach its window, so the filter only watches.
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
        ' Removing the filter and the timer keeps this closer from acting during later tests.
        Application.RemoveMessageFilter(Me)
    End Sub
End Class
