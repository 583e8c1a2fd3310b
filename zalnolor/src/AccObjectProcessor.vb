Option Compare Text

Imports System.Runtime.InteropServices
Imports zalnolor.zalnolorUtils
Imports zalnolor.Connect


Friend Class AccObjectProcessor
    Private Const mcstrModuleName As String = "AccObjectProcessor"
    Private mfTerminated As Boolean
    Private _accObject As AccObject = Nothing
    Private _accForm As Microsoft.Office.Interop.Access.Form = Nothing
    Private _accReport As Microsoft.Office.Interop.Access.Report = Nothing
    Private _width As Integer
    Private _height As Integer
    Private _isNavigationForm As Boolean = False
    Private _navigationSubform As String = String.Empty

    Friend ReadOnly Property ActualObject As Object
        Get
            If Not _accForm Is Nothing Then
                Return _accForm
            ElseIf Not _accReport Is Nothing Then
                Return _accReport
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property AccObject As AccObject
        Get
            Return _accObject
        End Get
    End Property

    ''' <summary>
    ''' Forms only; other object types return an empty string.
    ''' </summary>
    Friend Function WindowSize() As String
        If _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm Then
            Return getWindowWidth.ToString & ", " & getWindowHeight.ToString
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns the values stored at construction, as "width, height".
    ''' </summary>
    Friend Function WindowSizeInTwips() As String
        If _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm Then
            Return _width.ToString & ", " & _height.ToString
        Else
            Return String.Empty
        End If
    End Function

    Friend ReadOnly Property IsNavigationForm As Boolean
        Get
            Return _isNavigationForm
        End Get
    End Property

    ''' <summary>
    ''' On error, Resume Next leaves the default return of Nothing, which callers treat as not open.
    ''' </summary>
    Private Function OpenedForm(ByVal vstrFrmName As String) As Object
        'this function returns the pointer to an already-open form, else returns Nothing
        On Error Resume Next 'can have 'this collection has no control with that index' error
        OpenedForm = CurrentApplication.Forms(vstrFrmName)
    End Function

    Private Function OpenedReport(ByVal vstrFrmName As String) As Object
        'this function returns the pointer to an already-open report, else returns Nothing
        On Error Resume Next 'can have 'this collection has no control with that index' error
        OpenedReport = CurrentApplication.Reports(vstrFrmName)
    End Function

    Friend Function FindActualForm(ByVal accObject As AccObject, Optional ByVal vfHidden As Boolean = False, Optional ByVal vfForceOpenInDesignView As Boolean = False) As Microsoft.Office.Interop.Access.Form
10:
        On Error GoTo L1
        Dim strFormName As String = ""
        Dim frm As Microsoft.Office.Interop.Access.Form
        Dim sht As Short
        Dim fOpenedHere As Boolean = False

        strFormName = accObject.Name

        ' Has the form already been opened?
        frm = OpenedForm(strFormName)
30:
        If frm Is Nothing Then
            fOpenedHere = True
40:
            If vfHidden Then
                ' This part was added with limited testing.  The DoCmd.Open with the acHidden window mode
                '  generates an OpenForm call, which sets off the HGNotifier.  If the Notifier doesn't come
                '  back with a "DONE" notice, then the form is shown in normal View instead of design view.
                CurrentApplication.DoCmd.OpenForm(strFormName, Microsoft.Office.Interop.Access.AcFormView.acDesign, , , Microsoft.Office.Interop.Access.AcFormOpenDataMode.acFormPropertySettings, Microsoft.Office.Interop.Access.AcWindowMode.acHidden)
60:
            Else
                ' UseNormalView always returns True, so design view is chosen here only when
                ' vfForceOpenInDesignView is set and the project is not MDE/ADE. MDE/ADE forms
                ' cannot be opened in design view.
                If ((Not UseNormalView) Or vfForceOpenInDesignView) And (Not CurrentSourceProjectIsMDEorADE) Then
70:
                    CurrentApplication.DoCmd.OpenForm(strFormName, Microsoft.Office.Interop.Access.AcFormView.acDesign, , , Microsoft.Office.Interop.Access.AcFormOpenDataMode.acFormPropertySettings, Microsoft.Office.Interop.Access.AcWindowMode.acWindowNormal)
                Else
                    If accObject.DefaultView = 2 Then 'Datasheet
                        CurrentApplication.DoCmd.OpenForm(strFormName, Microsoft.Office.Interop.Access.AcFormView.acFormDS, , , Microsoft.Office.Interop.Access.AcFormOpenDataMode.acFormPropertySettings, Microsoft.Office.Interop.Access.AcWindowMode.acWindowNormal)
                    Else
75:
                        CurrentApplication.DoCmd.OpenForm(strFormName, Microsoft.Office.Interop.Access.AcFormView.acNormal, , , Microsoft.Office.Interop.Access.AcFormOpenDataMode.acFormPropertySettings, Microsoft.Office.Interop.Access.AcWindowMode.acWindowNormal)
                    End If
                    ' Lets Access finish opening the form before it is looked up in the Forms
                    ' collection.
                    System.Windows.Forms.Application.DoEvents()
                End If
80:
            End If
90:
            frm = CurrentApplication.Forms(strFormName)
        End If
110:
        If Not vfHidden Then
            ' Skipped for hidden forms.
            frm.SetFocus()
        End If
L0:
        FindActualForm = frm
        Exit Function
L1:
        ' Errors 3071 and 2501 offer a retry, and Resume re-runs the OpenForm call that failed.
        ' Any other error, or Cancel, goes on to the cleanup below.
        Select Case Err.Number
            Case 3071
                sht = CShort(zalnolorUtils.CustomMessageBox("OpenForm action was cancelled for [" & strFormName & "] form, would you like to retry?", MessageBoxIcon.Question, MessageBoxButtons.RetryCancel, AppSettings.AppTitle, "AccessFormProcessor.FindActualForm"))
                If sht = vbRetry Then
                    Resume
                End If
            Case 2501
                sht = CShort(zalnolorUtils.CustomMessageBox("OpenForm action was cancelled for [" & strFormName & "] form, would you like to retry?", MessageBoxIcon.Question, MessageBoxButtons.RetryCancel, AppSettings.AppTitle, "AccessFormProcessor.FindActualForm"))
                If sht = vbRetry Then
                    Resume
                End If
        End Select
        Resume L2
' Cleanup closes the form by name without saving only when this call opened it, and then returns
' Nothing. A form that was already open is left open and returned.
L2:
        ' Cleanup
        On Error Resume Next
        ' We should close the form which is hidden or in DesignView or in the ADE/MDE
        If fOpenedHere Then
            CloseForm(strFormName, Microsoft.Office.Interop.Access.AcCloseSave.acSaveNo)
            frm = Nothing
        End If
        GoTo L0
    End Function

    Friend Sub CloseAccessObject(Optional ByVal saveParam As Microsoft.Office.Interop.Access.AcCloseSave = Microsoft.Office.Interop.Access.AcCloseSave.acSaveNo)
        On Error Resume Next
        ' The report is closed only when no form is held. After the release, the fields still
        ' reference the released wrapper, so members that read _accForm or _accReport must not be
        ' called on this instance again.
        If Not _accForm Is Nothing Then
            CloseForm(_accForm.Name, saveParam)
            Marshal.ReleaseComObject(_accForm)
        ElseIf Not _accReport Is Nothing Then
            CloseReport(_accReport.Name, saveParam)
            Marshal.ReleaseComObject(_accReport)
        End If
    End Sub

    ''' <summary>
    ''' Errors are ignored, so closing a form that is not open has no effect.
    ''' </summary>
    Private Sub CloseForm(ByVal vstrFormName As String, Optional ByVal saveParam As Microsoft.Office.Interop.Access.AcCloseSave = Microsoft.Office.Interop.Access.AcCloseSave.acSaveNo)
        ' Close the form if it's open in Design View etc.
        On Error Resume Next
        CurrentApplication.DoCmd.Close(Microsoft.Office.Interop.Access.AcObjectType.acForm, vstrFormName, saveParam)
    End Sub

    Private Sub CloseReport(ByVal vstrReportName As String, Optional ByVal saveParam As Microsoft.Office.Interop.Access.AcCloseSave = Microsoft.Office.Interop.Access.AcCloseSave.acSaveNo)
        ' Close the report if it's open in Design View etc.
        On Error Resume Next
        CurrentApplication.DoCmd.Close(Microsoft.Office.Interop.Access.AcObjectType.acReport, vstrReportName, saveParam)
    End Sub

    Friend Function FindActualReport(ByRef accObject As AccObject, Optional ByVal vfHidden As Boolean = False, Optional ByVal vfForceOpenInDesignView As Boolean = False) As Microsoft.Office.Interop.Access.Report
10:
        On Error GoTo L1
        Dim sht As Short
        Dim intReportModeAccessCanOpenIn As Integer
        Dim rpt As Microsoft.Office.Interop.Access.Report = Nothing
        Dim strReportName As String = ""

        strReportName = accObject.Name
30:
        ' Has the report already been opened?
        rpt = OpenedReport(accObject.Name)
40:
        If rpt Is Nothing Then
50:
            If vfHidden Then
                ' This part was added with limited testing.  The DoCmd.Open window mode = 2 call
                '  generates an Open call, which sets off the HGNotifier.
                CurrentApplication.DoCmd.OpenReport(accObject.Name, Microsoft.Office.Interop.Access.AcView.acViewDesign, , , Microsoft.Office.Interop.Access.AcWindowMode.acHidden)
                intReportModeAccessCanOpenIn = 1
70:
            Else
80:
                If ((Not UseNormalView) Or vfForceOpenInDesignView) And (Not CurrentSourceProjectIsMDEorADE) Then
90:
                    CurrentApplication.DoCmd.OpenReport(accObject.Name, Microsoft.Office.Interop.Access.AcView.acViewDesign, , , Microsoft.Office.Interop.Access.AcWindowMode.acWindowNormal)
                    intReportModeAccessCanOpenIn = 1
100:
                Else
                    ' Preview has a nice side effect of populating the 'pages' property
                    CurrentApplication.DoCmd.OpenReport(accObject.Name, Microsoft.Office.Interop.Access.AcView.acViewPreview, , , Microsoft.Office.Interop.Access.AcWindowMode.acWindowNormal)
                    intReportModeAccessCanOpenIn = 2
120:
                End If
130:
            End If
140:
            System.Windows.Forms.Application.DoEvents()
150:
            rpt = CurrentApplication.Reports(strReportName)
160:
        End If
L0:
        FindActualReport = rpt
        Exit Function

L1:
        Select Case Err.Number
            Case 2213 'Printing is disabled for reports whose Measurements property value is set to Metric
                ' The 2213 message is shown only when the report was opened in Preview (mode 2).
                ' In design view the error is passed over silently.
                If intReportModeAccessCanOpenIn = 2 Then
                    zalnolorUtils.CustomMessageBox("Making a screenshot of report " & strReportName & " was not successful" & vbCrLf & "You can make this screenshot later using the BrireRen’s screenshot tool.", MessageBoxIcon.None, MessageBoxButtons.OK, "", "")
                End If
            Case 3071
                sht = CShort(zalnolorUtils.CustomMessageBox("OpenReport action was cancelled for [" & strReportName & "] report, would you like to retry?", MessageBoxIcon.Question, MessageBoxButtons.RetryCancel, AppSettings.AppTitle, "AccessFormProcessor.FindActualReport"))
                If sht = vbRetry Then
                    Resume
                End If
            Case 2501
                ' For hidden opens a cancelled report is not offered a retry. It is closed, and
                ' Nothing is returned.
                If Not vfHidden Then
                    sht = CShort(zalnolorUtils.CustomMessageBox("OpenReport action was cancelled for [" & strReportName & "] report, would you like to retry?", MessageBoxIcon.Question, MessageBoxButtons.RetryCancel, AppSettings.AppTitle, "AccessFormProcessor.FindActualReport"))
                    If sht = vbRetry Then
                        Resume
                    End If
                End If
        End Select
        Resume L2
