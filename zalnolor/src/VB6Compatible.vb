Module VB6Compatible

  ''Compatible functions not implemented in VB.Net

  Private Const TWIPS_PER_INCH As Single = 1440

  Public Function Screen_TwipsPerPixelX() As Integer
    ''Returns the width, in twips, of a horizontal screen pixel.

    Dim w As New System.Windows.Forms.Form
    ' The temporary form exists only to obtain a Graphics object for the screen DPI.
    Dim g As System.Drawing.Graphics = w.CreateGraphics
    Dim dpieX As Single = g.DpiX
    g.Dispose()
    w.Dispose()
    ' 1440 twips per inch divided by DPI: 96 DPI gives 15. CInt rounds, so 110 DPI gives 13.
    Return CInt(TWIPS_PER_INCH / dpieX)
  End Function

  Public Function Screen_TwipsPerPixelY() As Integer
    ''Returns the height, in twips, of a vertical screen pixel.

    Dim w As New System.Windows.Forms.Form
    Dim g As System.Drawing.Graphics = w.CreateGraphics
    Dim dpieY As Single = g.DpiY
    g.Dispose()
    w.Dispose()
    Return CInt(TWIPS_PER_INCH / dpieY)
  End Function

End Module
