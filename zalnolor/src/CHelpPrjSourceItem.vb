' Declares an empty public class carrying the COM ProgId
' CHelpPrjSourceItem_NET.CHelpPrjSourceItem.
Imports System.Runtime.InteropServices

<ProgId("CHelpPrjSourceItem_NET.CHelpPrjSourceItem")> _
Public Class CHelpPrjSourceItem
    
    
End Class