L2:
        ' Cleanup
        On Error Resume Next
        ' We should close the report which is hidden or in DesignView or in the ADE/MDE
        CloseReport(accObject.Name, Microsoft.Office.Interop.Access.AcCloseSave.acSaveNo)
        ' Unlike FindActualForm, any error not retried returns Nothing here.
        rpt = Nothing
        GoTo L0
    End Function

    Private Sub logError(ByVal vstrMsg As String)
        ' Log error to ZalnoLor Error table.
        ' This could be turned back on as a debugging tool.
        On Error Resume Next
    End Sub

    Friend Function GetComponentHelpContextId() As Integer
        ' Returns the form/report Help context ID
        GetComponentHelpContextId = 0
        Try
            If Not _accForm Is Nothing Then
                GetComponentHelpContextId = _accForm.HelpContextId
            ElseIf Not _accReport Is Nothing Then
                GetComponentHelpContextId = _accReport.HelpContextId
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Sub SetComponentHelpContextId(ByVal robjComp As Object, ByVal rfrmActual As Object, ByVal vlngHelpContextId As Integer)
        On Error GoTo L0

        rfrmActual.HelpContextId = vlngHelpContextId
        ' The help file is named after the project with ".chm", for example "Orders.accdb" gives
        ' "Orders.chm".
        rfrmActual.HelpFile = System.IO.Path.GetFileNameWithoutExtension(CurrentApplication.CurrentProject.Name) & ".chm"

L0:
    End Sub

    Private Function GetControlHelpContextId(ByVal robjControl As Object) As Integer
        ' Returns the form control Help context ID
        On Error GoTo L0

        GetControlHelpContextId = robjControl.HelpContextId

