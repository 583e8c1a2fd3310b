Imports System.Xml
Imports System.Xml.Xsl

''' <summary>
''' The XML model of a form (XmlForm, XmlControl), its help page (the XSLT beside the add-in), the
''' entity text of attribute values, and the doctype options.
''' </summary>
Public Class XmlFormTests

    ''' <summary>
    ''' One text box at form level, a tab control with two pages, a check box on the first page, and
    ''' a Documented entry for txtB; &amp;amp; in Text is ordinary XML escaping.
    ''' </summary>
    Private Const FormXml As String =
        "<Form Name=""frmA"" Text=""Orders &amp; more"" WindowSize=""400, 300"" ClientAreaOffset=""8, 26"" BorderStyle=""2"">" &
        "<Controls>" &
        "<TextBox Name=""txtB"" Text=""B:"" Description=""Type B"" Location=""10, 20"" Size=""100, 20"" TabIndex=""1"" />" &
        "<TabControl Name=""tab"" Text=""Tab"" Location=""10, 50"" Size=""300, 200"" TabIndex=""0"">" &
        "<Controls>" &
        "<TabPage Name=""tab_0"" Text=""First"" Location=""12, 70"" Size=""290, 170"" TabPageIndex=""0"" PicFileName=""images/tab_0.png"">" &
        "<Controls><CheckBox Name=""chkC"" Text=""C"" Location=""20, 80"" Size=""15, 15"" /></Controls>" &
        "</TabPage>" &
        "<TabPage Name=""tab_1"" Text=""Second"" Location=""12, 70"" Size=""290, 170"" TabPageIndex=""1"" />" &
        "</Controls></TabControl>" &
        "</Controls>" &
        "<Documented><Controls><Control Name=""txtB"" Bmk=""txtB"" Caption=""B"" /></Controls></Documented></Form>"

    Private Shared Function Loaded() As XmlForm
        AppSettings.RootFolder = Path.GetTempPath()
        Dim form As New XmlForm()
        form.LoadXml(FormXml)
        Return form
    End Function

    <Fact>
    Public Sub ParsesNestedControlsAndTabPagesAndWritesThemBack()
        Dim form As XmlForm = Loaded()
        ' The XML escape &amp; becomes a plain ampersand in Caption.
        Assert.Equal("Orders & more", form.Caption)
        ' Only form-level controls are counted here, txtB and tab; the pages and chkC sit under
        ' tab.
        Assert.Equal(2, form.Controls.Count)
        Dim tab As XmlControl = form.Controls("tab")
        Assert.True(tab.IsTabControl)
        Dim page As XmlControl = tab.Controls("tab_0")
        Assert.True(page.IsTabPage)
        Assert.Same(tab, page.Parent)
        Assert.Equal(0, page.TabPageIndex)
        Dim check As XmlControl = page.Controls("chkC")
        ' GetControl searches the nested levels and returns the same instance that was reached
        ' through the page.
        Assert.Same(check, form.GetControl("chkC"))
        Assert.Equal("txtB", CType(form.DocumentedControls("txtB"), FormHtmlControlDef).ControlName)

        ' Sorting by TabIndex moves tab, with TabIndex 0, ahead of txtB, with TabIndex 1; the next
        ' assert reads tab at index 1, the collection's first position.
        form.SortControlsUsingTabIndex()
        Assert.Equal("tab", CType(form.Controls(1), XmlControl).Name)
        Dim written As XmlDocument = form.XmlDocument()
        ' The written document keeps the nesting TabControl, Controls, TabPage, Controls,
        ' CheckBox.
        Assert.NotNull(written.SelectSingleNode("/Form/Controls/TabControl/Controls/TabPage[@Name='tab_0']/Controls/CheckBox[@Name='chkC']"))
        Assert.Equal("Type B", written.SelectSingleNode("//TextBox").Attributes("Description").Value)
        Dim again As New XmlForm()
        again.LoadXml(written)
        ' The round trip is complete when reloading finds all five controls: txtB, tab, both pages
        ' and chkC.
        Assert.Equal(5, again.AllControls().Count)
    End Sub

    <Fact>
    Public Sub FormPageListsEveryControl()
        Dim xslt As New XslCompiledTransform()
        ' The stylesheet is looked up beside the assembly that holds XmlForm.
        xslt.Load(Path.Combine(Path.GetDirectoryName(GetType(XmlForm).Assembly.Location), "accessform2html.xsl"))
        Dim output As New StringWriter()
        Dim form As XmlForm = Loaded()
        ' PicFullPath and HasMap make the stylesheet write the form's picture and its image map.
        form.PicFullPath = "frmA.png"
        form.HasMap = True
        xslt.Transform(form.XmlDocument(), Nothing, output)
        Dim html As String = output.ToString()
        ' The picture's map holds the controls placed on it, not those of a tab page's own picture.
        Assert.Contains("href=""#txtB""", html)
        Assert.DoesNotContain("href=""#chkC""", html)
        ' The heading escapes the ampersand again for HTML.
        Assert.Contains("<h1>Orders &amp; more</h1>", html)
        For Each name As String In {"txtB", "tab", "tab_0", "tab_1", "chkC"}
            ' Each control, nested or not, gets a named anchor on the page.
            Assert.Contains("name=""" & name & """", html)
        Next
        Assert.Contains("Type B", html)
        Assert.Contains("src=""images/tab_0.png""", html)
    End Sub

    <Fact>
    Public Sub SpecialCharsSurviveTheWriterAndCorrectXml()
        ' The text covers each case that ReplaceSpecialChars maps: the ampersand, both angle
        ' brackets, the double quote, and é, which is above 127.
        Dim text As String = "a & b < c > ""d"" café"
        Dim sw As New StringWriter()
        Using w As New XmlTextWriter(sw)
            w.WriteStartElement("X")
            ' The entity text passes through the writer, which escapes its ampersands once more.
            w.WriteAttributeString("Text", ProcessSpecialChars.ReplaceSpecialChars(text))
            w.WriteEndElement()
        End Using
        Dim doc As New XmlDocument()
        ' CorrectXml undoes that second escaping, so the parsed attribute must equal the original
        ' text.
        doc.LoadXml(zalnolorUtils.CorrectXml(sw.ToString()))
        Assert.Equal(text, doc.DocumentElement.GetAttribute("Text"))
    End Sub

    <Fact>
    Public Sub DocTypeOptionsComeFromTheProjectsOptionsFile()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        AppSettings.HelpProjectFile = Path.Combine(dir, "p.hhp")
        ' With no project file and no options file yet, the doc type falls back to "strict".
        Assert.Equal("strict", AppSettings.DefaultDocType)
        File.WriteAllText(AppSettings.HelpProjectFile, "[OPTIONS]")
        ' The options file sits beside the project and takes the project's base name, p.
        Dim hproj As String = Path.Combine(dir, "p.hproj")
        Dim options As ConfigManager.Options = ConfigManager.Options.Open(hproj)
        options.DocTypeConfig.DefaultDocType = "loose"
        options.DocTypeConfig.DefaultUseXhtml = True
        options.Save(hproj)
        ' Once saved, the options file's values replace the defaults that AppSettings reports.
        Assert.Equal("loose", AppSettings.DefaultDocType)
        Assert.True(AppSettings.DefaultUseXhtml)
        ' With XHTML on, the form stylesheet becomes the XHTML one.
        Assert.EndsWith("accessform2xhtml.xsl", AppSettings.AccessForm2htmlFile)
    End Sub

End Class
