' Computes pixel offsets of a Microsoft Access form's client area and of each of its sections, for
' a form given directly or found through one of its controls, and writes the section layout as
' XML. Every public member first calls Init, which reads the Windows non-client metrics and the
' form's view, border style and section heights into the instance fields. The offset routines then
' read those fields, so their results only hold for the form most recently passed to Init.
' givenSectionClientAreaOffsetY also sets the section name field that ControlSectionName returns.
' On Access versions above 11, a form whose window exactly covers the MDI client area gets zero
' form offsets.
Option Compare Text

Imports Microsoft.Office.Interop

Class AccFormDimensions
    Private mfRulerOn As Boolean
    Private mfFormHeaderFooterOn As Boolean
    Private mfPageHeaderFooterOn As Boolean
    ''' <summary>
    ''' Caption height plus TITLE_HEIGHT_ADDENDUM in pixels, or 0 for a form shown with no border.
    ''' </summary>
    Private mintTitleHeight As Integer
    ''' <summary>
    ''' Outside form view this is the scroll-bar height plus one; in form view it is 0. One bar is
    ''' counted for each section above a given section.
    ''' </summary>
    Private mintSectionTitleHeight As Integer
    Private mintRulerHeight As Integer
    Private mintRulerWidth As Integer
    Private mintBorderWidth As Integer
    Private mintUpSectionsQty As Integer
    Private mintLeft As Integer
    Private mintTop As Integer
    Private mintRight As Integer
    Private mintBottom As Integer
    Private mintRecordSelectorWidth As Integer
    ''' <summary>
    ''' Section heights in pixels, converted from twips by Init; a section the form lacks reads as
    ''' 0.
    ''' </summary>
    Private mintHeaderSectionHeight As Integer
    Private mintPageHeaderSectionHeight As Integer
    Private mintFooterSectionHeight As Integer
    Private mintPageFooterSectionHeight As Integer
    Private mintDetailSectionHeight As Integer
    Private mintMaxHeight As Integer
    Private mintMinHeight As Integer
    Private mintHeightMenus As Integer
    ''' <summary>
    ''' Section index of the control most recently passed to a ControlSection* method.
    ''' </summary>
    Private mintSectionNumber As Short
    ''' <summary>
    ''' Set as a side effect of givenSectionClientAreaOffsetY; unknown section numbers leave the
    ''' previous name in place.
    ''' </summary>
    Private mstrSectionName As String

    ''' <summary>
    ''' Border width is the system border width times 4. For example, an iBorderWidth of 1 gives 4
    ''' pixels.
    ''' </summary>
    Private Const BORDER_WIDTH_MULTIPLIER As Integer = 4
    Private Const TITLE_HEIGHT_ADDENDUM As Integer = 3
    Private Const SECTION_TITLE_HEIGHT_ADDENDUM As Integer = 1

    ''' <summary>
    ''' Treats the form as tabbed when all four edges of its window rectangle equal those of the
    ''' Access main window's MDIClient child. Any error, such as an object without hWnd, leaves the
    ''' default result False.
    ''' </summary>
    Private Function IsTabbed(ByRef frm As Object) As Boolean

        On Error GoTo L1

        Dim hwnd As Int32
        Dim rcForm As User32.RECT
        Dim rcHyperionCanvasSldeshow As User32.RECT

        User32.GetWindowRect(frm.hWnd, rcForm)
        ' Finds the first child of the Access main window with class "MDIClient" and any title.
        hwnd = User32.FindWindowEx(Connect.CurrentApplication.hWndAccessApp, 0, "MDIClient", vbNullString)
        User32.GetWindowRect(hwnd, rcHyperionCanvasSldeshow)

        If rcForm.Left = rcHyperionCanvasSldeshow.Left And
                     rcForm.Right = rcHyperionCanvasSldeshow.Right And
                     rcForm.Top = rcHyperionCanvasSldeshow.Top And
                     rcForm.Bottom = rcHyperionCanvasSldeshow.Bottom Then
            IsTabbed = True
        Else
            IsTabbed = False
        End If

L0:
        Exit Function

L1:
        ' Resume clears the error state before leaving, and the function returns False.
        Resume L0
    End Function

    ''' <summary>
    ''' Reads the metrics fresh on each call and returns the system scroll-bar width, the same value
    ''' Init uses for record selectors. The success flag from SystemParametersInfo is not checked.
    ''' </summary>
    Public ReadOnly Property DatasheetFormRecordSelectorWidth() As Integer
        Get
            Dim nm As User32.NONCLIENTMETRICS
            Dim boolResult As Boolean

            nm = New User32.NONCLIENTMETRICS()
            ' SPI_GETNONCLIENTMETRICS requires cbSize to hold the marshaled structure size before
            ' the call.
            nm.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(nm)

            boolResult = User32.SystemParametersInfo(User32.SPI_GETNONCLIENTMETRICS, nm.cbSize, nm, 0) <> 0

            Return nm.iScrollWidth
        End Get
    End Property
    ''' <summary>
    ''' Returns the small-caption height from a fresh metrics read.
    ''' </summary>
    Public ReadOnly Property DatasheetFormTitleHeight() As Integer
        Get
            Dim nm As User32.NONCLIENTMETRICS
            Dim boolResult As Boolean

            nm = New User32.NONCLIENTMETRICS()
            nm.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(nm)

            boolResult = User32.SystemParametersInfo(User32.SPI_GETNONCLIENTMETRICS, nm.cbSize, nm, 0) <> 0

            Return nm.iSMCaptionHeight
        End Get
    End Property
    ''' <summary>
    ''' X offset is the border width plus the ruler width. With the ruler off, Init sets the ruler
    ''' width equal to the border width, so a thick border of 4 gives 8. With the ruler on and a
    ''' scroll width of 17, the ruler width is 21 and the offset is 25.
    ''' </summary>
    Default Public ReadOnly Property FormClientAreaOffsetX(ByVal rfrm As Object, ByVal vfRulerOn As Boolean) As Integer
        Get
            Dim vintX As Integer

            Call Init(rfrm, vfRulerOn)
            vintX = mintBorderWidth + mintRulerWidth
            If zalnolorUtils.AccessVersion > 11 Then
                If IsTabbed(rfrm) Then
                    vintX = 0
                End If
            End If
            Return vintX
        End Get
    End Property

    ''' <summary>
    ''' Y offset is the border plus the ruler height plus the title. For example, form view with
    ''' BorderStyle 2, caption 22 and border metric 1 gives 4 + 0 + 25 = 29 with the ruler off. With
    ''' the ruler on, the ruler height becomes 0 + 4, giving 33.
    ''' </summary>
    Public ReadOnly Property FormClientAreaOffsetY(ByVal rfrm As Object, ByVal vfRulerOn As Boolean) As Integer
        Get

            Dim vintY As Integer

            Call Init(rfrm, vfRulerOn)
            vintY = mintBorderWidth + mintRulerHeight + mintTitleHeight
            ' Val takes the leading number of the version string, so "14.0" gives 14.
            If Val(rfrm.Application.Version) > 11 Then
                If IsTabbed(rfrm) Then
                    vintY = 0
                End If
            End If

            Return vintY
        End Get
    End Property

    ''' <summary>
    ''' Because Init zeroes the width outside form view, this is nonzero only for a form in form
    ''' view that shows record selectors.
    ''' </summary>
    Public ReadOnly Property FormRecordSelectorWidth(ByVal rctl As Object, ByVal vfRulerOn As Boolean) As Integer
        Get
            Dim rfrm As Object = myForm(rctl)

            Init(rfrm, vfRulerOn)

            Return mintRecordSelectorWidth
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw height in twips. On Error Resume Next makes a missing section return the
    ''' default 0.
    ''' </summary>
    Private ReadOnly Property SectionHeight(ByVal rfrm As Object, ByVal intSecCode As Short) As Double
        Get
            On Error Resume Next
            Return rfrm.Section(intSecCode).Height
        End Get
    End Property

    ''' <summary>
    ''' True only when the section can be read and its height exceeds -503. An error, such as a
    ''' missing section, jumps to L0 and returns the default False.
    ''' </summary>
    Private ReadOnly Property SectionOn(ByVal rfrm As Object, ByVal intSecCode As Short) As Boolean
        Get
            On Error GoTo L0

            If rfrm.Section(intSecCode).Height > -503 Then
                Return True
            End If
