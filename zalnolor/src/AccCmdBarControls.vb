' Keeps AccCmdBarControl wrappers for selected entries under one menu of the host application's
' "Menu bar" command bar, and drives them as a group. Init rebuilds the set and keys each wrapper
' by its kind. Up and RestoreState then pass the call to the wrappers, with Up skipping the
' header/footer kinds. Terminate releases the wrappers once. Init has to run before the other
' methods, because they iterate the collection that Init fills.
Option Compare Text
Imports Microsoft.Office.Core

Public Class AccCmdBarControls
    Const mcstrModuleName = "clsAccCmdBarControls"
    ''' <summary>
    ''' Wrappers keyed by the text form of their kind value. Init replaces the collection and
    ''' Terminate sets it to Nothing.
    ''' </summary>
    Private mcolControls As New Collection
    ''' <summary>
    ''' Set by Terminate so that a repeated call does nothing. Only an Init that finishes without
    ''' error clears it again.
    ''' </summary>
    Private mfTerminated As Boolean


    Private Sub AddCtl(ByRef rctl As Object, vlngIdx As GlobalDefsAndVars.AccCommandBarControls)
        On Error GoTo L0
        Dim lobj As New AccCmdBarControl
        lobj.Init(rctl, vlngIdx)
        ' The key is the kind's numeric value as text, so a kind whose value is 5 gets the key
        ' "5". Adding a second control of the same kind raises a duplicate-key error that jumps to
        ' L0, so the first control found is kept.
        mcolControls.Add(lobj, CStr(vlngIdx))
L0:
    End Sub

    ''' <summary>
    ''' Callers pass the kind value as a string to match the key used by AddCtl. A missing key
    ''' raises an error, and Resume Next skips the assignment, so the result stays False.
    ''' </summary>
    Public Function ControlDefined(vstrId As String) As Boolean
        On Error Resume Next
        ControlDefined = Not (mcolControls(vstrId) Is Nothing)
    End Function

    Public Sub Init(ByRef robjApp As Object)
        On Error GoTo L1
        Dim larbr As CommandBar
        Dim lctlMb As CommandBarControl
        Dim lctlMnu As CommandBarControl

        ' Starting from an empty collection lets Init run again without piling up duplicate
        ' wrappers.
        mcolControls = New Collection
        larbr = robjApp.CommandBars("Menu bar")

        ' Takes the first top-level menu whose Id is 30004. If none matches, lctlMb stays Nothing
        ' and the set stays empty.
        For Each lctlMnu In larbr.Controls
            If lctlMnu.Id = 30004 Then
                lctlMb = lctlMnu
                Exit For
            End If
        Next
        If Not lctlMb Is Nothing Then

            ' object is found - for example View menu:
            For Each lctlMnu In lctlMb.Controls
                ' Each kind is compared directly with the control's Id, so every enum member's
                ' value is the Id of the menu entry it wraps. Entries with any other Id are
                ' ignored.
                Select Case lctlMnu.Id
                    Case GlobalDefsAndVars.AccCommandBarControls.GRID
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.GRID)
                    Case GlobalDefsAndVars.AccCommandBarControls.RULER
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.RULER)
                    Case GlobalDefsAndVars.AccCommandBarControls.TOOLBOX
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.TOOLBOX)
                    Case GlobalDefsAndVars.AccCommandBarControls.FIELD_LIST_WINDOW
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.FIELD_LIST_WINDOW)
                    Case GlobalDefsAndVars.AccCommandBarControls.PAGE_HEADER_FOOTER
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.PAGE_HEADER_FOOTER)
                    Case GlobalDefsAndVars.AccCommandBarControls.FORM_HEADER_FOOTER
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.FORM_HEADER_FOOTER)
                    Case GlobalDefsAndVars.AccCommandBarControls.REPORT_HEADER_FOOTER
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.REPORT_HEADER_FOOTER)
                    Case GlobalDefsAndVars.AccCommandBarControls.PROPERTIES_WINDOW
                        AddCtl(lctlMnu, GlobalDefsAndVars.AccCommandBarControls.PROPERTIES_WINDOW)
                End Select
            Next
        End If
        mfTerminated = False
L0:
        Exit Sub
L1:
        ' Any failure, such as a missing "Menu bar", is reported and Init ends early. Wrappers
        ' added before the error remain, and mfTerminated keeps its earlier value.
        ErrorHandle(Err, Erl(), , "Init", mcstrModuleName)
        Resume L0
    End Sub

    Public Sub Terminate()
        Dim lobj As AccCmdBarControl
        On Error Resume Next

        If Not mfTerminated Then
            For Each lobj In mcolControls
                lobj.Terminate()
            Next
            mcolControls = Nothing
            mfTerminated = True
        End If
    End Sub

    Public Sub Up()
        Dim lctl As AccCmdBarControl

        If mcolControls.Count = 0 Then
            Exit Sub
        End If

        For Each lctl In mcolControls
            'Don't disable header/footer
            Select Case lctl.Kind
                ' These empty Case branches make the three header/footer kinds do nothing here.
                ' Every other kind gets Up.
                Case GlobalDefsAndVars.AccCommandBarControls.PAGE_HEADER_FOOTER
                Case GlobalDefsAndVars.AccCommandBarControls.FORM_HEADER_FOOTER
                Case GlobalDefsAndVars.AccCommandBarControls.REPORT_HEADER_FOOTER
                Case Else
                    lctl.Up()
            End Select
        Next
    End Sub

    Public Sub RestoreState()
        Dim lctl As AccCmdBarControl

        If mcolControls.Count = 0 Then
            Exit Sub
        End If

        For Each lctl In mcolControls
            ' Unlike Up, this restores every wrapper, the header/footer kinds included.
            lctl.RestoreState()
        Next
    End Sub

End Class