L0:
    End Function

    Private Sub myDoevents()

        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Reading the value is the test: any error leaves the default of False.
    ''' </summary>
    Private Function HasProperty(ByVal robjComp As Object, ByVal vstrPropertyName As String) As Boolean
        ' Test to see if a form/report/control has a specific Property
        On Error GoTo L0
        Dim vntVar As Object

        vntVar = robjComp.Properties.Item(vstrPropertyName).Value
        ' If we can read it, we must have it
        Return True
L0:
    End Function

    Private Function PropertyValue(ByVal robjComp As Object, ByVal vstrPropertyName As String) As Object
        On Error GoTo L0

        ' Could result in a "must be set in the Immediate window" error.
        PropertyValue = robjComp.Properties.Item(vstrPropertyName).Value

L0:
    End Function

    ''' <summary>
    ''' The order here is Caption property, then attached label, then Name. A caption made only of
    ''' spaces counts as empty.
    ''' </summary>
    Private Function ComponentCaptionGet(ByVal robjComp As Object) As String
        On Error GoTo L1
        Dim rstrCaption As String = ""
        If HasProperty(robjComp, "Caption") Then
            rstrCaption = robjComp.Properties("Caption")
        End If
        ' Very rarely, form gets its name from the Caption Property
        If Len(Trim(rstrCaption)) = 0 Then
            rstrCaption = AttachedLabelCaption(robjComp)
            If Len(rstrCaption) = 0 Then
                rstrCaption = robjComp.Name
            End If
        End If
        ComponentCaptionGet = rstrCaption

L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "ComponentCaptionGet", mcstrModuleName)
        Resume L0
    End Function

    Private Function GetNameControl(ByVal cnt As Object) As String
        On Error GoTo L1
        On Error Resume Next
        GetNameControl = String.Empty

        If cnt Is Nothing Then Exit Function

        GetNameControl = cnt.Name

L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "GetNameControl", mcstrModuleName)
        Resume L0
    End Function

    Private Function ControlNameGet(ByVal rctl As Object) As String
        ControlNameGet = GetNameControl(rctl)
    End Function

    Private Function IsForm(ByVal robj As Object) As Boolean
        On Error GoTo L0
        Dim strObjectTypeNamePrefix As String

        strObjectTypeNamePrefix = ObjectTypeName(robj)
        IsForm = ObjectTypeNamePrefixIsFormOrReport(strObjectTypeNamePrefix)

L0:
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the first ancestor whose type name marks a form or report. It returns Nothing when
    ''' rctl is itself one, or when no such ancestor is found.
    ''' </summary>
    Private Function FormOfControl(ByVal rctl As Object) As Object
        On Error GoTo L0
        Dim robj As Object

        ' Traverse the hierarchy until we hit the top-most object
        robj = rctl
        FormOfControl = Nothing
        If IsForm(robj) Then
            Exit Function
        End If

        Do Until robj.Parent Is Nothing

            If ObjectTypeNamePrefixIsFormOrReport(ObjectTypeName(robj.Parent)) Then
                Return robj.Parent
            End If
            robj = robj.Parent

            If IsForm(robj) Then
                Exit Function
            End If
        Loop

L0:
        Exit Function
    End Function

    Private Function AttachedLabelCaption(ByVal rctl As Object) As String
        On Error GoTo L0
        Dim ctl As Object

        ' An unbound textbox or combobox would not have an attached label,
        ' so we are actually testing for a null ControlName
        AttachedLabelCaption = ""

        ' Loop thru the form's controls and look for a Label sharing the same Parent
        For Each ctl In FormOfControl(rctl).Controls
            If TypeName(ctl) = "Label" Or TypeName(ctl) = "LabelClass" Then
                ' An attached label's Parent is the control it labels, so a name match identifies
                ' that control's label.
                If ctl.Parent.Name = rctl.Name Then
                    AttachedLabelCaption = ctl.Caption
                End If
            End If
        Next

L0:
        Exit Function
    End Function

    Friend Function ControlCaptionGet(ByVal TheControl As Object) As String
        On Error GoTo L2
        Dim intIdx As Integer
        Dim strChr As String
        Dim rstrCaption As String = String.Empty

        ' Return caption's text without prefixes and postfixes (like apostrophe character etc.)
        ControlCaptionGet = String.Empty

        ' Order of fetching the caption is:
        '   1. attached Label's Caption
        '   2. Caption Property
        '   3. Name (without the lowercase naming prefix)
        If Len(rstrCaption) = 0 And (_accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm Or _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acReport) Then
            rstrCaption = AttachedLabelCaption(TheControl)
            If Len(rstrCaption) = 0 Then
                If HasProperty(TheControl, "Caption") Then
                    rstrCaption = TheControl.Properties.Item("Caption").Value.ToString
                End If
                If Len(rstrCaption) = 0 Then
                    rstrCaption = TheControl.Name
                    ' Remove the naming prefix from the control name - do this best we can...
                    If StrComp(LCase(rstrCaption), rstrCaption, vbBinaryCompare) = 0 Then GoTo L0
                    ' While the first character is lowercase
                    Do While Len(rstrCaption) > 1 And Not IsNumeric(rstrCaption) And StrComp(LCase(Mid(rstrCaption, 1, 1)), Mid(rstrCaption, 1, 1), vbBinaryCompare) = 0
                        rstrCaption = Mid(rstrCaption, 2)
                    Loop
                End If
            End If
        End If
L0:
        ' Remove ampersand (&) characters:
        '    If there are a pair of them in a row, preserve a single one
        For intIdx = 0 To rstrCaption.Length - 1
            strChr = rstrCaption.Substring(intIdx, 1)
            If strChr = "&" Then
                If intIdx + 1 < rstrCaption.Length AndAlso rstrCaption.Substring(intIdx + 1, 1) = "&" Then
                    ControlCaptionGet = ControlCaptionGet & strChr
                End If
            Else
                ControlCaptionGet = ControlCaptionGet & strChr
            End If
        Next intIdx

        ' For compatibility with VB6 the ":" character in Caption is ignored.
        If ControlCaptionGet.EndsWith(":") Then ControlCaptionGet = ControlCaptionGet.Substring(0, ControlCaptionGet.Length - 1)

L1:
        Exit Function
L2:
        Resume L1
        Resume
    End Function

    Private Function myParent(ByVal rctl As Object) As Object
        On Error Resume Next
        myParent = rctl.Parent
    End Function

    Private Function myParentTypeName(ByVal rctl As Object) As String
        On Error GoTo L0
        Dim rctlChild As Object, lngLevel As Integer
        Dim strTypeName As String
        rctlChild = rctl
        lngLevel = 0
        ' lngLevel stays 0, so the loop climbs until myParent returns Nothing. The type name of
        ' that top-most object decides whether "Form" or "Report" is returned.
        Do While Not myParent(rctlChild) Is Nothing
            rctlChild = rctlChild.Parent
            If lngLevel > 0 Then
                Exit Do
            End If
        Loop

        ' With a really deeply-nested control, we may not find the form
        strTypeName = TypeName(rctlChild)
        If Left(strTypeName, 4) = "Form" Then
            Return "Form"
        End If
        If Left(strTypeName, 6) = "Report" Then
            Return "Report"
        End If
        Return "(UNDEFINED)"

L0:
    End Function

    Friend Function ObjectTypeName() As String
        If Not _accForm Is Nothing Then
            Return ObjectTypeName(_accForm)
        ElseIf Not _accReport Is Nothing Then
            Return ObjectTypeName(_accReport)
        Else
            ObjectTypeName = _accObject.ObjectTypeName
            If ObjectTypeName.EndsWith("Class") Then ObjectTypeName = ObjectTypeName.Substring(0, ObjectTypeName.Length - 5)
        End If
    End Function

    ''' <summary>
    ''' Interop type names lose their "Class" suffix, for example "TextBoxClass" becomes "TextBox".
    ''' A SubForm whose top-most parent is a report is named "SubReport", and AccField objects
    ''' report their FieldTypeName.
    ''' </summary>
    Private Function ObjectTypeName(ByVal rctl As Object) As String
        On Error Resume Next
        ObjectTypeName = TypeName(rctl)
        If ObjectTypeName.EndsWith("Class") Then ObjectTypeName = ObjectTypeName.Substring(0, ObjectTypeName.Length - 5)
        ' Since a control can't tell if its a subreport or subform, this next check is necessary
        ' to differentiate between them.  We'll name a Subform a "SubForm" and subreport a "SubReport".
        If ObjectTypeName = "SubForm" Then
            If myParentTypeName(rctl) = "Report" Then
                ObjectTypeName = "SubReport"
            End If
        End If
        'The AccField.TypeName is slightly improved - some common strings transformed to more user-friendly short strings.
        If ObjectTypeName = "AccField" Then
            ObjectTypeName = CType(rctl, AccField).FieldTypeName
        End If
    End Function

    Friend Sub SetFirstPageVisibleForTabControls()
        Try
            ' Activate the tab page with the first VISIBLE tab in the page, if in Datasheet View.
            '  (You cannot activate a page if it is not visible.)  Added for MR0039.
            If _accForm Is Nothing Then Exit Sub
            ' Runs only when CurrentView is 1. Pages that are not visible are skipped, because a
            ' tab control cannot be set to them.
            If _accForm.CurrentView <> 1 Then Exit Sub
            Dim ctl As Object
            Dim tab As Microsoft.Office.Interop.Access.TabControl
            Dim lngPageIdx As Integer
            For Each ctl In _accForm.Controls
                If TypeOf ctl Is Microsoft.Office.Interop.Access.TabControl Then
                    tab = ctl
                    For lngPageIdx = 0 To tab.Pages.Count - 1
                        If tab.Pages.Item(lngPageIdx).Visible Then
                            tab.Value = lngPageIdx
                            System.Windows.Forms.Application.DoEvents()
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Function ScaleMode() As Integer
        ScaleMode = 3    'vbTwips
    End Function

    ''' <summary>
    ''' A form's or report's Controls collection also contains controls nested on tab pages and in
    ''' option groups. This test keeps only the controls whose direct parent is robj, so each
    ''' control is written once, under its own container.
    ''' </summary>
    Private Function ParentIsCollectionOwner(ByVal ctl As Object, ByVal robj As Object) As Boolean
        On Error GoTo L0

        ' Option Compare Text makes these Case labels match case-insensitively, so "Subform" also
        ' matches the "SubForm" returned by ObjectTypeName.
        Select Case ObjectTypeName(robj)
            Case "Subform"
                ParentIsCollectionOwner = (ctl.Parent.Name = robj.Form.Name)
            Case "Subreport"
                ParentIsCollectionOwner = (ctl.Parent.Name = robj.Report.Name)
            Case Else
                ParentIsCollectionOwner = (ctl.Parent.Name = robj.Name)
        End Select

        If Not ParentIsCollectionOwner Then
            ' VB(A) hides the parent of Labels having a Parent when "drawn ON a Form's
            '   section".  The label's .Parent.Parent is the Form, even though the
            '   label's parent is reported to be the section's name.  Therefore,
            '   we must check to see if we are working with a form's section name,
            '   and then see if it's parent is equal to the control we're looking for,
            '   which is an object and not a section name.
            ' If ctl is a Label AND the Label has a non-empty Parent property,
            '  AND the names match up, then return True!
            If TypeName(ctl) = "Label" Or TypeName(ctl) = "LabelClass" Then
                If Not ctl.Parent.Parent Is Nothing Then
                    ParentIsCollectionOwner = (ctl.Parent.Parent.Name = robj.Name)
                End If
            End If
        End If

L0:
        Exit Function
    End Function

    Private Function CollectionObject(ByRef robj As Object, Optional ByVal vlngTabIdx As Integer = -1) As Object
        On Error GoTo L4
        Dim col As Collection = New Collection
        Dim strTypeName As String = ObjectTypeName(robj)

        ' Forms and reports return their full Controls collection. ParentIsCollectionOwner later
        ' narrows it to direct children.
        If ObjectTypeNamePrefixIsFormOrReport(strTypeName) Then
            CollectionObject = robj.Controls
        Else
            Select Case strTypeName
                Case "TabControl"
                    If vlngTabIdx <> -1 Then
                        CollectionObject = robj.Pages(vlngTabIdx).Controls
                    Else
                        CollectionObject = robj.Pages
                    End If
                Case "Frame", "OptionGroup", "TabPage" : CollectionObject = robj.Controls
                Case "Subform" : CollectionObject = robj.Form.Controls
                Case "Subreport" : CollectionObject = robj.Report.Controls
                ' Types without child controls get an empty Collection. In
                ' ControlsCollectionGet(robj) this fails the cast to Controls, and the Catch
                ' leaves the result empty.
                Case Else : CollectionObject = col
            End Select
        End If

L3:
        Exit Function
L4:
        ' Errors 2467 and 2455 return the empty collection without logging; all other errors are
        ' logged first.
        If (Err.Number = 2467) Then
            CollectionObject = col
            Resume L3
        End If
        If (Err.Number = 2455) Then
            CollectionObject = col
            Resume L3
        End If
        ErrorHandle(Err, Erl, "", "CollectionObject", mcstrModuleName)
        CollectionObject = col
        Resume L3
        Resume L3
    End Function

    Private Function ControlIsVisible(ByRef rctl As Object) As Boolean
        On Error Resume Next
        ControlIsVisible = rctl.Visible
    End Function

    Friend ReadOnly Property ActualObjectControls As Microsoft.Office.Interop.Access.Controls
        Get
            If Not _accForm Is Nothing Then
                Return _accForm.Controls
            ElseIf Not _accReport Is Nothing Then
                Return _accReport.Controls
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend Function NavigationButtonsCollectionGet(ByVal navigationControl As Microsoft.Office.Interop.Access.Control) As ControlsCollection
        ' Collect the navigation buttons of a navigation control that point to a target
        Dim ctlcol As ControlsCollection = New ControlsCollection
        Dim intIdx As Integer
        Dim objTab As Object
        Dim strTargetName As String

        Try
            If TypeName(navigationControl).StartsWith("NavigationControl") Then
                For intIdx = 0 To navigationControl.Tabs.Count
                    objTab = navigationControl.Tabs(intIdx)
                    strTargetName = objTab.NavigationTargetName
                    ' Buttons with an empty target name, or one ending in a period, are left out.
                    If strTargetName.Length > 0 And Not strTargetName.EndsWith(".") Then
                        ctlcol.Add(navigationControl.Tabs(intIdx))
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Return ctlcol
    End Function

    Friend Function ControlsCollectionGet() As ControlsCollection
        ' File System Explorer has two object types - one is tables and the other is queries.
        ' The tables and queries are handled through FieldsCollectionGet(), which
        ' creates a collection of AccField pointers for them.

        If _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acQuery Or _
            _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acTable Then
            Return FieldsCollectionGet()
        End If

        Dim ctlcol As ControlsCollection = New ControlsCollection
        Dim ctls As Microsoft.Office.Interop.Access.Controls = Nothing
        Dim ctl As Microsoft.Office.Interop.Access.Control
        'GET Controls Collection for FORM/REPORT objects
        Try
            ' _isNavigationForm and _navigationSubform must be set before the loop, because
            ' IsNavigationSubform reads them for every control.
            If Not _accForm Is Nothing Then
                _isNavigationForm = FormHasNavigationControl(_navigationSubform)
                ctls = _accForm.Controls
            ElseIf Not _accReport Is Nothing Then
                ctls = _accReport.Controls
            End If

            If Not ctls Is Nothing Then
                For Each ctl In ctls
                    If ParentIsCollectionOwner(ctl, Me.ActualObject) Then
                        'Exclude ignored control types
                        If Not IsIgnoredControlType(ObjectTypeName(ctl), _accObject.ObjectType) And ControlIsVisible(ctl) And Not IsNavigationSubform(ctl) Then
                            ctlcol.Add(ctl)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Return ctlcol

    End Function

    Friend Function ControlsCollectionGet(ByVal robj As Microsoft.Office.Interop.Access.Control) As ControlsCollection
        Dim ctlcol As ControlsCollection = New ControlsCollection
        Dim ctl As Microsoft.Office.Interop.Access.Control

        Try
            Dim strControlTypeName As String = ObjectTypeName(robj)
            ' If it is a subform, then the subform needs to have a source object otherwise
            ' nothing should be picked up out of control collection. Subreports
            ' follow the same rule.
            If strControlTypeName = "Subform" Or strControlTypeName = "Subreport" Then
                Dim strObjectName As String = String.Empty
                If strControlTypeName = "Subform" Then
                    strObjectName = CType(robj, Microsoft.Office.Interop.Access.SubForm).SourceObject
                ElseIf strControlTypeName = "Subreport" Then
                    strObjectName = CType(robj, Microsoft.Office.Interop.Access.SubReport).SourceObject
                End If
                ' An empty SourceObject, or one starting with "Table." or "Query.", is not a form
                ' or report, so there are no controls to walk.
                If strObjectName.Length = 0 Or strObjectName.StartsWith("Table.") Or strObjectName.StartsWith("Query.") Then
                    Return ctlcol
                End If
            End If
            For Each ctl In CType(CollectionObject(robj), Microsoft.Office.Interop.Access.Controls)
                If ParentIsCollectionOwner(ctl, robj) Then
                    If Not IsIgnoredControlType(ObjectTypeName(ctl), _accObject.ObjectType) Then
                        If Not IsIgnoredControlType(ObjectTypeName(ctl), _accObject.ObjectType) And ControlIsVisible(ctl) Then
                            ctlcol.Add(ctl)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return ctlcol

    End Function

    Private Function TabPageControlsCollectionGet(ByRef rctlTab As Object, ByVal vlngTabIdx As Integer) As Object
        'Given a Tab control pointer, return the collection object for the tab page specified
        On Error GoTo L1

        Dim ctlcol As ControlsCollection = New ControlsCollection
        Dim ctl As Object

        For Each ctl In rctlTab.Pages(vlngTabIdx).Controls
            If ParentIsCollectionOwner(ctl, rctlTab.Pages(vlngTabIdx)) Then
                ' acDefault is passed, so the report-only rule that ignores TabControl and Page
                ' does not apply to page contents.
                If Not IsIgnoredControlType(ObjectTypeName(ctl), Microsoft.Office.Interop.Access.AcObjectType.acDefault) Then
                    ctlcol.Add(ctl)
                End If
            End If
        Next

        TabPageControlsCollectionGet = ctlcol

L0:
        Exit Function

L1:
        ErrorHandle(Err, Erl, "", "TabPageControlsCollectionGet", mcstrModuleName)
        Resume L0

    End Function

    Private Function FormHasMenus(ByVal frmActual As Object) As Boolean
        'No menus processing yet
        Return False
    End Function

    Friend Function FormHasNavigationControl(ByRef navigationSubform As String) As Boolean
        ' The navigation form is only available in Access 2010.  Processing an Access 2007 project
        ' must not crash when looking for a navigation control.
        '
        ' This function determines if the active form has a navigation control.  If so, it returns the
        ' name of its subform into the navigationSubform variable.  Only two controls are ignored in a
        ' Navigation Form: the navigation control and the subform (with the 'backend').

        Dim frm As Microsoft.Office.Interop.Access.Form
        Dim ctl As Microsoft.Office.Interop.Access.Control

        Try
            ' Navigation controls are looked for only on forms under Access version 14 or later.
            ' Only the first one found is used, and its Subform name is returned through
            ' navigationSubform.
            If TypeOf Me.ActualObject Is Microsoft.Office.Interop.Access.Form AndAlso AccessVersion() >= 14 Then
                frm = CType(Me.ActualObject, Microsoft.Office.Interop.Access.Form)
                For Each ctl In frm.Controls
                    If TypeName(ctl).StartsWith("NavigationControl") Then
                        navigationSubform = ctl.Subform
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function

    Private Function IsNavigationSubform(ByVal ctl As Microsoft.Office.Interop.Access.Control) As Boolean
        ' If the form has a navigation control, the main window is its subform
        If _isNavigationForm And _navigationSubform.Length > 0 Then
            Try
                If TypeOf ctl Is Microsoft.Office.Interop.Access.SubForm Then
                    ' Names are compared case-insensitively by lowering both sides.
                    Return CStr(ctl.Name).ToLower = _navigationSubform.ToLower
                End If
            Catch ex As Exception

            End Try
        End If

        Return False
    End Function

    Private Function ControlSeedTextGet(ByRef rctl As Object) As String
        If rctl Is Nothing Then
            Return String.Empty
        End If

        On Error Resume Next
        Dim strHint As String
        Dim strClick As String = String.Empty

        ' First, try the control's StatusBarText Property
        strHint = String.Empty
        ' StatusBarText is preferred, and ControlTipText is used only when it is empty. A click
        ' description is appended after "<BR><BR>", for example "Enter name<BR><BR>Saves".
        ' GetOnClickActionDescription always returns empty, so only the hint text appears.
        strHint = rctl.StatusBarText
        If Len(strHint) = 0 Then

            ' And if it's not set, use the ControlTip text
            strHint = rctl.ControlTipText

        End If

        ' Next, add the description of any Click event code
        strClick = GetOnClickActionDescription(rctl)
        If Len(strClick) > 0 Then
            If Len(strHint) > 0 Then
                strHint = strHint & "<BR><BR>" & strClick
            Else
                strHint = strClick
            End If
        End If

        ControlSeedTextGet = strHint
    End Function

    Private Function ComponentWindowCaptionGet(ByRef robjComp As Object) As String
        On Error GoTo L1

        ' The component window's caption is derived from the form/report component's Name.
        '   It should always be of the form: xxxxx_CCCCC, where xxxxx is the caller ID
        '   followed by an underbar, followed by the caption
        ComponentWindowCaptionGet = Mid(robjComp.Name, Len("Form_") + 1)
L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "ComponentWindowCaptionGet", mcstrModuleName)
        Resume L0
    End Function

    Private Structure ObjectRectangle
        Public Left As Single
        Public Width As Single
        Public Top As Single
        Public Height As Single
    End Structure

    Private Function GetDimControl(ByVal ctl As Object) As ObjectRectangle
        ' Have to set the on ERROR THEN GOTO stmt so any errors here don't trip the error handler
        On Error GoTo L0
        Dim v As Object

        v = ctl
        GetDimControl.Left = ctl.Left
        GetDimControl.Height = ctl.Height
        GetDimControl.Top = ctl.Top
        GetDimControl.Width = ctl.Width
        v = Nothing
        Exit Function

L0:
        ' Set the Rectangle fields to a simply-tested value
        Err.Clear()
        ' A value of -1 in all four fields marks a control whose position could not be read.
        GetDimControl.Left = -1
        GetDimControl.Width = -1
        GetDimControl.Top = -1
        GetDimControl.Height = -1

    End Function

    Private Function ControlPositionTop(ByRef rctl As Object) As Integer
        On Error GoTo L1
        Dim rectCtl As ObjectRectangle

        rectCtl = GetDimControl(rctl)
        ControlPositionTop = rectCtl.Top

L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "ControlPositionTop", mcstrModuleName)
        Resume L0
    End Function

    Private Function TabPageActivate(ByVal rctlTabComp As Object, ByVal vlngTabPageIdx As Integer) As Object
        On Error GoTo L3

        Dim rctlTabPage As Object = Nothing

        If _accForm Is Nothing Then Return Nothing

        rctlTabPage = rctlTabComp.Pages(vlngTabPageIdx)
        ' Outside design view (CurrentView 0), hidden pages return Nothing. In design view the
        ' page is activated regardless.
        If _accForm.CurrentView <> 0 Then
            If rctlTabPage.Visible = False Then
                'If not visible, we cannot address it, so forget it!
                GoTo L2
            End If
        End If
        rctlTabComp.Value = vlngTabPageIdx
        System.Windows.Forms.Application.DoEvents()
        ' Set the 'focus' back to the form in Design View
        If _accForm.CurrentView = 0 Then CurrentApplication.DoCmd.RunCommand(Microsoft.Office.Interop.Access.AcCommand.acCmdSelectForm)

L0:
        TabPageActivate = rctlTabPage
        Exit Function
L2:
        TabPageActivate = Nothing
        Exit Function
L3:
        ' Error 2046 continues with the next statement, and 2465 still returns the page. All other
        ' errors are logged and return Nothing.
        If Err.Number = 2046 Then
            Resume Next
        End If
        If (Err.Number = 2465) Then
            Resume L0
        End If
        ErrorHandle(Err, Erl, "", "TabPageActivate", mcstrModuleName)
        Resume L2
        Resume

    End Function

    Private Function TabPageCaptionGet(ByRef rctlTabComp As Object, ByVal vlngTabIdx As Integer, Optional ByVal vfSetTabAsActive As Boolean = True) As String
        On Error GoTo L1
        ' Retrieve the caption of the tab page specified by the ordinal position.
        ' A tab's name is used if the caption is not present.

        Dim rctlTabPage As Object = rctlTabComp
        If vfSetTabAsActive Then
            rctlTabComp.Value = vlngTabIdx
            System.Windows.Forms.Application.DoEvents()
        End If
        TabPageCaptionGet = rctlTabPage.Pages(vlngTabIdx).Caption
        If Len(TabPageCaptionGet) = 0 Then
            ' If they don't provide a Caption, use the Pages collection item's name.
            TabPageCaptionGet = rctlTabPage.Pages(vlngTabIdx).Name
        End If

        ' Remove any & characters from the tab
        TabPageCaptionGet = Replace(TabPageCaptionGet, "&", "")

L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "TabPageCaptionGet", mcstrModuleName)
        Resume L0
    End Function

    Private Function TabControlCaptionGet(ByRef rctlTab As Object) As String
        On Error GoTo L1

        ' Tab control's Text is "TAB:" & tab control's .Name
        Dim rctlTabAux As Object = rctlTab
        TabControlCaptionGet = "TAB:" & rctlTabAux.Name

        ' Remove any & characters from the tab
        TabControlCaptionGet = Replace(TabControlCaptionGet, "&", "")

L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "TabControlCaptionGet", mcstrModuleName)
        Resume L0
    End Function

    Private Function TabControlPagesQtyGet(ByRef rctlTab As Object) As Integer
        On Error GoTo L1
        Dim rctlTabAux As Object = rctlTab
        TabControlPagesQtyGet = rctlTabAux.Pages.Count

L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "TabControlPagesQtyGet", mcstrModuleName)
        Resume L0
    End Function

    ''' <summary>
    ''' Type names arrive with the "Class" suffix already removed by ObjectTypeName, so "Rectangle"
    ''' matches "RectangleClass".
    ''' </summary>
    Private Function IsIgnoredControlType(ByVal vstrCtlTypeName As String, sourceObjectType As Microsoft.Office.Interop.Access.AcObjectType) As Boolean
        ' This is a simple way to ignore certain control types.

        IsIgnoredControlType = False

        Select Case vstrCtlTypeName
            Case "Data", _
                "HScrollBar", _
                "Timer", _
                "VScrollBar", _
                "ImageList", _
                "Line", _
                "Rectangle", "ObjectFrame", "Image", "BoundObjectFrame", _
                "PageBreak"
                IsIgnoredControlType = True
            Case Else
                If sourceObjectType = Microsoft.Office.Interop.Access.AcObjectType.acReport Then
                    ' Although tab controls can be placed on reports, they are not
                    '  functional there.  Ignore them, and the page objects too.
                    Select Case vstrCtlTypeName
                        Case "TabControl", "Page"
                            IsIgnoredControlType = True
                    End Select
                End If
        End Select
    End Function

    Private Function CorrectedInsideWidth(ByRef rfrm As Object, Optional ByVal vfRulerIsOn As Boolean = False) As Integer
        ' Code copied mostly from HgaTransUtil.dll 20020211 -- DoAutoShot function and other sources
        CorrectedInsideWidth = CType(rfrm.Width + 40, Integer)
        If vfRulerIsOn Then
            CorrectedInsideWidth = CorrectedInsideWidth + 355
        End If
    End Function

    Private Function CorrectedInsideHeight(ByRef rfrm As Object, Optional ByVal vfRulerIsOn As Boolean = False) As Integer
        ' Code copied mostly from HgaTransUtil.dll 20020211 -- DoAutoShot function and other sources
        CorrectedInsideHeight = CType(TotalHeightOfSections(rfrm) + (QuantityOfSections(rfrm) * 255) + 60, Integer)
        If vfRulerIsOn Then
            CorrectedInsideHeight = CorrectedInsideHeight + 355
        End If
    End Function

    Private Function TotalHeightOfSections(ByRef rfrm As Object) As Integer
        ' Code copied mostly from HgaTransUtil.dll 20020211 -- DoAutoShot function and other sources

        Dim lngSecNo As Short

        ' All 16 section slots are summed. Sections that do not exist contribute 0 because
        ' SectionHeight returns 0 on error.
        For lngSecNo = 0 To 15    'MAX_SECTIONS_IN_A_FORM-1
            TotalHeightOfSections += SectionHeight(rfrm, lngSecNo)
        Next
    End Function

    Private Function QuantityOfSections(ByRef rfrm As Object) As Integer
        ' Code copied mostly from HgaTransUtil.dll 20020211 -- DoAutoShot function and other sources

        On Error Resume Next
        Dim lngSecNo As Short
        Dim lngHeight As Integer

        For lngSecNo = 0 To 15    'MAX_SECTIONS_IN_A_FORM-1
            ' A section is counted only if reading its Height raises no error. Err.Clear resets
            ' the check for the next slot.
            lngHeight = CType(rfrm.Section(lngSecNo).Height, Integer)
            If Err.Number = 0 Then
                QuantityOfSections = QuantityOfSections + 1
            Else
                Err.Clear()
            End If
        Next
    End Function

    Private Function SectionHeight(ByRef rfrm As Object, ByVal vlngSecNo As Integer) As Integer
        ' Code copied mostly from HgaTransUtil.dll 20020211 -- DoAutoShot function and other sources

        On Error GoTo L0
        SectionHeight = 0
        SectionHeight = rfrm.Section(vlngSecNo).Height

L0:
        Exit Function
    End Function

    Private Function GetActualFormOfComponent(ByRef robjComp As Object) As Object
        'return a pointer to the open form
        'return null if form is not open in design mode or not exists

        On Error Resume Next
        Return CurrentApplication.Forms.Item(robjComp.Name)
    End Function

    Private Sub Terminate()
        If Not mfTerminated Then
            mfTerminated = True
        End If
    End Sub

    Private ReadOnly Property FormNamePrefix() As String
        Get
            Return "frm"
        End Get
    End Property

    Private ReadOnly Property ReportNamePrefix() As String
        Get
            Return "rpt"
        End Get
    End Property

    Private ReadOnly Property TableNamePrefix() As String
        Get
            Return "tbl"
        End Get
    End Property

    Private ReadOnly Property QueryNamePrefix() As String
        Get
            Return "qry"
        End Get
    End Property

    Private ReadOnly Property MacroNamePrefix() As String
        Get
            Return "mcr"
        End Get
    End Property

    Private ReadOnly Property AccFormDimensionsObject() As AccFormDimensions
        Get
            ' A new AccFormDimensions is created on every access, so no state is kept between the
            ' calls that use it.
            Return New AccFormDimensions
        End Get
    End Property

    Private ReadOnly Property IsMSAccess() As Boolean
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property myForm(ByVal rctl As Object) As Object
        ' Avoids error 2305: "This object doesn't contain the specified property or method.  It is either a pseudo-object or an external type
        ' hosted inside a Microsoft Access form."
        Get
            Dim rform As Object = Nothing

            Try
                ' Climbs the parents until a form or report type name is found. It returns Nothing
                ' if the chain ends first; if an exception occurs, the last parent reached is
                ' returned.
                rform = rctl.Parent
                If Not rform Is Nothing Then
                    Do While Not ObjectTypeNamePrefixIsFormOrReport(TypeName(rform))
                        rform = rform.Parent
                        If rform Is Nothing Then
                            Exit Do
                        End If
                    Loop
                End If
            Catch ex As Exception

            End Try

            Return rform

        End Get
    End Property

    Private ReadOnly Property TabIndexInRow(ByVal vlngTabIdx As Integer, ByVal vlngTabsPerRow As Integer) As Integer
        Get
            If vlngTabsPerRow > 0 Then
                ' For example, index 7 with 3 tabs per row gives position 1 in its row. A count of
                ' 0 or less returns the index unchanged, which avoids division by zero.
                Return vlngTabIdx Mod vlngTabsPerRow
            Else
                Return vlngTabIdx
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentSourceProjectIsMDEorADE() As Boolean
        Get
            'If an access error is encountered, it is fine if MDE property is not defined
            On Error Resume Next

            Dim mde As String

            If CurrentApplication.CurrentProject.ProjectType = Microsoft.Office.Interop.Access.AcProjectType.acMDB Then
                ' Get property using DAO interface
                mde = CurrentApplication2.CurrentDb.Properties("MDE").Value
            Else
                mde = CurrentApplication2.CurrentProject.Properties("MDE").Value
            End If
            ' Err.Number is checked because a project without an "MDE" property raises on the
            ' read. Only the value "T" counts as MDE/ADE, and any error gives False.
            CurrentSourceProjectIsMDEorADE = Err.Number = 0 And mde = "T"
        End Get
    End Property

#Region "Window positioning properties"
    Friend Function BorderStyle() As Integer
        ' This property is called to determine the style of border around a form.  Without a border style,
        ' the form's title is hidden which interferes with the image capture.
        BorderStyle = 0
        Try
            If Not _accForm Is Nothing Then
                BorderStyle = _accForm.BorderStyle
            ElseIf Not _accReport Is Nothing Then
                BorderStyle = _accReport.BorderStyle
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Function DisplayModel() As Integer
        ' Returns:
        ' 0 = blank, 1 = form, 2 = report preview and A2K report, 3 = A97 report
        ' Code copied mostly from HgaTransUtil.dll 20020211 -- DoAutoShot function and other sources

        Const DISPLAY_MODEL_BOX_WITH_FORM_ICON = 1

        DisplayModel = DISPLAY_MODEL_BOX_WITH_FORM_ICON
    End Function
#End Region

#Region "Form/Report Section Handling"
    Private Function ControlSectionName(ByRef rctl As Object) As String
        Return AccFormDimensionsObject.ControlSectionName(rctl, False)
    End Function

    Private Function ControlSectionOffsetX(ByRef rctl As Object) As Integer
        Return AccFormDimensionsObject.ControlSectionOffsetX(rctl, False)
    End Function

    Private Function ControlSectionOffsetY(ByRef rctl As Object) As Integer
        Return AccFormDimensionsObject.ControlSectionOffsetY(rctl, False)
    End Function

    Private Function ControlSectionTitleHeight(ByRef rctl As Object) As Integer
        Return AccFormDimensionsObject.ControlSectionTitleHeight(rctl, False)
    End Function

    Private Function FormClientAreaOffsetX() As Integer
        Return AccFormDimensionsObject.FormClientAreaOffsetX(ActualObject, False)
    End Function

    Private Function FormClientAreaOffsetY() As Integer
        Return AccFormDimensionsObject.FormClientAreaOffsetY(ActualObject, False)
    End Function

    Friend Function FormClientAreaOffset() As String
        ' Empty when neither a form nor a report is held.
        If Not _accForm Is Nothing Or Not _accReport Is Nothing Then
            Return FormClientAreaOffsetX().ToString & ", " & FormClientAreaOffsetY().ToString
        Else
            Return String.Empty
        End If
    End Function

    Friend Sub FormSectionsXML(ByRef xmlWriter As System.Xml.XmlTextWriter)
        If Not _accForm Is Nothing Or Not _accReport Is Nothing Then
            AccFormDimensionsObject.SectionsXML(ActualObject, xmlWriter, False)
        End If
    End Sub
#End Region

#Region "Not Fully Implemented---------------- remains to be done Width and Height"
    Private Function getWindowWidth() As Integer
        getWindowWidth = 0
        Try
            If Not _accForm Is Nothing Then
                getWindowWidth = _accForm.WindowWidth
            ElseIf Not _accReport Is Nothing Then
                getWindowWidth = _accReport.WindowWidth
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Function getWindowHeight() As Integer
        getWindowHeight = 0
        Try
            If Not _accForm Is Nothing Then
                getWindowHeight = _accForm.WindowHeight
            ElseIf Not _accReport Is Nothing Then
                getWindowHeight = _accReport.WindowHeight
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Sub GetActualFormTypeAndView(ByRef rfrmActual As Object, ByRef rlngObjType As Integer, ByRef rlngView As Integer)
        'Just returns View property of form as it appears in Access object

        On Error Resume Next
        rlngView = CType(rfrmActual.currentview, Integer)
        ' Forms are coded 2 and reports 3.
        If ComponentTypeName(rfrmActual) = "Form" Then
            rlngObjType = 2   'fakeDatabaseWindowOBJECT_Form
        Else
            rlngObjType = 3   'fakeDatabaseWindowOBJECT_Report
        End If
    End Sub

    Private Sub CalculateObjectWidthAndHeightInTwips()
        ' Logic flow:
        ' Initialize width and height to the currently-displayed PIXEL width and height
        ' If ... object IS a form
        ' Get the window metrics in PIXELS.
        ' Thus, our metrics (in positive numbers) encompass the title bar and total form width.
        Dim infoWidth As Integer
        Dim infoHeight As Integer

        Dim rc As User32.RECT
        Dim hWnd As Integer
        Dim hWndPreview As Integer

        On Error GoTo L1

        ' Don't go without the Form or the Report
        If _accReport Is Nothing And _accForm Is Nothing Then Exit Sub

        ' Get the window handle
        If Not _accForm Is Nothing Then
            hWnd = _accForm.Hwnd
        Else
            hWnd = _accReport.Hwnd
        End If

        infoWidth = getWindowWidth()
        infoHeight = getWindowHeight()

        ' WindowWidth and WindowHeight are in twips; dividing by twips per pixel gives pixels. For
        ' example, 7200 twips at 15 twips per pixel gives 480. From here on, _width and _height
        ' hold pixel counts.
        infoWidth = infoWidth / VB6Compatible.Screen_TwipsPerPixelX()
        infoHeight = infoHeight / VB6Compatible.Screen_TwipsPerPixelY()

        ' NOW GET THE REAL WIDTH AND HEIGHT
        If _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm Then
            ' Adjust the total width of a form to reflect the extent of its borders
            If hWnd Then

                ' The window rectangle includes borders and title bar, so for forms it replaces
                ' the converted WindowWidth and WindowHeight whenever a handle exists.
                User32.GetWindowRect(CType(hWnd, IntPtr), rc)

                infoWidth = rc.Right - rc.Left
                infoHeight = rc.Bottom - rc.Top

            End If
        End If

        If _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acReport Then
            ' Use the preview window
            hWndPreview = CType(GetRptPreviewHwnd(CType(_accReport.Hwnd, IntPtr)), Integer)
            If hWndPreview Then

                User32.GetWindowRect(CType(hWndPreview, IntPtr), rc)

                infoWidth = rc.Right - rc.Left
                infoHeight = rc.Bottom - rc.Top
                hWnd = hWndPreview
            End If
        End If

        _height = infoHeight
        _width = infoWidth
L0:
        Exit Sub

L1:
        ErrorHandle(Err, Erl, "", "CalculateObjectWidthAndHeightInTwips", mcstrModuleName)
        Resume L0
        Resume
    End Sub

    ''' <summary>
    ''' rintTabIndex stays -1 when neither lookup works, and ControlAttributesXML then omits
    ''' TabIndex.
    ''' </summary>
    Private Sub GetControlIndexes(ByVal rctl As Object, ByRef rintTabIndex As Integer)
        rintTabIndex = -1

        Try
            rintTabIndex = rctl.Properties("TabIndex").Value
        Catch ex As Exception

        End Try

        If rintTabIndex = -1 Then
            Try
                rintTabIndex = rctl.TabIndex.Value
            Catch ex As Exception

            End Try
        End If

    End Sub

    Private Function GetLabelControlParentName(ByRef rctl As Object) As String

        On Error GoTo L0

        ' Only labels report a parent name. For an attached label this is the name of the labelled
        ' control, written as ParentControlName.
        If ObjectTypeName(rctl) = "Label" Then
            GetLabelControlParentName = rctl.Parent.Name
        End If

L0:

    End Function

    Private Function ComponentTypeName(ByRef robjComp As Object) As String
        ComponentTypeName = TypeName(robjComp)
        ' Forms map to "Form" and reports to "Report". Anything else only loses its "Class"
        ' suffix.
        If ObjectTypeNamePrefixIsForm(ComponentTypeName) Then
            Return "Form"
        ElseIf ObjectTypeNamePrefixIsReport(ComponentTypeName) Then
            Return "Report"
        Else
            If ComponentTypeName.EndsWith("Class") Then ComponentTypeName = ComponentTypeName.Substring(0, ComponentTypeName.Length - 5)
        End If
    End Function

    Private Function FormIsInDatasheetView(ByVal frm As Object) As Boolean
        Try
            FormIsInDatasheetView = (frm.CurrentView = Microsoft.Office.Interop.Access.AcCurrentView.acCurViewDatasheet)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub GetControlRectangleInTwips(ByRef rctl As Object, ByRef rlngLeft As Integer, ByRef rlngTop As Integer, ByRef rlngWidth As Integer, ByRef rlngHeight As Integer)
        ' Very similar to DoResizeFormInsideWidth portion of DoAutoshot in HgaTransUtil\modMain.bas

        Dim dblConstToMultiplyX As Double
        Dim dblConstToMultiplyY As Double
        Dim rfrm As Object
        Dim rectCtl As ObjectRectangle
        Dim blnFormIsInDatasheetView As Boolean

        If rctl Is Nothing Then Exit Sub
        'Get the form pointed by this control
        'If it is opened in Design View, we can work with it (although it can be hidden)
        rfrm = myForm(rctl)

        ' Fix 12687: Scope mode to form vs. control (may be different if in a subreport)
        Dim scaleModeForm As GlobalDefsAndVars.ScaleModeConstants = CType(ScaleMode(), GlobalDefsAndVars.ScaleModeConstants)

        ' ScaleMode() always returns 3, so the multipliers always come from the same Case branch.
        CalcScaleMultipliers(scaleModeForm, dblConstToMultiplyX, dblConstToMultiplyY)

        blnFormIsInDatasheetView = FormIsInDatasheetView(rfrm)
        Call GetObjectRectangle(rfrm, rctl, rectCtl, blnFormIsInDatasheetView)

        If Not blnFormIsInDatasheetView Then

            ' The left edge adds the section's X offset and then the record selector width. The
            ' top adds the section's Y offset and the section title height, so coordinates are
            ' measured from the form window's client area.
            rlngLeft = CType((rectCtl.Left / dblConstToMultiplyX + ControlSectionOffsetX(rctl)), Integer)
            ' Adjust the left edge offset by the width of the record selector.  This is needed
            ' when HGASvr uses window sizes based on the client area offset to avoid scrollbars

            rlngLeft = CType((rlngLeft + AccFormDimensionsObject.FormRecordSelectorWidth(rctl, False)), Integer)
            rlngTop = CType((rectCtl.Top / dblConstToMultiplyY + ControlSectionOffsetY(rctl) + ControlSectionTitleHeight(rctl)), Integer)
            rlngWidth = CType((rectCtl.Width / dblConstToMultiplyX), Integer)
            rlngHeight = CType((rectCtl.Height / dblConstToMultiplyY), Integer)
        Else
            ' In datasheet view the rectangle is the column header: the left is shifted by the
            ' datasheet record selector width. The height is only the datasheet title height,
            ' because the column rectangle has height 0.
            rlngLeft = CType((rectCtl.Left / dblConstToMultiplyX + AccFormDimensionsObject.DatasheetFormRecordSelectorWidth), Integer)
            rlngTop = CType((rectCtl.Top / dblConstToMultiplyY), Integer)
            rlngWidth = CType((rectCtl.Width / dblConstToMultiplyX), Integer)
            rlngHeight = CType((rectCtl.Height / dblConstToMultiplyY + AccFormDimensionsObject.DatasheetFormTitleHeight), Integer)
        End If
    End Sub

    Private Sub GetTabPageTabRectangleInTwips(ByVal vlngTabIdx As Integer, ByRef rctl As Object, ByRef rlngLeft As Integer, ByRef rlngTop As Integer, ByRef rlngWidth As Integer, ByRef rlngHeight As Integer)
        ' Calculates coordinates for the tab region on which you can click
        ' to bring the tabbed page to the top on screen.
        '
        ' Actually, the width of a tab depends on text width, font, and other properties,
        ' so we have to work around width, because it cannot be determined exactly.
        '
        ' implemented FUNDAMENTALLY in HgaTransUtil\modMain.bas

        ' Variables necessary for calculation
        Dim dblConstToMultiplyX As Double
        Dim dblConstToMultiplyY As Double
        Dim lngCtlLeft As Integer
        Dim lngCtlTop As Integer
        Dim lngCtlWidth As Integer
        Dim lngCtlHeight As Integer
        Dim lngTabPagesQty As Integer
        Dim lngTabsPerRow As Integer
        Dim lngTabIdxInRow As Integer
        Dim sglTabWidth As Single
        Dim rectCtl As ObjectRectangle

        ' Get X and Y multipliers according to ScaleMode
        ' The goal is to get result in TWips
        Dim scaleModeForm As GlobalDefsAndVars.ScaleModeConstants = CType(ScaleMode(), GlobalDefsAndVars.ScaleModeConstants)

        CalcScaleMultipliers(scaleModeForm, dblConstToMultiplyX, dblConstToMultiplyY)

        GetObjectRectangle(Nothing, rctl, Nothing, False)
        Call GetControlRectangleInTwips(rctl, lngCtlLeft, lngCtlTop, lngCtlWidth, lngCtlHeight)

        'Get pages count
        On Error Resume Next
        lngTabPagesQty = rctl.Pages.Count
        lngTabsPerRow = lngTabPagesQty
        sglTabWidth = rctl.TabFixedHeight
        If sglTabWidth = 0 Then
            ' When TabFixedHeight is 0, 284 is used as the tab strip height in twips.
            sglTabWidth = 284
        End If

        ' Calculate row of the current tab
        lngTabIdxInRow = ((lngTabPagesQty - 1) \ lngTabsPerRow) - (vlngTabIdx \ lngTabsPerRow)

        rectCtl.Left = lngCtlLeft
        rectCtl.Top = lngCtlTop
        rectCtl.Height = sglTabWidth / dblConstToMultiplyY
        ' A TabFixedWidth of 0 means variable-width tabs. In that case positions and widths are
        ' estimated from the captions by TabOffset and TabPageTabWidth.
        rectCtl.Width = rctl.TabFixedWidth / dblConstToMultiplyX

        If rectCtl.Width <> 0 Then
            ' Fixed width tabs
            rlngLeft = CType((TabIndexInRow(vlngTabIdx, lngTabsPerRow) * rectCtl.Width), Integer) + rectCtl.Left
        Else
            ' Variable width tabs
            rlngLeft = CType(TabOffset(vlngTabIdx, rctl, rectCtl.Width, dblConstToMultiplyX), Integer) + rectCtl.Left
        End If
        rlngTop = CType((lngTabIdxInRow * rectCtl.Height), Integer) + rectCtl.Top
        rlngWidth = CType(rectCtl.Width, Integer)
        If rlngWidth = 0 Then
            rlngWidth = CType(TabPageTabWidth(vlngTabIdx, rctl, rectCtl.Width, dblConstToMultiplyX), Integer)
        End If
        rlngHeight = CType(rectCtl.Height, Integer)
    End Sub

    ''' <summary>
    ''' The offset is the sum of the estimated widths of all earlier tabs. For example, earlier tabs
    ''' of 600 and 900 give tab 2 an offset of 1500. Tab 0 is always 0.
    ''' </summary>
    Private Function TabOffset(ByVal vlngTabIdx As Integer, ByRef rctlTab As Object, ByVal vsglWidth As Single, ByVal dblConstToMultiplyX As Double) As Double
        Dim lngLoopIdx As Integer
        Dim dblOffset As Double
        If vlngTabIdx = 0 Then
            Return 0
        End If

        dblOffset = 0

        For lngLoopIdx = 0 To rctlTab.Pages.Count - 1
            If vlngTabIdx = lngLoopIdx Then
                Exit For
            End If
            dblOffset = dblOffset + TabPageTabWidth(lngLoopIdx, rctlTab, vsglWidth, dblConstToMultiplyX)
        Next
        Return dblOffset
    End Function

    Private Function TabPageTabWidth(ByVal vlngTabIdx As Integer, ByRef rctlTab As Object, ByVal vsglWidth As Single, ByVal dblConstToMultiplyX As Double) As Double
        ' DOESN'T CONSIDER FONT !!!!  BAD ASSUMPTION unless the font family is monospaced.

        Dim intCurFontSize As Integer  'Currently-calculated font size
        Dim dblCurFontFactor As Double  'Multiplier due to boldness of the font
        Dim strText As String          'Caption text

        If vsglWidth > 0 Then
            ' If TabFixedWidth is set, then simply return it
            TabPageTabWidth = vsglWidth
            Exit Function
        End If

        ' NOTE: THIS IS SPECIFIC TO FONT "MS SANS SERIF", SIZE 8 w/normal weight, which is the VB designer default.
        ' Get text string of the tab.
        strText = rctlTab.Pages(vlngTabIdx).Caption
        If Len(strText) = 0 Then
            ' if no caption, use name instead
            strText = rctlTab.Pages(vlngTabIdx).Name
        End If

        ' Get tab text/caption font size and bold indication to help calculate its width
        intCurFontSize = rctlTab.FontSize
        dblCurFontFactor = 1
        If rctlTab.fontWeight >= 600 Then
            dblCurFontFactor = 1.1625
        End If
        dblCurFontFactor = dblCurFontFactor * intCurFontSize / 8
        ' Width in twips is estimated as 167 per caption character, times the font factor, times
        ' 0.75. For example, "General" at size 8 normal weight gives 167 * 7 * 1 * 0.75 = 876.75.
        ' At size 10 bold the factor is 1.1625 * 10 / 8 = 1.453125, which gives about 1274.
        TabPageTabWidth = ((167 * Len(strText)) * dblCurFontFactor) * 0.75
        TabPageTabWidth = TabPageTabWidth / dblConstToMultiplyX
    End Function

    Private Function getDatasheetColumn(ByRef robjComp As Object, ByVal vstrCtlName As String) As AccFormColumn
        On Error GoTo L0

        Dim rfrm As Object
        Dim rctl As Object
        Dim col As Collection
        Dim item As AccFormColumn
        Dim intIndex As Integer
        Dim intPos As Integer
        Dim intOffset As Integer
        Dim fPlaced As Boolean
        Dim rcfc As AccFormColumn

        rfrm = robjComp
        ' Columns are built only when CurrentView is 2. In every other view the function returns
        ' Nothing.
        If rfrm.currentview = 2 Then   ' fakeDatabaseWindowVIEW_DatasheetView

            col = New Collection
            For Each rctl In rfrm.Controls
                item = New AccFormColumn
                intIndex = item.Init(rctl)
                If intIndex = 0 Then
                    'Bug in MSAccess: it introduces a fake control even in hidden sections
                    If col.Count = 0 Then
                        col.Add(item, item.ControlName)
                    Else
                        ' Insert the control based on the ColumnOrder
                        intPos = 1
                        fPlaced = False
                        For Each rcfc In col
                            ' Items are inserted before the first entry with a larger Index, so
                            ' the collection is ordered by Index. Equal indexes keep their arrival
                            ' order.
                            If rcfc.Index > item.Index Then
                                col.Add(item, item.ControlName, intPos)
                                fPlaced = True
                                Exit For
                            End If
                            intPos = intPos + 1
                        Next
                        ' Still not placed, must be at the end of the collection
                        If Not fPlaced Then col.Add(item, item.ControlName)

                    End If
                End If
            Next

            intOffset = 0
            ' Each column's offset is the sum of the widths before it. For example, widths 1000,
            ' 1500 and 800 give offsets 0, 1000 and 2500.
            For Each rcfc In col
                rcfc.Offset = intOffset
                intOffset = rcfc.Width + intOffset
            Next

            ' Keys are control names, and VB Collection keys are case-insensitive. A duplicate key
            ' on Add, or a missing name here, raises and ends at L0 with Nothing.
            getDatasheetColumn = CType(col.Item(vstrCtlName), AccFormColumn)
        End If

L0:
        Exit Function

    End Function

    Private Sub GetObjectRectangle(ByRef robjComp As Object, ByRef robj As Object, ByRef rObjectRectangle As ObjectRectangle, ByVal vfFormIsInDatasheetView As Boolean)
        On Error GoTo L1
        Dim rdsc As AccFormColumn
        Dim r As Object
        Dim objCtl As Object

        ' Datasheet columns come from getDatasheetColumn. When it returns Nothing, reading
        ' rdsc.Offset raises, and the direct-member fallback at L0 is used instead.
        If vfFormIsInDatasheetView Then
            rdsc = getDatasheetColumn(robjComp, robj.Name)
            rObjectRectangle.Left = rdsc.Offset
            rObjectRectangle.Top = 0
            rObjectRectangle.Width = rdsc.Width
            rObjectRectangle.Height = 0
        Else
            r = robj
            rObjectRectangle.Left = r.Properties.Item("Left").Value
            rObjectRectangle.Top = r.Properties.Item("Top").Value
            rObjectRectangle.Width = r.Properties.Item("Width").Value
            rObjectRectangle.Height = r.Properties.Item("Height").Value
            r = Nothing
        End If
        Exit Sub

' Reached through Resume L0, which ends the first handler. Without that, the new On Error GoTo L2
' would not catch an error raised while still handling the first one.
L0:
        On Error GoTo L2
        objCtl = robj
        rObjectRectangle.Left = objCtl.Left
        rObjectRectangle.Top = objCtl.Top
        rObjectRectangle.Width = objCtl.Width
        rObjectRectangle.Height = objCtl.Height
        objCtl = Nothing
        Exit Sub

L1:
        Resume L0
L2:
        ' The reports can call this proc with robj=bo (caption section), initialized "" and generating an error
        rObjectRectangle.Left = -1
        rObjectRectangle.Top = -1
        rObjectRectangle.Width = -1
        rObjectRectangle.Height = -1
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Factors are twips per unit. For example, 1 point is 20 twips, 1 inch is 1440 and 1 cm is
    ''' 566.9, so 2 inches is 2880 twips. Character units use 120 horizontally and 240 vertically.
    ''' The callers divide by these factors.
    ''' </summary>
    Private Sub CalcScaleMultipliers(ByRef rScaleModeForm As GlobalDefsAndVars.ScaleModeConstants, ByRef rdblConstToMultiplyX As Double, ByRef rdblConstToMultiplyY As Double)

        Select Case rScaleModeForm
            Case GlobalDefsAndVars.ScaleModeConstants.vbUser
                rdblConstToMultiplyX = 1
                rdblConstToMultiplyY = 1
            Case GlobalDefsAndVars.ScaleModeConstants.vbTwips
                rdblConstToMultiplyX = 1
                rdblConstToMultiplyY = 1
            Case GlobalDefsAndVars.ScaleModeConstants.vbPoints
                rdblConstToMultiplyX = 20
                rdblConstToMultiplyY = 20
            Case GlobalDefsAndVars.ScaleModeConstants.vbPixels
                rdblConstToMultiplyX = VB6Compatible.Screen_TwipsPerPixelX
                rdblConstToMultiplyY = VB6Compatible.Screen_TwipsPerPixelY
            Case GlobalDefsAndVars.ScaleModeConstants.vbCharacters
                rdblConstToMultiplyX = 120
                rdblConstToMultiplyY = 240
            Case GlobalDefsAndVars.ScaleModeConstants.vbInches
                rdblConstToMultiplyX = 1440
                rdblConstToMultiplyY = 1440
            Case GlobalDefsAndVars.ScaleModeConstants.vbMillimeters
                rdblConstToMultiplyX = 56.69
                rdblConstToMultiplyY = 56.69
            Case GlobalDefsAndVars.ScaleModeConstants.vbCentimeters
                rdblConstToMultiplyX = 566.9
                rdblConstToMultiplyY = 566.9

        End Select

    End Sub

    Private Function ActivateComponent(ByRef robjComp As Object) As Integer

    End Function

    Friend Function GetComponentHwnd() As Integer
        ' Return the Windows handle of the form or of the report preview, otherwise return 0
        GetComponentHwnd = 0
        Try
            If Not _accForm Is Nothing Then
                GetComponentHwnd = _accForm.Hwnd
            ElseIf Not _accReport Is Nothing Then
                ' Reports return the preview child window, matching what
                ' CalculateObjectWidthAndHeightInTwips measures.
                GetComponentHwnd = CType(GetRptPreviewHwnd(CType(_accReport.Hwnd, IntPtr)), Integer)
            End If
        Catch ex As Exception

        End Try
    End Function

    Private Function FormMenusXML(ByRef rfrmActual As Object) As String
        On Error GoTo L1

        FormMenusXML = ""