L0:

        End Get
    End Property

    ''' <summary>
    ''' Walks the Parent chain upward from the control's parent until the type name marks a form or
    ''' report. It returns Nothing when a parent is Nothing or when any exception occurs.
    ''' </summary>
    Private ReadOnly Property myForm(ByVal rctl As Object) As Object
        Get
            Dim rctlParent As Object = Nothing

            Try
                rctlParent = rctl.Parent

                If rctlParent IsNot Nothing Then
                    Do Until zalnolorUtils.ObjectTypeNamePrefixIsFormOrReport(TypeName(rctlParent))
                        rctlParent = rctlParent.Parent
                        'Get out if we don't find form, eg. - via ctls collection.
                        If rctlParent Is Nothing Then Exit Do
                    Loop
                End If
            Catch ex As Exception

            End Try

            Return rctlParent
        End Get
    End Property

    ''' <summary>
    ''' The Y offset result is discarded; the call is made only because it sets mstrSectionName for
    ''' the control's section.
    ''' </summary>
    Public Function ControlSectionName(ByRef vbc As Object, ByVal vfRulerOn As Boolean) As String
        Dim rfrm As Object = myForm(vbc)

        Call Init(rfrm, vfRulerOn)
        mintSectionNumber = vbc.Section
        Dim vlngSectionOffsetY As Integer
        vlngSectionOffsetY = givenSectionClientAreaOffsetY(mintSectionNumber)

        Return mstrSectionName

    End Function

    ''' <summary>
    ''' Always 0, because givenSectionClientAreaOffsetX ignores the section.
    ''' </summary>
    Public Function ControlSectionOffsetX(ByRef vbc As Object, ByVal vfRulerOn As Boolean) As Integer
        Dim rfrm As Object = myForm(vbc)

        Call Init(rfrm, vfRulerOn)
        mintSectionNumber = vbc.Section

        Return givenSectionClientAreaOffsetX(mintSectionNumber)

    End Function

    ''' <summary>
    ''' Y offset of the top of the control's section, counted from the top of the client area.
    ''' </summary>
    Public Function ControlSectionOffsetY(ByRef vbc As Object, ByVal vfRulerOn As Boolean) As Integer
        Dim rfrm As Object = myForm(vbc)

        Call Init(rfrm, vfRulerOn)
        mintSectionNumber = vbc.Section

        Return givenSectionClientAreaOffsetY(mintSectionNumber)

    End Function
    ''' <summary>
    ''' Comes from Init: 0 in form view, scroll height plus one otherwise.
    ''' </summary>
    Public Function ControlSectionTitleHeight(ByRef vbc As Object, ByVal vfRulerOn As Boolean) As Integer
        Dim rfrm As Object = myForm(vbc)

        Call Init(rfrm, vfRulerOn)

        Return mintSectionTitleHeight

    End Function


    ''' <summary>
    ''' Writes a Sections element to a writer the caller keeps open. When the form header is on, it
    ''' writes all five sections in display order, and a missing page header or footer shows height
    ''' 0. Otherwise it writes only Detail.
    ''' </summary>
    Public Sub SectionsXML(ByVal rfrmActual As Object, ByRef xmlWriter As Xml.XmlTextWriter, ByVal vfRulerOn As Boolean)
        Const ACDETAIL As Short = 0
        Const ACFOOTER As Short = 2
        Const ACHEADER As Short = 1
        Const ACPAGEFOOTER As Short = 4
        Const ACPAGEHEADER As Short = 3

        Call Init(rfrmActual, vfRulerOn)

        xmlWriter.WriteStartElement("Sections")

        If mfFormHeaderFooterOn Then
            SectionXml(xmlWriter, (ACHEADER), "Header", mintHeaderSectionHeight)
            SectionXml(xmlWriter, (ACPAGEHEADER), "PageHeader", mintPageHeaderSectionHeight)
            SectionXml(xmlWriter, (ACDETAIL), "Detail", mintDetailSectionHeight)
            SectionXml(xmlWriter, (ACPAGEFOOTER), "PageFooter", mintPageFooterSectionHeight)
            SectionXml(xmlWriter, (ACFOOTER), "Footer", mintFooterSectionHeight)
        Else
            SectionXml(xmlWriter, (ACDETAIL), "Detail", mintDetailSectionHeight)
        End If

        xmlWriter.WriteEndElement()

    End Sub
    ''' <summary>
    ''' CurrentView 1 is form view. An error skips the assignment, so the result stays False.
    ''' </summary>
    Private Function FormIsInNormalView(ByRef rfrm As Object) As Boolean
        On Error Resume Next
        FormIsInNormalView = rfrm.currentview = 1

    End Function
    ''' <summary>
    ''' CurrentView 2 is datasheet view, and any error forces False.
    ''' </summary>
    Private Function FormIsInDatasheetView(ByRef robj As Object) As Boolean
        Const ACDATASHEET As Short = 2
        On Error Resume Next

        FormIsInDatasheetView = robj.currentview = ACDATASHEET

        If Err.Number <> 0 Then FormIsInDatasheetView = False

    End Function
    ''' <summary>
    ''' In form view the result follows the RecordSelectors property; datasheet view always counts
    ''' as having selectors. Other views and errors give False.
    ''' </summary>
    Private Function FormHasRecordSelector(ByRef rfrm As Object) As Boolean
        On Error GoTo L0
        FormHasRecordSelector = False

        If FormIsInNormalView(rfrm) Then
            FormHasRecordSelector = rfrm.RecordSelectors = True
        ElseIf FormIsInDatasheetView(rfrm) Then
            FormHasRecordSelector = True
        End If
