' Generates help pages for the forms and reports of an open Access database and merges them into
' an HTML Help project. Start drives one fixed pass. Each object is exported with SaveAsText and
' the text is parsed for caption, default view, code module and subform or subreport references.
' Each object is then turned into an XML description, captured as screenshots, transformed by XSLT
' into an .htm page and collected as an XmlForm. When the help project file exists, those XmlForms
' then feed help context IDs, alias and map files, the group contents pages, the .hhk index and
' the support files.
Imports System.CodeDom.Compiler
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Xsl
Imports HtmlAgilityPack
Imports HtmlHelpContentTree
Imports BinaryAnalysis.UnidecodeSharp
Imports System.Text.RegularExpressions

Imports hgaddin2
Imports lorbetec
Imports ExceptionManager
Imports Microsoft.Office.Interop

''' <summary>
''' Holds the state of one run. The lists fill up during Start and nothing here clears them, so a
''' second call to Start on the same instance adds to what the first one left.
''' </summary>
Public Class Processor

    ''' <summary>
    ''' One AccObject per form of the current project, in AllForms order. _reports holds the same
    ''' for reports.
    ''' </summary>
    Private _forms As New List(Of AccObject)
    ''' <summary>
    ''' Names collected from SourceObject lines of the form "Form.&lt;name&gt;" in any exported
    ''' definition; SkipSubObjects marks forms with these names as skipped. _subreports does the
    ''' same for "Report.&lt;name&gt;".
    ''' </summary>
    Private _subforms As New List(Of String)
    Private _subreports As New List(Of String)
    Private _reports As New List(Of AccObject)
    Private _createFormScreenshot As Boolean = True
    Private _createReportScreenshot As Boolean = False
    ''' <summary>
    ''' One XmlForm per processed form or report, skipped ones included. Every later step (help IDs,
    ''' group pages, index, alias and map files) reads this list.
    ''' </summary>
    Private _xmlForms As New List(Of XmlForm)
    Private _screenshots As Integer = 0
    ''' <summary>
    ''' Distinct positive help context IDs already set on the objects. AssignHelpContextIds numbers
    ''' new IDs above the largest of them.
    ''' </summary>
    Private _helpContextIds As New List(Of Integer)

    Friend Property CreateFormScreenshot() As Boolean
        Get
            Return Me._createFormScreenshot
        End Get
        Set(ByVal value As Boolean)
            Me._createFormScreenshot = value
        End Set
    End Property

    Friend Property CreateReportScreenshot() As Boolean
        Get
            Return Me._createReportScreenshot
        End Get
        Set(ByVal value As Boolean)
            Me._createReportScreenshot = value
        End Set
    End Property

    ''' <summary>
    ''' The order is required. GetAccessObjects must finish parsing before objects can be marked
    ''' skipped, ProcessAccessObjects fills _xmlForms, and every step inside the help-project branch
    ''' reads _xmlForms. Errors go to ReportError, and the summary dialog still runs.
    ''' </summary>
    Friend Sub Start(ByVal accessObject As Access.Application)
        Try
            Me.GetAccessObjects(accessObject)
            Me.ProcessAccessObjects(accessObject)
            If File.Exists(AppSettings.HelpProjectFile) Then
                ' Help context IDs are written into the database objects only when AddHelpProvider
                ' is set and the project is not a web database.
                If AppSettings.AddHelpProvider AndAlso Not IsWeb(accessObject.CurrentProject) Then
                    Me.AssignHelpContextIds()
                    Me.ProcessHelpContextIds()
                End If
                Me.CreateFilesForObjectGroups()
                Me.UpdateIndexFile()
                Me.CopyHelpFile()
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
        GC.Collect()
        ' A non-empty _xmlForms counts as success. If a help editor is installed, the project
        ' opens in it and the method returns early. Otherwise the root folder is opened.
        If _xmlForms.Count > 0 Then
            MessageBox.Show("Help topic pages are created for the " & Me._xmlForms.Count.ToString & " objects" & ControlChars.CrLf & _
                            "Screenshots are created for the " & _xmlForms.Count.ToString & " objects", "Process completed")
            If File.Exists(AppSettings.HelpProjectFile) Then
                CopyHelpFileTo()
                Dim helpEditorPath As String = hgaddin2.Utils.HelpEditorPath
                If File.Exists(helpEditorPath) Then
                    hgaddin2.Utils.OpenHelpEditor(AppSettings.HelpProjectFile)
                    Exit Sub
                End If
            End If
            hgaddin2.Utils.OpenFolder(AppSettings.RootFolder)
        Else
            MessageBox.Show("Help topic pages are not created", "Process fail")
        End If
    End Sub

    ''' <summary>
    ''' Reads the project's IsWeb property by late binding, and only when AccessVersion is above 12.
    ''' Any failure of that call leaves the result False.
    ''' </summary>
    Private Function IsWeb(ByVal accessProject As Object) As Boolean
        Dim result As Boolean = False
        If zalnolorUtils.AccessVersion() > 12 Then
            Try
                result = CType(accessProject.GetType().InvokeMember("IsWeb", BindingFlags.GetProperty, Nothing, accessProject, Nothing), Boolean)
            Catch
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Both group pages share one Try, so an exception while building Forms.htm also skips
    ''' Reports.htm.
    ''' </summary>
    Private Sub CreateFilesForObjectGroups()
        Try
            Me.CreateFormsFile("Forms")
            Me.CreateFormsFile("Reports")
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when AddJavaScript is set. It copies the help editor's template help.htm into the
    ''' root folder, and only if none is there yet, so an existing help.htm is never overwritten.
    ''' </summary>
    Private Sub CopyHelpFile()
        Try
            Dim sHelpHtmFile As String
            If AppSettings.AddJavaScript Then
                sHelpHtmFile = Path.Combine(AppSettings.RootFolder, "help.htm")
                If Not File.Exists(sHelpHtmFile) Then
                    Dim sHelpEditor As String = Path.Combine(hgaddin2.Utils.HelpEditorFolder, "projectfolder")
                    Dim sTemplateHelpHtmFile As String = Path.Combine(sHelpEditor, "help.htm")
                    If File.Exists(sTemplateHelpHtmFile) Then
                        File.Copy(sTemplateHelpHtmFile, sHelpHtmFile)
                    End If
                End If
            End If
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' SkipSubObjects has to come after both loops, because _subforms and _subreports are filled
    ''' while each definition is parsed, and a subform may be listed after the form that uses it.
    ''' </summary>
    Private Sub GetAccessObjects(ByVal applicationObject As Access.Application)
        For Each form As Access.AccessObject In applicationObject.CurrentProject.AllForms
            _forms.Add(AccessForm(form, applicationObject))
        Next
        For Each report As Access.AccessObject In applicationObject.CurrentProject.AllReports
            _reports.Add(AccessReport(report, applicationObject))
        Next
        SkipSubObjects()
    End Sub

    ''' <summary>
    ''' Exports the form's definition to a temp file and parses it. Errors from SaveAsText are
    ''' swallowed, and if no file appears the AccObject carries only its name and type. AccessReport
    ''' does the same for reports.
    ''' </summary>
    Private Function AccessForm(ByVal form As Access.AccessObject, ByVal applicationObject As Access.Application) As AccObject
        Dim accForm As New AccObject
        accForm.Name = form.Name
        accForm.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm
        Dim tempFile As String = lorbetec.Utils.GetTempFile
        Try
            applicationObject.SaveAsText(Microsoft.Office.Interop.Access.AcObjectType.acForm, form.Name, tempFile)
        Catch ex As Exception
        End Try
        If File.Exists(tempFile) Then
            ParseAccessObjectDefFile(tempFile, accForm)
        End If
        Return accForm
    End Function

    Private Function AccessReport(ByVal report As Access.AccessObject, ByVal applicationObject As Access.Application) As AccObject
        Dim accReport As New AccObject
        accReport.Name = report.Name
        accReport.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acReport
        Dim tempFile As String = lorbetec.Utils.GetTempFile
        Try
            applicationObject.SaveAsText(Microsoft.Office.Interop.Access.AcObjectType.acReport, report.Name, tempFile)
        Catch ex As Exception
        End Try
        If File.Exists(tempFile) Then
            ParseAccessObjectDefFile(tempFile, accReport)
        End If
        Return accReport
    End Function

    ''' <summary>
    ''' Scans the exported definition line by line. A trimmed line ending in "Begin" switches on
    ''' both isSectionProperty and isPropertyCaption. From then on DefaultView and Caption are no
    ''' longer read, so only values before that line count. SourceObject and CodeBehindForm are
    ''' checked on every line.
    ''' </summary>
    Private Sub ParseAccessObjectDefFile(ByVal defFile As String, ByRef accObject As AccObject)
        Dim fileLines As String() = File.ReadAllLines(defFile)
        Dim isSectionProperty As Boolean = False
        Dim isPropertyCaption As Boolean = False
        Dim isPropertyModule As Boolean = False
        Dim propertyValue As String = String.Empty
        Dim propertySplitter As Char() = {"="c}
        Dim processed As Boolean = False
        For Each line As String In fileLines
            processed = False
            line = line.Trim
            If (line.EndsWith("Begin")) Then
                isSectionProperty = True
                isPropertyCaption = True
            End If
            If (Not isSectionProperty) AndAlso line.StartsWith("DefaultView") Then
                ' Takes the text after the first "=" and strips spaces and quotes. For example,
                ' DefaultView ="2" gives "2", which ToInteger turns into DefaultView 2. Setting
                ' isSectionProperty stops any further DefaultView line from being read.
                propertyValue = line.Split(propertySplitter.ToArray)(1).Trim.Trim(""""c).Trim
                accObject.DefaultView = zalnolorUtils.ToInteger(propertyValue)
                isSectionProperty = True
                processed = True
            End If
            If (Not isPropertyCaption) And (Not processed) AndAlso line.StartsWith("Caption") Then
                propertyValue = line.Split(propertySplitter.ToArray)(1).Trim.Trim(""""c).Trim
                accObject.Caption = propertyValue
                isPropertyCaption = True
                processed = True
            End If
            If Not processed AndAlso line.StartsWith("SourceObject") Then
                propertyValue = line.Split(propertySplitter.ToArray)(1).Trim.Trim(""""c).Trim
                ' The value is split at dots, with the first part as the object kind and the
                ' second as the name. For example, "Form.Orders Sub" adds "Orders Sub" to
                ' _subforms once, and a repeat is ignored. Values of any other kind are left
                ' alone.
                If propertyValue.Split(New Char() {"."c})(0) = "Form" Then
                    propertyValue = propertyValue.Split(New Char() {"."c})(1)
                    If Not _subforms.Contains(propertyValue) Then
                        _subforms.Add(propertyValue)
                    End If
                ElseIf propertyValue.Split(New Char() {"."c})(0) = "Report" Then
                    propertyValue = propertyValue.Split(New Char() {"."c})(1)
                    If Not _subreports.Contains(propertyValue) Then
                        _subreports.Add(propertyValue)
                    End If
                End If
                processed = True
            End If
            ' Only the first CodeBehindForm line sets HasModule, and nothing ever sets it back to
            ' False.
            If (Not processed) And (Not isPropertyModule) AndAlso line.StartsWith("CodeBehindForm") Then
                accObject.HasModule = True
                isPropertyModule = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Subforms and subreports stay in the lists and are still processed. Skipped only means no
    ''' screenshot, XML file or page, and no entry in the group pages.
    ''' </summary>
    Private Sub SkipSubObjects()
        For Each frm As AccObject In Me._forms
            If Me._subforms.Contains(frm.Name) Then
                frm.Skipped = True
            End If
        Next
        For Each rpt As AccObject In Me._reports
            If Me._subreports.Contains(rpt.Name) Then
                rpt.Skipped = True
            End If
        Next
    End Sub

    Private Sub ProcessAccessObjects(ByVal applicationObject As Access.Application)
        For Each form As AccObject In Me._forms
            ProcessAccessObject(form, applicationObject)
        Next
        For Each report As AccObject In Me._reports
            ProcessAccessObject(report, applicationObject)
        Next
    End Sub

    ''' <summary>
    ''' File names are chosen once through AccessObjectFileName, so the .png, .htm and .xml of one
    ''' object share the same base name. The object opened by AccObjectProcessor is closed without
    ''' saving at the end.
    ''' </summary>
    Private Sub ProcessAccessObject(ByVal accObj As AccObject, ByVal applicationObject As Access.Application)
        Dim xmlDocumentObject As New CClientUIObjectXml
        Dim objectFileNameNoExt As String = AccessObjectFileName(accObj)
        Dim picFullPath As String = Path.Combine(AppSettings.PictureFolder, objectFileNameNoExt & ".png")
        Dim htmlFullPath As String = Path.Combine(AppSettings.RootFolder, objectFileNameNoExt & ".htm")
        Dim xmlFullPath As String = Path.Combine(AppSettings.XmlFolder, objectFileNameNoExt & ".xml")
        Dim objProc As AccObjectProcessor = New AccObjectProcessor(accObj, False)
        Dim xmlDoc As XmlDocument = CreateXMLDocumentForObject(objProc)
        If xmlDoc Is Nothing Then
            MessageBox.Show("An error occurred while creating XML Document for " & accObj.Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        xmlDoc = xmlDocumentObject.Adjust(xmlDoc, True, 0, picFullPath, htmlFullPath, False)
        Dim accXmlForm As New XmlForm()
        accXmlForm.AccObject = accObj
        accXmlForm.LoadXml(xmlDoc)
        accXmlForm.SortControlsUsingTabIndex()
        accXmlForm.HtmlFullPath = htmlFullPath
        ' PicFullPath stays empty for skipped objects and is set only in the branch below. Help
        ' IDs are collected for every object before it is added to _xmlForms.
        accXmlForm.PicFullPath = String.Empty
        Me.ExtractHelpContextIds(accXmlForm)
        _xmlForms.Add(accXmlForm)
        If Not accObj.Skipped Then
            ' HasMap is kept False while the screenshot runs and is set to True afterwards for
            ' forms only, so reports never get a map.
            accXmlForm.HasMap = False
            accXmlForm.PicFullPath = picFullPath
            Me.TakeAccessFormScreenshot(objProc, accXmlForm)
            If accObj.ObjectType = Access.AcObjectType.acForm Then accXmlForm.HasMap = True
            xmlDoc = accXmlForm.XmlDocument
            ' DoEvents lets pending window messages be handled between the screenshots and the
            ' file writes.
            System.Windows.Forms.Application.DoEvents()
            xmlDoc.Save(xmlFullPath)

            Dim xslFullPath As String = String.Empty
            ' The stylesheet depends on the object type. Any other type leaves the path empty, so
            ' File.Exists fails and the not-found message is shown.
            If accObj.ObjectType = Access.AcObjectType.acForm Then
                xslFullPath = AppSettings.AccessForm2htmlFile
            ElseIf accObj.ObjectType = Access.AcObjectType.acReport Then
                xslFullPath = AppSettings.AccessReport2htmlFile
            End If
            If File.Exists(xslFullPath) Then
                Dim readerContents As String = XmlTransform(xmlDoc.DocumentElement.OuterXml, xslFullPath, New XsltArgumentList())
                If AppSettings.AddJavaScript Then
                    Me.AddScriptToHtml(readerContents)
                End If
                TidyParse.Parse(readerContents, Nothing, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml)
                Me.SaveHtmlContent(readerContents, htmlFullPath)
            Else
                MessageBox.Show("File " & xslFullPath & " not found", AppSettings.AppTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        End If
        objProc.CloseAccessObject(Access.AcCloseSave.acSaveNo)
    End Sub

    ''' <summary>
    ''' Writes the object's description as indented UTF-8 XML into memory, reads it back and loads
    ''' it. Text and Caption both come from the caption. Optional attributes are written only when
    ''' their text is not empty, but the numeric help ID, HWND and border style always produce text.
    ''' An exception before the XmlDocument exists returns Nothing; once it exists, a failure or
    ''' empty text returns it empty.
    ''' </summary>
    Private Function CreateXMLDocumentForObject(ByVal objectProcessor As AccObjectProcessor) As XmlDocument
        Dim xmlDoc As XmlDocument = Nothing
        Try
            Dim controls As ControlsCollection = New ControlsCollection
            Dim xmlStream As MemoryStream = New MemoryStream
            Dim xmlWriter As XmlTextWriter = New XmlTextWriter(xmlStream, System.Text.Encoding.UTF8)
            Dim textParameter As String = String.Empty
            With xmlWriter
                .Formatting = Formatting.Indented
                .Indentation = 2
                .WriteStartDocument()
                .WriteStartElement(objectProcessor.AccObject.ObjectTypeName)
                .WriteAttributeString("Name", ProcessSpecialChars.ReplaceSpecialChars(objectProcessor.AccObject.Name))
                .WriteAttributeString("Text", ProcessSpecialChars.ReplaceSpecialChars(objectProcessor.AccObject.Caption))
                .WriteAttributeString("Caption", ProcessSpecialChars.ReplaceSpecialChars(objectProcessor.AccObject.Caption))
                textParameter = objectProcessor.WindowSizeInTwips()
                If textParameter.Length > 0 Then .WriteAttributeString("WindowSize", textParameter)
                textParameter = objectProcessor.BorderStyle().ToString
                If textParameter.Length > 0 Then .WriteAttributeString("BorderStyle", textParameter)
                textParameter = objectProcessor.FormClientAreaOffset
                If textParameter.Length > 0 Then .WriteAttributeString("ClientAreaOffset", textParameter)
                textParameter = objectProcessor.ObjectTypeName
                If textParameter.Length > 0 Then .WriteAttributeString("OriginalClassName", textParameter)
                .WriteAttributeString("SourceProjectType", "MS ACCESS")
                .WriteAttributeString("SourceProjectName", Path.GetFileNameWithoutExtension(Connect.CurrentApplication.CurrentProject.Name))
                textParameter = objectProcessor.GetComponentHelpContextId().ToString()
                If textParameter.Length > 0 Then .WriteAttributeString("HelpContextId", textParameter)
                textParameter = objectProcessor.GetComponentHwnd().ToString()
                If textParameter.Length > 0 Then .WriteAttributeString("HWND", textParameter)
                textParameter = objectProcessor.GetComponentDescription()
                If textParameter.Length > 0 Then .WriteAttributeString("Description", textParameter)
                ' Section elements are written for forms and reports. A Controls element is
                ' written for every type except macros.
                If objectProcessor.AccObject.ObjectType = Access.AcObjectType.acForm Or objectProcessor.AccObject.ObjectType = Access.AcObjectType.acReport Then
                    objectProcessor.FormSectionsXML(xmlWriter)
                End If
                If objectProcessor.AccObject.ObjectType <> Access.AcObjectType.acMacro Then
                    .WriteStartElement("Controls")
                    controls = objectProcessor.ControlsCollectionGet()
                    For Each ctl As Object In controls.Items
                        objectProcessor.CreateXMLFragmentForControl(xmlWriter, 0, ctl)
                    Next
                    .WriteEndElement()
                End If
                .WriteEndElement()
                .WriteEndDocument()
                .Flush()
            End With
            ' The writer leaves the stream positioned at its end, so the reader would see nothing
            ' without this rewind.
            xmlStream.Position = 0
            xmlDoc = New XmlDocument()
            Using streamReader As New StreamReader(xmlStream, System.Text.Encoding.UTF8)
                Dim xmlContent As String = streamReader.ReadToEnd()
                ' XmlTextWriter escapes every & in attribute values, so entity references already
                ' in the text arrive as &amp;#..., &amp;gt; and so on. CorrectXml turns them back
                ' into entity references.
                xmlContent = CorrectXml(xmlContent)
                If xmlContent.Length > 0 Then xmlDoc.LoadXml(xmlContent)
            End Using
        Catch ex As Exception
            ReportError(ex)
        End Try
        Return xmlDoc
    End Function

    ''' <summary>
    ''' Appends a UTF-8 Content-Type meta element to the first head element and saves the page as
    ''' UTF-8. The content must contain a head element, because the result of SelectSingleNode is
    ''' used without a check.
    ''' </summary>
    Private Sub SaveHtmlContent(ByVal htmlContent As String, ByVal htmlFile As String)
        Dim htmlDoc As HtmlAgilityPack.HtmlDocument = New HtmlAgilityPack.HtmlDocument()
        htmlDoc.LoadHtml(htmlContent)
        Dim htmlHead As HtmlNode = htmlDoc.DocumentNode.SelectSingleNode("//head")
        Dim meta As HtmlNode = htmlDoc.CreateElement("meta")
        meta.Attributes.Append("content", "text/html; charset=utf-8")
        meta.Attributes.Append("http-equiv", "Content-Type")
        htmlHead.AppendChild(meta)
        htmlDoc.Save(htmlFile, System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Runs only when the object has a window handle above zero. The whole window is captured to
    ''' the object's PicFullPath, creating the picture folder if needed, and then every top-level
    ''' control is captured recursively against the same handle.
    ''' </summary>
    Private Sub TakeAccessFormScreenshot(ByVal objectProcessor As AccObjectProcessor, ByVal xmlForm As XmlForm)
        Dim hWnd As Integer = objectProcessor.GetComponentHwnd()
        If hWnd > 0 Then
            Try
                Dim picFullPath As String = xmlForm.PicFullPath
                System.Windows.Forms.Application.DoEvents()
                Dim screenshot As Image = ScreenshotHelper.CaptureWindowByHwnd(hWnd, False)
                Dim picFolder As String = Path.GetDirectoryName(picFullPath)
                If Not Directory.Exists(picFolder) Then
                    Directory.CreateDirectory(picFolder)
                End If
                screenshot.Save(picFullPath, ImageFormat.Png)
                _screenshots += 1
                For Each xmlControl As XmlControl In xmlForm.Controls
                    Me.TakeAccessFormControlScreenshot(objectProcessor, xmlForm, xmlControl, hWnd)
                Next
            Catch ex As Exception
                ReportError(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Captures one control and then all of its children, depth first. For a tab or navigation
    ''' control, the control path is worked out first so that each child page or button can be
    ''' brought to the front before it is captured.
    ''' </summary>
    Private Sub TakeAccessFormControlScreenshot(ByVal objectProcessor As AccObjectProcessor, ByVal xmlForm As XmlForm, ByVal xmlControl As XmlControl, ByVal hWnd As Integer)
        Dim controlTabPath As String = String.Empty
        Try
            If xmlControl.ControlType = "TabControl" Or xmlControl.ControlType = "NavigationControl" Then
                controlTabPath = GetControlFullPath(xmlControl)
            End If
            If xmlForm.SourceProjectType = "MS ACCESS" Then
                ' The top edge moves up by adjust and the height grows by the same amount, so the
                ' bottom edge stays put. For example, a Frame with Top 100 and Height 50 becomes
                ' Top 92 and Height 58. The change is made to the XmlControl itself.
                Dim adjust As Integer = 0
                Select Case xmlControl.ClassName
                    Case "Toolbar"
                        adjust = 0
                    Case "Frame", "OptionGroup"
                        adjust = 8
                    Case "TabControl", "TabPage"
                    Case "SSTab"
                        adjust = 2
                    Case Else
                End Select
                xmlControl.Top = xmlControl.Top - adjust
                xmlControl.Height = xmlControl.Height + adjust
            End If
            ' Only controls with a picture path are captured. A navigation button uses its
            ' hot-spot rectangle, with width HotSpotRight - Left and height HotSpotBottom -
            ' HotSpotTop.
            If (Len(xmlControl.PicFullPath) > 0) Then
                Dim picFullPath As String = xmlControl.PicFullPath
                Dim screenshot As Image
                With xmlControl
                    If (.ClassName.StartsWith("NavigationButton")) Then
                        screenshot = ScreenshotHelper.CaptureWindow(hWnd, True, .Left, .HotSpotTop, .HotSpotRight - .Left, .HotSpotBottom - .HotSpotTop)
                    Else
                        screenshot = ScreenshotHelper.CaptureWindow(hWnd, True, .Left, .Top, .Width, .Height)
                    End If
                End With
                screenshot.Save(picFullPath, ImageFormat.Png)
                _screenshots += 1
            End If
            ' index counts only TabPage children, so the first page gets Value 0, the next 1, and
            ' so on, in the order of xmlControl.Controls. This assumes the Access tab control
            ' numbers its pages in that same order.
            Dim index As Integer = 0
            For Each xmlControl2 As XmlControl In xmlControl.Controls
                Try
                    If xmlControl2.ControlType.StartsWith("TabPage") Then
                        Dim accTabControl As Microsoft.Office.Interop.Access.TabControl = GetControlFromFullPath(controlTabPath, objectProcessor)
                        accTabControl.Value = index
                        index += 1
                    ElseIf xmlControl2.ControlType.StartsWith("NavigationButton") Then
                        Dim objNavigationControl As Microsoft.Office.Interop.Access.Control = GetControlFromFullPath(controlTabPath, objectProcessor)
                        Dim accTabsCollection As Microsoft.Office.Interop.Access.Children = Nothing
                        accTabsCollection = CType(objNavigationControl.GetType().InvokeMember("Tabs", BindingFlags.GetProperty, Nothing, objNavigationControl, Nothing), Microsoft.Office.Interop.Access.Children)
                        Dim objNavigationButton As Microsoft.Office.Interop.Access.Control = CType(accTabsCollection.Item(xmlControl2.Name), Microsoft.Office.Interop.Access.Control)
                        ' A navigation button is selected by giving it focus and sending a space
                        ' key. Failures in page switching are swallowed so the child is still
                        ' captured in whatever state the form shows.
                        objNavigationButton.SetFocus()
                        SendKeys.SendWait(" ")
                    End If
                Catch ex As Exception
                End Try
                System.Windows.Forms.Application.DoEvents()
                TakeAccessFormControlScreenshot(objectProcessor, xmlForm, xmlControl2, hWnd)
            Next
        Catch ex As Exception
            ReportError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a dotted path from the form down to the control, with each level written as
    ''' ControlType.Name. For example, a TabControl named Tabs on form Main of type Form gives
    ''' "Form.Main.TabControl.Tabs". A TabPage with TabPageIndex above -1 also gets ".[n]".
    ''' </summary>
    Private Function GetControlFullPath(ByVal rctl As XmlControl) As String
        Dim controlFullPath As String = rctl.ControlType & "." & rctl.Name
        If rctl.ClassName = "TabPage" Then
            If rctl.TabPageIndex > -1 Then
                controlFullPath &= ".[" & rctl.TabPageIndex & "]"
            End If
        End If
        If Not rctl.ParentObjectIsForm Then
            Dim pctl As XmlControl = rctl.Parent
            controlFullPath = GetControlFullPath(pctl) & "." & controlFullPath
        Else
            Dim pfrm As XmlForm = rctl.Parent
            controlFullPath = pfrm.Type & "." & pfrm.Name & "." & controlFullPath
        End If
        Return controlFullPath
    End Function

    ''' <summary>
    ''' Runs the XSLT with script and document() enabled and collects the output in memory. The
    ''' result is HTML-decoded before it is returned, so entity references in it come back as
    ''' characters.
    ''' </summary>
    Private Function XmlTransform(ByVal xmlInput As String, ByVal xslFile As String, Optional ByVal arguments As XsltArgumentList = Nothing) As String
        Dim xmlcsharpReader As TextReader = New StringReader(xmlInput)
        Dim xmlInputReader As XmlTextReader = New XmlTextReader(xmlcsharpReader)
        Dim output As StringBuilder = New StringBuilder()
        Dim writer As TextWriter = New StringWriter(output)
        Dim xmlOutWriter As XmlTextWriter = New XmlTextWriter(writer)
        xmlInput = HttpUtility.HtmlDecode(xmlInput)
        Dim xslt As XslCompiledTransform = New XslCompiledTransform()
        Dim settings As XsltSettings = New XsltSettings()
        If arguments Is Nothing Then arguments = New XsltArgumentList
        settings.EnableScript = True
        settings.EnableDocumentFunction = True
        xslt.Load(xslFile, settings, Nothing)
        xslt.Transform(xmlInputReader, arguments, xmlOutWriter)
        Return HttpUtility.HtmlDecode(output.ToString())
    End Function

    ''' <summary>
    ''' Runs Tidy on a bare "&lt;HTML&gt;" to get a skeleton that contains a head, then adds the
    ''' optional title (reusing an existing title element) and a Content-Type meta. The new body
    ''' node is appended to the document node.
    ''' </summary>
    Private Function CreateHtmlDocument(Optional ByVal title As String = "", Optional ByVal charset As String = "utf-8") As HtmlAgilityPack.HtmlDocument
        Dim htmlDocument As HtmlAgilityPack.HtmlDocument = New HtmlAgilityPack.HtmlDocument()
        Dim content As String = "<HTML>"
        TidyParse.Parse(content, Nothing, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml)
        htmlDocument.LoadHtml(content)
        Dim head As HtmlNode = htmlDocument.DocumentNode.SelectSingleNode("//head")
        If title.Length > 0 Then
            Dim htmlTitle As HtmlNode = htmlDocument.DocumentNode.SelectSingleNode("//title")
            If htmlTitle Is Nothing Then
                htmlTitle = htmlDocument.CreateElement("title")
                head.AppendChild(htmlTitle)
            End If
            htmlTitle.InnerHtml = title
        End If
        Dim meta As HtmlNode = htmlDocument.CreateElement("meta")
        meta.Attributes.Append("content", "text/html; charset=" & charset)
        meta.Attributes.Append("http-equiv", "Content-Type")
        head.AppendChild(meta)
        Dim body As HtmlNode = htmlDocument.CreateElement("body")
        htmlDocument.DocumentNode.AppendChild(body)
        Return htmlDocument
    End Function

    ''' <summary>
    ''' Does nothing if the group page already exists or no objects were processed. Otherwise it
    ''' builds two outputs side by side: an HTML list page of links, and a contents fragment in
    ''' which an LI for the group holds a UL with one LI per object. CorrectContentFile merges the
    ''' fragment into the help contents file.
    ''' </summary>
    Private Sub CreateFormsFile(ByVal collectionName As String)
        Dim ffName As String = collectionName & ".htm"
        Dim formsHtmlFile As String = Path.Combine(AppSettings.RootFolder, ffName)
        If File.Exists(formsHtmlFile) Then Exit Sub
        If Me._xmlForms.Count = 0 Then Exit Sub
        Dim formsHtmlDoc As HtmlAgilityPack.HtmlDocument = CreateHtmlDocument(collectionName, "utf-8")
        Dim formsHtmlBody As HtmlNode = formsHtmlDoc.DocumentNode.SelectSingleNode("//body")
        Dim ulNode As HtmlNode = formsHtmlDoc.CreateElement("ul")

        Dim sbTree As StringBuilder = New StringBuilder()
        Dim swTree As IO.TextWriter = New IO.StringWriter(sbTree)
        Dim xwTree As XmlTextWriter = New XmlTextWriter(swTree)
        xwTree.Formatting = Formatting.Indented
        xwTree.Indentation = 4
        xwTree.WriteStartElement("LI")
        WriteNodeHHC(collectionName, ffName, xwTree)
        xwTree.WriteStartElement("UL")

        Dim formType As String = String.Empty
        ' The group name maps to the XmlForm Type that is compared below. Start passes only
        ' "Forms" and "Reports"; any other name leaves formType empty.
        Select Case collectionName
            Case "Forms"
                formType = "Form"
            Case "Reports"
                formType = "Report"
            Case "Tables"
                formType = "Table"
            Case "Queries"
                formType = "Query"
            Case "Macros"
                formType = "Macro"
        End Select
        For Each accForm As XmlForm In _xmlForms
            If accForm.Type = formType And Not accForm.AccObject.Skipped Then
                Dim liNode As HtmlNode = formsHtmlDoc.CreateElement("li")
                Dim aNode As HtmlNode = formsHtmlDoc.CreateElement("a")
                Dim hrefAttr As HtmlAttribute = formsHtmlDoc.CreateAttribute("href", Path.GetFileName(accForm.HtmlFullPath))
                aNode.Attributes.Append(hrefAttr)
                Dim bNode As HtmlNode = formsHtmlDoc.CreateElement("b")
                bNode.InnerHtml = accForm.Caption
                aNode.AppendChild(bNode)
                liNode.AppendChild(aNode)
                ulNode.AppendChild(liNode)
                xwTree.WriteStartElement("LI")
                WriteNodeHHC(accForm.Caption, Path.GetFileName(accForm.HtmlFullPath), xwTree)
                xwTree.WriteEndElement()
            End If
        Next
        xwTree.WriteEndElement()
        xwTree.WriteEndElement()
        Me.CorrectContentFile(Me.CorrectContentNode(sbTree.ToString()), collectionName)

        formsHtmlBody.AppendChild(ulNode)
        Dim formsHtmlContent As String = formsHtmlDoc.DocumentNode.WriteContentTo()
        TidyParse.Parse(formsHtmlContent, Nothing, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml)
        formsHtmlDoc.LoadHtml(formsHtmlContent)
        formsHtmlDoc.Save(formsHtmlFile, System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Writes one sitemap OBJECT with a Name param for the shown title and a Local param for the
    ''' page file, which is the entry format of an HTML Help contents file.
    ''' </summary>
    Private Sub WriteNodeHHC(ByVal name As String, ByVal local As String, ByVal xmlWriter As XmlTextWriter)
        xmlWriter.WriteStartElement("OBJECT")
        xmlWriter.WriteAttributeString("type", "text/sitemap")
        xmlWriter.WriteStartElement("param")
        xmlWriter.WriteAttributeString("name", "Name")
        xmlWriter.WriteAttributeString("value", name)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteStartElement("param")
        xmlWriter.WriteAttributeString("name", "Local")
        xmlWriter.WriteAttributeString("value", local)
        xmlWriter.WriteEndElement()
        xmlWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Reshapes the writer's XML into contents-file style. Each "&lt;LI&gt;" is joined with its
    ''' OBJECT on one line, for example "&lt;LI&gt;" plus a newline and "    &lt;OBJECT" becomes
    ''' "&lt;LI&gt; &lt;OBJECT". Lines ending LI elements and empty "&lt;UL /&gt;" lines are
    ''' dropped, self-closing " /&gt;" becomes "&gt;", and any leftover "&lt;/li&gt;" is removed.
    ''' </summary>
    Private Function CorrectContentNode(ByVal contentTree As String) As String
        contentTree = Regex.Replace(contentTree, "<LI>" & ControlChars.CrLf & ".*?<OBJECT", "<LI> <OBJECT", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        contentTree = Regex.Replace(contentTree, ControlChars.CrLf & ".*?</LI>" & ControlChars.CrLf, ControlChars.CrLf, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        contentTree = Regex.Replace(contentTree, ControlChars.CrLf & ".*?<UL />" & ControlChars.CrLf, ControlChars.CrLf, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        contentTree = contentTree.Replace(" />", ">")
        contentTree = Regex.Replace(contentTree, "</li>", String.Empty, RegexOptions.IgnoreCase)
        contentTree = CorrectXml(contentTree)
        Return contentTree
    End Function

    ''' <summary>
    ''' The replacements run in the order shown. For example, "&amp;amp;#233;" becomes "&amp;#233;"
    ''' and "&amp;amp;lt;" becomes "&amp;lt;".
    ''' </summary>
    Private Function CorrectXml(ByVal xml As String) As String
        xml = xml.Replace("&amp;#", "&#")
        xml = xml.Replace("&amp;gt;", "&gt;")
        xml = xml.Replace("&amp;lt;", "&lt;")
        xml = xml.Replace("&amp;quot;", "&quot;")
        xml = xml.Replace("&amp;#38;", "&amp;")
        Return xml
    End Function

    ''' <summary>
    ''' Needs both the help project file and the contents file named by its "contents file" entry;
    ''' if either is missing, nothing happens. The first param whose value equals the group name
    ''' identifies the old group entry. Its grandparent, the LI that holds the OBJECT, is replaced
    ''' by the new LI. With no old entry, the new LI is appended to the first top-level list, and if
    ''' none exists the file is saved unchanged.
    ''' </summary>
    Private Sub CorrectContentFile(ByVal formsContentNode As String, ByVal collectionName As String)
        If Not File.Exists(AppSettings.HelpProjectFile) Then Exit Sub
        Dim helpContentFile As String = hgaddin2.Utils.GetValueFromHHP(AppSettings.HelpProjectFile, "contents file")
        If Not File.Exists(helpContentFile) Then Exit Sub
        Dim contentHtmlDoc As HtmlAgilityPack.HtmlDocument = New HtmlAgilityPack.HtmlDocument()
        contentHtmlDoc.Load(helpContentFile)
        Dim liNodeHtmlDoc As HtmlAgilityPack.HtmlDocument = New HtmlAgilityPack.HtmlDocument()
        liNodeHtmlDoc.LoadHtml("<html><body>" & formsContentNode & "</body></html>")
        Dim liNodeNew As HtmlNode = liNodeHtmlDoc.DocumentNode.SelectSingleNode("//li")
        Dim li As HtmlNode = contentHtmlDoc.DocumentNode.SelectSingleNode("//param[@value='" & collectionName & "']")
        If Not li Is Nothing Then
            li = li.ParentNode.ParentNode
            li.ParentNode.ReplaceChild(liNodeNew, li)
        Else
            Dim ul As HtmlNode = contentHtmlDoc.DocumentNode.SelectSingleNode("//body/ul")
            If Not ul Is Nothing Then
                ul.AppendChild(liNodeNew)
            End If
        End If
        contentHtmlDoc.Save(helpContentFile, System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Changes htmlContent only when the script file exists and contains a script element. That
    ''' first script element is then appended to the page body and the whole page is written back
    ''' into the ByRef argument.
    ''' </summary>
    Private Sub AddScriptToHtml(ByRef htmlContent As String)
        Dim scriptFile As String = AppSettings.ScriptFile
        Dim scriptContent As String = String.Empty
        Dim scriptNode As HtmlNode
        If Not File.Exists(scriptFile) Then
            Exit Sub
        Else
            Dim htmlBodyDoc As HtmlAgilityPack.HtmlDocument = New HtmlAgilityPack.HtmlDocument()
            htmlBodyDoc.LoadHtml(htmlContent)
            Dim body As HtmlNode = htmlBodyDoc.DocumentNode.SelectSingleNode("//body")

            Using sReader As New StreamReader(scriptFile)
                scriptContent = sReader.ReadToEnd
            End Using
            Dim htmlScriptDoc As HtmlAgilityPack.HtmlDocument = New HtmlAgilityPack.HtmlDocument()
            htmlScriptDoc.LoadHtml(scriptContent)
            scriptNode = htmlScriptDoc.DocumentNode.SelectSingleNode("//script")
            If Not scriptNode Is Nothing Then
                body.AppendChild(scriptNode)
                htmlContent = htmlBodyDoc.DocumentNode.WriteContentTo
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared so it can be called from anywhere in the add-in. Every call turns the dialog on and
    ''' passes the fixed user, description and technical texts to the exception handler.
    ''' </summary>
    Friend Shared Sub ReportError(ByVal ex As Exception)
        Dim UserMessage As String = _
            "There was an error in hgvsnet. This may be due to a programming bug."
        Dim TechnicalMessage As String = _
            "Try alternative methods of performing the same action."
        Dim Description As String = "The action you requested was not performed."
        ExceptionManager.UnhandledExceptionManager.DisplayDialog = True
        ExceptionManager.UnhandledExceptionManager.ExceptionHandler(ex, UserMessage, Description, TechnicalMessage)
    End Sub

    ''' <summary>
    ''' Starts from NameNormalized plus "_frm" or "_rpt", with no suffix for other types. It then
    ''' counts up until no .xml, .htm or .png with that base exists. For example, if Orders_frm.htm
    ''' exists, the result is Orders_frm_1, or Orders_frm_2 if that is also taken. Only files
    ''' already on disk reserve a name.
    ''' </summary>
    Private Function AccessObjectFileName(ByVal accObj As AccObject) As String
        Dim objectFileNameNoExt As String = accObj.NameNormalized
        If accObj.ObjectType = Access.AcObjectType.acForm Then
            objectFileNameNoExt &= "_frm"
        ElseIf accObj.ObjectType = Access.AcObjectType.acReport Then
            objectFileNameNoExt &= "_rpt"
        End If
        Dim index As Integer = 0
        Dim xmlFullPath As String = Path.Combine(AppSettings.XmlFolder, objectFileNameNoExt & ".xml")
        Dim htmlFullPath As String = Path.Combine(AppSettings.RootFolder, objectFileNameNoExt & ".htm")
        Dim picFullPath As String = Path.Combine(AppSettings.PictureFolder, objectFileNameNoExt & ".png")
        Do
            If File.Exists(xmlFullPath) Or File.Exists(htmlFullPath) Or File.Exists(picFullPath) Then
                index += 1
                xmlFullPath = Path.Combine(AppSettings.XmlFolder, objectFileNameNoExt & "_" & index & ".xml")
                htmlFullPath = Path.Combine(AppSettings.RootFolder, objectFileNameNoExt & "_" & index & ".htm")
                picFullPath = Path.Combine(AppSettings.PictureFolder, objectFileNameNoExt & "_" & index & ".png")
            Else
                Exit Do
            End If
        Loop
        If index > 0 Then objectFileNameNoExt &= "_" & index
        Return objectFileNameNoExt
    End Function

    ''' <summary>
    ''' Walks a path made by GetControlFullPath. Part 0 is the form type, part 1 the form name, and
    ''' after that type and name alternate, so the loop visits the names at odd indexes 3, 5 and so
    ''' on. For example, "Form.Main.TabControl.Tabs" looks up "Tabs" among the form's controls. An
    ''' empty path, a missing object or a name not found returns Nothing.
    ''' </summary>
    Private Function GetControlFromFullPath(ByVal controlPath As String, ByVal objectProcessor As AccObjectProcessor) As Access.Control
        Dim ctrl As Access.Control = Nothing
        If controlPath.Length = 0 Then Return ctrl
        Dim pathParts() As String = controlPath.Split(New Char() {"."c})
        If Not objectProcessor.ActualObject Is Nothing Then
            Dim controls As Access.Controls = objectProcessor.ActualObjectControls
            For i As Integer = 3 To pathParts.Length Step 2
                ctrl = Nothing
                Dim isOK As Boolean = False
                ' Names are read by late binding because the items of Controls are of mixed kinds.
                ' A control whose name cannot be read gets an empty name and never matches. On
                ' Exit For, ctrl keeps the matching control.
                For Each ctrl In controls
                    Dim ctrlName As String = String.Empty
                    Try
                        ctrlName = CStr(ctrl.GetType().InvokeMember("Name", BindingFlags.GetProperty, Nothing, ctrl, Nothing))
                    Catch ex As Exception
                    End Try
                    If ctrlName = pathParts(i) Then
                        isOK = True
                        Exit For
                    End If
                Next
                If Not isOK Then Return Nothing
                ' More path follows, so the search descends. A SubForm or SubReport descends into
                ' the contained form's or report's controls, and any other control into its own
                ' Controls. If a control has no Controls, the search stops and returns the last
                ' match.
                If i + 2 < pathParts.Length Then
                    If pathParts(i - 1) = "SubForm" Then
                        controls = ctrl.Form.Controls
                    ElseIf pathParts(i - 1) = "SubReport" Then
                        controls = ctrl.Report.Controls
                    Else
                        Try
                            controls = ctrl.Controls
                        Catch ex As Exception
                            controls = Nothing
                        End Try
                        If controls Is Nothing Then Exit For
                    End If
                End If
            Next
        End If
        Return ctrl
    End Function

    ''' <summary>
    ''' Ignores zero, negative and repeated IDs.
    ''' </summary>
    Private Sub ExtractHelpContextIds(ByVal xmlForm As XmlForm)
        Dim helpContextId As Integer = xmlForm.HelpContextId
        If helpContextId > 0 AndAlso Not Me._helpContextIds.Contains(helpContextId) Then
            Me._helpContextIds.Add(helpContextId)
        End If
    End Sub

    ''' <summary>
    ''' New IDs continue from the largest collected ID in steps of 10. For example, existing IDs 100
    ''' and 250 give 260, then 270, to forms and reports that had 0. Every object, skipped ones
    ''' included, is opened. Forms and reports get the help file name (without folder) and the ID,
    ''' and are closed with save, which writes both into the database.
    ''' </summary>
    Private Sub AssignHelpContextIds()
        Dim maxHelpContextId As Integer = 0
        If _helpContextIds.Count > 0 Then maxHelpContextId = _helpContextIds.Max
        For Each frm As XmlForm In Me._xmlForms
            Dim objProc As AccObjectProcessor = New AccObjectProcessor(frm.AccObject, True)
            If frm.HelpContextId = 0 Then
                maxHelpContextId += 10
                frm.HelpContextId = maxHelpContextId
            End If
            If frm.AccObject.ObjectType = Access.AcObjectType.acForm Then
                Dim accessFormObject As Access.Form = objProc.ActualObject
                accessFormObject.HelpFile = Path.GetFileName(AppSettings.HelpProvider)
                accessFormObject.HelpContextId = frm.HelpContextId
            ElseIf frm.AccObject.ObjectType = Access.AcObjectType.acReport Then
                Dim accessReportObject As Access.Report = objProc.ActualObject
                accessReportObject.HelpFile = Path.GetFileName(AppSettings.HelpProvider)
                accessReportObject.HelpContextId = frm.HelpContextId
            End If
            objProc.CloseAccessObject(Access.AcCloseSave.acSaveYes)
        Next
    End Sub

    ''' <summary>
    ''' Both paths must be set and the alias file's folder must exist. Existing alias and map files
    ''' are first renamed with a timestamp and ".bak". Then one line per object is written to each
    ''' file, built from the page's base name. For example, Orders_frm.htm with ID 260 gives the
    ''' token IDH_Orders_frm mapped to the page's path relative to the root folder, and "#define
    ''' IDH_Orders_frm", a tab and 260.
    ''' </summary>
    Private Sub ProcessHelpContextIds()
        Dim aliasFile As String = AppSettings.AliasFile
        Dim mapFile As String = AppSettings.MapFile
        If aliasFile Is Nothing Or mapFile Is Nothing Then Exit Sub
        Dim aliasDirectory As String = Path.GetDirectoryName(aliasFile)
        If Not Directory.Exists(aliasDirectory) Then Exit Sub
        If File.Exists(aliasFile) Then File.Move(aliasFile, aliasFile & "." & Date.Now.ToString("yyMMddhhmm") & ".bak")
        If File.Exists(mapFile) Then File.Move(mapFile, mapFile & "." & Date.Now.ToString("yyMMddhhmm") & ".bak")
        Dim aliasContent As String = String.Empty
        Dim mapContent As String = String.Empty
        For Each frm As XmlForm In Me._xmlForms
            Dim token As String = "IDH_" & Path.GetFileNameWithoutExtension(frm.HtmlFullPath)
            aliasContent &= token & "=" & lorbetec.Utils.GetRelativePath(frm.HtmlFullPath, AppSettings.RootFolder) & ControlChars.CrLf
            mapContent &= "#define " & token & ControlChars.Tab & frm.HelpContextId & ControlChars.CrLf
        Next
        File.WriteAllText(aliasFile, aliasContent)
        File.WriteAllText(mapFile, mapContent)
    End Sub

    ''' <summary>
    ''' Writes the folder that holds the current database into CopyHelpFileTo.txt in the root
    ''' folder. It replaces any earlier content and uses the system default encoding.
    ''' </summary>
    Private Sub CopyHelpFileTo()
        Dim ddFile As String = Path.Combine(AppSettings.RootFolder, "CopyHelpFileTo.txt")
        Using streamWriter As New StreamWriter(ddFile, False, System.Text.Encoding.Default)
            streamWriter.WriteLine(Path.GetDirectoryName(Connect.CurrentApplication.CurrentProject.FullName))
            streamWriter.Flush()
            streamWriter.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Uses the project's "index file" entry, or else &lt;project name&gt;.hhk in the root folder,
    ''' and creates the file if it is missing. The parsed items are extended and written back, with
    ''' the text found before them passed through beforeComments.
    ''' </summary>
    Private Sub UpdateIndexFile()
        Dim indexHhkFile As String = hgaddin2.Utils.GetValueFromHHP(AppSettings.HelpProjectFile, "index file")
        If indexHhkFile.Length = 0 Then
            indexHhkFile = Path.Combine(AppSettings.RootFolder, Path.GetFileNameWithoutExtension(AppSettings.HelpProjectFile) & ".hhk")
        End If
        If Not File.Exists(indexHhkFile) Then
            hgaddin2.Utils.CreateIndexFile(indexHhkFile)
        End If
        Dim beforeComments As String = String.Empty
        Dim indexItems As List(Of IndexItem) = HHKParser.ParseHHK(indexHhkFile, beforeComments)
        Dim htmlRootFolder As String = Path.GetDirectoryName(indexHhkFile)
        If indexItems Is Nothing Then indexItems = New List(Of IndexItem)
        For Each accForm As XmlForm In Me._xmlForms
            Dim htmlFile As String = accForm.HtmlFullPath
            ' Objects whose page does not exist, such as skipped ones, get no index entries. Each
            ' object adds one entry for its caption and one per control, found recursively. A
            ' failing control is skipped without stopping the rest.
            If Not File.Exists(htmlFile) Then Continue For
            Dim frmIndex As IndexItem = HtmlHelpContentTree.Utils.CreateIndexItem(accForm.Caption, htmlFile, htmlRootFolder, indexItems, False)
            If frmIndex IsNot Nothing Then indexItems.Add(frmIndex)
            For Each ctrl As Object In accForm.Controls
                Try
                    Me.CreateIndexForControl(ctrl, htmlFile, htmlRootFolder, indexItems)
                Catch ex As Exception
                End Try
            Next
        Next
        HtmlHelpContentTree.Utils.WriteIndexFile(indexHhkFile, indexItems, beforeComments)
    End Sub

    ''' <summary>
    ''' Adds an entry for the control's caption, pointing to the page of its form, and then recurses
    ''' into child controls until a control has no Controls collection.
    ''' </summary>
    Private Sub CreateIndexForControl(ByVal xmlControl As XmlControl, ByVal htmlFile As String, ByVal rootFolder As String, ByVal indexList As List(Of IndexItem))
        Dim controlIndex As IndexItem = HtmlHelpContentTree.Utils.CreateIndexItem(xmlControl.Caption, htmlFile, rootFolder, indexList, False)
        If controlIndex IsNot Nothing Then indexList.Add(controlIndex)
        If (xmlControl.Controls Is Nothing) Then Exit Sub
        For Each ctrl As Object In xmlControl.Controls
            Me.CreateIndexForControl(ctrl, htmlFile, rootFolder, indexList)
        Next
    End Sub

End Class
