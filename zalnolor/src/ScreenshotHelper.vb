Imports zalnolor.GlobalDefsAndVars
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging

Public Module ScreenshotHelper

  Private Const cNameModule As String = "ScreenshotHelper"

  ''Captures the entire desktop.
  Public Function CaptureScreen() As Image
    Dim intWnd As Integer

    ' Only the primary screen's size is used from origin 0,0, so parts of the desktop on other
    ' monitors fall outside the capture.
    intWnd = CInt(User32.GetDesktopWindow())

    Return CaptureWindow(intWnd, False, 0, 0, _
                          Screen.PrimaryScreen.Bounds.Width, _
                          Screen.PrimaryScreen.Bounds.Height)

  End Function

  ''''''''''''''''''''''''''''''''''''''
  ''Captures a window, given its handle.
  ''The whole window is captured. If you only want to capture the client area,
  ''set Client to True. Set to False if you want to capture the entire window.
  ''returns the image of the window.
  ''''''''''''''''''''''''''''''''''''''
  Public Function CaptureWindowByHwnd(ByRef hWnd As Integer, _
                                       Optional ByRef Client As Boolean = False _
                                       ) As System.Drawing.Image
    Dim rectWindow As New Rectangle

    If Client Then
      ' Only Width and Height of the rectangle are used. The capture always starts at 0,0 of the
      ' DC chosen by Client.
      rectWindow = User32.GetClientRectangle(CType(hWnd, IntPtr))
    Else
      rectWindow = User32.GetWindowRectangle(CType(hWnd, IntPtr))
    End If

    Return CaptureWindow(hWnd, Client, 0, 0, rectWindow.Width, rectWindow.Height)

  End Function

  ''''''''''''''''''''''''
  ''Captures any portion of a window.
  ''hWnd is the handle to the window which is to be captured.
  ''Left,Top,Width and Height are the dimensions of the area of the window
  ''to be captured. They must be specified in device coordinates.
  ''Normally, this would only be called after a call to CaptureWindow to
  ''get the window, following which you could determine the sub-area
  ''to be captured.
  ''returns the image of the captured area
  '''''''''''''''''''''''
  Public Function CaptureArea(ByRef hWnd As Integer, _
                               ByRef Left As Integer, _
                               ByRef Top As Integer, _
                               ByRef Width As Integer, _
                               ByRef Height As Integer) As Image

    ' This passes Client = True, so Left and Top are measured from the client area's top-left
    ' corner, not from the window's outer edge.
    Return CaptureWindow(hWnd, True, Left, Top, Width, Height)

  End Function

  ''Captures the area of the window given by rect.
  Public Function CaptureArea(ByVal hWnd As IntPtr, ByVal rect As Rectangle) As Bitmap

    Return CType(CaptureWindow(hWnd, True, rect.Left, rect.Top, rect.Width, rect.Height), Bitmap)

  End Function

  ''''''''''''''''''''
  ''Captures the ACTIVE window in the system. To do this,
  ''it finds the handle to the active window and passes
  ''that to CaptureWindow
  ''Normally returns the image of the window showing a title bar
  ''If the client area image is required (ie. no borders,titlebar etc)
  ''then set Client to True. Set it to false if you want everything
  ''''''''''''''''''
  Public Function CaptureActiveWindow(Optional ByRef Client As Boolean = False) As Image
    Dim IntWnd As Integer
    Dim rectWindow As New Rectangle

    ''get the handle of the desired window
    IntWnd = CInt(User32.GetForegroundWindow())

    '''Get the whole window, or only its client area
    If Client Then
      rectWindow = User32.GetClientRectangle(CType(IntWnd, IntPtr))
    Else
      rectWindow = User32.GetWindowRectangle(CType(IntWnd, IntPtr))
    End If

    Return CaptureWindow(IntWnd, Client, 0, 0, rectWindow.Width, rectWindow.Height)

  End Function

  ''''''''''''''''''''''''''''''''
  ''Captures a window. hWnd specifies what window to capture. If Client=True 
  ''then only the client area of the window is captured, else the entire window, 
  ''including title bar, menu and scroll bars, is captured.
  ''Note that this function captures whatever is visible within the area
  ''specified, at the time it is called. So overlapping windows, if present
  ''within the area to be captured, will also be captured.
  ''Note also that the window must be visible on the screen.
  ''
  ''returns the captured image.
  ''''''''''''''''''''''''''''''''
  Public Function CaptureWindow(ByVal hWndSrc As Integer, _
                                      ByVal Client As Boolean, _
                                      ByVal LeftSrc As Integer, _
                                      ByVal TopSrc As Integer, _
                                      ByVal WidthSrc As Integer, _
                                      ByVal HeightSrc As Integer _
                                      ) As Image

    Dim hWndPtr As New IntPtr(hWndSrc)
    Return CaptureWindow(hWndPtr, Client, LeftSrc, TopSrc, WidthSrc, HeightSrc)

  End Function

  Public Function CaptureWindow(ByVal hWndSrc As IntPtr, _
                                      ByVal Client As Boolean, _
                                      ByVal LeftSrc As Integer, _
                                      ByVal TopSrc As Integer, _
                                      ByVal WidthSrc As Integer, _
                                      ByVal HeightSrc As Integer _
                                      ) As Image

    Dim bm As System.Drawing.Bitmap
    Dim bHasPal As Integer
    Dim hBitmap As System.IntPtr
    Dim hOld As System.IntPtr
    Dim hdcDest As IntPtr
    Dim hdcSrc As IntPtr
    Dim newPal As IntPtr
    Dim oldPal As IntPtr
    Dim myPalette As GDI32.LOGPALETTE
    myPalette = New GDI32.LOGPALETTE


    ' Get screen DC
    If Client = True Then
      ' GetDC covers only the client area, while GetWindowDC includes the title bar, menu and
      ' borders. The source offsets are relative to whichever origin is chosen here.
      hdcSrc = CType(User32.GetDC(hWndSrc), IntPtr)
    Else
      hdcSrc = CType(User32.GetWindowDC(hWndSrc), IntPtr)
    End If


    ' Create a compatible DC
    hdcDest = GDI32.CreateCompatibleDC(hdcSrc)

    ' Create a compatible bitmap and save its GDI handle
    hBitmap = GDI32.CreateCompatibleBitmap(hdcSrc, WidthSrc, HeightSrc)
    ' SelectObject returns the bitmap previously selected in the DC. It is kept so it can be put
    ' back before the new bitmap is handed to FromHbitmap.
    hOld = GDI32.SelectObject(hdcDest, hBitmap)

    ' A zero handle means the bitmap could not be created. Callers must handle a Nothing result.
    If (hBitmap.ToInt32 = 0) Then
      GDI32.DeleteDC(hdcDest)
      User32.ReleaseDC(hWndSrc, hdcSrc)
      MessageBox.Show("Incorrect screenshot.")
      Return Nothing
    End If


    '' check for a palette (RASTERCAPS, RC_PALETTE)

    Dim curColorSdpec As Integer = GDI32.GetDeviceCaps(hdcSrc, 38)
    bHasPal = curColorSdpec And 256

    '' SIZEPALETTE
    Dim lPaletteSize As Integer = GDI32.GetDeviceCaps(hdcSrc, 104)

    ' bHasPal is 0 or 256. Combining it with And against the Boolean, where True is -1, leaves 256
    ' only when both conditions hold. The palette is copied only for 256-entry palettized
    ' displays.
    If bHasPal And (lPaletteSize = 256) Then
      myPalette.Initialize()
      ' &H300 is the GDI LOGPALETTE version value.
      myPalette.palVersion = &H300
      myPalette.palNumEntries = 256
      GDI32.GetSystemPaletteEntries(hdcSrc, 0, 256, myPalette.palPalEntry(0))
      newPal = GDI32.CreatePalette(myPalette)
      oldPal = CType(GDI32.SelectPalette(hdcDest, newPal, 0), IntPtr)
      GDI32.RealizePalette(hdcDest)
    End If

    '' copy the image to the bitmap (SRCCOPY)

    GDI32.BitBlt(hdcDest, 0, 0, WidthSrc, HeightSrc, hdcSrc, LeftSrc, TopSrc, &HCC0020)

    ' Putting the old bitmap back returns hBitmap, which deselects it so it can be read outside
    ' this DC.
    hBitmap = GDI32.SelectObject(hdcDest, hOld)

    If bHasPal And (lPaletteSize = 256) Then
      ' The original palette is restored before the DC is deleted.
      newPal = CType(GDI32.SelectPalette(hdcDest, oldPal, 0), IntPtr)
    End If


    GDI32.DeleteDC(hdcDest)
    User32.ReleaseDC(hWndSrc, hdcSrc)

    bm = Bitmap.FromHbitmap(hBitmap)
    GDI32.DeleteObject(hBitmap)

    Return bm

  End Function

End Module
