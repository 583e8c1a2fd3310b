Option Compare Text

''' <summary>
''' One toggle of the View menu (grid, ruler, toolbox ...): Up puts it up (off) if it is down and
''' RestoreState puts back the state it had when Init saw it.
''' </summary>
Friend Class AccCmdBarControl
    ' CommandBarButton.State: msoButtonDown = -1, msoButtonUp = 0
    Private Const msoButtonDown As Integer = -1
    Private mctl As Object
    Private mlngKind As GlobalDefsAndVars.AccCommandBarControls
    Private mintState As Integer

    Public Sub Init(ByRef rctl As Object, ByVal vlngIdx As GlobalDefsAndVars.AccCommandBarControls)
        mctl = rctl
        mlngKind = vlngIdx
        mintState = CInt(rctl.State)
    End Sub

    Public ReadOnly Property Kind() As GlobalDefsAndVars.AccCommandBarControls
        Get
            Return mlngKind
        End Get
    End Property

    Public Sub Up()
        If Not mctl Is Nothing AndAlso CInt(mctl.State) = msoButtonDown Then mctl.Execute()
    End Sub

    Public Sub RestoreState()
        If Not mctl Is Nothing AndAlso CInt(mctl.State) <> mintState Then mctl.Execute()
    End Sub

    Public Sub Terminate()
        mctl = Nothing
    End Sub
End Class
