' Holds descriptive data for one Access database object: its type, name, default view, caption,
' module flag and skip flag. It also exposes XML-escaped and normalized forms of the name and
' caption, computed on every read.
Option Compare Text

Imports Microsoft.Office.Interop

Class AccObject
    Private _objectType As Microsoft.Office.Interop.Access.AcObjectType
    Private _name As String = String.Empty
    Private _defaultView As Integer = 0
    Private _caption As String = String.Empty
    Private _skipped As Boolean = False
    Private _hasModule As Boolean = False

    Friend Property ObjectType() As Microsoft.Office.Interop.Access.AcObjectType
        Get
            Return _objectType
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Access.AcObjectType)
            _objectType = Value
        End Set
    End Property

    Friend ReadOnly Property ObjectTypeName() As String
        Get
            ' Drops the first two characters of the enum member name, so acForm becomes "Form".
            Return _objectType.ToString.Substring(2)
        End Get
    End Property

    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Friend ReadOnly Property Name4Xml() As String
        Get
            ' Escapes the name on each read; nothing is cached.
            Return ProcessSpecialChars.ReplaceSpecialChars(Name)
        End Get
    End Property

    Friend ReadOnly Property NameNormalized() As String
        Get
            Return zalnolorUtils.NormalizeText(Name)
        End Get
    End Property
    Friend Property HasModule() As Boolean
        Get
            Return _hasModule
        End Get
        Set(ByVal Value As Boolean)
            _hasModule = Value
        End Set

    End Property

    Friend Property DefaultView() As Integer
        Get
            Return _defaultView
        End Get
        Set(ByVal Value As Integer)
            _defaultView = Value
        End Set
    End Property

    Friend Property Caption() As String
        Get
            ' VB string equality treats Nothing as empty, so a caption that is unset, empty or
            ' Nothing falls back to Name. Caption4XML and CaptionNormalized inherit this fallback.
            If _caption = String.Empty Then
                Return Name
            Else
                Return _caption
            End If
        End Get
        Set(ByVal Value As String)
            _caption = Value
        End Set
    End Property

    Friend ReadOnly Property Caption4XML() As String
        Get
            Return ProcessSpecialChars.ReplaceSpecialChars(Caption)
        End Get
    End Property

    Friend ReadOnly Property CaptionNormalized() As String
        Get
            Return zalnolorUtils.NormalizeText(Caption)
        End Get
    End Property

    Friend Property Skipped() As Boolean
        Get
            Return _skipped
        End Get
        Set(ByVal Value As Boolean)
            _skipped = Value
        End Set
    End Property



End Class