L0:
        Exit Function
L1:
        ErrorHandle(Err, Erl, "", "FormMenusXML", mcstrModuleName)
        Resume L0
    End Function


    Private Sub GetToolbarButtonRectangleInTwips(ByVal vlngIdx As Integer, ByRef rctl As Object, ByRef rlngLeft As Integer, ByRef rlngTop As Integer, ByRef rlngWidth As Integer, ByRef rlngHeight As Integer)
        'Calculates coordinates of the vlngIdx-th button on its toolbar control
        ' implemented in HgaTransUtil\modMain.bas
    End Sub

    Private Function ToolbarButtonsCollectionGet(ByRef rctlTab As Object) As Object
        Return Nothing
    End Function

    Private Function ToolbarButtonsQtyGet(ByRef rctlTab As Object) As Integer
        Return 0
    End Function

    Private Function FieldsCollectionGet() As ControlsCollection
        ' File System Explorer has two object types - one is tables and the other is queries.
        ' In FileSystemExplorer, both tables and queries are treated as sub object type of form.
        ' The subobject (table or query) name is passed in the Name of AccObject, so this
        ' function gets the fields of tables and queries by that name.
        On Error GoTo L1
        Dim project As Object
        Dim tdef As Object
        Dim tbl As Object
        Dim fld As Object
        Dim adoxColumn As Object
        Dim strName As String
        Dim col As ControlsCollection
        Dim db As Object
        Dim cnn As Object
        Dim qdef As Object
        Dim i As Integer
        Dim intFieldsQty As Integer
        Dim field As AccField
        Dim strMsg As String
        Dim strObjName As String

        strName = _accObject.Name
        col = New ControlsCollection
        strObjName = _accObject.ObjectTypeName
        strMsg = "Processing field of " & LCase(strObjName) & " [" & strName & "]."

        cnn = Nothing
        ' MDB tables are read through DAO TableDefs, and ADP tables through an ADOX catalog on a
        ' cloned connection. The position index is passed only on the ADOX path.
        If _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acTable Then
            If CurrentApplication.CurrentProject.ProjectType = Microsoft.Office.Interop.Access.AcProjectType.acMDB Then
                db = CurrentApplication2.CurrentDb
                tdef = db.tabledefs(_accObject.Name)    'tdef is pointing to table

                i = 1
                intFieldsQty = tdef.Fields.Count
                For Each fld In tdef.Fields
                    field = New AccField    'field is pointing to an object of type AccField
                    field.init(strName, fld)
                    col.Add(field)
                    i = i + 1
                Next
            Else
                cnn = CloneADPConnection(CurrentApplication)
                project = CreateObject("ADOX.Catalog")
                project.ActiveConnection = cnn
                i = 1
                tbl = project.Tables(strName)
                intFieldsQty = tbl.Columns.Count
                For Each adoxColumn In tbl.Columns
                    field = New AccField
                    field.init(strName, adoxColumn, i)
                    col.Add(field)
                    i = i + 1
                Next
                'restore this property for other uses.
                project.ActiveConnection = Nothing
                project = Nothing
            End If
        ElseIf _accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acQuery Then
            ' Only MDB queries are read, so ADP queries yield an empty collection.
            If CurrentApplication.CurrentProject.ProjectType = Microsoft.Office.Interop.Access.AcProjectType.acMDB Then
                db = CurrentApplication2.CurrentDb
                qdef = db.QueryDefs(strName)
                i = 1
                intFieldsQty = qdef.Fields.Count
                For Each fld In qdef.Fields
                    field = New AccField
                    field.init(strName, fld)
                    col.Add(field)
                    i = i + 1
                Next
            End If
        End If
