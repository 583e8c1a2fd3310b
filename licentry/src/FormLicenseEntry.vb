' Dialog where the user enters a licensee name and a license code, which a license object checks
' and stores in a per-user application data file. OK closes the dialog only when that succeeds.
' Cancel closes it at once. Order opens the address shown on the form. Exceptions go to a shared
' exception manager, with the code masked.
Imports System.IO

Public Class FormLicenseEntry

    Private Const BRIREREN As String = "BrireRen"
    Private Const BRIREREN_LICENSES As String = "brireren_licenses.xml"

    ''' <summary>
    ''' Rebuilt on every access from the current user's roaming application data folder plus a fixed
    ''' subfolder name. Nothing here creates the folder.
    ''' </summary>
    Private ReadOnly Property AppDataFolder() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _
                                BRIREREN)
        End Get
    End Property
    Private ReadOnly Property LicenseFile() As String
        Get
            Return Path.Combine(AppDataFolder, BRIREREN_LICENSES)
        End Get
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Function SetLicenseInfo() As Boolean
        Try
            Dim lic As New hgLicense.License
            ' The path is assigned before SetLicense and IsLicensed are called, so both calls
            ' below see this per-user file.
            lic.LicenseFile = LicenseFile

            ' Returning False here keeps the dialog open, because the OK handler closes it only on
            ' True. A refused code is not stored, so an entry already in the file (a trial) does not
            ' count for it.
            If Not lic.SetLicense(Me.txtLicensedTo.Text, Me.txtLicensecode.Text) OrElse lic.IsLicensed(lic.Product) = False Then
                MessageBox.Show("You don’t have a valid license - " & lic.ErrorString, lic.Program, _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Catch ex As Exception
            ' An exception also returns False, so the dialog stays open after the error dialog.
            ReportError(ex)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' The dialog closes only when SetLicenseInfo returns True.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If SetLicenseInfo() Then
            Me.Close()
        End If
    End Sub

    Private Sub btnOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOrder.Click
        ' The platform decides how the order address is opened.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' Mono's shell execute does not hand an address on to the desktop: xdg-open does.
            System.Diagnostics.Process.Start("xdg-open", """" & Me.lblOrderURL.Text & """")
        Else
            System.Diagnostics.Process.Start(Me.lblOrderURL.Text)
        End If
    End Sub

    Private Sub ReportError(ByVal ex As Exception)
        Dim str1 As String = "There was an error in program. This may be due to a programming bug."
        Dim str2 As String = ""
        Dim str3 As String = "The action you requested was not performed."

        Dim details As String = String.Empty
        details &= "LicensedTo: " & Me.txtLicensedTo.Text & vbCrLf
        ' Only the code's length is revealed: a 12-character code is reported as 12 asterisks.
        details &= "LicensedCode: " & New String("*"c, Me.txtLicensecode.Text.Length) & vbCrLf

        ExceptionManager.UnhandledExceptionManager.ExtraInfo = details
        ExceptionManager.UnhandledExceptionManager.DisplayDialog = True
        ' The message arguments are passed in the order str1, str3, str2, with str2 left empty.
        ExceptionManager.UnhandledExceptionManager.ExceptionHandler(ex, str1, str3, str2)
    End Sub

End Class
