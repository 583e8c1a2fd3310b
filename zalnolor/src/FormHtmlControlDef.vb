' Holds one form control's help link (form, control, bookmark, topic caption and a menu flag) and
' converts it to a single Item XML element and back. XMLSTr writes the control, bookmark and
' caption as attributes, and ParseXML reads them again. The form name is not part of the XML, so
' it must be set separately. Option Compare Text makes every string comparison with = in this
' file, including EqualTo and the "True" test, ignore case.
Option Compare Text
Option Explicit On

Imports System.Text
Imports System.Data.Common
Imports lorbetec.Utils

Friend Class FormHtmlControlDef

#Region " Module Declarations"

#Region " Constants"
    Const mcstrModuleName As String = "FormHtmlControlDef"

#End Region

#Region " Variables"
    Private mstrFormName As String
    Private mstrControlName As String
    Private mstrBookmarkName As String
    Private mstrTopicCaption As String
    Private mfIsMenu As Boolean
#End Region

#End Region

#Region " Properties"

    Friend Property FormName() As String
        Get
            Return mstrFormName
        End Get
        Set(ByVal Value As String)
            mstrFormName = Value
        End Set
    End Property

    Friend Property IsMenu() As Boolean
        Get
            Return mfIsMenu
        End Get
        Set(ByVal Value As Boolean)
            mfIsMenu = Value
        End Set
    End Property


    Friend ReadOnly Property ControlName() As String
        Get
            Return mstrControlName
        End Get
    End Property

    Friend ReadOnly Property BookmarkName() As String
        Get
            Return mstrBookmarkName
        End Get
    End Property

    Friend ReadOnly Property TopicCaption() As String
        Get
            Return mstrTopicCaption
        End Get
    End Property

#End Region

#Region " Friend Properties"

    Friend ReadOnly Property IsValid() As Boolean
        Get
            IsValid = FormName.Length > 0 And ControlName.Length > 0 And BookmarkName.Length > 0 And TopicCaption.Length > 0
        End Get
    End Property

#End Region

#Region " Friend Methods"

    Friend Function EqualTo(ByRef robj As FormHtmlControlDef) As Boolean
        With robj
            ' FormName and IsMenu are not compared, and case is ignored, so "Btn1" and "btn1" with
            ' the same bookmark and caption are equal.
            EqualTo = ControlName = .ControlName And BookmarkName = .BookmarkName And TopicCaption = .TopicCaption
        End With
    End Function

    Friend Function XMLSTr() As String
        Dim InStream As System.IO.MemoryStream = New System.IO.MemoryStream()
        Dim xmlWriter As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(InStream, System.Text.Encoding.UTF8)
        With xmlWriter
            .Formatting = System.Xml.Formatting.Indented
            .Indentation = 2
            .WriteStartElement("Item")
            .WriteAttributeString("Name", mstrControlName)
            .WriteAttributeString("Bmk", mstrBookmarkName)
            ' Only the caption goes through ReplaceSpecialChars; the name and bookmark are written
            ' unchanged.
            .WriteAttributeString("Caption", ProcessSpecialChars.ReplaceSpecialChars(mstrTopicCaption))
            ' The IsMenu attribute is written only when true; when it is absent, ParseXML leaves
            ' the flag unchanged.
            If IsMenu Then
                .WriteAttributeString("IsMenu", "True")
            End If
            .WriteEndElement()
            .Flush()
        End With
        ' Rewinds the stream so the reader starts at the written element rather than at its end.
        InStream.Position = 0
        XMLSTr = String.Empty
        Using sr As New IO.StreamReader(InStream)
            XMLSTr = sr.ReadToEnd()
        End Using
    End Function

    Friend Function ParseXML(ByVal XMLSTr As String) As Integer
        On Error GoTo L1

        Dim doc As New System.Xml.XmlDocument()
        ' With no resolver set, external entities and DTDs are not fetched while loading.
        doc.XmlResolver = Nothing
        doc.LoadXml(XMLSTr)
        ' FirstChild must be the Item element itself; XMLSTr writes no XML declaration, so its own
        ' output meets this.
        Dim nodeItem As System.Xml.XmlNode = doc.FirstChild

        mstrControlName = GetXmlAttributeValue(CType(nodeItem.Attributes("Name"), System.Xml.XmlAttribute))
        mstrBookmarkName = GetXmlAttributeValue(CType(nodeItem.Attributes("Bmk"), System.Xml.XmlAttribute))
        mstrTopicCaption = GetXmlAttributeValue(CType(nodeItem.Attributes("Caption"), System.Xml.XmlAttribute))

        Dim strTemp As String = GetXmlAttributeValue(CType(nodeItem.Attributes("IsMenu"), System.Xml.XmlAttribute))
        ' The flag is only ever set to True here, never cleared, so a flag that is already True
        ' stays True whatever the XML says.
        If Len(strTemp) > 0 Then
            If strTemp = "True" Then
                mfIsMenu = True
            End If
        End If

        ' Returns 0 on success or the VB error number of any failure; fields read before the
        ' failure stay changed.
        ParseXML = 0
L0:
        Exit Function
L1:
        ParseXML = Err.Number
        Resume L0

    End Function

#End Region

End Class