L0:
        ' Runs on both the normal and the error paths. cnn is Nothing unless the ADP table path
        ' was taken.
        CloseADPConnection(cnn)
        db = Nothing
        FieldsCollectionGet = col
        Exit Function

L1:
        ErrorHandle(Err, Erl, "", "ContainedFieldsCollectionGet", mcstrModuleName)
        Resume L0
        Resume

    End Function

    Public Function GetOnClickActionDescription(ByVal rctl As Object) As String
        Dim fieldDescription As String = String.Empty

        Return fieldDescription
    End Function

    Friend ReadOnly Property UseNormalView As Boolean
        Get
            On Error Resume Next
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This leaves _accObject as Nothing, so members that read _accObject.ObjectType raise on an
    ''' instance built this way.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Order matters: _accObject must be set before FindActualForm or FindActualReport, and
    ''' CalculateObjectWidthAndHeightInTwips reads the form or report they return. It must therefore
    ''' run last.
    ''' </summary>
    Friend Sub New(ByVal accObject As AccObject, Optional ByVal hidden As Boolean = False)
        _accObject = accObject
        If accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm Then
            _accForm = FindActualForm(accObject, hidden)
        ElseIf accObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acReport Then
            _accReport = FindActualReport(accObject, hidden)
        End If
        CalculateObjectWidthAndHeightInTwips()
    End Sub

    Friend Function GetComponentDescription() As String
        GetComponentDescription = String.Empty
        Try
            Dim CurrentApp As Microsoft.Office.Interop.Access.Application
            CurrentApp = CurrentApplication

            If CurrentApp.CurrentProject.ProjectType = Microsoft.Office.Interop.Access.AcProjectType.acMDB Then

                ' Get the object using DAO interface
                Dim db As Object = CurrentApplication2.CurrentDb

                Select Case _accObject.ObjectType
                    Case Microsoft.Office.Interop.Access.AcObjectType.acForm
                        GetComponentDescription = db.Containers("Forms").Documents(_accObject.Name).Properties("Description").Value
                    Case Microsoft.Office.Interop.Access.AcObjectType.acReport
                        GetComponentDescription = db.Containers("Reports").Documents(_accObject.Name).Properties("Description").Value
                    Case Microsoft.Office.Interop.Access.AcObjectType.acMacro
                        GetComponentDescription = db.Containers("Scripts").Documents(_accObject.Name).Properties("Description").Value
                    ' DAO keeps both tables and queries in the "Tables" container. A missing
                    ' Description property raises, and the Catch returns empty.
                    Case Microsoft.Office.Interop.Access.AcObjectType.acQuery, Microsoft.Office.Interop.Access.AcObjectType.acTable
                        GetComponentDescription = CType(db.Containers("Tables").Documents(_accObject.Name).Properties("Description").Value, String)
                End Select
            ElseIf CurrentApp.CurrentProject.ProjectType = Microsoft.Office.Interop.Access.AcProjectType.acADP Then

                ' Get the object through the CurrentProject collections
                Select Case _accObject.ObjectType
                    Case Microsoft.Office.Interop.Access.AcObjectType.acForm
                        GetComponentDescription = CType(CurrentApp.CurrentProject.AllForms(_accObject.Name).Properties("Description").Value, String)
                    Case Microsoft.Office.Interop.Access.AcObjectType.acReport
                        GetComponentDescription = CType(CurrentApp.CurrentProject.AllReports(_accObject.Name).Properties("Description").Value, String)
                    Case Microsoft.Office.Interop.Access.AcObjectType.acMacro
                        GetComponentDescription = CType(CurrentApp.CurrentProject.AllMacros(_accObject.Name).Properties("Description").Value, String)
                    Case Microsoft.Office.Interop.Access.AcObjectType.acQuery  ' File System Explorer shows views as queries
                        GetComponentDescription = GetADPViewDescription(_accObject.Name)
                    Case Microsoft.Office.Interop.Access.AcObjectType.acTable
                        GetComponentDescription = GetADPTableDescription(_accObject.Name)
                End Select
            End If
            CurrentApp = Nothing
        Catch ex As Exception

        End Try
    End Function

