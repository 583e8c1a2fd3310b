Imports System.Windows.Forms
Imports Access = Microsoft.Office.Interop.Access

''' <summary>
''' The add-in loaded by the Access stand-in as Office loads it: the BrireRen button on Tools and what it refuses.
''' </summary>
Public Class ConnectTests

    <Fact>
    Public Sub ButtonOnToolsRefusesWhileAFormIsOpen()
        Dim app As New Access.Application()
        ' Opens a fresh copy of the sample database's text definitions.
        app.OpenCurrentDatabase(GenerateTests.SampleDatabase())
        app.Visible = True
        ' Loads the add-in through the host the way Office loads it, which puts the BrireRen
        ' button on Tools.
        Dim addins = OfficeHost.Program.LoadAddIns(app, {"zalnolor.Connect"})
        Dim button As Microsoft.Office.Core.CommandBarButton = app.CommandBars("Tools").Controls("BrireRen")
        ' The open form is the condition the button has to refuse.
        app.DoCmd.OpenForm("frmOrderLines")
        Dim shown As New List(Of String)
        ' Without this timer the modal refusal would block Execute; it records the text of each
        ' modal dialog or message box and then closes it.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.Modal OrElse f.GetType().Name.Contains("MessageBox") Then
                                       shown.Add(GenerateTests.DialogText(f))
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            button.Execute()
        Finally
            t.Stop()
            app.DoCmd.Close(Access.AcObjectType.acForm, "frmOrderLines", Access.AcCloseSave.acSaveNo)
            OfficeHost.Program.UnloadAddIns(addins)
            app.Visible = False
        End Try
        ' Exactly one dialog means the refusal appeared and nothing followed it.
        Assert.Single(shown)
        Assert.Contains("Please close forms and/or reports", shown(0))
    End Sub

End Class
