' Holds one control read from XML, together with its child controls, as a tree. Parse loads an XML
' string, fills the fields from the root element's attributes, and builds a child XmlControl for
' each element under the matching Controls element by calling Parse on that element's OuterXml.
' AddXML writes the tree back through an XmlTextWriter and mostly writes only values that differ
' from the defaults. The HotSpot and TabHotSpot properties turn the stored Left/Top/Width/Height
' into positions by walking up the Parent chain that Init sets, where each parent is an XmlForm or
' another XmlControl. Terminate detaches the tree, and AssignControlsBookmarkNames uses one shared
' collection so that bookmark names are unique across a whole tree.
Imports System.IO
Imports System.Xml
Imports lorbetec
Imports System.Web


Public Class XmlControl

    Private Const mcstrModuleName As String = "XmlControl"

    ''' <summary>
    ''' Child controls keyed by their Name, in insertion order. Parse adds to it,
    ''' SortControlsUsingTabIndex replaces it with a reordered copy, and Terminate sets it to
    ''' Nothing.
    ''' </summary>
    Private mcolControls As Collection
    ''' <summary>
    ''' Set by the first Terminate call so that later calls return at once.
    ''' </summary>
    Private mfTerminated As Boolean
    ''' <summary>
    ''' Either an XmlForm or an XmlControl, set by Init. The client-area offsets, ParentObjectIsForm
    ''' and the hot-spot properties all walk through it.
    ''' </summary>
    Private mobjParent As Object
    Private mintLevel As Integer
    ''' <summary>
    ''' Element name. It is the tag AddXML writes, the XPath root Parse uses to find children, the
    ''' fallback for ClassName and the value tested by the Is* properties.
    ''' </summary>
    Private mstrTagName As String
    Private mstrClassName As String
    Private mstrOriginalClassName As String
    Private mstrControlType As String
    Private mstrName As String
    ''' <summary>
    ''' Raw bookmark text. The HtmlBookMarkName getter substitutes Name when it is empty and
    ''' replaces spaces when it is not.
    ''' </summary>
    Private mstrHtmlBookMarkName As String
    Private mstrText As String
    Private mstrDescription As String
    Private mintWidth As Integer
    Private mintHeight As Integer
    Private mintTop As Integer
    Private mintLeft As Integer
    Private mintTabIndex As Integer
    ''' <summary>
    ''' Defaults to True, so AddXML writes the Visible attribute only for hidden controls.
    ''' </summary>
    Private mfVisible As Boolean
    Private mintHandle As Integer
    Private mintIndex As Integer
    Private mintHelpContextId As Integer
    Private mstrControlSectionName As String
    Private mstrParentControlName As String
    Private mfHasCaption As Boolean
    ''' <summary>
    ''' -1 means no tab rectangle was read, and Properties("TabPageTab") then returns an empty
    ''' string.
    ''' </summary>
    Private mintTabLeft As Integer
    Private mintTabTop As Integer
    Private mintTabWidth As Integer
    Private mintTabHeight As Integer
    Private mintTabPageIndex As Integer
    Private mstrPicFullPath As String
    ''' <summary>
    ''' Search index text. When the XML gives none it is derived from Caption, both in Parse and in
    ''' AddXML.
    ''' </summary>
    Private mstrIndexes As String
    ''' <summary>
    ''' Parse copies it to every child before parsing that child, so the whole subtree carries the
    ''' same rectangle.
    ''' </summary>
    Private mFormOffset As Drawing.Rectangle
    ''' <summary>
    ''' Read from XML only for a NavigationControl element. A navigation button adds its parent's
    ''' value to its own HotSpotBottom.
    ''' </summary>
    Private mNavigationSubformHeight As Integer

    ''' <summary>
    ''' String fields start empty so the Length tests in Parse and AddXML never meet Nothing. The -1
    ''' values mark tab index, tab left and tab page index as unset, which suppresses those
    ''' attributes on output.
    ''' </summary>
    Public Sub New()
        mcolControls = New Collection
        mstrTagName = String.Empty
        mstrClassName = String.Empty
        mstrOriginalClassName = String.Empty
        mstrControlType = String.Empty
        mstrName = String.Empty
        mstrHtmlBookMarkName = String.Empty
        mstrText = String.Empty
        mstrDescription = String.Empty
        mstrControlSectionName = String.Empty
        mstrParentControlName = String.Empty
        mstrPicFullPath = String.Empty
        mstrIndexes = String.Empty
        mfVisible = True
        mintTabIndex = -1
        mintTabLeft = -1
        mintTabPageIndex = -1
    End Sub

    Public Property FormOffset() As Drawing.Rectangle
        Get
            Return Me.mFormOffset
        End Get
        Set(vrectFormOffsets As Drawing.Rectangle)
            Me.mFormOffset = vrectFormOffsets
        End Set
    End Property

    Public Property Level() As Integer
        Get
            Level = Me.mintLevel
        End Get
        Set(value As Integer)
            Me.mintLevel = value
        End Set
    End Property

    ''' <summary>
    ''' The setter also seeds the tag name when none is set yet. A control built in code without
    ''' Parse therefore still has an element name for AddXML and the Is* checks.
    ''' </summary>
    Public Property ControlType() As String
        Get
            ControlType = mstrControlType
        End Get
        Set(value As String)
            mstrControlType = value
            If mstrTagName.Length = 0 Then
                mstrTagName = value
            End If
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mstrName
        End Get
        Set(value As String)
            mstrName = value
        End Set
    End Property

    Public ReadOnly Property Name4Xml() As String
        Get
            Name4Xml = ProcessSpecialChars.ReplaceSpecialChars(Me.mstrName)
        End Get
    End Property

    Public ReadOnly Property NameNormalized() As String
        Get
            NameNormalized = zalnolorUtils.NormalizeText(Me.mstrName)
        End Get
    End Property

    ''' <summary>
    ''' Setting text to a non-empty value turns HasCaption on. An empty value leaves HasCaption
    ''' unchanged, so clearing the text does not clear the flag.
    ''' </summary>
    Public Property Text() As String
        Get
            Text = Me.mstrText
        End Get
        Set(value As String)
            Me.mstrText = value
            If value.Length > 0 Then Me.mfHasCaption = True
        End Set
    End Property

    Public ReadOnly Property Text4Xml() As String
        Get
            Text4Xml = ProcessSpecialChars.ReplaceSpecialChars(Me.mstrText)
        End Get
    End Property

    Public Property Description() As String
        Get
            Return Me.mstrDescription
        End Get
        Set(value As String)
            Me.mstrDescription = value
        End Set
    End Property

    Public ReadOnly Property Description4Xml() As String
        Get
            Return ProcessSpecialChars.ReplaceSpecialChars(Me.mstrDescription)
        End Get
    End Property

    ''' <summary>
    ''' Trims the text and drops one trailing colon, but only when more than one character remains.
    ''' For example "Order No:" becomes "Order No", while a lone ":" stays ":".
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            'let's try and generate a caption
            Dim lstrCaption As String = Trim(Me.Text)
            ' The length test keeps a single ":" from being cut to an empty caption.
            If lstrCaption.Length > 1 AndAlso lstrCaption.EndsWith(":") Then
                lstrCaption = lstrCaption.Substring(0, lstrCaption.Length - 1)
            End If
            Caption = lstrCaption
        End Get
    End Property

    Public ReadOnly Property Caption4Xml() As String
        Get
            Caption4Xml = ProcessSpecialChars.ReplaceSpecialChars(Me.Caption)
        End Get
    End Property

    Public Property HelpContextId() As Integer
        Get
            HelpContextId = mintHelpContextId
        End Get
        Set(value As Integer)
            mintHelpContextId = value
        End Set
    End Property
  
    Public Property Top() As Integer
        Get
            Top = Me.mintTop
        End Get
        Set(value As Integer)
            Me.mintTop = value
        End Set
    End Property
  
    Public Property Left() As Integer
        Get
            Left = Me.mintLeft
        End Get
        Set(value As Integer)
            Me.mintLeft = value
        End Set
    End Property
  
    Public Property Width() As Integer
        Get
            Width = Me.mintWidth
        End Get
        Set(value As Integer)
            Me.mintWidth = value
        End Set
    End Property
  
    Public Property Height() As Integer
        Get
            Height = Me.mintHeight
        End Get
        Set(value As Integer)
            Me.mintHeight = value
        End Set
    End Property

    Public Property Indexes() As String
        Get
            Indexes = Me.mstrIndexes
        End Get
        Set(value As String)
            Me.mstrIndexes = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates up the parent chain until an XmlForm supplies the value. With no parent, the
    ''' member access on Nothing raises, and any other parent type fails the cast; both are caught
    ''' and give 0.
    ''' </summary>
    Public ReadOnly Property ClientAreaOffsetX() As Integer
        Get
            Dim lintClientAreaOffset As Integer
            Try
                If (TypeOf mobjParent Is zalnolor.XmlForm) Then
                    lintClientAreaOffset = DirectCast(mobjParent, XmlForm).ClientAreaOffsetX
                Else
                    lintClientAreaOffset = DirectCast(mobjParent, XmlControl).ClientAreaOffsetX
                End If
            Catch ex As Exception
                lintClientAreaOffset = 0
            End Try
            Return lintClientAreaOffset
        End Get
    End Property

    ''' <summary>
    ''' Mirrors ClientAreaOffsetX for the vertical axis and gives 0 in the same failure cases.
    ''' </summary>
    Public ReadOnly Property ClientAreaOffsetY() As Integer
        Get
            Dim lintClientAreaOffset As Integer
            Try
                If (TypeOf mobjParent Is zalnolor.XmlForm) Then
                    lintClientAreaOffset = DirectCast(mobjParent, XmlForm).ClientAreaOffsetY
                Else
                    lintClientAreaOffset = DirectCast(mobjParent, XmlControl).ClientAreaOffsetY
                End If
            Catch ex As Exception
                lintClientAreaOffset = 0
            End Try
            Return lintClientAreaOffset
        End Get
    End Property

    Private ReadOnly Property vistaLeftShift() As Integer
        Get
            Return -28
        End Get
    End Property

    Private ReadOnly Property vistaTopShift() As Integer
        Get
            Return -11
        End Get
    End Property

  ''' <summary>
  ''' Starts from Left, adds the client-area offset unless vfNoClientAreaOffset is set, and shifts a
  ''' form's direct child on a Vista host. It then subtracts the HotSpotLeft of a parent tab page or
  ''' subform, and a navigation button takes its parent's value instead. Example: Left 100, parent
  ''' form reports offset 0, Vista host: 100 + 0 + (-28) = 72.
  ''' </summary>
  Friend ReadOnly Property HotSpotLeft( Optional ByVal vfNoClientAreaOffset As Boolean = False) As Integer
    Get
      Dim lintHotSpotLeft As Integer
      If (Not vfNoClientAreaOffset) Then
        lintHotSpotLeft = ClientAreaOffsetX + mintLeft
      Else
        lintHotSpotLeft = mintLeft
      End If

      'take into account the window shadowing 
      If (Me.ParentObjectIsForm And zalnolorUtils.HostIsWindowsVista) Then
        ' Not binds tighter than And here, so the shift applies only when the offset is included
        ' and the form reported zero. A nonzero form offset is never combined with the shift.
        If (Not vfNoClientAreaOffset And ClientAreaOffsetX = 0) Then
          lintHotSpotLeft += vistaLeftShift
        End If
      End If

      If Not Me.ParentObjectIsForm Then
        'if the parent is a XmlControl and not a XmlForm
        'we have to remove the Tab offsets
        Dim lobjTabCtl As XmlControl = Nothing
        ' A parent that is not an XmlControl, or is missing, raises inside this block and is
        ' ignored, which leaves the value unadjusted.
        Try
          lobjTabCtl = DirectCast(Me.Parent, XmlControl)
          If (lobjTabCtl.IsTabPage Or lobjTabCtl.IsSubFormOrSubReport) Then
            ' The recursive call uses the default argument, so the parent's own client-area offset
            ' and adjustments are always included, whatever flag the caller passed.
            lintHotSpotLeft -= lobjTabCtl.HotSpotLeft()
          End If
        Catch ex As Exception
        End Try
      End If

      'if this is a navigation button take the left of the parent
      If (Me.IsNavigationButton) Then
        ' Overrides every earlier step. This line is outside any Try, so it requires the parent to
        ' be an XmlControl.
        lintHotSpotLeft = DirectCast(Me.Parent, XmlControl).HotSpotLeft()
      End If


      Return lintHotSpotLeft
    End Get
  End Property

  ''' <summary>
  ''' Same steps as HotSpotLeft on the vertical axis, using Top, ClientAreaOffsetY and the vertical
  ''' shift.
  ''' </summary>
  Friend ReadOnly Property HotSpotTop(Optional ByVal vfNoClientAreaOffset As Boolean = False) As Integer
    Get
      Dim lintHotSpotTop As Integer
      If (Not vfNoClientAreaOffset) Then
        lintHotSpotTop = ClientAreaOffsetY + mintTop
      Else
        lintHotSpotTop = mintTop
      End If

      'take into account the window shadowing 
      If (Me.ParentObjectIsForm And zalnolorUtils.HostIsWindowsVista) Then
        ' Applies the vertical shift only when the offset is requested and the parent form reports
        ' zero.
        If (Not vfNoClientAreaOffset And ClientAreaOffsetY = 0) Then
          lintHotSpotTop += vistaTopShift
        End If
      End If

      If Not Me.ParentObjectIsForm Then
        'if the parent is a XmlControl and not a XmlForm
        'we have to remove the Tab offsets
        Dim lobjTabCtl As XmlControl = Nothing
        Try
          lobjTabCtl = DirectCast(Me.Parent, XmlControl)
          If (lobjTabCtl.IsTabPage Or lobjTabCtl.IsSubFormOrSubReport) Then
            ' Subtracts the tab page's or subform's full HotSpotTop, computed with its default
            ' argument.
            lintHotSpotTop -= lobjTabCtl.HotSpotTop()
          End If
        Catch ex As Exception
        End Try
      End If
      'if this is a navigation button take the top of the parent
      If (Me.IsNavigationButton) Then
        lintHotSpotTop = DirectCast(Me.Parent, XmlControl).HotSpotTop()
      End If

      Return lintHotSpotTop
    End Get
  End Property

  Friend ReadOnly Property HotSpotRight(Optional ByVal vfNoClientAreaOffset As Boolean = False) As Integer
    Get
      Dim lintHotSpotRight As Integer
      ' Right edge is the left edge plus Width, with the same flag passed on. Example: left 72 and
      ' Width 50 give 122.
      lintHotSpotRight = Me.HotSpotLeft(vfNoClientAreaOffset) + mintWidth
      'if this is a navigation button take the width of the parent
      If (Me.IsNavigationButton) Then
        ' A navigation button takes its parent's right edge, computed with the default argument
        ' whatever flag was passed.
        lintHotSpotRight = DirectCast(Me.Parent, XmlControl).HotSpotRight()
      End If
      Return lintHotSpotRight
    End Get
  End Property

  Friend ReadOnly Property HotSpotBottom(Optional ByVal vfNoClientAreaOffset As Boolean = False) As Integer
    Get
      Dim lintHotSpotBottom As Integer
      lintHotSpotBottom = Me.HotSpotTop(vfNoClientAreaOffset) + mintHeight
      'if this is a navigation button take the height of the parent
      If (Me.IsNavigationButton) Then
        Try
          Dim lobjParentXmlControl As XmlControl = DirectCast(Me.Parent, XmlControl)
          ' A navigation button extends to its parent's bottom plus that parent's
          ' NavigationSubformHeight. If the cast fails, its own bottom is kept.
          lintHotSpotBottom = lobjParentXmlControl.HotSpotBottom + lobjParentXmlControl.NavigationSubformHeight
        Catch ex As Exception
        End Try
      End If
      Return lintHotSpotBottom
    End Get
  End Property

  Public Property TabIndex() As Integer
    Get
      Return mintTabIndex
    End Get
    Set(value As Integer)
      mintTabIndex = value
    End Set
  End Property

  Private ReadOnly Property Visible() As Boolean
    Get
      Return mfVisible
    End Get
  End Property

  Public Property ParentControlName() As String
    Get
      Return Me.mstrParentControlName
    End Get
    Set(value As String)
      Me.mstrParentControlName = value
    End Set
  End Property

  Public ReadOnly Property NavigationSubformHeight() As Integer
    Get
      Return Me.mNavigationSubformHeight
    End Get
  End Property

  ''' <summary>
  ''' Must be called before any geometry property is used, because they all need the parent. Parse
  ''' later overwrites the level with the element's Level attribute.
  ''' </summary>
  Public Function Init(vlngLevel As Integer, ByRef robjParent As Object) As Integer
    Me.mintLevel = vlngLevel
    Me.mobjParent = robjParent
  End Function

  ''' <summary>
  ''' Errors are ignored throughout. Children are terminated from the last index down to 1, because
  ''' Collection is 1-based. Afterwards Controls returns Nothing.
  ''' </summary>
  Public Sub Terminate()
    On Error Resume Next

    If mfTerminated Then Exit Sub
    mobjParent = Nothing
    If (Not mcolControls Is Nothing) Then
      Dim lintControlCount As Integer = mcolControls.Count
      Dim lobjXmlControl As XmlControl
      Do While lintControlCount >= 1
        lobjXmlControl = mcolControls.Item(lintControlCount)
        lobjXmlControl.Terminate()
        lobjXmlControl = Nothing
        lintControlCount -= 1
      Loop
    End If
    mcolControls = Nothing
    mfTerminated = True
  End Sub

  ''' <summary>
  ''' Returns the live collection, not a copy, so callers' changes affect AddXML and sorting.
  ''' </summary>
  Public ReadOnly Property Controls() As Collection
    Get
      Return mcolControls
    End Get
  End Property

  ''' <summary>
  ''' Returns 0 when all succeeds, since the function value is never set on that path. On failure it
  ''' returns the error number from the handler or a failing child's result, and children added
  ''' before the failure stay in Controls.
  ''' </summary>
  Public Function Parse(XMLStr As String) As Integer
10: On Error GoTo ErrorHandler
    Dim larrInfo As String()
    Dim lobjXmlControl As XmlControl
    Dim i As Integer
    Dim lResult As Integer
    Dim lstrTabPageIndex As String
    Dim lstrLocation As String
    Dim lstrPicPath As String
    Dim lstrSize As String
    Dim lstrTabPage As String
    Dim lstrVisible As String
    Dim lstrIdx As String
    Dim lxmlNode As XmlNode
    Dim larrControlNodes As XmlNode
    Dim lxmlChildNodes As XmlNodeList
    Dim lxmlDoc As New XmlDocument()
    ' With no resolver, LoadXml does not fetch external resources such as DTDs referenced by the
    ' string.
    lxmlDoc.XmlResolver = Nothing
    lxmlDoc.LoadXml(XMLStr)
60: lxmlNode = lxmlDoc.FirstChild
70: mstrTagName = lxmlNode.Name
80: mstrControlType = lxmlNode.LocalName
90: mstrName = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Name"))
100: mstrHtmlBookMarkName = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("BookmarkName"))
110: mstrDescription = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Description"))
120: mstrText = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Text"))
130: If (mstrText.Length = 0) Then
140:   mstrText = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Caption"))
150: End If
160: mstrClassName = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("ClassName"))
170: mstrOriginalClassName = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("OriginalClassName"))
180: lstrPicPath = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("PicFullPath"))
190: If (lstrPicPath.Length = 0) Then
200:   lstrPicPath = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("PicFileName"))
210:   If Len(lstrPicPath) > 0 Then
270:     lstrPicPath = Path.Combine(AppSettings.PictureFolder, Path.GetFileName(lstrPicPath))
310:   End If
320: End If
330: mstrPicFullPath = lstrPicPath
340: mintHelpContextId = zalnolorUtils.ToInteger(lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("HelpContextId")))
350: If (mstrText.Length > 0) Then mfHasCaption = True
360: lstrSize = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Size"))
370: If lstrSize.Length > 0 Then
380:   larrInfo = Split(lstrSize, ",")
       ' Size must split into exactly two parts. For example "120, 30" gives Width 120 and Height
       ' 30, and any other count keeps the previous values.
       If UBound(larrInfo) = 1 Then
390:     mintWidth = zalnolorUtils.ToInteger(larrInfo(0).Trim)
400:     mintHeight = zalnolorUtils.ToInteger(larrInfo(1).Trim)
410:   End If
     End If
420: lstrLocation = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Location"))
430: If lstrLocation.Length > 0 Then
440:   larrInfo = Split(lstrLocation, ",")
       ' Location follows the same two-part rule, as "Left, Top".
       If UBound(larrInfo) = 1 Then
450:     mintLeft = zalnolorUtils.ToInteger(larrInfo(0).Trim)
460:     mintTop = zalnolorUtils.ToInteger(larrInfo(1).Trim)
       End If
470: End If
480: lstrTabPage = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("TabPageTab"))
490: If lstrTabPage.Length > 0 Then
500:   larrInfo = Split(lstrTabPage, ",")
       ' TabPageTab needs exactly four parts (left, top, width, height). Otherwise the tab
       ' rectangle stays unset with TabLeft -1.
       If UBound(larrInfo) = 3 Then
510:     mintTabLeft = zalnolorUtils.ToInteger(larrInfo(0).Trim)
520:     mintTabTop = zalnolorUtils.ToInteger(larrInfo(1).Trim)
530:     mintTabWidth = zalnolorUtils.ToInteger(larrInfo(2).Trim)
540:     mintTabHeight = zalnolorUtils.ToInteger(larrInfo(3).Trim)
       End If
550: End If
560: mintLevel = zalnolorUtils.ToInteger(lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Level")))
570: mintTabIndex = zalnolorUtils.ToInteger(lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("TabIndex")))
580: If (mstrName.Length = 0) Then
       'give a default name if this control does not have one
590:   mstrName = DateTime.Now.TimeOfDay.TotalSeconds & "_" & mintTabIndex & "_" & Guid.NewGuid().ToString("N")
600: End If
610: lstrVisible = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Visible"))
620: If lstrVisible.Length > 0 Then
630:   mfVisible = zalnolorUtils.ToBoolean(lstrVisible)
640: End If
650: lstrIdx = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Index"))
660: If lstrIdx.Length > 0 Then
670:   Me.mintIndex = zalnolorUtils.ToInteger(lstrIdx)
680: End If
     ' A missing TabPageIndex resets the value to -1, so AddXML omits it rather than writing 0.
     lstrTabPageIndex = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("TabPageIndex"))
     If lstrTabPageIndex.Length > 0 Then
       mintTabPageIndex = zalnolorUtils.ToInteger(lstrTabPageIndex)
     Else
       mintTabPageIndex = -1
     End If
700: mstrControlSectionName = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("SectionName"))
710: mstrParentControlName = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("ParentControlName"))
     ' This comparison is case-sensitive, unlike the lowercased tests in the Is* properties.
     If (Me.mstrTagName = "NavigationControl") Then
       mNavigationSubformHeight = zalnolorUtils.ToInteger(lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("NavigationSubformHeight")))
     End If
720: If (ControlType <> "Label") Then
730:   mstrIndexes = lorbetec.Utils.GetXmlAttributeValue(lxmlNode.Attributes("Indexes"))
       If (mstrIndexes Is Nothing) Then mstrIndexes = String.Empty
740:   If (mstrIndexes.Length = 0) Then
         ' Without an Indexes attribute, index text comes from the caption with every ampersand
         ' removed. Labels skip this block.
         mstrIndexes = Replace(zalnolorUtils.MakeIndexValue(Me.Caption), "&", "")
860:   End If
870: End If
880: larrControlNodes = lxmlDoc.SelectSingleNode("//" & Me.mstrTagName & "/Controls")
890: If Not larrControlNodes Is Nothing Then
900:   lxmlChildNodes = larrControlNodes.ChildNodes
910:   If Not lxmlChildNodes Is Nothing Then
920:     If lxmlChildNodes.Count > 0 Then
930:       For i = 0 To lxmlChildNodes.Count - 1
940:         lxmlNode = lxmlChildNodes.Item(i)
950:         lobjXmlControl = New XmlControl
             ' The offset is copied before Init and Parse so that the child can pass it on to its
             ' own children.
             lobjXmlControl.FormOffset = Me.FormOffset
960:         lobjXmlControl.Init(Me.mintLevel + 1, Me)
970:         lResult = lobjXmlControl.Parse(lxmlNode.OuterXml)
980:         If lResult <> 0 Then
               ' A child's failure stops the loop: remaining siblings are not parsed and the
               ' failed child is not added. The error number then propagates up the tree.
               Parse = lResult
1040:          GoTo ExitFunction
1060:        Else
               ' adds the control to the collection
1070:          mcolControls.Add(lobjXmlControl, lobjXmlControl.Name)
1080:        End If
1090:      Next
1100:    End If
1110:  End If
1120: End If
' Shared exit for success, for a child's failure and for the error handler.
ExitFunction:
1170: Exit Function
' Any raised error lands here, including a duplicate child Name rejected by Collection.Add.
ErrorHandler:
1180: Parse = Err.Number
      ' Makes sure Indexes is not Nothing after a failed parse, so that AddXML's Length tests
      ' still work.
      If (mstrIndexes Is Nothing) Then mstrIndexes = String.Empty
1200: Resume ExitFunction
1210: Resume
  End Function
 
  ''' <summary>
  ''' Writes one element named by the tag. Location and Size are always written; most other
  ''' attributes are written only when they differ from the defaults Parse assumes. Children follow,
  ''' recursively, inside a Controls element in collection order.
  ''' </summary>
  Public Sub AddXML(ByRef xmlTextWriter As System.Xml.XmlTextWriter)
    If (mstrIndexes Is Nothing) Then mstrIndexes = String.Empty
    With xmlTextWriter
      .WriteStartElement(Me.mstrTagName)
      'remove special characters
      .WriteAttributeString("Name", Me.Name4Xml)
      If Me.mstrText.Length > 0 Then .WriteAttributeString("Text", ProcessSpecialChars.ReplaceSpecialChars(Me.mstrText))
      If Me.mstrDescription.Length > 0 Then .WriteAttributeString("Description", ProcessSpecialChars.ReplaceSpecialChars(Me.mstrDescription))
      If ClassName.Length > 0 Then .WriteAttributeString("ClassName", Me.ClassName)
      ' OriginalClassName is written only when it differs from ClassName, which itself falls back
      ' to the tag name.
      If (Me.OriginalClassName.Length > 0) Then
        If (Me.ClassName <> Me.OriginalClassName) Then
          .WriteAttributeString("OriginalClassName", Me.OriginalClassName)
        End If
      End If
      ' Written as "a, b" so that Parse's Split on "," plus Trim reads the same numbers back.
      .WriteAttributeString("Location", mintLeft & ", " & mintTop)
      .WriteAttributeString("Size", mintWidth & ", " & mintHeight)
      ' The -1 sentinel for an unset tab index suppresses the attribute.
      If mintTabIndex > -1 Then .WriteAttributeString("TabIndex", mintTabIndex)
      If (mintIndex > 0) Then .WriteAttributeString("Index", mintIndex)
      If mintHelpContextId > 0 Then .WriteAttributeString("HelpContextId", mintHelpContextId)
      ' Only the picture folder name and the file name are written. When Parse reads PicFileName
      ' it keeps only the file name and joins it with the picture folder.
      If Me.mstrPicFullPath.Length > 0 Then .WriteAttributeString("PicFileName", Path.Combine(AppSettings.PictureFolderName, Path.GetFileName(Me.mstrPicFullPath)))

      ' CStr(False) writes "False", which Parse passes to ToBoolean on reading.
      If (Not mfVisible) Then .WriteAttributeString("Visible", CStr(mfVisible))
      ' HotSpot is computed through Properties, and so through the parent chain, each time the
      ' control is written.
      If CStr(Me.Properties("HotSpot")).Length > 0 Then .WriteAttributeString("HotSpot", CStr(Me.Properties("HotSpot")))
      If CStr(Me.Properties("TabPageTab")).Length > 0 Then .WriteAttributeString("TabPageTab", CStr(Me.Properties("TabPageTab")))
      If Me.mstrControlSectionName.Length > 0 Then .WriteAttributeString("SectionName", ProcessSpecialChars.ReplaceSpecialChars(Me.mstrControlSectionName))
      If Me.mstrParentControlName.Length > 0 Then .WriteAttributeString("ParentControlName", ProcessSpecialChars.ReplaceSpecialChars(Me.mstrParentControlName))
      ' A level of 0 is the default and is omitted.
      If Me.mintLevel > 0 Then .WriteAttributeString("Level", Me.mintLevel)
      If mintTabPageIndex > -1 Then .WriteAttributeString("TabPageIndex", mintTabPageIndex)
      ' BookmarkName is written only when it differs from Name, because the getter falls back to
      ' Name anyway.
      If (Me.mstrHtmlBookMarkName.Length > 0 AndAlso Me.mstrHtmlBookMarkName <> Me.mstrName) Then
        .WriteAttributeString("BookmarkName", ProcessSpecialChars.ReplaceSpecialChars(Me.mstrHtmlBookMarkName))
      End If
      ' Unlike Parse, this derivation runs for labels too, and it stores the result in the field,
      ' so the control keeps it after writing.
      If (Me.mstrIndexes.Length = 0 AndAlso Me.Caption.Length > 0) Then
        Me.mstrIndexes = Replace(zalnolorUtils.MakeIndexValue(Me.Caption), "&", "")
      End If
      If (Me.mstrIndexes.Length > 0) Then
        .WriteAttributeString("Indexes", ProcessSpecialChars.ReplaceSpecialChars(Me.mstrIndexes))
      End If
      If (Me.NavigationSubformHeight > 0) Then
        .WriteAttributeString("NavigationSubformHeight", Me.NavigationSubformHeight)
      End If

      ' With no children no Controls element is written, and Parse's XPath then finds nothing for
      ' this control.
      If mcolControls.Count > 0 Then
        .WriteStartElement("Controls")
        Dim lobjXmlControl As XmlControl
        ' Output follows collection order, so calling SortControlsUsingTabIndex first writes
        ' children in tab order.
        For Each lobjXmlControl In mcolControls
          lobjXmlControl.AddXML(xmlTextWriter)
        Next
        .WriteEndElement()
      End If
      ' An unnamed control still needs a key for its parent's collection. It gets seconds since
      ' midnight, its tab index and a unique suffix.
      .WriteEndElement()
    End With
  End Sub

  Public Property HasCaption() As Boolean
    Get
      Return mfHasCaption
    End Get
    Set(value As Boolean)
      mfHasCaption = value
    End Set
  End Property

  Public Property Handle() As Integer
    Get
      Return mintHandle
    End Get
    Set(value As Integer)
      mintHandle = value
    End Set
  End Property

  Public ReadOnly Property Parent() As Object
    Get
      Parent = mobjParent
    End Get
  End Property

  ''' <summary>
  ''' String-keyed lookup; the keys are case-sensitive. An unknown key returns Nothing. An error
  ''' while a value is computed, for example a HotSpot that needs a missing parent, jumps to the
  ''' exit and also returns Nothing.
  ''' </summary>
  Public ReadOnly Property Properties(vvarIdx As Object) As Object
    Get
      On Error GoTo ErrorHandler

      Select Case vvarIdx.ToString
        Case "Name"
          Properties = mstrName
        Case "BookmarkName"
          Properties = mstrHtmlBookMarkName
        Case "Text"
          Properties = mstrText
        Case "Width"
          Properties = mintWidth
        Case "Height"
          Properties = mintHeight
        Case "Top"
          Properties = mintTop
        Case "Left"
          Properties = mintLeft
        Case "TabIndex"
          Properties = mintTabIndex
        Case "Visible"
          Properties = mfVisible
        Case "Index"
          Properties = (Me.mintIndex)
        Case "HelpContextId"
          Properties = mintHelpContextId
        Case "ClassName"
          Properties = mstrClassName
        Case "OriginalClassName"
          Properties = mstrOriginalClassName
        Case "TabPageTab"
          If mintTabLeft > -1 Then
            ' Same order as the TabPageTab attribute Parse reads, joined without spaces. For
            ' example "10,5,80,20".
            Properties = mintTabLeft & "," & mintTabTop & "," & mintTabWidth & "," & mintTabHeight
          Else
            Properties = ""
          End If
        Case "HotSpot"
          ' A negative Left gives an empty HotSpot, so AddXML omits the attribute.
          If (mintLeft > -1) Then
            Properties = Me.HotSpotLeft() & "," & Me.HotSpotTop() & "," & Me.HotSpotRight() & "," & Me.HotSpotBottom()
          Else
            Properties = ""
          End If
        Case Else
          Properties = Nothing
      End Select
ExitProperty:
      Exit Property
ErrorHandler:
      Resume ExitProperty
    End Get
  End Property

  ''' <summary>
  ''' Falls back to the tag name when no ClassName attribute was read.
  ''' </summary>
  Public ReadOnly Property ClassName() As String
    Get
      If mstrClassName.Length > 0 Then Return mstrClassName
      Return mstrTagName
    End Get
  End Property

  Public ReadOnly Property OriginalClassName() As String
    Get
      Return mstrOriginalClassName
    End Get
  End Property

  Public ReadOnly Property PicLocalPath() As String
    Get
      Return mstrPicFullPath
    End Get
  End Property

  Public Property PicFullPath() As String
    Get
      Return mstrPicFullPath
    End Get
    Set(value As String)
      mstrPicFullPath = value
    End Set
  End Property

  ''' <summary>
  ''' Insertion sort by TabIndex into a new collection, applied recursively to each child's
  ''' children. Each control goes before the first one with a strictly greater TabIndex, so equal
  ''' values keep their order. Example: 2, 0, 2, 1 becomes 0, 1, then the two 2s in their first
  ''' order.
  ''' </summary>
  Public Sub SortControlsUsingTabIndex()
    On Error GoTo ErrorHandler
    Dim lcolControls As New Collection
    Dim objChildXmlControl As XmlControl
    Dim objChildXmlControl2 As XmlControl
    Dim fAdded As Boolean
    Dim lintControlCount2 As Integer
    For Each objChildXmlControl In mcolControls
      If (lcolControls.Count = 0) Then
        lcolControls.Add(objChildXmlControl, objChildXmlControl.Name)
      Else
        fAdded = False
        For lintControlCount2 = 1 To lcolControls.Count
          objChildXmlControl2 = lcolControls.Item(lintControlCount2)
          If (objChildXmlControl2.TabIndex > objChildXmlControl.TabIndex) Then
            ' The third argument of Collection.Add is the 1-based position to insert before.
            lcolControls.Add(objChildXmlControl, objChildXmlControl.Name, lintControlCount2)
            fAdded = True
            Exit For
          End If
        Next

        If Not fAdded Then
          lcolControls.Add(objChildXmlControl, objChildXmlControl.Name)
        End If
      End If
      If objChildXmlControl.Controls.Count > 0 Then
        objChildXmlControl.SortControlsUsingTabIndex()
      End If
    Next
    ' Reached only when every insert succeeds. An error exits early and keeps the old order,
    ' although children already sorted stay sorted.
    mcolControls = lcolControls
