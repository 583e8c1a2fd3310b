Imports System.Windows.Forms
Imports Access = Microsoft.Office.Interop.Access

''' <summary>
''' Generate run on the sample database through the Access stand-in: the add-in
''' connected as Office connects it, the choices of the start dialog set as it sets them, then
''' Processor.Start as the dialog's OK starts it.
''' </summary>
Public Class GenerateTests

    Friend Shared Function SampleDatabase() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(dir, "samples", "AccessSample"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Dim copy As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "AccessSample")
        For Each f As String In Directory.GetFiles(Path.Combine(dir, "samples", "AccessSample"), "*.txt", SearchOption.AllDirectories)
            Dim target As String = copy & f.Substring(Path.Combine(dir, "samples", "AccessSample").Length)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        Return copy
    End Function

    ''' <summary>Answers the message boxes the run shows, keeping their texts.</summary>
    ''' <summary>The text a dialog shows: its controls' texts and (a message box draws its
    ''' message itself) the strings it holds.</summary>
    Friend Shared Function DialogText(ByVal f As Form) As String
        Dim parts As New List(Of String)(f.Controls.Cast(Of Control)().Select(Function(c) c.Text))
        For Each fi In f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If fi.FieldType Is GetType(String) Then parts.Add(CStr(fi.GetValue(f)))
        Next
        Return String.Join(" ", parts)
    End Function

    Private Shared Function AnswerDialogs(ByVal texts As List(Of String)) As Timer
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.Modal OrElse f.GetType().Name.Contains("MessageBox") Then
                                       texts.Add(f.Text & ": " & DialogText(f))
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub GenerateForAnExistingHelpProjectWritesPagesIndexAndIds()
        Dim db As String = SampleDatabase()
        Dim customers As String = Path.Combine(db, "Forms", "frmCustomers.txt")
        File.WriteAllText(customers, File.ReadAllText(customers).Replace("HelpContextId =0", "HelpContextId =500"))
        ' The subform's form gets a tab control whose second page holds a check box.
        Dim lines As String = Path.Combine(db, "Forms", "frmOrderLines.txt")
        File.WriteAllText(lines, File.ReadAllText(lines).Replace("        Begin" & vbLf & "            Begin TextBox",
            "        Begin" & vbLf & "            Begin Tab" & vbLf & "Name =""tabLines""" & vbLf & "Left =3800" & vbLf & "Top =120" & vbLf & "Width =1100" & vbLf & "Height =1000" & vbLf &
            "Begin" & vbLf & "Begin Page" & vbLf & "Name =""pgA""" & vbLf & "Caption =""A""" & vbLf & "End" & vbLf & "Begin Page" & vbLf & "Name =""pgB""" & vbLf & "Caption =""B""" & vbLf &
            "Begin" & vbLf & "Begin CheckBox" & vbLf & "Name =""chkB""" & vbLf & "Left =3900" & vbLf & "Top =600" & vbLf & "Width =260" & vbLf & "Height =240" & vbLf & "End" & vbLf & "End" & vbLf &
            "End" & vbLf & "End" & vbLf & "End" & vbLf & "            Begin TextBox"))
        Dim root As String = Path.Combine(Path.GetDirectoryName(db), "help")
        Directory.CreateDirectory(root)
        Dim hhp As String = Path.Combine(root, "sample.hhp")
        File.WriteAllText(hhp, "[OPTIONS]" & vbCrLf & "Compiled file=sample.chm" & vbCrLf & "Contents file=sample.hhc" & vbCrLf & "Index file=sample.hhk" & vbCrLf)
        File.WriteAllText(Path.Combine(root, "sample.hhc"), "<HTML><BODY><OBJECT type=""text/site properties""></OBJECT>" & vbCrLf & "<UL>" & vbCrLf & "</UL></BODY></HTML>")
        File.WriteAllText(Path.Combine(root, "sample.hhk"), "<HTML><BODY><UL>" & vbCrLf & "</UL></BODY></HTML>")

        Dim app As New Access.Application()
        app.OpenCurrentDatabase(db)
        app.Visible = True
        Dim custom As Array = New Object() {}
        Dim addin As New Connect()
        addin.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, New Microsoft.Office.Core.COMAddIn("zalnolor.Connect"), custom)

        AppSettings.ResetParameters()
        AppSettings.HelpProjectFile = hhp
        AppSettings.RootFolder = root
        AppSettings.HelpProvider = "sample.chm"
        AppSettings.AddJavaScript = False
        Dim shown As New List(Of String)
        Dim answer As Timer = AnswerDialogs(shown)
        Try
            Call New Processor().Start(app)
        Finally
            answer.Stop()
            app.Visible = False
        End Try

        Assert.Contains(shown, Function(s) s.StartsWith("Process completed"))
        ' One page per form and report, the subform's form skipped as a sub-object.
        Assert.True(File.Exists(Path.Combine(root, "frmCustomers_frm.htm")), String.Join(" | ", shown))
        Assert.True(File.Exists(Path.Combine(root, "rptCustomerList_rpt.htm")))
        Assert.False(File.Exists(Path.Combine(root, "frmOrderLines_frm.htm")))
        Dim page As String = File.ReadAllText(Path.Combine(root, "frmCustomers_frm.htm"))
        Assert.Contains("Customers", page)
        Assert.Contains("images/frmCustomers_frm.png", page)
        For Each pic As String In {"frmCustomers_frm.png", "sfrOrders.png", "tabMain.png", "tabMain_0.png", "tabMain_1.png", "txtName.png", "cmdSave.png", "rptCustomerList_rpt.png"}
            Assert.True(File.Exists(Path.Combine(root, "images", pic)), pic)
        Next
        ' The tab control in the subform is found, so its second page is brought to the front
        ' before its picture is taken.
        Assert.NotEqual(File.ReadAllBytes(Path.Combine(root, "images", "tabLines_0.png")), File.ReadAllBytes(Path.Combine(root, "images", "tabLines_1.png")))
        Using bmp As New Drawing.Bitmap(Path.Combine(root, "images", "frmCustomers_frm.png"))
            Assert.True(bmp.Width > 400 AndAlso bmp.Height > 300)
        End Using
        Assert.Single(Directory.GetFiles(root, "frmCustomers_frm.xml", SearchOption.AllDirectories))
        Assert.True(File.Exists(Path.Combine(root, "Forms.htm")))
        Assert.True(File.Exists(Path.Combine(root, "Reports.htm")))
        Assert.Contains("frmCustomers_frm.htm", File.ReadAllText(Path.Combine(root, "sample.hhc")))

        ' The id in use stays; the others are numbered above it in steps of 10 and written back
        ' into the definitions.
        Dim map As String = File.ReadAllText(Path.Combine(root, "sample_map.txt"))
        Assert.Contains("IDH_frmCustomers_frm" & vbTab & "500", map)
        Assert.Contains("IDH_rptCustomerList_rpt" & vbTab & "520", map)
        Assert.Contains("IDH_rptCustomerList_rpt=rptCustomerList_rpt.htm", File.ReadAllText(Path.Combine(root, "sample_alias.txt")))
        Dim definition As String = File.ReadAllText(customers)
        Assert.Contains("HelpContextId =500", definition)
        Assert.Contains("HelpFile =""sample.chm""", definition)
        Assert.Contains("HelpContextId =520", File.ReadAllText(Path.Combine(db, "Reports", "rptCustomerList.txt")))

        ' Each keyword once: the page "Notes" and the text box captioned "Notes" share one entry.
        Dim index As String = File.ReadAllText(Path.Combine(root, "sample.hhk"))
        Assert.Equal(1, CountOf(index, "value=""Notes"""))
        Assert.Equal(1, CountOf(index, "value=""Save"""))
    End Sub

    Private Shared Function CountOf(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

End Class
