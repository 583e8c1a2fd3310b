Imports System.IO
Imports System.Reflection

''' <summary>
''' Helpers of the add-in: the Help Editor's location, values of a help project (.hhp), the
''' licence check, and opening the editor or a folder.
''' </summary>
Public NotInheritable Class Utils

    Private Const BRIREREN As String = "BrireRen"
    Private Const BRIREREN_LICENSES As String = "brireren_licenses.xml"
    Private Const HELP_EDITOR_LOCATION As String = "HelpEditorLocation.txt"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The per-user BrireRen folder under the application data folder.
    ''' </summary>
    Private Shared ReadOnly Property AppDataFolder() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), BRIREREN)
        End Get
    End Property

    ''' <summary>
    ''' The licence file that licentry writes.
    ''' </summary>
    Private Shared ReadOnly Property LicenseFile() As String
        Get
            Return Path.Combine(AppDataFolder, BRIREREN_LICENSES)
        End Get
    End Property

    ''' <summary>
    ''' The add-in's own folder.
    ''' </summary>
    Public Shared ReadOnly Property Hgaddin2Path() As String
        Get
            Return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
        End Get
    End Property

    ''' <summary>
    ''' The Help Editor's program file, as the installer wrote it into HelpEditorLocation.txt in
    ''' the per-user BrireRen folder; "" when there is none.
    ''' </summary>
    Public Shared Function HelpEditorPath() As String
        Dim sFile As String = Path.Combine(AppDataFolder, HELP_EDITOR_LOCATION)
        Try
            If File.Exists(sFile) Then
                Return File.ReadAllText(sFile, System.Text.Encoding.Default).Trim()
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' The Help Editor's folder; "" when the editor is not installed.
    ''' </summary>
    Public Shared Function HelpEditorFolder() As String
        Dim sPath As String = HelpEditorPath()
        If sPath.Length = 0 Then
            Return String.Empty
        End If
        Return Path.GetDirectoryName(sPath)
    End Function

    ''' <summary>
    ''' The value of key in the [OPTIONS] section of the help project hhp ("Compiled file",
    ''' "contents file", "index file"; case-insensitive), as a full path beside the .hhp;
    ''' "" when the key or the file is absent.
    ''' </summary>
    Public Shared Function GetValueFromHHP(ByVal hhp As String, ByVal key As String) As String
        If Not File.Exists(hhp) Then
            Return String.Empty
        End If
        Dim bInOptions As Boolean = False
        For Each sLine As String In File.ReadAllLines(hhp, System.Text.Encoding.Default)
            Dim sTrim As String = sLine.Trim()
            If sTrim.StartsWith("[") Then
                bInOptions = String.Equals(sTrim, "[OPTIONS]", StringComparison.OrdinalIgnoreCase)
            ElseIf bInOptions Then
                Dim i As Integer = sTrim.IndexOf("="c)
                If i > 0 AndAlso String.Equals(sTrim.Substring(0, i).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Dim sValue As String = sTrim.Substring(i + 1).Trim()
                    If sValue.Length = 0 Then
                        Return String.Empty
                    End If
                    sValue = sValue.Replace("\"c, Path.DirectorySeparatorChar)
                    Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(hhp)), sValue))
                End If
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Writes a new, empty index file (.hhk).
    ''' </summary>
    Public Shared Sub CreateIndexFile(ByVal hhk As String)
        HHPEditor.HHPCreator.CreateIndexFile(hhk)
    End Sub

    ''' <summary>
    ''' Starts the Help Editor with the help project hhp.
    ''' </summary>
    Public Shared Sub OpenHelpEditor(ByVal hhp As String)
        Process.Start(HelpEditorPath(), """" & hhp & """")
    End Sub

    ''' <summary>
    ''' Opens the folder dir in the file manager.
    ''' </summary>
    Public Shared Sub OpenFolder(ByVal dir As String)
        Dim info As New ProcessStartInfo(dir)
        info.UseShellExecute = True
        ' Mono's shell cannot open a folder: on Unix the desktop's opener (xdg-open) does.
        If Environment.OSVersion.Platform = PlatformID.Unix Then info = New ProcessStartInfo("xdg-open", """" & dir & """")
        Process.Start(info)
    End Sub

    ''' <summary>
    ''' True when program is licensed, or in its trial, by the per-user licence file; a first run
    ''' starts the trial. Otherwise tells the user why.
    ''' </summary>
    Public Shared Function CheckLicense(ByVal program As String) As Boolean
        Dim lic As New hgLicense.License
        lic.LicenseFile = LicenseFile
        lic.Program = program
        If lic.LicensedProduct().Length > 0 Then
            Return True
        End If
        MessageBox.Show("You don't have a valid license - " & lic.ErrorString, program, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

End Class
