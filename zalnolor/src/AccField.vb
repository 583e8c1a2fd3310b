' Holds the table name, field name, description, ordinal position and type name of one field,
' filled in by one of two init overloads. The two-argument form reads Description and
' OrdinalPosition from the field's Properties collection. The three-argument form takes the
' position from the caller and the description from GetADPFieldDescription. Caption and
' StatusBarText return Name and Description.
Option Compare Text

Friend Class AccField

    Const mcstrModuleName = "AccField"

    Public TableName As String
    Public Name As String
    Public Description As String
    Public TabIndex As Integer
    Public FieldTypeName As String

    Public Sub init(vstrTblName As String, robjFld As Object)
        ' An error at any step exits quietly and leaves the remaining fields at their earlier
        ' values.
        On Error GoTo L1

        TableName = vstrTblName
        Name = robjFld.Name
        Description = getProperty(robjFld, "Description")
        TabIndex = getProperty(robjFld, "OrdinalPosition")
        FieldTypeName = TypeName(robjFld)
L0:
        Exit Sub
L1:
        Resume L0
    End Sub

    Public Sub init(vstrTblName As String, robjFld As Object, vindex As Short)
        On Error GoTo L1

        TableName = vstrTblName
        Name = robjFld.Name
        Description = GetADPFieldDescription(vstrTblName, Name)
        TabIndex = vindex
        FieldTypeName = TypeName(robjFld)
L0:
        Exit Sub
L1:
        Resume L0
    End Sub

    Private Function getProperty(robj As Object, vstrPrpName As String) As String
        getProperty = String.Empty
        Try
            ' A missing property returns an empty string instead of raising an error.
            getProperty = robj.Properties(vstrPrpName).Value
        Catch ex As Exception
            getProperty = String.Empty
        End Try
    End Function

    Public ReadOnly Property Caption() As String
        Get
            Caption = Name
        End Get
    End Property

    Public ReadOnly Property StatusBarText() As String
        Get
            StatusBarText = Description
        End Get
    End Property
End Class