ExitSub:
    Exit Sub
ErrorHandler:
    Resume ExitSub
  End Sub

  Public Property TabLeft() As Integer
    Get
      TabLeft = Me.mintTabLeft
    End Get
    Set(value As Integer)
      Me.mintTabLeft = value
    End Set
  End Property

  Public Property TabTop() As Integer
    Get
      TabTop = Me.mintTabTop
    End Get
    Set(value As Integer)
      Me.mintTabTop = value
    End Set
  End Property

  Public ReadOnly Property TabWidth() As Integer
    Get
      TabWidth = Me.mintTabWidth
    End Get
  End Property

  Public ReadOnly Property TabHeight() As Integer
    Get
      TabHeight = Me.mintTabHeight
    End Get
  End Property

  ''' <summary>
  ''' Tab rectangle positions add only the client-area offset, with no Vista shift and no parent tab
  ''' subtraction.
  ''' </summary>
  Public ReadOnly Property TabHotSpotLeft() As Integer
    Get
      Return ClientAreaOffsetX + mintTabLeft
    End Get
  End Property

  Public ReadOnly Property TabHotSpotTop() As Integer
    Get
      Return ClientAreaOffsetY + mintTabTop
    End Get
  End Property

  Public ReadOnly Property TabHotSpotRight() As Integer
    Get
      Return TabHotSpotLeft() + mintTabWidth
    End Get
  End Property

  Public ReadOnly Property TabHotSpotBottom() As Integer
    Get
      Return TabHotSpotTop() + mintTabHeight
    End Get
  End Property

  ''' <summary>
  ''' Tag comparisons here lowercase both sides, so "tabpage" and "TabPage" both match.
  ''' </summary>
  Public ReadOnly Property IsTabPage() As Boolean
    Get
      Return (Me.mstrTagName.ToLower = "TabPage".ToLower)
    End Get
  End Property

  Public ReadOnly Property IsTabControl() As Boolean
    Get
      Return (Me.mstrTagName.ToLower = "TabControl".ToLower)
    End Get
  End Property

  Public ReadOnly Property IsSubFormOrSubReport() As Boolean
    Get
      Return (Me.mstrTagName.ToLower = "Subform".ToLower) Or (Me.mstrTagName.ToLower = "Subreport".ToLower)
    End Get
  End Property

  Public ReadOnly Property IsNavigationButton() As Boolean
    Get
      Return (Me.mstrTagName.ToLower = "navigationbutton")
    End Get
  End Property

  ''' <summary>
  ''' Compares the runtime type name. A parent of Nothing gives "Nothing", so the result is False.
  ''' </summary>
  Public ReadOnly Property ParentObjectIsForm() As Boolean
    Get
      Dim lfParentIsForm As Boolean
      Try
        lfParentIsForm = (TypeName(mobjParent) = "XmlForm")
      Catch ex As Exception
        lfParentIsForm = False
      End Try
      Return lfParentIsForm
    End Get
  End Property

  Public ReadOnly Property IsForm() As Boolean
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property TabPageIndex() As Integer
    Get
      Return Me.mintTabPageIndex
    End Get
  End Property

  ''' <summary>
  ''' The getter falls back to Name unchanged; otherwise it replaces spaces with underscores, so
  ''' "Order Date" becomes "Order_Date". The setter stores the raw text.
  ''' </summary>
  Public Property HtmlBookMarkName() As String
    Get
      If Me.mstrHtmlBookMarkName.Length = 0 Then
        Return Me.mstrName
      Else
        Return Replace(Me.mstrHtmlBookMarkName, " ", "_")
      End If
    End Get
    Set(value As String)
      Me.mstrHtmlBookMarkName = value
    End Set
  End Property

  ''' <summary>
  ''' Unlike HtmlBookMarkName, this returns the raw bookmark text, with spaces kept.
  ''' </summary>
  Public ReadOnly Property UniqueNameWithinXmlForm() As String
    Get
      If (Me.mstrHtmlBookMarkName.Length > 0) Then Return Me.mstrHtmlBookMarkName

      Return Me.mstrName
    End Get
  End Property

  ''' <summary>
  ''' Looks up the collection by key. A missing key raises and gives False.
  ''' AssignControlsBookmarkNames stores each name as both key and value, so a present key compares
  ''' equal.
  ''' </summary>
  Public ReadOnly Property BmkDefined(vstrBmkName As String, ByVal rcol As Collection) As Boolean
    Get
      Try
        BmkDefined = (CStr(rcol.Item(vstrBmkName)) = vstrBmkName)
      Catch ex As Exception
        BmkDefined = False
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Tries the control's Name first, then Name1 through Name1000. For example, with "Total" and
  ''' "Total1" already used it returns "Total2". If all of them are taken it returns an empty
  ''' string.
  ''' </summary>
  Private Function GetBmkName(ByRef rctl As XmlControl, ByRef rcol As Collection) As String
    Dim lintI As Integer
    Dim lstrBmkName As String = String.Empty
    Dim lstrBmkNameAdjusted As String = String.Empty
    lstrBmkName = rctl.Name
    If (Not Me.BmkDefined(lstrBmkName, rcol)) Then
      Return lstrBmkName
    End If
    For lintI = 1 To 1000
      lstrBmkNameAdjusted = lstrBmkName & lintI
      If Not Me.BmkDefined(lstrBmkNameAdjusted, rcol) Then
        Return lstrBmkNameAdjusted
      End If
    Next
    Return String.Empty
  End Function

  ''' <summary>
  ''' Walks the tree depth-first, naming each control before its children. rcolTest must be shared
  ''' across the whole walk for names to stay unique, and it can be pre-filled to reserve names.
  ''' </summary>
  Public Sub AssignControlsBookmarkNames(ByRef rcolControls As Collection, _
                                          ByRef rcolTest As Collection)
    Dim lctrlCurrent As XmlControl
    Dim lstrBmkName As String

    For Each lctrlCurrent In rcolControls
      lstrBmkName = GetBmkName(lctrlCurrent, rcolTest)
      lctrlCurrent.HtmlBookMarkName = lstrBmkName
      ' The name is added as both value and key, which is the form BmkDefined checks for.
      rcolTest.Add(lstrBmkName, lstrBmkName)
      ' Because the parent is named first, a child sharing its parent's Name gets a numeric
      ' suffix.
      lctrlCurrent.AssignControlsBookmarkNames(lctrlCurrent.Controls, rcolTest)
    Next

  End Sub

End Class
