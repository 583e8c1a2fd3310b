' XmlForm holds an in-memory model of a form, report, table, query or macro that is read from and
' written to XML. It stores window geometry, file paths, help ids and text, plus a tree of
' XmlControl objects and two collections of documented menu and control definitions. Load and both
' LoadXml overloads find the root element and pass its outer XML to Parse, which sets the object
' type, reads the attributes, builds and parses each control, assigns bookmark names and fills the
' documented collections. XmlDocument serializes the properties and controls back into a new
' document. AllControls and GetControl walk the control tree recursively,
' SortControlsUsingTabIndex reorders it, and Terminate releases the controls once.
#If DEBUG Then
Imports ExceptionManager
#End If
Imports new_article_model
Imports System.Xml
Imports lorbetec.Utils
Imports zalnolor.zalnolorUtils
Imports System.Drawing
Imports System.IO

''' <summary>
''' Abstract class for form and report
''' </summary>
''' <remarks></remarks>
Public Class XmlForm
    Private Const mcstrModuleName As String = "XmlForm"
    ''' <summary>
    ''' Top-level controls keyed by control name, with underscores appended to repeated names. Parse
    ''' fills it, SortControlsUsingTabIndex replaces it with a reordered collection, and Terminate
    ''' sets it to Nothing.
    ''' </summary>
    Private mcolControls As Collection
    Private mcolMenus As Collection
    Private mobjMenu As XmlControl
    ''' <summary>
    ''' Documented menus and controls keyed by bookmark name. Parse recreates both collections each
    ''' time it runs.
    ''' </summary>
    Private mcolDocumentedMenus As Collection
    Private mcolDocumentedControls As Collection
    ''' <summary>
    ''' Set by the first Terminate call so that later calls do nothing.
    ''' </summary>
    Private mfTerminated As Boolean
    Private mstrName As String = String.Empty
    ''' <summary>
    ''' Root element name ("Form", "Report", "Table", "Query" or "Macro"). Parse uses it in the
    ''' XPath of the Controls and Documented sections, XmlDocument uses it as the root tag, and
    ''' ClassName returns it.
    ''' </summary>
    Private mstrType As String = String.Empty
    Private mstrOriginalClassName As String = String.Empty
    Private mstrText As String = String.Empty
    ''' <summary>
    ''' Width and height come from the "WindowSize" attribute, read as two comma-separated integers.
    ''' </summary>
    Private mintWidth As Integer
    Private mintHeight As Integer
    Private mintClientAreaOffsetX As Integer
    Private mintClientAreaOffsetY As Integer
    ''' <summary>
    ''' Read from the "AutoScaleBaseSize" attribute. XmlDocument writes them back only when the
    ''' width is positive.
    ''' </summary>
    Private mintAutoScaleBaseWidth As Integer
    Private mintAutoScaleBaseHeight As Integer
    Private mintHelpContextId As Integer
    Private mstrPicFileName As String = String.Empty
    Private mstrPicFullPath As String = String.Empty
    Private mstrHtmlFileName As String = String.Empty
    Private mstrHtmlFullPath As String = String.Empty
    Private mstrSourceProjectType As String = String.Empty
    Private mstrSourceProjectName As String = String.Empty
    Private mstrSourceProjectFullName As String = String.Empty
    Private mfHasMap As Boolean
    Private mstrCharset As String = String.Empty
    Private mstrLanguage As String = String.Empty
    Private mstrStylesheetFullPath As String = String.Empty
    ''' <summary>
    ''' Parse reads this from XML only while it is still empty, so a prefix set before loading is
    ''' kept.
    ''' </summary>
    Private mstrNamePrefix As String = String.Empty
    Private mstrDescription As String = String.Empty
    Private mintSourceObjectType As Integer
    ''' <summary>
    ''' Starts at 2 in the constructor. Parse sets it to -1 when the source has no BorderStyle
    ''' attribute.
    ''' </summary>
    Private mintBorderStyle As Integer
    Private mintNewHelpContextIdsCount As Integer
    Private mstrGuiObjectSubType As String = String.Empty
    Private mintHwnd As Integer
    ''' <summary>
    ''' When no "Indexes" attribute is present, this is derived from the caption through
    ''' MakeIndexValue, both in Parse and in XmlDocument.
    ''' </summary>
    Private mstrIndexes As String = String.Empty
    Friend Property AccObject As AccObject = Nothing
    Friend ReadOnly Property SourceProjectType As String
        Get
            Return mstrSourceProjectType
        End Get
    End Property
    Property SourceProjectName() As String
        Get
            Return mstrSourceProjectName
        End Get
        Set(ByVal value As String)
            mstrSourceProjectName = value
        End Set
    End Property
    Friend ReadOnly Property Menus() As Collection
        Get
            Return mcolMenus
        End Get
    End Property
    Friend ReadOnly Property Controls() As Collection
        Get
            Return mcolControls
        End Get
    End Property
    Friend ReadOnly Property DocumentedControls() As Collection
        Get
            Return mcolDocumentedControls
        End Get
    End Property
    Friend ReadOnly Property DocumentedMenus() As Collection
        Get
            Return mcolDocumentedMenus
        End Get
    End Property
    Friend ReadOnly Property Name4Xml() As String
        Get
            ' Escapes the name through ReplaceSpecialChars so it can be written as an XML
            ' attribute value.
            Return ProcessSpecialChars.ReplaceSpecialChars(mstrName)
        End Get
    End Property
    Friend ReadOnly Property NameNormalized() As String
        Get
            Return NormalizeText(mstrName)
        End Get
    End Property
    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property
    Public Property Indexes() As String
        Get
            Return mstrIndexes
        End Get
        Set(ByVal value As String)
            mstrIndexes = value
        End Set
    End Property
    ''' <summary>routine that returns an unique name for the XmlForm object.
    ''' it is NOT guaranteed that different form will have different UniqueName values!</summary>
    ''' <returns>probably unique name for this XmlForm object</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property UniqueName() As String
        Get
            ' Derived only from the HTML file name. For example, "C:\site\orders.htm" gives
            ' "orders", so forms whose HTML files share a name in different folders get the same
            ' value.
            Return System.IO.Path.GetFileNameWithoutExtension(mstrHtmlFullPath)
        End Get
    End Property

    Friend ReadOnly Property XmlFileName() As String
        Get
            ' For example, UniqueName "orders" gives "orders.xml".
            Return UniqueName & ".xml"
        End Get
    End Property
    Friend ReadOnly Property Caption4Xml() As String
        Get
            Return Text4Xml
        End Get
    End Property
    Public Property Caption() As String
        Get
            ' Caption and Text read and write the same field, so they are interchangeable.
            Return Text
        End Get
        Set(ByVal value As String)
            mstrText = value
        End Set
    End Property
    Friend ReadOnly Property Text4Xml() As String
        Get
            Return ProcessSpecialChars.ReplaceSpecialChars(mstrText)
        End Get
    End Property
    Public Property Text() As String
        Get
            Return mstrText
        End Get
        Set(ByVal value As String)
            mstrText = value
        End Set
    End Property
    Public Property Width() As Integer
        Get
            Return mintWidth
        End Get
        Set(ByVal value As Integer)
            mintWidth = value
        End Set
    End Property
    Public Property Height() As Integer
        Get
            Return mintHeight
        End Get
        Set(ByVal value As Integer)
            mintHeight = value
        End Set
    End Property
    Public Property ClientAreaOffsetX() As Integer
        Get
            Return mintClientAreaOffsetX
        End Get
        Set(ByVal value As Integer)
            mintClientAreaOffsetX = value
        End Set
    End Property
    Public Property ClientAreaOffsetY() As Integer
        Get
            Return mintClientAreaOffsetY
        End Get
        Set(ByVal value As Integer)
            mintClientAreaOffsetY = value
        End Set
    End Property
    Public Property HelpContextId() As Integer
        Get
            Return mintHelpContextId
        End Get
        Set(ByVal value As Integer)
            mintHelpContextId = value
        End Set
    End Property
    Public Property NewHelpContextIdsCount() As Integer
        Get
            Return mintNewHelpContextIdsCount
        End Get
        Set(ByVal value As Integer)
            mintNewHelpContextIdsCount = value
        End Set
    End Property
    Friend ReadOnly Property Type() As String
        Get
            Return mstrType
        End Get
    End Property
    Friend ReadOnly Property OriginalClassName() As String
        Get
            Return mstrOriginalClassName
        End Get
    End Property
    ''' <summary>returns just the file name of the image file used by the form html layout</summary>
    ''' <value></value>
    Friend ReadOnly Property PicLocalPath() As String
        Get
            ' Keeps only the file name under "images". For example, "C:\x\pics\form1.png" gives
            ' "images\form1.png".
            Return IO.Path.Combine("images", System.IO.Path.GetFileName(mstrPicFullPath))
        End Get
    End Property
    Public Property PicFullPath() As String
        Get
            ' A stored value with no directory part is treated as relative to
            ' AppSettings.RootFolder. For example, "form1.png" becomes RootFolder\form1.png, while
            ' a value with a folder is returned unchanged.
            Dim l_str As String = System.IO.Path.GetDirectoryName(mstrPicFullPath)
            If l_str.Length = 0 Then
                ' Path.Combine returns an empty string only when both parts are empty, so the
                ' inner branch applies only in that case.
                l_str = IO.Path.Combine(AppSettings.RootFolder, mstrPicFullPath)
                If l_str.Length = 0 Then
                    ' fall back to old value
                    l_str = mstrPicFullPath
                End If
                Return l_str
            Else
                Return mstrPicFullPath
            End If
        End Get
        Set(ByVal value As String)
            ' We assume that PicFullPath is always a full path name
            mstrPicFullPath = value
        End Set
    End Property
    Public Property HtmlFullPath() As String
        Get
            ' Same resolution as PicFullPath: a bare file name is combined with
            ' AppSettings.RootFolder, and a path with a folder is returned as stored.
            Dim l_str As String = System.IO.Path.GetDirectoryName(mstrHtmlFullPath)
            If l_str.Length = 0 Then
                l_str = IO.Path.Combine(AppSettings.RootFolder, mstrHtmlFullPath)
                If l_str.Length = 0 Then
                    ' fall back to old value
                    l_str = mstrPicFullPath
                End If
                Return l_str
            Else
                Return mstrHtmlFullPath
            End If
        End Get
        Set(ByVal value As String)
            ' We assume that mstrHtmlFullPath is always a full path name
            mstrHtmlFullPath = value
        End Set
    End Property
    Public Property HasMap() As Boolean
        Get
            Return mfHasMap
        End Get
        Set(ByVal value As Boolean)
            mfHasMap = value
        End Set
    End Property
    Public Property Charset() As String
        Get
            Return mstrCharset
        End Get
        Set(ByVal value As String)
            mstrCharset = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal value As String)
            mstrDescription = value
        End Set
    End Property
    Public Property Language() As String
        Get
            Return mstrLanguage
        End Get
        Set(ByVal value As String)
            mstrLanguage = value
        End Set
    End Property
    Public Property StylesheetFullPath() As String
        Get
            Dim l_str As String = System.IO.Path.GetDirectoryName(mstrStylesheetFullPath)
            ' A bare file name is resolved against AppSettings.RootFolder. An empty stored value
            ' returns an empty string, not the root folder, so having no stylesheet stays
            ' detectable. XmlDocument writes only the file name, which relies on this resolution
            ' when the XML is read back.
            If l_str.Length = 0 Then
                If mstrStylesheetFullPath.Length > 0 Then
                    Return System.IO.Path.Combine(AppSettings.RootFolder, mstrStylesheetFullPath)
                Else
                    Return String.Empty
                End If
            Else
                Return mstrStylesheetFullPath
            End If
        End Get
        Set(ByVal value As String)
            ' We assume that mstrStylesheetFullPath is always a full path name
            mstrStylesheetFullPath = value
        End Set
    End Property
    Public Property NamePrefix() As String
        Get
            Return mstrNamePrefix
        End Get
        Set(ByVal value As String)
            mstrNamePrefix = value
        End Set
    End Property

    Friend ReadOnly Property SourceObjectType() As Integer
        Get
            Return mintSourceObjectType
        End Get
    End Property

    ''' <summary>
    ''' Defines the style of the form borders, this property was introduced
    ''' when reports were parsed, hence its values follows the report style:
    ''' -1=no borders
    '''  0=thick inner border
    '''  1=resizing border
    '''  2=single border
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property BorderStyle() As Integer
        Get
            Return mintBorderStyle
        End Get
        Set(ByVal value As Integer)
            mintBorderStyle = value
        End Set
    End Property
    ''' <summary>Returns true if the forms has a menu
    ''' </summary>
    Friend ReadOnly Property HasMenu() As Boolean
        Get
            ' True as soon as the menus collection has at least one entry.
            Return Me.Menus.Count > 0
        End Get
    End Property
    ' # ####################################################################
    ' #        Methods
    ' # ####################################################################
    Public Sub New()
        MyBase.New()
        ' All four collections start empty so that Parse, Count and For Each can use them without
        ' null checks.
        mcolControls = New Collection
        mcolMenus = New Collection
        mcolDocumentedMenus = New Collection
        mcolDocumentedControls = New Collection
        mstrType = "Form"
        ' Single border, per the BorderStyle summary. Parse overrides this value.
        mintBorderStyle = 2
    End Sub
    Public Sub Terminate()
        ' #Deallocate all and resources used by this object
        Dim l_objControl As XmlControl
        Dim i As Integer

        ' Errors raised by a control's Terminate are ignored, and the loop goes on with the next
        ' control.
        On Error Resume Next
        If Not mfTerminated Then
            If Not mcolControls Is Nothing Then
                ' Controls are released from the last to the first.
                For i = mcolControls.Count To 1 Step -1
                    l_objControl = mcolControls(i)
                    l_objControl.Terminate()
                    l_objControl = Nothing
                Next i
            End If
            ' Afterwards, Controls returns Nothing. AllControls and XmlDocument read this field's
            ' Count, so they must not be called on a terminated form.
            mcolControls = Nothing
            mfTerminated = True
        End If
    End Sub
    ''' <summary>returns a collection including all controls in this form 
    ''' or within the control identified by the control reference passed as parameter
    ''' </summary>
    ''' <returns>collection with references to all controls</returns>
    ''' <remarks></remarks>
    Public Function AllControls( _
                Optional ByRef rcol As Collection = Nothing, _
                Optional ByRef rctl As XmlControl = Nothing) _
            As Collection
        Dim l_col As Collection
        Dim l_colCtrls As Collection
        Dim l_objControl As XmlControl

        ' The caller's collection, when given, is filled and returned. The recursive calls pass
        ' the same collection down so that every level adds to one result.
        If rcol Is Nothing Then
            l_col = New Collection
        Else
            l_col = rcol
        End If
        ' With no control given, the walk starts at the form's top level. Otherwise it starts at
        ' that control's children.
        If rctl Is Nothing Then
            l_colCtrls = Me.mcolControls
        Else
            l_colCtrls = rctl.Controls
        End If
        If l_colCtrls.Count > 0 Then
            ' Pre-order depth-first walk: each control is added before its descendants. For
            ' example, top-level A (with children A1, A2) and B gives A, A1, A2, B. Items are
            ' added without keys, so duplicates are not rejected.
            For Each l_objControl In l_colCtrls
                l_col.Add(l_objControl)
                Me.AllControls(l_col, l_objControl)
            Next
        End If
        Return l_col
    End Function
    Public Sub Load(xmlFileFullPath As String)
10:
        ' Any failure, such as a missing file, malformed XML or an error in the root-node search,
        ' jumps to L1 and resumes at L0, so Load returns without reporting it.
        On Error GoTo L1

        Dim l_objDoc As XmlDocument
        Dim l_objNode As XmlNode

        l_objDoc = New XmlDocument
        ' With no resolver, the loader does not fetch external DTDs or entities referenced by the
        ' file.
        l_objDoc.XmlResolver = Nothing
        l_objDoc.Load(xmlFileFullPath)
        ' The root types are tried in the order Form, Report, Table, Query, Macro. For each type,
        ' an element directly under MyXaml is preferred before falling back to the first such
        ' element anywhere in the document.
        l_objNode = l_objDoc.SelectSingleNode("//MyXaml/Form")
70:
        If l_objNode Is Nothing Then
80:
            l_objNode = l_objDoc.SelectSingleNode("//Form")
90:
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//MyXaml/Report")
            If l_objNode Is Nothing Then
                l_objNode = l_objDoc.SelectSingleNode("//Report")
            End If
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//MyXaml/Table")
            If l_objNode Is Nothing Then
                l_objNode = l_objDoc.SelectSingleNode("//Table")
            End If
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//MyXaml/Query")
            If l_objNode Is Nothing Then
                l_objNode = l_objDoc.SelectSingleNode("//Query")
            End If
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//MyXaml/Macro")
            If l_objNode Is Nothing Then
                l_objNode = l_objDoc.SelectSingleNode("//Macro")
            End If
        End If
130:
        If Not l_objNode Is Nothing Then
140:
            ' Parse receives the element's outer XML as a string. Its return code is not checked
            ' here.
            Me.Parse(l_objNode.OuterXml)
180:
        End If

L0:
240:
        Exit Sub

L1:
270:
        Resume L0
        Resume
    End Sub
    Public Sub LoadXml(ByVal XMLSTr As String)
        ' Same search as Load but with no preference for elements under MyXaml. Errors return
        ' silently.
        On Error GoTo L1

        Dim l_objDoc As XmlDocument
        Dim l_objNode As XmlNode

        l_objDoc = New XmlDocument
        l_objDoc.XmlResolver = Nothing
        l_objDoc.LoadXml(XMLSTr)

        l_objNode = l_objDoc.SelectSingleNode("//Form")
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//Report")
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//Table")
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//Query")
        End If
        If l_objNode Is Nothing Then
            l_objNode = l_objDoc.SelectSingleNode("//Macro")
        End If
        If Not l_objNode Is Nothing Then
            Me.Parse(l_objNode.OuterXml)
        End If

L0:
        Exit Sub

L1:
        Resume L0
    End Sub
    Public Sub LoadXml(ByVal xmlDocument As XmlDocument)
        Try

            Dim l_objNode As XmlNode

            ' Only Form and Report elements are looked for here. A document whose object is a
            ' Table, Query or Macro leaves this object unchanged, and any exception is swallowed.
            l_objNode = xmlDocument.SelectSingleNode("//Form")
            If l_objNode Is Nothing Then
                l_objNode = xmlDocument.SelectSingleNode("//Report")
            End If
            If Not l_objNode Is Nothing Then
                Me.Parse(l_objNode.OuterXml)
            End If

        Catch EX As Exception
        End Try

    End Sub

    ''' <summary>parses the Xml description of a form and fills this XmlForm object</summary>
    ''' <param name="XmlStr">xml formatted string</param>
    ''' <returns>0 in case of success and an error number otherwise</returns>
    ''' <remarks></remarks>
    Private Function Parse(ByVal XmlStr As String) As Integer
        ' Errors jump to L2. Error 457, a key already present in a Collection, appends "_" to
        ' l_strName and retries the same Add, so repeated names become "txt", "txt_", "txt__". Any
        ' other error becomes the return value.
        On Error GoTo L2

        Dim l_aFields() As String
        Dim l_objMenuControl As XmlControl
        Dim l_objControl As XmlControl
        Dim l_colChildControls As Collection
        Dim l_objNode As XmlNode
        Dim l_colNodes As XmlNodeList
        Dim i As Integer
        Dim l_i As Integer
        Dim l_objDocumentedControl As FormHtmlControlDef
        Dim l_strName As String
        Dim l_strHtmlFullPath As String
        Dim l_strPicFullPath As String
        Dim l_strClientAreaOffset As String
        Dim l_strWindowSize As String
        Dim l_strBorderStyle As String
        Dim l_objDoc As XmlDocument


        ' ##############################################################
        '               OPEN XML DOCUMENT
        ' ##############################################################
        ' load the xml document
        l_objDoc = New XmlDocument
        ' The outer XML is loaded into a fresh document so that the relative selections below
        ' ("Form", "Report", ...) match only its root element.
        l_objDoc.LoadXml(XmlStr)

        ' ##############################################################
        '               LOAD PROPERTIES
        ' ##############################################################
        mintSourceObjectType = enuAccessObjectType.acForm
        ' The type is probed in a fixed order, and each probe sets mintSourceObjectType and
        ' mstrType together. If no tag matches, the raised error goes to L2 and becomes Parse's
        ' result.
        mstrType = "Form"
        l_objNode = l_objDoc.SelectSingleNode("Form")
        If l_objNode Is Nothing Then
            mintSourceObjectType = enuAccessObjectType.acReport
            mstrType = "Report"
            l_objNode = l_objDoc.SelectSingleNode("Report")
        End If
        If l_objNode Is Nothing Then
            mintSourceObjectType = enuAccessObjectType.acTable
            mstrType = "Table"
            l_objNode = l_objDoc.SelectSingleNode("Table")
        End If
        If l_objNode Is Nothing Then
            mintSourceObjectType = enuAccessObjectType.acQuery
            mstrType = "Query"
            l_objNode = l_objDoc.SelectSingleNode("Query")
        End If
        If l_objNode Is Nothing Then
            mintSourceObjectType = enuAccessObjectType.acMacro
            mstrType = "Macro"
            l_objNode = l_objDoc.SelectSingleNode("Macro")
        End If
        If l_objNode Is Nothing Then
            Err.Raise(-2147221502, "XmlForm.Parse", "Undefined source object tag")
        End If
        mstrName = GetXmlAttributeValue(l_objNode.Attributes("Name"))
        mstrText = GetXmlAttributeValue(l_objNode.Attributes("Text"))
        ' The "Caption" attribute is used only when "Text" is empty.
        If mstrText.Length = 0 Then mstrText = GetXmlAttributeValue(l_objNode.Attributes("Caption"))
        l_strPicFullPath = GetXmlAttributeValue(l_objNode.Attributes("PicFullPath"))
        ' The picture path tries "PicFullPath", then "PicFileName", and finally
        ' AppSettings.PictureFolder.
        If l_strPicFullPath.Length = 0 Then
            l_strPicFullPath = GetXmlAttributeValue(l_objNode.Attributes("PicFileName"))
            If l_strPicFullPath.Length = 0 Then l_strPicFullPath = AppSettings.PictureFolder
        End If
        l_strHtmlFullPath = GetXmlAttributeValue(l_objNode.Attributes("HtmlFullPath"))
        ' The HTML path tries "HtmlFullPath", then "HtmlFileName" combined with
        ' AppSettings.RootFolder, and finally RootFolder itself. For example, HtmlFileName
        ' "orders.htm" becomes RootFolder\orders.htm.
        If l_strHtmlFullPath.Length = 0 Then
            l_strHtmlFullPath = GetXmlAttributeValue(l_objNode.Attributes("HtmlFileName"))
            If l_strHtmlFullPath.Length > 0 Then
                l_strHtmlFullPath = System.IO.Path.Combine(AppSettings.RootFolder, l_strHtmlFullPath)
            End If
        End If
        If l_strHtmlFullPath.Length = 0 Then
            l_strHtmlFullPath = AppSettings.RootFolder
        End If
        mstrPicFullPath = l_strPicFullPath
        mstrHtmlFullPath = l_strHtmlFullPath
        mintHelpContextId = ToInteger(GetXmlAttributeValue(l_objNode.Attributes("HelpContextId")))
        mintNewHelpContextIdsCount = ToInteger(GetXmlAttributeValue(l_objNode.Attributes("NewHelpContextIdsCount")))
        mintHwnd = ToInteger(GetXmlAttributeValue(l_objNode.Attributes("HWND")))
        l_strWindowSize = GetXmlAttributeValue(l_objNode.Attributes("WindowSize"))
        If l_strWindowSize.Length > 0 Then
            ' Exactly two fields are required, so UBound must be 1. For example, "640, 480" gives
            ' width 640 and height 480 after trimming, while "640" or "1,2,3" leaves the previous
            ' values.
            l_aFields = Split(l_strWindowSize, ",")
            If UBound(l_aFields) = 1 Then
                Me.mintWidth = ToInteger(l_aFields(0).Trim)
                Me.mintHeight = ToInteger(l_aFields(1).Trim)
            End If
        End If
        l_strWindowSize = GetXmlAttributeValue(l_objNode.Attributes("AutoScaleBaseSize"))
        If l_strWindowSize.Length > 0 Then
            l_aFields = Split(l_strWindowSize, ",")
            ' Same two-field rule as WindowSize.
            If UBound(l_aFields) = 1 Then
                mintAutoScaleBaseWidth = ToInteger(l_aFields(0).Trim)
                mintAutoScaleBaseHeight = ToInteger(l_aFields(1).Trim)
            End If
        End If
        l_strClientAreaOffset = GetXmlAttributeValue(l_objNode.Attributes("ClientAreaOffset"))
        If l_strClientAreaOffset.Length > 0 Then
            l_aFields = Split(l_strClientAreaOffset, ",")
            ' Same two-field rule. These values must be read before the controls, because each
            ' control receives them as its FormOffset.
            If UBound(l_aFields) = 1 Then
                Me.mintClientAreaOffsetX = ToInteger(l_aFields(0).Trim)
                Me.mintClientAreaOffsetY = ToInteger(l_aFields(1).Trim)
            End If
        End If
        mstrOriginalClassName = GetXmlAttributeValue(l_objNode.Attributes("OriginalClassName"))
        mfHasMap = ToBoolean(GetXmlAttributeValue(l_objNode.Attributes("HasMap")))
        mstrCharset = GetXmlAttributeValue(l_objNode.Attributes("Charset"))
        mstrDescription = GetXmlAttributeValue(l_objNode.Attributes("Description"))
        mstrLanguage = GetXmlAttributeValue(l_objNode.Attributes("Language"))
        mstrStylesheetFullPath = GetXmlAttributeValue(l_objNode.Attributes("Stylesheet"))
        mstrSourceProjectType = GetXmlAttributeValue(l_objNode.Attributes("SourceProjectType"))
        mstrSourceProjectName = GetXmlAttributeValue(l_objNode.Attributes("SourceProjectName"))
        mstrSourceProjectFullName = GetXmlAttributeValue(l_objNode.Attributes("SourceProjectFullName"))
        ' Only read when no prefix was set before loading, so a caller-assigned prefix overrides
        ' the file.
        If mstrNamePrefix.Length = 0 Then
            mstrNamePrefix = GetXmlAttributeValue(l_objNode.Attributes("NamePrefix"))
        End If
        l_strBorderStyle = GetXmlAttributeValue(l_objNode.Attributes("BorderStyle"))
        If l_strBorderStyle.Length > 0 Then
            mintBorderStyle = ToInteger(l_strBorderStyle)
        Else
            ' A missing attribute gives -1, not the constructor's default of 2.
            mintBorderStyle = -1 ' No border
        End If
        mstrGuiObjectSubType = GetXmlAttributeValue(l_objNode.Attributes("GUIObjectSubType"))
        mstrIndexes = GetXmlAttributeValue(l_objNode.Attributes("Indexes"))
        If mstrIndexes.Length = 0 Then
            ' Caption returns mstrText, which was read above, so this step has to come after the
            ' text attributes.
            mstrIndexes = MakeIndexValue(Caption)
        End If
        ' ##############################################################
        '               LOAD CONTROLS
        ' ##############################################################
        l_objNode = l_objDoc.SelectSingleNode("//" & mstrType & "/Controls")
        If Not l_objNode Is Nothing Then
            l_colNodes = l_objNode.ChildNodes
            If Not l_colNodes Is Nothing Then
                If l_colNodes.Count > 0 Then
                    For i = 0 To l_colNodes.Count - 1
                        l_objNode = l_colNodes.Item(i)
                        l_objControl = New XmlControl
                        ' Each control gets the form's client-area offset as its origin. The width
                        ' and height of that rectangle are zero.
                        l_objControl.FormOffset = New Rectangle( _
                                Me.ClientAreaOffsetX, _
                                Me.ClientAreaOffsetY, _
                                0, _
                                0)
                        ' Init links the control to this form before its Parse runs.
                        l_objControl.Init(enuXRTConstant.cllFormControls, Me)
                        l_i = l_objControl.Parse(l_objNode.OuterXml)
                        ' A non-zero result from a control's Parse stops loading at once. The
                        ' remaining controls, the bookmark names and the documented items are
                        ' skipped, and the function returns that result.
                        If l_i Then
                            Parse = l_i
                            Exit Function
                        End If
                        l_strName = l_objControl.Name
                        ' #
                        ' #Add control to controls collection
                        ' #
                        mcolControls.Add(l_objControl, l_strName)
                    Next i
                End If
            End If
        End If
        l_colChildControls = New Collection
        l_objMenuControl = New XmlControl
        ' A temporary XmlControl is used only to run AssignControlsBookmarkNames over the full
        ' top-level collection. This needs every control to be loaded first.
        Call l_objMenuControl.AssignControlsBookmarkNames(mcolControls, l_colChildControls)
        l_colChildControls = Nothing

        ' ##############################################################
        '               LOAD DOCUMENTED CONTROLS
        ' ##############################################################
        mcolDocumentedControls = New Collection
        mcolDocumentedMenus = New Collection
        ' First check the menus
        l_objNode = l_objDoc.SelectSingleNode("//" & mstrType & "/Documented/Menus")
        If Not l_objNode Is Nothing Then
            l_colNodes = l_objNode.ChildNodes
            If Not l_colNodes Is Nothing Then
                If l_colNodes.Count > 0 Then
                    For i = 0 To l_colNodes.Count - 1
                        l_objNode = l_colNodes.Item(i)
                        l_objDocumentedControl = New FormHtmlControlDef
                        l_i = l_objDocumentedControl.ParseXML(l_objNode.OuterXml)
                        If l_i Then
                            ' A failing menu definition ends Parse at once without setting its
                            ' result, so the documented controls section is not read.
                            Exit Function
                        End If
                        l_objDocumentedControl.FormName = Me.Name
                        l_strName = l_objDocumentedControl.BookmarkName

                        ' #Add control to collection
                        mcolDocumentedMenus.Add(l_objDocumentedControl, l_strName)
                    Next i
                End If
            End If
        End If
        ' #Then, dig directly in the controls
        l_objNode = l_objDoc.SelectSingleNode("//" & mstrType & "/Documented/Controls")
        If Not l_objNode Is Nothing Then
            l_colNodes = l_objNode.ChildNodes
            If Not l_colNodes Is Nothing Then
                If l_colNodes.Count > 0 Then
                    For i = 0 To l_colNodes.Count - 1
                        l_objNode = l_colNodes.Item(i)
                        l_objDocumentedControl = New FormHtmlControlDef
                        l_i = l_objDocumentedControl.ParseXML(l_objNode.OuterXml)
                        If l_i Then
                            ' A failing control definition only stops this loop. The data loaded
                            ' so far is kept.
                            Exit For
                        End If
                        l_objDocumentedControl.FormName = Me.Name
                        ' Goes through AddDocumentedControl, whose errors are ignored. A repeated
                        ' bookmark name here keeps the first definition and silently drops the
                        ' later one, unlike the menus above.
                        Call AddDocumentedControl(l_objDocumentedControl, l_objDocumentedControl.BookmarkName)
                    Next i
                End If
            End If
        End If
L1:
        Exit Function
L2:
        If Err.Number = 457 Then
            ' duplicate control name
            l_strName = l_strName & "_"
            Resume
        End If
        Parse = Err.Number
        Resume L1
        Resume

    End Function
    ''' <summary>Add the given documented control to the local collection</summary>
    ''' <param name="robj"></param>
    ''' <param name="vstrBmkName"></param>
    ''' <remarks></remarks>
    Private Sub AddDocumentedControl(ByRef robj As FormHtmlControlDef, ByVal vstrBmkName As String)
        On Error Resume Next
        ' Errors, including a duplicate key, are ignored, so the object is simply not added.
        mcolDocumentedControls.Add(robj, vstrBmkName)
    End Sub
    ''' <summary>
    ''' Builds the XML as UTF-8 text in a memory stream, then reads it back, passes it through
    ''' CorrectXml and loads it into a new document. Only the properties and controls are written;
    ''' the documented menus and controls are not.
    ''' </summary>
    Friend Function XmlDocument() As XmlDocument
        Dim l_objMS As MemoryStream
        Dim l_objDocument As XmlDocument
        Dim l_objWriter As XmlTextWriter
        Dim l_objControl As XmlControl
        Dim l_sr As StreamReader
        Dim l_str As String

        l_objMS = New MemoryStream()
        l_objWriter = New XmlTextWriter(l_objMS, System.Text.Encoding.UTF8)
        With l_objWriter
            .Formatting = Formatting.Indented
            .Indentation = 2
            ' Write the Xml declaration
            .WriteStartDocument()
            ' Write the root element.
            .WriteStartElement(mstrType)
            ' # add properties as attributes:
            .WriteAttributeString("Name", Me.Name4Xml)
            .WriteAttributeString("Text", ProcessSpecialChars.ReplaceSpecialChars(mstrText))
            If mintAutoScaleBaseWidth > 0 Then
                ' Pairs are written as "w, h", for example "640, 480", which Parse reads back by
                ' splitting on the comma and trimming.
                .WriteAttributeString("AutoScaleBaseSize", mintAutoScaleBaseWidth & ", " & mintAutoScaleBaseHeight)
            End If
            .WriteAttributeString("WindowSize", Me.mintWidth & ", " & Me.mintHeight)
            .WriteAttributeString("ClientAreaOffset", Me.ClientAreaOffsetX & ", " & Me.ClientAreaOffsetY)
            .WriteAttributeString("BorderStyle", mintBorderStyle)
            If mfHasMap Then
                .WriteAttributeString("HasMap", "True")
            Else
                .WriteAttributeString("HasMap", "False")
            End If
            If mstrCharset.Length > 0 Then
                .WriteAttributeString("Charset", mstrCharset)
            End If
            If mstrDescription.Length > 0 Then
                .WriteAttributeString("Description", ProcessSpecialChars.ReplaceSpecialChars(mstrDescription))
            End If
            If mstrLanguage.Length > 0 Then
                .WriteAttributeString("Language", mstrLanguage)
            End If
            If mstrStylesheetFullPath.Length > 0 Then
                ' Only the stylesheet's file name is stored. The StylesheetFullPath getter
                ' resolves it against AppSettings.RootFolder after reloading.
                .WriteAttributeString("Stylesheet", IO.Path.GetFileName(mstrStylesheetFullPath))
            End If
            If mstrNamePrefix.Length > 0 Then
                .WriteAttributeString("NamePrefix", mstrNamePrefix)
            End If

            If mstrPicFullPath.Length > 0 Then
                ' The picture is written as PictureFolderName joined with its file name, and the
                ' HTML as its bare file name. For example, "D:\site\orders.htm" becomes
                ' "orders.htm", which Parse later combines with AppSettings.RootFolder.
                .WriteAttributeString("PicFileName", IO.Path.Combine(AppSettings.PictureFolderName, System.IO.Path.GetFileName(mstrPicFullPath)))
            End If
            If mstrHtmlFullPath.Length > 0 Then
                .WriteAttributeString("HtmlFileName", System.IO.Path.GetFileName(mstrHtmlFullPath))
            End If
            ' A nonzero help id is written, negatives included. The count is written only when it
            ' is positive.
            If mintHelpContextId <> 0 Then
                .WriteAttributeString("HelpContextId", mintHelpContextId)
            End If
            If mintNewHelpContextIdsCount > 0 Then
                .WriteAttributeString("NewHelpContextIdsCount", mintNewHelpContextIdsCount)
            End If
            If mstrSourceProjectType.Length > 0 Then
                .WriteAttributeString("SourceProjectType", mstrSourceProjectType)
            End If
            If mstrSourceProjectName.Length > 0 Then
                .WriteAttributeString("SourceProjectName", mstrSourceProjectName)
            End If
            If mstrOriginalClassName.Length > 0 Then
                .WriteAttributeString("OriginalClassName", ProcessSpecialChars.ReplaceSpecialChars(mstrOriginalClassName))
            End If
            If mstrGuiObjectSubType.Length > 0 Then
                .WriteAttributeString("GUIObjectSubType", mstrGuiObjectSubType)
            End If
            ' Any nonzero handle counts as True here.
            If mintHwnd Then
                .WriteAttributeString("HWND", mintHwnd)
            End If
            If mstrIndexes.Length = 0 Then
                ' Serializing also changes the object: an empty index is filled from the caption
                ' before it is written.
                Me.mstrIndexes = MakeIndexValue(Caption)
            End If
            If mstrIndexes.Length > 0 Then
                .WriteAttributeString("Indexes", ProcessSpecialChars.ReplaceSpecialChars(mstrIndexes))
            End If

            ' The Controls element is omitted when there are no top-level controls. Each control
            ' writes itself through AddXML on the shared writer.
            If mcolControls.Count > 0 Then
                .WriteStartElement("Controls")

                For Each l_objControl In mcolControls
                    l_objControl.AddXML(l_objWriter)
                Next
                .WriteEndElement()
            End If

            ' # Close XmlTextWriter.
            .WriteEndElement()
            .WriteEndDocument()
            ' Flushing pushes the buffered output into the memory stream before it is read.
            .Flush()
        End With

        ' # Read MemoryStream Data into String
        l_objMS.Position = 0

        l_objDocument = New XmlDocument()
        l_sr = New StreamReader(l_objMS, System.Text.Encoding.UTF8)
        Try
            l_str = l_sr.ReadToEnd()
            l_str = CorrectXml(l_str)
            l_objDocument.LoadXml(l_str)
        Finally
            ' Disposing the reader also closes the underlying memory stream.
            l_sr.Dispose()
        End Try

        Return l_objDocument
    End Function
    ''' <summary>Item default method for XmlForm class</summary>
    ''' <param name="vvarIdx">propertyname or propertyindex as integer value</param>
    ''' <value>property value</value>
    ''' <remarks>to be suppressed in XAMLizer</remarks>
    Default Friend ReadOnly Property Properties(ByVal vvarIdx As Object) As Object
        Get
            On Error GoTo L1

            ' The index is matched by its string form. Only "Name", "Caption" and "HelpContextId"
            ' return a value; anything else, including a numeric index such as 1, gives Nothing,
            ' and an error such as a Nothing index is caught and also gives Nothing.
            Select Case vvarIdx.ToString
                Case "Name"
                    Properties = mstrName
                Case "Caption"
                    Properties = mstrText
                Case "HelpContextId"
                    Properties = mintHelpContextId
                Case Else
                    Properties = Nothing
            End Select

