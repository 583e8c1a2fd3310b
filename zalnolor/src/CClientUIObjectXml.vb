' Rewrites a form's control tree held as XML so that controls point at their own picture files and
' tab pages get usable geometry, then returns the updated XML. Adjust loads the document into an
' XmlForm and walks its top-level controls in three passes. First
' MakeSubFormControlsPositionsAbsolute shifts controls inside subforms and subreports by their
' host's offset. Then AdjustControl recurses through the tree, assigning picture paths and tab
' page positions. Last, ReplaceSpecialCharsInControlDef rewrites every control's Text.
' AdjustControl shares one Collection across its recursion as a stack of Left/Top pairs for the
' enclosing containers, pushed before a container's children are visited and popped after them.
Option Compare Text

Imports System.Xml

Friend Class CClientUIObjectXml

    ''' <summary>
    ''' Module name passed to ErrorHandle together with the failing procedure's name.
    ''' </summary>
    Const mcstrModuleName As String = "CClientUIObjectRawXml"
    
    ''' <summary>
    ''' Takes the form XML plus the output picture and help paths, and returns the document produced
    ''' by XmlForm.XmlDocument; vfControlLocationIsAbsolute is handed on to AdjustControl, where it
    ''' chooses how tab pages are sized and placed.
    ''' </summary>
    Public Function Adjust(ByVal xmlDocument As XmlDocument, _
                                                ByVal vfCompIsInDesignView As Boolean, _
                                                ByVal lngPicType As Integer, _
                                                ByVal vstrPicFullPath As String, _
                                                ByVal vstrHtmlFullPath As String, _
                                                ByVal vfControlLocationIsAbsolute As Boolean) As System.Xml.XmlDocument
        Dim LocationShifts As Collection
        Dim lngLevel As Integer, strPicFileName As String
        Dim strCompHtmlFileName As String, strFolderForGeneratedHelp As String
        Dim strPicType As String
        Dim strPicFullPath As String
        
        Dim xmlCtl As XmlControl
        
        Dim xmlForm As New XmlForm
        
        xmlForm.LoadXml(xmlDocument)
        
        ' lngPicType 1 selects bmp and 2 selects jpg; any other value, including 0, falls back to
        ' png, which AdjustControl then turns into the file suffix.
        strPicType = "png"
        If lngPicType = 1 Then
            strPicType = "bmp"
        ElseIf lngPicType = 2 Then
            strPicType = "jpg"
        End If
        
        lngLevel = 1
        strPicFileName = IO.Path.GetFileName(vstrPicFullPath)
        strPicFullPath = vstrPicFullPath
        
        xmlForm.HasMap = True
        ' An empty path leaves whatever PicFullPath or HtmlFullPath the loaded XML already
        ' carries.
        If Len(vstrPicFullPath) > 0 Then
            xmlForm.PicFullPath = vstrPicFullPath
        End If
        If Len(vstrHtmlFullPath) > 0 Then
            xmlForm.HtmlFullPath = vstrHtmlFullPath
        End If
        If xmlForm.ClientAreaOffsetX = 0 Then xmlForm.ClientAreaOffsetX = Me.FormClientAreaOffsetX(xmlForm)
        If xmlForm.ClientAreaOffsetY = 0 Then xmlForm.ClientAreaOffsetY = Me.FormClientAreaOffsetY(xmlForm)
        
        ' Starts empty; AdjustControl pushes and pops matching pairs on it, so with every push
        ' matched by a pop it is empty again after each top-level control.
        LocationShifts = New Collection
        
        
        'Make sure subform controls have absolute positions:
        For Each xmlCtl In xmlForm.Controls
            Me.MakeSubFormControlsPositionsAbsolute(xmlCtl)
        Next
        
        ' The subform pass has finished for the whole tree before this loop starts, so the Left
        ' and Top values AdjustControl pushes as container offsets already include any host
        ' subform's shift.
        For Each xmlCtl In xmlForm.Controls
        
            ' Help folder and file name come from the HTML path, falling back to the picture path:
            ' with vstrHtmlFullPath "C:\help\" and vstrPicFullPath "C:\pics\Main.png" the folder
            ' is "C:\help" and the empty file name becomes "Main.htm". Both depend only on the
            ' arguments, so every iteration gets the same pair.
            strFolderForGeneratedHelp = IO.Path.GetDirectoryName(vstrHtmlFullPath)
            strCompHtmlFileName = IO.Path.GetFileName(vstrHtmlFullPath)
            If Len(strCompHtmlFileName) = 0 Then strCompHtmlFileName = IO.Path.GetFileNameWithoutExtension(vstrPicFullPath) & ".htm"
            If Len(strFolderForGeneratedHelp) = 0 Then strFolderForGeneratedHelp = IO.Path.GetDirectoryName(vstrPicFullPath)
            AdjustControl(lngLevel, xmlForm, xmlCtl, strFolderForGeneratedHelp, strCompHtmlFileName, strPicType, LocationShifts, vfControlLocationIsAbsolute)
            
        Next
        
        ' Runs last and covers descendants too, because ReplaceSpecialCharsInControlDef recurses
        ' into each control's children.
        For Each xmlCtl In xmlForm.Controls
            ReplaceSpecialCharsInControlDef(xmlCtl)
        Next
        
        Return xmlForm.XmlDocument()
        
    End Function
    
    ''' <summary>
    ''' Sets PicFullPath on rxmlCtl and, depending on its class, on its children, recursing into
    ''' container and tab page contents. Each picture name joins the component name and the control
    ''' name through GetComponentFileName and is placed under AppSettings.PictureFolder.
    ''' rcolLocationShifts is the shared stack of enclosing containers' Left and Top, and every
    ''' branch that pushes a pair pops it after the children.
    ''' </summary>
    Private Sub AdjustControl(ByVal lngLevel As Integer, _
                                                ByRef rxmlForm As XmlForm, _
                                                ByRef rxmlCtl As XmlControl, _
                                                ByVal vstrFolderForGeneratedHelp As String, _
                                                ByVal vstrCompHtmlFileName As String, _
                                                ByVal vstrPicType As String, _
                                                ByRef rcolLocationShifts As Collection, _
                                                ByVal vfControlLocationIsAbsolute As Boolean)
        Dim lngCtl As Integer
        Dim strPicFileName As String
        Dim lngTabPageNumber As Integer, strCompName As String
        Dim strPicSuffixes As String, strPicFileSuffix As String

        Dim xmlCtlChild As XmlControl, xmlPageChild As XmlControl
        
        ' A run-time error here ends this control silently through ExitProc: nothing is logged and
        ' its remaining children are skipped.
        On Error GoTo AdjustObjsOnFormErr
        
        lngTabPageNumber = 0
        lngLevel = lngLevel + 1
        
        ' With vstrCompHtmlFileName "Main.htm" the component name is "Main".
        strCompName = IO.Path.GetFileNameWithoutExtension(vstrCompHtmlFileName)
        strPicFileSuffix = ".png"
        ' vstrPicType arrives from Adjust as png, bmp or jpg; any other word also yields ".png".
        If vstrPicType = "jpg" Then
            strPicFileSuffix = ".jpg"
        ElseIf vstrPicType = "bmp" Then
            strPicFileSuffix = ".bmp"
        End If
        strPicFileName = GetComponentFileName(strCompName, rxmlCtl.Name, "") & strPicFileSuffix
         
        'Adjust picture path and name
        'Set pic path / name so that file can be found when compiling:
        Dim strCtlPicFullPath As String
        strCtlPicFullPath = IO.Path.Combine(AppSettings.PictureFolder, strPicFileName)
        
        ' Option Compare Text makes these class name matches case-insensitive, so "tabcontrol"
        ' takes the TabControl branch.
        Select Case rxmlCtl.ClassName
            ' The navigation control itself gets no picture path. Only its direct children get
            ' one, and they are not recursed into, so deeper controls keep their existing
            ' PicFullPath.
            Case "NavigationControl"
            
                For Each xmlCtlChild In rxmlCtl.Controls
                    
                    strPicFileName = GetComponentFileName(strCompName, xmlCtlChild.Name, "") & strPicFileSuffix
                    strCtlPicFullPath = IO.Path.Combine(AppSettings.PictureFolder, strPicFileName)
                    xmlCtlChild.PicFullPath = strCtlPicFullPath
                    
                Next
                
            Case "Subform", "Subreport", "GroupBox", "Frame", "OptionGroup", "PictureBox", "Panel", "Toolbar", "DataGridView", "TableLayoutPanel"
                
                rxmlCtl.PicFullPath = strCtlPicFullPath
                ' Pushes this container's Left, then its Top. The two Removes after the loop take
                ' them off again; Collection is 1-based, so Remove(Count) drops the last item.
                rcolLocationShifts.Add(rxmlCtl.Left)
                rcolLocationShifts.Add(rxmlCtl.Top)
                
                For Each xmlCtlChild In rxmlCtl.Controls
                    Me.AdjustControl(lngLevel + 1, rxmlForm, xmlCtlChild, vstrFolderForGeneratedHelp, vstrCompHtmlFileName, vstrPicType, rcolLocationShifts, vfControlLocationIsAbsolute)
                Next
                
                rcolLocationShifts.Remove(rcolLocationShifts.Count)
                rcolLocationShifts.Remove(rcolLocationShifts.Count)
                
            Case "TabControl"
                
                ' The tab control and each of its pages get their own picture paths. Each page's
                ' children are then recursed with this tab control's pair on top of the stack.
                rxmlCtl.PicFullPath = strCtlPicFullPath
                
                rcolLocationShifts.Add(rxmlCtl.Left)
                rcolLocationShifts.Add(rxmlCtl.Top)
                
                lngTabPageNumber = 0
                
                For Each xmlPageChild In rxmlCtl.Controls
                    
                    strPicFileName = GetComponentFileName(strCompName, xmlPageChild.Name, "") & strPicFileSuffix
                    strCtlPicFullPath = IO.Path.Combine(AppSettings.PictureFolder, strPicFileName)
                    xmlPageChild.PicFullPath = strCtlPicFullPath
                    
                    ' In relative mode a page takes the tab control's Left and Top but keeps its
                    ' own size, unless the original class is SSTab or the page width is 0.
                    If Not vfControlLocationIsAbsolute Then
                        'In Xwinforms, tabpage size/pos is same as its TabControl
                        xmlPageChild.Left = rxmlCtl.Left
                        xmlPageChild.Top = rxmlCtl.Top
                        
                        'If OrginalClassName is SSTab, or component is being generated
                        '  with relative positions, then setting the width and height
                        '  for original control is redundant but doing it here, because
                        '  setting relative position does not set width or height
                        If rxmlCtl.OriginalClassName = "SSTab" Or xmlPageChild.Width = 0 Then
                            xmlPageChild.Width = rxmlCtl.Width
                            xmlPageChild.Height = rxmlCtl.Height
                        End If
                        
                        ' Count > 2 means an enclosing container's pair lies beneath this tab
                        ' control's own pair, and items Count-3 and Count-2 are that container's
                        ' Left and Top. Example: a GroupBox at (100, 50) holding this tab control
                        ' at (10, 20) gives the stack [100, 50, 10, 20]; Count is 4, so TabLeft
                        ' grows by item 1 (100) and TabTop by item 2 (50).
                        If rcolLocationShifts.Count > 2 Then
                            'Adjust subordinate controls so that their offsets are relative to tabrowtop
                            xmlPageChild.TabLeft = xmlPageChild.TabLeft + CInt(rcolLocationShifts(rcolLocationShifts.Count - 3))
                            xmlPageChild.TabTop = xmlPageChild.TabTop + CInt(rcolLocationShifts(rcolLocationShifts.Count - 2))
                        End If
                    Else
                        'In Xwinforms, tabpage size/pos is same as its TabControl
                        xmlPageChild.Left = rxmlCtl.Left
                        xmlPageChild.Top = rxmlCtl.Top
                        ' In absolute mode every page copies the tab control's full rectangle,
                        ' whatever size it had before.
                        xmlPageChild.Width = rxmlCtl.Width
                        xmlPageChild.Height = rxmlCtl.Height
                    End If
                    
                    For Each xmlCtlChild In xmlPageChild.Controls
                        Me.AdjustControl(lngLevel + 2, rxmlForm, xmlCtlChild, vstrFolderForGeneratedHelp, vstrCompHtmlFileName, vstrPicType, rcolLocationShifts, vfControlLocationIsAbsolute)
                    Next
                    
                    lngTabPageNumber = lngTabPageNumber + 1
                Next
                
                rcolLocationShifts.Remove(rcolLocationShifts.Count)
                rcolLocationShifts.Remove(rcolLocationShifts.Count)
                
            Case Else
                
                ' Any other class only receives its own picture path; its children, if it has any,
                ' are not visited.
                rxmlCtl.PicFullPath = strCtlPicFullPath
                
        End Select
ExitProc:
        Exit Sub
        
AdjustObjsOnFormErr:
        Resume ExitProc
    End Sub
    
    Private ReadOnly Property FormClientAreaOffsetX(ByVal rxmlForm As XmlForm) As Integer
        Get
            Return rxmlForm.ClientAreaOffsetX
        End Get
    End Property
    
    Private ReadOnly Property FormClientAreaOffsetY(ByVal rxmlForm As XmlForm) As Integer
        Get
            Return rxmlForm.ClientAreaOffsetY
        End Get
    End Property
    
    ''' <summary>
    ''' Depth-first: replaces special characters in this control's Text through
    ''' ProcessSpecialChars.ReplaceSpecialChars, then does the same for every descendant.
    ''' </summary>
    Private Sub ReplaceSpecialCharsInControlDef(ByRef rctl As XmlControl)
        rctl.Text = ProcessSpecialChars.ReplaceSpecialChars(rctl.Text)
        Dim xmlCtlChild As XmlControl
        For Each xmlCtlChild In rctl.Controls
            ReplaceSpecialCharsInControlDef(xmlCtlChild)
        Next
    End Sub
    
    ''' <summary>
    ''' Adds the offset of the nearest enclosing Subform or Subreport to this control's Top and
    ''' Left, then recurses into its children; offsets of other containers in between are not added.
    ''' A parent is adjusted before its children, so a nested host already holds its absolute
    ''' position when they read it: under a Subform at (100, 200) on the form, a child at (10, 20)
    ''' moves to (110, 220).
    ''' </summary>
    Private Sub MakeSubFormControlsPositionsAbsolute(ByRef rxmlCtl As XmlControl)
        'Purpose:   Sub-form controls have positions relative to their containg subform; 'for exporting positions must be relative to form.
        Dim ctlParent As Object, ctlSibling As Object
        Dim strClassName As String
        Dim xmlCtlChild As XmlControl
        
        On Error GoTo MakeSubFormControlsPositionsAbsolute_Err
        
        ' ctlParent is a late-bound Object because the chain can end in an XmlForm; ClassName,
        ' Top, Left and Parent are resolved at run time.
        ctlParent = rxmlCtl.Parent
        
        ' The walk stops at the first XmlForm, at a Nothing parent, or at the first Subform or
        ' Subreport ancestor.
        Do While Not ctlParent Is Nothing
            If TypeOf ctlParent Is XmlForm Then
                Exit Do
            Else
                
                Select Case ctlParent.ClassName
                    Case "Subform", "Subreport"
                        rxmlCtl.Top = rxmlCtl.Top + ctlParent.Top
                        rxmlCtl.Left = rxmlCtl.Left + ctlParent.Left
                        Exit Do
                End Select
            End If
            ctlParent = ctlParent.Parent
        Loop
        
        For Each xmlCtlChild In rxmlCtl.Controls
            MakeSubFormControlsPositionsAbsolute(xmlCtlChild)
        Next
        
MakeSubFormControlsPositionsAbsolute_End:
        Exit Sub
        
' Logs through ErrorHandle and exits, which skips the children of the control that failed.
MakeSubFormControlsPositionsAbsolute_Err:
        ErrorHandle(Err, Erl, "", "MakeSubFormControlsPositionsAbsolute", mcstrModuleName)
        Resume MakeSubFormControlsPositionsAbsolute_End
    End Sub

End Class