#End Region

    Private Function GetNavigationSubform(ByVal navControl As Microsoft.Office.Interop.Access.Control) As Microsoft.Office.Interop.Access.Control
        Dim subformcontrol As Microsoft.Office.Interop.Access.Control = Nothing

        Try
            If Not _accForm Is Nothing And TypeName(navControl).StartsWith("NavigationControl") Then
                ' The navigation control's Subform property holds a control name, which is looked
                ' up on the same form.
                subformcontrol = _accForm.Controls.Item(navControl.Subform)
            End If
        Catch ex As Exception

        End Try
        Return subformcontrol
    End Function

    Friend Sub CreateXMLFragmentForControl(ByRef xmlTextWriter As System.Xml.XmlTextWriter, ByVal intLevel As Integer, ByVal theControl As Object)
        ' Writes the XML element of a control, with its attributes and its child controls

        Dim lngTabs As Integer           'Number of tab-pages in a tab control
        Dim lngTabIdx As Integer         'Tab index in the loop analyzing tab controls' tab pages
        Dim lngToolbarQty As Integer     'Number of toolbar buttons in a toolbar control
        Dim lngToolbarIdx As Integer     'Toolbar button index in the loop analyzing toolbar buttons

        Dim colCtlNavigationButtons As Collection = Nothing 'Collection of child controls
        Dim objCtlNavigationButton As Object
        Dim objTabPageX As Object = Nothing
        Dim objTabPageCol As Object = Nothing 'Pointer to the collection of the page object
        Dim objTabPageCtl As Object
        Dim sngTabPageCtlLeft As Single
        Dim objToolbarButton As Object
        Dim strToolbarButtonCaption As String

        Dim lngTabPageLeft As Integer 'Left side of the control
        Dim lngTabPageTop As Integer  'Top of the control
        Dim lngTabPageWidth As Integer 'Width of the control
        Dim lngTabPageHigh As Integer 'Height, too
        Dim strTabPageTabAreaDescription As String = String.Empty 'Text of a tab page's tab area
        Dim lngTabPageLeftMax As Integer 'LeftX of a tab page's tab area

        Dim strName As String = String.Empty          'Name of the object or tab region.
        Dim strType As String = String.Empty          'Type of the form or report
        Dim strClass As String = String.Empty         'Control class name of the object
        Dim strOriginalUserControlTypeName As String = String.Empty
        Dim strTabPageClass As String = String.Empty  'Class name of a tab page
        Dim strDescription As String = String.Empty   'Seed text of the control
        Dim strText As String = String.Empty          'Caption of the control
        Dim strLabelControlParentName As String = String.Empty
        Dim strSectionName As String = String.Empty

        Dim lngControlIdx As Integer         'The tab order of the control
        Dim lngTabPageLeft2 As Integer       'Left coordinate of the tab
        Dim lngTabPageTop2 As Integer        'Top coordinate of the tab
        Dim lngTabPageWidth2 As Integer      'Width of the tab
        Dim lngTabPageHeight2 As Integer     'Height of the tab
        Dim strTabPageCoords As String = String.Empty 'String containing the tab coordinates
        Dim lngControlHelpContextId As Integer

        Dim objSubform As Object
        Dim sngSubformLeft2 As Integer       'Left coordinate of the subform
        Dim sngSubformTop2 As Integer        'Top coordinate of the subform
        Dim sngSubformWidth2 As Integer      'Width of the subform
        Dim sngSubformHeight2 As Integer     'Height of the subform

        ' With Resume Next, a failing step leaves its variables at their defaults and writing
        ' continues, so one bad property does not stop the document. The early Exit Sub below must
        ' stay before WriteStartElement, or the element nesting would be unbalanced.
        On Error Resume Next

        strName = ControlNameGet(theControl)
        ' Levels are 1-based for controls passed in with 0. Children receive the already
        ' incremented value and add one more. Tab pages are written at intLevel + 1, and controls
        ' on a page get intLevel + 2. For example: tab control 1, page 2, control on the page 3.
        intLevel = intLevel + 1

        strText = ControlCaptionGet(theControl)

        strType = ObjectTypeName()

        strClass = ObjectTypeName(theControl)

        If strClass.EndsWith("Class") Then
            strClass = strClass.Substring(0, strClass.Length - 5)
        End If

        ' Taken before the SSTab rename below, so OriginalClassName keeps the type name before any
        ' remapping.
        strOriginalUserControlTypeName = ObjectTypeName(theControl)

        strDescription = ControlSeedTextGet(theControl)

        ' Classes ending in "Field" (table and query fields) skip geometry, tab index, section,
        ' label parent and help ID. Location and Size are written as "0, 0", and TabIndex as 0.
        If Not strClass.EndsWith("Field") Then
            If strText = "-" And (strClass.ToLower = "menu" Or strClass.ToLower = "mainmenu") Then
                Exit Sub
            End If

            Call GetControlIndexes(theControl, lngControlIdx)
            Call GetControlRectangleInTwips(theControl, lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh)
            strSectionName = ControlSectionName(theControl)

            strLabelControlParentName = GetLabelControlParentName(theControl)
            lngControlHelpContextId = GetControlHelpContextId(theControl)
            If strClass = "SSTab" Then
                strClass = "TabControl"
            End If
        End If

        xmlTextWriter.WriteStartElement(strClass)

        ControlAttributesXML(xmlTextWriter, intLevel, strName, strText, _
        lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh, _
        lngControlIdx, strDescription, "", strSectionName, strLabelControlParentName, strOriginalUserControlTypeName, -1, lngControlHelpContextId, -1)

        ' Determine the object's details and add information into XML file based
        ' on the type of object
        Select Case strClass
            Case "NavigationControl"
                ' The navigation form automatically positions the navigation tabs at the sides
                ' or bottom, and the back end ("Subform") is positioned "tight" within the
                ' available client area.  The height of the subform is written so that the
                ' size of the window can be determined from it.
                objSubform = GetNavigationSubform(CType(theControl, Microsoft.Office.Interop.Access.Control))

                If Not objSubform Is Nothing Then
                    Call GetControlRectangleInTwips(objSubform, sngSubformLeft2, sngSubformTop2, sngSubformWidth2, sngSubformHeight2)
                    ' XmlTextWriter only accepts attributes before any child content. This
                    ' attribute must therefore stay ahead of the "Controls" element opened below.
                    xmlTextWriter.WriteAttributeString("NavigationSubformHeight", CStr(sngSubformHeight2))
                End If

                colCtlNavigationButtons = NavigationButtonsCollectionGet(CType(theControl, Microsoft.Office.Interop.Access.Control)).Items

                If Not colCtlNavigationButtons Is Nothing Then
                    If colCtlNavigationButtons.Count > 0 Then
                        xmlTextWriter.WriteStartElement("Controls")
                        For Each objCtlNavigationButton In colCtlNavigationButtons
                            CreateXMLFragmentForControl(xmlTextWriter, intLevel, objCtlNavigationButton)
                        Next
                        xmlTextWriter.WriteEndElement()
                    End If
                End If

            Case "Subform", "Subreport", "GroupBox", "Frame", "OptionGroup", "PictureBox", "Panel", "DataGridView", "FormView", "TableLayoutPanel"

                colCtlNavigationButtons = ControlsCollectionGet(CType(theControl, Microsoft.Office.Interop.Access.Control)).Items

                If Not colCtlNavigationButtons Is Nothing Then
                    If colCtlNavigationButtons.Count > 0 Then
                        xmlTextWriter.WriteStartElement("Controls")
                        For Each objCtlNavigationButton In colCtlNavigationButtons
                            CreateXMLFragmentForControl(xmlTextWriter, intLevel, objCtlNavigationButton)
                        Next
                        xmlTextWriter.WriteEndElement()
                    End If
                End If

            Case "TabControl"
                lngTabs = TabControlPagesQtyGet(theControl)

                If lngTabs > 0 Then
                    xmlTextWriter.WriteStartElement("Controls")

                    ' Analyze every tab page and write its name/handle for
                    ' surveying tabs.

                    ' Place the tabs end to end now.
                    lngTabPageLeftMax = -1
                    For lngTabIdx = 0 To lngTabs - 1
                        If lngTabIdx = 0 Then
                            ' Get the STT value only ONE time!
                            strText = ControlCaptionGet(theControl)
                        End If
                        ' Each page is activated before it is read so that it is the page shown.
                        ' In non-design views a hidden page returns Nothing.
                        objTabPageX = TabPageActivate(theControl, lngTabIdx)
                        If objTabPageX Is Nothing Then Continue For

                        strTabPageTabAreaDescription = TabPageCaptionGet(theControl, lngTabIdx, False)

                        objTabPageCol = TabPageControlsCollectionGet(theControl, lngTabIdx).Items
                        strTabPageClass = TypeName(objTabPageX)
                        ' Removing class from class name
                        If strTabPageClass.EndsWith("Class") Then strTabPageClass = strTabPageClass.Substring(0, strTabPageClass.Length - 5)
                        ' Access names a tab page "Page"; the capture and the XML readers look for "TabPage".
                        If strTabPageClass = "Page" Then strTabPageClass = "TabPage"

                        ' Set the left margin to the given left.
                        Call GetControlRectangleInTwips(theControl, lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh)

                        ' Make tab strip flat -- if the first tab then establish new size
                        If lngTabPageLeftMax = -1 Then

                            ' Captured only on the first page, from the tab control's own
                            ' rectangle. This must be read before the call below reuses the same
                            ' variables for the page rectangle.
                            lngTabPageLeftMax = lngTabPageLeft

                        End If

                        ' This overwrites the tab control rectangle read above with the page's own
                        ' rectangle. That rectangle is the one written as the page's Location and
                        ' Size.
                        Call GetControlRectangleInTwips(objTabPageX, lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh)

                        ' Get various bits of information
                        Call GetControlIndexes(objTabPageX, lngControlIdx)
                        strDescription = ControlSeedTextGet(objTabPageX)

                        ' ****** Get information for the new tab

                        Call GetTabPageTabRectangleInTwips(lngTabIdx, _
                            theControl, _
                            lngTabPageLeft2, lngTabPageTop2, lngTabPageWidth2, lngTabPageHeight2)

                        ' The computed tab left is replaced by a running total, so tabs sit end to
                        ' end from the tab control's left. For example, with the control at 500
                        ' and tab widths 900 and 1200, the tabs start at 500 and 1400, and the
                        ' next would start at 2600.
                        lngTabPageLeft2 = lngTabPageLeftMax                    ' Use the flat measurements to put the tabs in a row
                        lngTabPageLeftMax = lngTabPageLeftMax + lngTabPageWidth2

                        ' Written without spaces ("left,top,width,height"), unlike Location and
                        ' Size, which use ", ".
                        strTabPageCoords = CStr(lngTabPageLeft2) & "," & CStr(lngTabPageTop2) & "," & CStr(lngTabPageWidth2) & "," & CStr(lngTabPageHeight2)

                        strSectionName = ControlSectionName(theControl)

                        lngControlHelpContextId = GetControlHelpContextId(theControl)

                        ' Write out the TabPage
                        xmlTextWriter.WriteStartElement(strTabPageClass)

                        ' The tab position is based on the Left/Top coordinates of the tab.  The name input is used
                        '   *only* to ensure the XML file is valid and uniquely keyed for storage.
                        ControlAttributesXML(xmlTextWriter, intLevel + 1, ControlNameGet(theControl) & "_" & CStr(lngTabIdx), strTabPageTabAreaDescription, _
                            lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh, _
                            lngControlIdx, strDescription, strTabPageCoords, strSectionName, "", strTabPageClass, lngTabIdx, lngControlHelpContextId, -1)

                        If Not objTabPageCol Is Nothing Then
                            If objTabPageCol.Count > 0 Then

                                xmlTextWriter.WriteStartElement("Controls")

                                For Each objTabPageCtl In objTabPageCol
                                    If HasProperty(objTabPageCtl, "Left") Then
                                        sngTabPageCtlLeft = objTabPageCtl.Properties("Left").Value
                                        If sngTabPageCtlLeft >= 0 Then 'Note: If left is < 0, the control is not shown
                                            CreateXMLFragmentForControl(xmlTextWriter, intLevel + 1, objTabPageCtl)
                                        End If
                                    End If

                                Next
                                xmlTextWriter.WriteEndElement()
                            End If
                        End If
                        xmlTextWriter.WriteEndElement()

                    Next
                    xmlTextWriter.WriteEndElement()

                    ' Return focus to page 0
                    TabPageActivate(theControl, 0)
                End If

            Case "Toolbar"
                lngToolbarQty = ToolbarButtonsQtyGet(theControl)
                If lngToolbarQty > 0 Then
                    xmlTextWriter.WriteStartElement("Controls")

                    For lngToolbarIdx = 1 To lngToolbarQty
                        If lngToolbarIdx = 1 Then
                            ' Get the STT value only ONE time!
                            strText = ControlCaptionGet(theControl)
                        End If

                        objToolbarButton = theControl.ControlObject.Buttons(lngToolbarIdx)

                        strToolbarButtonCaption = CType(PropertyValue(objToolbarButton, "Caption"), String)

                        strDescription = ControlSeedTextGet(objToolbarButton)

                        strSectionName = ControlSectionName(theControl)

                        Call GetToolbarButtonRectangleInTwips(lngToolbarIdx, theControl, lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh)
                        strName = ControlNameGet(theControl) & "_" & CStr(lngToolbarIdx)

                        xmlTextWriter.WriteStartElement("ToolbarButton")
                        ControlAttributesXML(xmlTextWriter, intLevel + 1, strName, strToolbarButtonCaption, _
                            lngTabPageLeft, lngTabPageTop, lngTabPageWidth, lngTabPageHigh, _
                            -1, strDescription, "", strSectionName, "", "", -1, -1, lngToolbarIdx)
                        xmlTextWriter.WriteEndElement()
                    Next
                End If
        End Select

        xmlTextWriter.WriteEndElement()  ' Write end control element

    End Sub

    Private Sub ControlAttributesXML(ByRef xmlTextWriter As System.Xml.XmlTextWriter _
                                     , ByVal vintLevel As Integer _
                                     , ByVal vstrControlName As String _
                                     , ByVal vstrControlCaption As String _
                                     , ByVal vintLeft As Integer _
                                     , ByVal vintTop As Integer _
                                     , ByVal vintWidth As Integer _
                                     , ByVal vintHeight As Integer _
                                     , ByVal vintTabIndex As Integer _
                                     , ByVal vstrDescription As String _
                                     , ByVal vstrTabPageTabArea As String _
                                     , ByVal vstrSectionName As String _
                                     , ByVal vstrParentControlName As String _
                                     , ByVal vstrOriginalControlTypeName As String _
                                     , ByVal vintTabPageIndex As Integer _
                                     , ByVal vintControlHelpContextId As Integer _
                                     , ByVal vintIndex As Integer)
        ' Inputs:
        '   vstrControlCaption - _must_ be the original Access caption or name for an object
        '     Any trimming, sanitizing, untabbing, vertical bar removal etc. must be done before the call to the XML writer

        With xmlTextWriter
            ' Name is written as is. Text and Caption both carry the caption after
            ' ReplaceSpecialChars.
            .WriteAttributeString("Name", vstrControlName)
            .WriteAttributeString("Text", ProcessSpecialChars.ReplaceSpecialChars(vstrControlCaption))
            .WriteAttributeString("Caption", ProcessSpecialChars.ReplaceSpecialChars(vstrControlCaption))

            .WriteAttributeString("Location", CStr(vintLeft) & ", " & CStr(vintTop))
            .WriteAttributeString("Size", CStr(vintWidth) & ", " & CStr(vintHeight))

            ' Write out the TabPage tab area
            If Len(vstrTabPageTabArea) > 0 Then .WriteAttributeString("TabPageTab", vstrTabPageTabArea)

            If vintTabIndex > -1 Then .WriteAttributeString("TabIndex", CStr(vintTabIndex))
            If Len(vstrDescription) > 0 Then .WriteAttributeString("Description", ProcessSpecialChars.ReplaceSpecialChars(vstrDescription))
            If Len(vstrSectionName) > 0 Then .WriteAttributeString("SectionName", vstrSectionName)
            If Len(vstrParentControlName) > 0 Then .WriteAttributeString("ParentControlName", vstrParentControlName)
            If Len(vstrOriginalControlTypeName) > 0 Then .WriteAttributeString("OriginalClassName", vstrOriginalControlTypeName)
            ' Level is written only when above 0, and HelpContextId only when above 0. TabIndex,
            ' TabPageIndex and Index are omitted when -1.
            If vintLevel > 0 Then .WriteAttributeString("Level", CStr(vintLevel))
            If vintTabPageIndex > -1 Then .WriteAttributeString("TabPageIndex", CStr(vintTabPageIndex))
            If vintControlHelpContextId > 0 Then .WriteAttributeString("HelpContextId", CStr(vintControlHelpContextId))
            If vintIndex > -1 Then .WriteAttributeString("Index", CStr(vintIndex))
        End With
    End Sub

    Friend Sub ObjectSetFocus()
        ' Set the 'focus' back to the form or report
        Try
            If Me.AccObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acForm Then
                _accForm.SetFocus()
            ElseIf Me.AccObject.ObjectType = Microsoft.Office.Interop.Access.AcObjectType.acReport Then
                User32.SetFocus(CType(_accReport.Hwnd, IntPtr))
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