L0:
            Exit Property

L1:
            Resume L0

        End Get
    End Property
    ''' <summary>Use the TabIndex to ipmprove the list of controls:
    ''' if the first control has tabindex 1, it is moved before the new one.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortControlsUsingTabIndex()

        On Error GoTo L1

        Dim l_colNewControls As Collection
        Dim l_objControl As XmlControl
        Dim l_objExistingControl As XmlControl
        Dim l_fInserted As Boolean
        Dim l_i As Integer
        Dim l_str As String

        ' Insertion sort into a new collection. Each control goes before the first existing one
        ' with a greater TabIndex, so equal TabIndex values keep their original order. For
        ' example, TabIndex 3, 1, 2 becomes 1, 2, 3.
        l_colNewControls = New Collection

        For Each l_objControl In mcolControls
            l_str = l_objControl.Name
            If l_colNewControls.Count = 0 Then
                ' # add the first control to the new collection
                l_colNewControls.Add(l_objControl, l_str)
            Else
                l_fInserted = False
                For l_i = 1 To l_colNewControls.Count
                    l_objExistingControl = l_colNewControls.Item(l_i)
                    ' # Ok, use TabOrder
                    If l_objExistingControl.TabIndex > l_objControl.TabIndex Then
                        ' The third argument inserts the control before position l_i.
                        l_colNewControls.Add(l_objControl, l_str, l_i)
                        l_fInserted = True
                        Exit For ' l_objExistingControl
                    End If
                Next l_i
                If Not l_fInserted Then l_colNewControls.Add(l_objControl, l_str)
            End If
            ' Each control's children are sorted by that control's own method while the outer loop
            ' runs.
            If l_objControl.Controls.Count > 0 Then
                l_objControl.SortControlsUsingTabIndex()
            End If
        Next
        ' #Replace old collection with newly built collection
        mcolControls = l_colNewControls

