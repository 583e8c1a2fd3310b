' Hooks an Access COM add-in into the host. OnConnection stores the Access Application in a shared
' field and, on a startup connection, adds a button with a caption and an icon to the Tools
' command bar. Clicking that button runs checks on the Access version, the open project, its open
' forms and reports, and the license. Only then does it show a start form, whose choices are
' copied into AppSettings and handed to a new Processor. Other classes reach the host through the
' shared CurrentApplication properties, and OnDisconnection releases both shared COM references.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Access

Imports System.Runtime.InteropServices
Imports System.IO
Imports lorbetec.Utils
Imports hgaddin2
Imports Microsoft.Office.Interop

<GuidAttribute("382DD2E6-901A-4940-B403-14E29A3C782A"), ProgIdAttribute("zalnolor.Connect")> _
Public Class Connect : Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' Shared so that the shared CurrentApplication properties can hand the host to other classes
    ''' without an instance of Connect.
    ''' </summary>
    Private Shared _applicationObject As Microsoft.Office.Interop.Access.Application
    Private addInInstance As Microsoft.Office.Core.COMAddIn
    Private _connectMode As Extensibility.ext_ConnectMode

    Private WithEvents buttonBrireRen As Microsoft.Office.Core.CommandBarButton

    Private _processor As Processor

    ''' <summary>
    ''' Filled lazily by CurrentApplication2 and released in OnDisconnection.
    ''' </summary>
    Private Shared _applicationObject2 As Object = Nothing

    Public Sub New()

    End Sub

#Region " IDTExtensibility2 Members "

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete


    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Try
            ' Both references are shared and outlive any single call, so they are released here;
            ' any error while releasing is ignored so that the fields are still cleared below.
            If Not _applicationObject2 Is Nothing Then Marshal.ReleaseComObject(_applicationObject2)
            If Not _applicationObject Is Nothing Then Marshal.ReleaseComObject(_applicationObject)
        Catch ex As Exception
        End Try
        _applicationObject2 = Nothing
        _applicationObject = Nothing
        ' Forces a collection so that COM wrappers no longer referenced are freed while the add-in
        ' disconnects.
        GC.Collect()
    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Try
            _applicationObject = CType(application, Microsoft.Office.Interop.Access.Application)
            addInInstance = CType(addInInst, Microsoft.Office.Core.COMAddIn)
            ' Setting COMAddIn.Object exposes this instance to COM callers that look up the
            ' add-in.
            addInInstance.Object = Me
            _connectMode = connectMode
            ' Only a startup connection builds the Tools button; UI-setup and after-startup
            ' connections add nothing here.
            Select Case connectMode
                Case Extensibility.ext_ConnectMode.ext_cm_UISetup
                Case Extensibility.ext_ConnectMode.ext_cm_Startup
                    ' Calls the private overload with no parameters, not the empty interface
                    ' method.
                    OnStartupComplete()
                Case Extensibility.ext_ConnectMode.ext_cm_AfterStartup
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Sub

    Private Sub OnStartupComplete()
        Try
            Dim _MenuBarItem As CommandBar = _applicationObject.CommandBars("Tools")
            With _MenuBarItem
                ' The final True is the Temporary argument, so the button is not saved with the
                ' command bar.
                buttonBrireRen = DirectCast(.Controls.Add(MsoControlType.msoControlButton, Type.Missing, Type.Missing, Type.Missing, True), CommandBarButton)
                With buttonBrireRen
                    .Style = MsoButtonStyle.msoButtonIconAndCaption
                    .Caption = "BrireRen"
                    .BeginGroup = True
                End With
            End With
            SetImage(buttonBrireRen, My.Resources.Resource.BrireRen16)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub buttonBrireRen_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles buttonBrireRen.Click
        OpenStartUpDialog()
    End Sub

    Private Sub SetImage(ByVal button As CommandBarButton, ByVal icon As Drawing.Icon)
        Dim ipic As stdole.IPictureDisp = Nothing
        Try
            Dim il As New ImageList()
            With il
                .ColorDepth = ColorDepth.Depth8Bit
                .ImageSize = New Size(16, 16)
                .Images.Add(icon)
            End With
            ' The icon is first fitted into a 16 by 16, 8-bit ImageList, then turned into an OLE
            ' picture for the button.
            button.Picture = ConvertImage.Convert(il.Images(0))

            Dim bmp As Bitmap = il.Images(0).Clone

            Dim x As Integer = 0
            Do
                Dim y As Integer = 0
                Do
                    ' Each opaque pixel becomes black and every other pixel white. The Name check
                    ' catches pixels of ARGB 0, which compare unequal to the named
                    ' Color.Transparent but are just as clear. The result becomes the button's
                    ' Mask.
                    bmp.SetPixel(x, y, If(bmp.GetPixel(x, y) <> Color.Transparent AndAlso bmp.GetPixel(x, y).Name <> "0", Color.Black, Color.White))
                    y = y + 1
                Loop While y <= 15
                x = x + 1
            Loop While x <= 15
            button.Mask = ConvertImage.Convert(bmp)
            bmp.Dispose()
            il.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OpenStartUpDialog()
        ' Val reads the leading number of the version string, so "9.0" gives 9 and is refused,
        ' while "16.0" gives 16 and passes.
        If CInt(Val(_applicationObject.Version)) < 10 Then
            MessageBox.Show("Sorry, but " & AppSettings.AppTitle & " does not work with Microsoft Access v." & _applicationObject.Version & ".", AppSettings.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' Makes sure a BrireRen folder exists under the user's roaming application data.
        Dim strDataFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BrireRen")
        If Not Directory.Exists(strDataFolder) Then
            Directory.CreateDirectory(strDataFolder)
        End If
        Dim prjCurrectProject As Microsoft.Office.Interop.Access._CurrentProject = Nothing
        Try
            ' Reading CurrentProject can throw when no database is open; the catch leaves the
            ' variable Nothing so the check below reports it.
            prjCurrectProject = _applicationObject.CurrentProject
        Catch ex As Exception
        End Try
        If prjCurrectProject Is Nothing OrElse prjCurrectProject.Connection Is Nothing Then
            MessageBox.Show("Open any Microsoft Access project", AppSettings.AppProduct, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Try
            ' Only this local COM reference is released; later lines read CurrentProject again
            ' from the application.
            Marshal.ReleaseComObject(prjCurrectProject)
        Catch ex As Exception
        End Try
        prjCurrectProject = Nothing
        ' Open forms or reports block the run, and the message names the project's full path.
        If _applicationObject.Forms.Count > 0 Or _applicationObject.Reports.Count > 0 Then
            Dim strMessage As String = "Please close forms and/or reports for your current source project."
            strMessage += vbNewLine + _applicationObject.CurrentProject.FullName
            MessageBox.Show(strMessage, AppSettings.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Using frmAddin As New AddinStartForm()
            ' The license is checked after the form is created, so returning here still disposes
            ' the form through Using.
            If Not hgaddin2.Utils.CheckLicense(AppSettings.AppProduct) Then
                Return
            End If
            With frmAddin
                .ShowInTaskbar = False
                .StartPosition = FormStartPosition.CenterParent
                .ProjectName = Path.GetFileNameWithoutExtension(_applicationObject.CurrentProject.Name)
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' DoEvents processes pending window messages so the closed dialog is cleared
                    ' before processing starts.
                    System.Windows.Forms.Application.DoEvents()
                    AppSettings.ResetParameters()
                    AppSettings.HelpProjectFile = .HelpProjectFile
                    AppSettings.RootFolder = .RootFolder
                    AppSettings.HelpProvider = .HelpProvider
                    AppSettings.AddJavaScript = .AddJavaScript
                    AppSettings.FramePage = .FramePage
                    ' A root folder that cannot be created is reported through
                    ' Processor.ReportError, and the Exists test below then skips processing.
                    If Not Directory.Exists(AppSettings.RootFolder) Then
                        Try
                            Directory.CreateDirectory(AppSettings.RootFolder)
                        Catch ex As Exception
                            Processor.ReportError(ex)
                        End Try
                    End If
                    If Directory.Exists(AppSettings.RootFolder) Then
                        _processor = New Processor()
                        _processor.Start(_applicationObject)
                    End If
                End If
            End With
        End Using
    End Sub

    Friend Shared ReadOnly Property CurrentApplication() As Microsoft.Office.Interop.Access.Application
        Get
            Return _applicationObject
        End Get
    End Property

    Friend Shared ReadOnly Property CurrentApplication2() As Object
        Get
            ' The second host object is fetched once, by GetObject on the open project's full
            ' path, and only when a project with a connection is open; until then this returns
            ' Nothing.
            If _applicationObject2 Is Nothing AndAlso Not _applicationObject Is Nothing AndAlso Not _applicationObject.CurrentProject Is Nothing AndAlso Not _applicationObject.CurrentProject.Connection Is Nothing Then
                _applicationObject2 = GetObject(_applicationObject.CurrentProject.FullName)
            End If
            Return _applicationObject2
        End Get
    End Property

#End Region

End Class
