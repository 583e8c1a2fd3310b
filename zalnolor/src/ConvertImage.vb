' Exposes AxHost's protected GetIPictureFromPicture through a shared Convert, turning .NET images
' into OLE pictures for command-bar buttons.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Security.Permissions


<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
Friend Class ConvertImage
    Inherits AxHost

    Public Sub New()
        MyBase.New(String.Empty)
    End Sub

    Public Shared Function Convert(ByVal Image As Image) As stdole.IPictureDisp
        Return CType(AxHost.GetIPictureFromPicture(Image), stdole.IPictureDisp)
    End Function
End Class