L0:
        Exit Sub

L1:
        ' A duplicate name key is retried with "_" appended, as in Parse.
        If Err.Number = 457 Then
            ' duplicate control name
            l_str = l_str & "_"
            Resume
        End If
        Resume L0
    End Sub
    ''' <summary> the current hwnd (handle to the window displayed in the browser)
    ''' </summary>
    Public Property hWnd() As Integer
        Get
            Return Me.mintHwnd
        End Get
        Set(ByVal value As Integer)
            Me.mintHwnd = value
        End Set
    End Property
    ''' <summary>returns True if the object is a form</summary>
    ''' <value></value>
    Friend ReadOnly Property IsForm() As Boolean
        Get
            ' Always True for this class.
            Return True
        End Get
    End Property
    ''' <summary>Returns the class name, this property is provided
    ''' for compatibility with XmlControl during parsing operation</summary>
    Friend ReadOnly Property ClassName() As String
        Get
            ' Returns the detected root type, for example "Report", so callers can treat forms and
            ' controls alike.
            Return Me.mstrType
        End Get
    End Property
    ''' <summary> the GUI_OBJECT subtype
    ''' </summary>
    Public Property GUIObjectSubType() As String
        Get
            Return Me.mstrGuiObjectSubType
        End Get
        Set(ByVal value As String)
            Me.mstrGuiObjectSubType = value
        End Set
    End Property
    Public Function GetControl(ByVal vstrName As String, _
            Optional ByRef rctl As XmlControl = Nothing) _
        As XmlControl

        ' Any error ends the search and returns whatever was found up to that point, which is
        ' Nothing if no match had been made.
        On Error GoTo L0

        Dim l_colCtrls As Collection
        Dim l_objCtrl As XmlControl
        Dim l_objRet As XmlControl
        Dim l_str As String

        l_objRet = Nothing
        If rctl Is Nothing Then
            l_colCtrls = Me.mcolControls
        Else
            l_colCtrls = rctl.Controls
        End If

        ' Depth-first search comparing each control's NameNormalized with vstrName as given, so
        ' the caller must pass an already normalized name. A matching control is returned without
        ' looking at its children, and a match in an earlier subtree wins over any later sibling.
        For Each l_objCtrl In l_colCtrls
            l_str = l_objCtrl.NameNormalized
            If l_str = vstrName Then
                l_objRet = l_objCtrl
                Exit For 'l_objCtrl
            ElseIf l_objCtrl.Controls.Count > 0 Then
                l_objRet = Me.GetControl(vstrName, l_objCtrl)
                If Not l_objRet Is Nothing Then Exit For 'l_objCtrl
            End If
        Next

L0:
        Return l_objRet
    End Function
End Class
