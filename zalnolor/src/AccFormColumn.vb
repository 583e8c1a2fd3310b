' Records a form control's name, column width and column order. Init returns 0 on success, or
' -2147222007 if reading any value fails, and the fields after the failing one are left unset.
Option Compare Text

Friend Class AccFormColumn
    Public ControlName As String
    Public Index As Integer
    Public Width As Integer
    Public Offset As Integer

    Public Function Init(ByRef rctl As Object) As Integer
        On Error GoTo L1
        ControlName = rctl.Name
        Width = rctl.ColumnWidth
        Index = rctl.ColumnOrder
        Init = 0
L0:
        Exit Function
L1:
        Init = -2147222007
        Resume L0
    End Function
End Class