L0:
    End Function
    ''' <summary>
    ''' Refreshes every cached field from the system metrics and the form, so it must run before any
    ''' offset routine reads them.
    ''' </summary>
    Private Sub Init(ByRef rfrmActual As Object, ByVal vfRulerOn As Boolean)

        Const ACDETAIL As Short = 0
        Const ACFOOTER As Short = 2
        Const ACHEADER As Short = 1
        Const ACNONE As Short = 0
        Const ACPAGEFOOTER As Short = 4
        Const ACPAGEHEADER As Short = 3
        Const ACTHICK As Short = 2

        mfRulerOn = vfRulerOn

        Dim nm As User32.NONCLIENTMETRICS
        Dim boolResult As Boolean

        nm = New User32.NONCLIENTMETRICS()
        nm.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(nm)

        boolResult = User32.SystemParametersInfo(User32.SPI_GETNONCLIENTMETRICS, nm.cbSize, nm, 0) <> 0

        ' Stored for reference; these three values do not enter any offset computed in this class.
        mintMaxHeight = nm.iCaptionHeight  ' GetSystemMetrics(SM_CYCAPTION)
        mintMinHeight = nm.iSMCaptionHeight   ' GetSystemMetrics(SM_CYSMCAPTION)
        mintHeightMenus = nm.iMenuHeight    '  GetSystemMetrics(SM_CYMENU)

        ' Any view other than form view, including an unreadable view, uses the thick-border
        ' sizes.
        If FormIsInNormalView(rfrmActual) = False Then
            ' BorderStyle is ignored in Datasheet view
            mintBorderWidth = nm.iBorderWidth * BORDER_WIDTH_MULTIPLIER
            mintTitleHeight = nm.iCaptionHeight + TITLE_HEIGHT_ADDENDUM
            If FormIsInDatasheetView(rfrmActual) Then
                mintRecordSelectorWidth = nm.iScrollWidth
            End If
        Else
            ' BorderStyle 0 gives no border and no title; styles 1 to 3 keep the title, but only
            ' style 2 gets a border. For example, style 1 with caption 22 gives a border of 0 and
            ' a title of 25.
            Select Case rfrmActual.BorderStyle
                Case ACNONE
                    mintBorderWidth = 0
                    mintTitleHeight = 0
                Case 1, 2, 3
                    If rfrmActual.BorderStyle = ACTHICK Then
                        mintBorderWidth = nm.iBorderWidth * BORDER_WIDTH_MULTIPLIER
                    Else
                        mintBorderWidth = 0
                    End If
                    mintTitleHeight = nm.iCaptionHeight + TITLE_HEIGHT_ADDENDUM
                Case Else
                    mintBorderWidth = nm.iBorderWidth * BORDER_WIDTH_MULTIPLIER
                    mintTitleHeight = nm.iCaptionHeight + TITLE_HEIGHT_ADDENDUM
            End Select
        End If


        ' Outside form view, each section bar is the scroll height plus one, so 17 gives 18. This
        ' branch also resets the selector width to 0, including the datasheet value set above.
        If FormIsInNormalView(rfrmActual) = False Then
            mintSectionTitleHeight = nm.iScrollHeight + SECTION_TITLE_HEIGHT_ADDENDUM
            mintRecordSelectorWidth = 0
        Else
            mintSectionTitleHeight = 0
            mintRecordSelectorWidth = 0
            If FormHasRecordSelector(rfrmActual) Then
                mintRecordSelectorWidth = nm.iScrollWidth
            End If
        End If

        ' With the ruler on, the ruler height is the section bar plus the border, and the width is
        ' the scroll width plus the border. With it off, the width still equals the border width.
        If mfRulerOn Then
            mintRulerHeight = mintSectionTitleHeight + mintBorderWidth
            mintRulerWidth = nm.iScrollWidth + mintBorderWidth
        Else
            mintRulerHeight = 0
            mintRulerWidth = 0
            mintRulerWidth = mintBorderWidth
        End If


        ' Only the header and page-header sections are probed. Each flag also governs its matching
        ' footer in the offset and XML routines.
        mfFormHeaderFooterOn = SectionOn(rfrmActual, (ACHEADER))
        mfPageHeaderFooterOn = SectionOn(rfrmActual, (ACPAGEHEADER))

        ' We only need heights, so this will suffice
        mintHeaderSectionHeight = SectionHeight(rfrmActual, (ACHEADER)) / VB6Compatible.Screen_TwipsPerPixelY
        ' Converts twips to pixels by dividing by twips per pixel, so 1440 twips at 15 gives 96.
        ' The implicit conversion to Integer rounds to the nearest value.
        mintPageHeaderSectionHeight = SectionHeight(rfrmActual, (ACPAGEHEADER)) / VB6Compatible.Screen_TwipsPerPixelY
        mintFooterSectionHeight = SectionHeight(rfrmActual, (ACFOOTER)) / VB6Compatible.Screen_TwipsPerPixelY
        mintPageFooterSectionHeight = SectionHeight(rfrmActual, (ACPAGEFOOTER)) / VB6Compatible.Screen_TwipsPerPixelY
        mintDetailSectionHeight = SectionHeight(rfrmActual, (ACDETAIL)) / VB6Compatible.Screen_TwipsPerPixelY


    End Sub
    ''' <summary>
    ''' Sums, for each section shown above the requested one, its height plus one section bar. For
    ''' example, with the header on, page header off, bar 18, header 60 and detail 200, Detail gives
    ''' 78 and Footer gives 18 + 60 + 18 + 200 = 296. Header and unknown numbers give 0.
    ''' </summary>
    Private Function givenSectionClientAreaOffsetY(ByVal vlngSectionNo As Integer) As Integer

        ' vlngSectionNo = ACDETAIL _
        '               ACHEADER _
        '               ACFOOTER _
        '               ACPAGEHEADER _
        '               ACPAGEFOOTER
        Dim vintTop As Integer
        Dim vintTotalHeight As Integer
        vintTop = 0
        vintTotalHeight = 0
        Const ACDETAIL As Short = 0
        Const ACFOOTER As Short = 2
        Const ACHEADER As Short = 1
        Const ACPAGEFOOTER As Short = 4
        Const ACPAGEHEADER As Short = 3
        Select Case vlngSectionNo
            Case ACHEADER
                mstrSectionName = "Header"
            Case ACPAGEHEADER
                mstrSectionName = "PageHeader"
                If mfFormHeaderFooterOn Then
                    vintTop = mintSectionTitleHeight
                    vintTotalHeight = mintHeaderSectionHeight
                End If
            Case ACDETAIL
                mstrSectionName = "Detail"
                If mfFormHeaderFooterOn Then
                    vintTop = mintSectionTitleHeight
                    vintTotalHeight = mintHeaderSectionHeight
                End If
                If mfPageHeaderFooterOn Then
                    vintTop = vintTop + mintSectionTitleHeight
                    vintTotalHeight = vintTotalHeight + mintPageHeaderSectionHeight
                End If
            Case ACPAGEFOOTER
                mstrSectionName = "PageFooter"
                If mfFormHeaderFooterOn Then
                    vintTop = mintSectionTitleHeight
                    vintTotalHeight = mintHeaderSectionHeight
                End If
                If mfPageHeaderFooterOn Then
                    vintTop = vintTop + mintSectionTitleHeight
                    vintTotalHeight = vintTotalHeight + mintPageHeaderSectionHeight
                End If
                vintTop = vintTop + mintSectionTitleHeight
                vintTotalHeight = vintTotalHeight + mintDetailSectionHeight
            Case ACFOOTER
                mstrSectionName = "Footer"
                If mfFormHeaderFooterOn Then
                    vintTop = mintSectionTitleHeight
                    vintTotalHeight = mintHeaderSectionHeight
                End If
                If mfPageHeaderFooterOn Then
                    vintTop = vintTop + mintSectionTitleHeight
                    vintTotalHeight = vintTotalHeight + mintPageHeaderSectionHeight
                End If
                vintTop = vintTop + mintSectionTitleHeight
                vintTotalHeight = vintTotalHeight + mintDetailSectionHeight
                ' The page footer sits above the form footer only when the page header/footer pair
                ' is on.
                If mfPageHeaderFooterOn Then
                    vintTop = vintTop + mintSectionTitleHeight
                    vintTotalHeight = vintTotalHeight + mintPageFooterSectionHeight
                End If
        End Select
        givenSectionClientAreaOffsetY = vintTop + vintTotalHeight
        Exit Function

    End Function
    ''' <summary>
    ''' Sections always start at the left edge, so every section number gives 0.
    ''' </summary>
    Private Function givenSectionClientAreaOffsetX(ByVal vlngSectionNo As Integer) As Integer

        Dim vintLeft As Integer

        vintLeft = 0
        givenSectionClientAreaOffsetX = vintLeft

    End Function


    ''' <summary>
    ''' Emits one Section element. ClientAreaOffset is "x, y", for example "0, 78".
    ''' FormRecordSelectorWidth appears only when nonzero, and Integer values are converted to
    ''' strings implicitly.
    ''' </summary>
    Private Sub SectionXml _
    (ByRef xmlWriter As Xml.XmlTextWriter, _
    ByVal vlngSectionNum As Integer, _
    ByVal vstrSectionName As String, _
    ByVal vlngSectionHeight As Integer)

        Dim vintX As Integer = givenSectionClientAreaOffsetX(vlngSectionNum)
        Dim vintY As Integer = givenSectionClientAreaOffsetY(vlngSectionNum)

        xmlWriter.WriteStartElement("Section")
        xmlWriter.WriteAttributeString("Name", vstrSectionName)

        xmlWriter.WriteAttributeString("ClientAreaOffset", vintX _
                                                         & ", " & vintY)

        If mintRecordSelectorWidth <> 0 Then
            xmlWriter.WriteAttributeString("FormRecordSelectorWidth", _
            mintRecordSelectorWidth)
        End If

        xmlWriter.WriteAttributeString("Height", vlngSectionHeight)
        xmlWriter.WriteAttributeString("DesignTimeHeaderHeight", _
        mintSectionTitleHeight)

        xmlWriter.WriteEndElement()

    End Sub

End Class
