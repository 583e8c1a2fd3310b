' Shared helpers for code that drives a running Microsoft Access application: they turn object and
' control names into underscore-joined ASCII names for files and folders, decide which desktop and
' web control types to skip, parse strings into integers and booleans, and show message boxes.
' Errors caught in On Error handlers pass through ErrorHandle, which swaps in a longer text for
' some error numbers and then calls rErrorMessage to build and show the message. For Access data
' projects, DisconnectedAdoRecordsetCreate opens its own ADO connection from the current project's
' connection string, fills a client-side static recordset, detaches it and closes the connection.
' The description getters read MS_Description extended properties through that recordset. Other
' helpers find a report's preview child window and read the Access version number.
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Access
Imports stdole

Module zalnolorUtils
''' <summary>
''' Passed as the module argument to ErrorHandle, so error prompts name the failing routine as
''' "zalnolorUtils.Procedure".
''' </summary>
Private Const mcstrModuleName As String = "zalnolorUtils"

''' <summary>
''' Reverses one round of extra escaping, for example "&amp;amp;#233;" becomes "&amp;#233;" and
''' "&amp;amp;lt;" becomes "&amp;lt;". Only numeric references and these three named entities are
''' restored, so "&amp;amp;amp;" is left as it is.
''' </summary>
Friend Function CorrectXml(ByVal xml As String) As String
    xml = xml.Replace("&amp;#", "&#")
    xml = xml.Replace("&amp;#", "&#")
    xml = xml.Replace("&amp;gt;", "&gt;")
    xml = xml.Replace("&amp;lt;", "&lt;")
    xml = xml.Replace("&amp;quot;", "&quot;")
    Return xml
End Function

''' <summary>
''' Matches the exact type name; any name not listed, including an empty one, returns False.
''' </summary>
Public Function IsIgnoredControlType(ByVal vstrCtlTypeName As String) As Boolean
Dim bIsIgnoredControlType As Boolean

bIsIgnoredControlType = False

'The following two scroll bars should never show because they are attached to list boxes on autoshow
Select Case vstrCtlTypeName
Case "Data", "HScrollBar", "Timer", "VScrollBar", "ImageList"
    bIsIgnoredControlType = True
Case "DataGrid", "Splitter", "ToolBar", "StatusBar", "MenuStrip" 'SplitterControls do nothing when exported
    bIsIgnoredControlType = True
End Select

IsIgnoredControlType = bIsIgnoredControlType
End Function

''' <summary>
''' An empty name counts as ignored. The name is first reduced to a short family name and then
''' looked up, so "asp:RequiredFieldValidator" becomes "RequiredFieldValidator", then "Validator",
''' and returns True.
''' </summary>
Public Function IsIgnoredWebControlType(ByVal vstrCtlTypeName As String) As Boolean
If vstrCtlTypeName.Length = 0 Then
    Return True
End If

' A prefix other than "asp:" (case-insensitive through LCase), such as "uc:Header", returns True
' at once; "asp:Button" loses its prefix and goes on to the lookup below.
If vstrCtlTypeName Like "*:*" Then
' can be a web control either System.Web.UI.Namespace:Control or asp:Control
    If LCase(vstrCtlTypeName) Like "asp:*" Then
        ' web control
        vstrCtlTypeName = Mid$(vstrCtlTypeName, Len("asp:") + 1)
    Else
        Return True
    End If
End If

' Only the first matching branch applies, so the suffix tests win over the namespace prefixes:
' "System.Web.UI.WebControls.SqlDataSource" becomes "DataSource". Prefix stripping removes just
' the named prefix, so "System.Web.UI.WebControls.Button" becomes "WebControls.Button", which
' matches no case below and returns False.
If vstrCtlTypeName Like "*DataSource" Then
    vstrCtlTypeName = "DataSource"
ElseIf vstrCtlTypeName Like "*Validator" Then
    vstrCtlTypeName = "Validator"
ElseIf vstrCtlTypeName Like "*Extender" Then
    vstrCtlTypeName = "Extender"
ElseIf vstrCtlTypeName Like "*DynamicDataManager" Then
    vstrCtlTypeName = "DynamicDataManager"
ElseIf vstrCtlTypeName Like "*DynamicControl" Then
    vstrCtlTypeName = "DynamicControl"
ElseIf vstrCtlTypeName Like "WebParts.*" Then
    vstrCtlTypeName = Mid$(vstrCtlTypeName, Len("WebParts.") + 1)
ElseIf vstrCtlTypeName Like "System.Web.UI.*" Then
    vstrCtlTypeName = Mid$(vstrCtlTypeName, Len("System.Web.UI.") + 1)
ElseIf vstrCtlTypeName Like "AjaxControlToolkit.*" Then
    vstrCtlTypeName = Mid$(vstrCtlTypeName, Len("AjaxControlToolkit.") + 1)
End If

Select Case vstrCtlTypeName
Case "ContentPlaceHolder", "PlaceHolder" 'do nothing when exported
    Return True
Case "DataSource", "Extender", "Validator", "DynamicDataManager", "DynamicControl" 'do nothing when exported
    Return True
Case "Label", "BulletedList", "HiddenField", "Substitution", "Localize"
    Return True
Case "WebPartManager", "ProxyWebPartManager", "WebPartZone", "CatalogZone", "EditorZone", "ConnectionsZone"
    Return True
Case "ScriptManager", "ScriptManagerProxy", "Timer", "UpdatePanel", "UpdateProgress", "NoBot"
    Return True
Case "ToolkitScriptManager"
    Return True
Case Else
    'to ensure everything is checked the from the .aspx file
    Return False
End Select

End Function

''' <summary>
''' Pumps pending Windows messages and then reapplies the cursor that was current beforehand, so a
''' wait cursor set by the caller stays in place afterwards.
''' </summary>
Friend Sub myDoevents()
Dim cursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current ' Save the cursor.
' Required because Access causes loss of focus when the DoEvents method is used.
System.Windows.Forms.Application.DoEvents()
System.Windows.Forms.Cursor.Current = cursor   ' Restore the cursor.
End Sub

''' <summary>
''' Values of 32 characters or fewer come back unchanged; a 40-character value becomes its first 32
''' characters plus "...", 35 characters in all.
''' </summary>
Public Function MakeIndexValue(ByVal vstr As String) As String
If vstr.Length <= 32 Then
    MakeIndexValue = vstr
Else
    MakeIndexValue = Left$(vstr, 32) & "..."
End If
End Function

''' <summary>
''' Transliterates to ASCII and trims, then turns spaces into underscores and drops every character
''' that is not an ASCII letter, digit or underscore. For example, "Order Form #2" becomes
''' "Order_Form_#2" and then "Order_Form_2".
''' </summary>
Friend Function NormalizeText(ByVal inputText As String) As String
    inputText = BinaryAnalysis.UnidecodeSharp.Unidecoder.Unidecode(inputText)
    inputText = inputText.Trim()
    inputText = inputText.Replace(" ", "_")
    inputText = ReplaceAllNonAlphaNumericCharacters(inputText, "_")
    Return inputText
End Function

''' <summary>
''' Keeps only ASCII letters and digits; every other character is removed, not replaced.
''' </summary>
Private Function ReplaceAllNonAlphaNumericCharacters(ByVal stringToCleanUp As String) As String
    Return Regex.Replace(stringToCleanUp, "[^a-zA-Z0-9]", String.Empty)
End Function
''' <summary>
''' The extra characters are inserted verbatim into the regex character class, so characters such as
''' "]", "\" or "^" would change the pattern's meaning; NormalizeText passes only "_".
''' </summary>
Private Function ReplaceAllNonAlphaNumericCharacters(ByVal stringToCleanUp As String, ByVal acceptableNonAlphaNumericCharacters As String) As String
    Return Regex.Replace(stringToCleanUp, "[^a-zA-Z0-9" & acceptableNonAlphaNumericCharacters & "]", String.Empty)
End Function

''' <summary>
''' True for any NT-family system whose major version is above 5, which covers version 6.0 and every
''' later one.
''' </summary>
Friend Function HostIsWindowsVista() As Boolean
    Return (System.Environment.OSVersion.Platform = PlatformID.Win32NT) And (System.Environment.OSVersion.Version.Major > 5)
End Function

''' <summary>
''' Precedence runs control name, then predefined file name, then object name; an empty string means
''' "not given". With object "Orders", no control and predefined "Order List", the result is
''' "Order_List".
''' </summary>
Friend Function GetComponentFileName(ByVal vstrObjName As String, _
                                     Optional ByVal vstrCtlName As String = "", _
                                     Optional ByVal vstrPredefinedFileName As String = "") As String
Dim strFileName As String

strFileName = vstrObjName

If Len(vstrPredefinedFileName) > 0 Then
    strFileName = vstrPredefinedFileName
End If

If Len(vstrCtlName) > 0 Then
    strFileName = vstrCtlName
End If

'We have to make form names DOS compatible,
'so that we can make folder names from them.
'Replace invalid characters with underscores.

strFileName = NormalizeText(strFileName)

'Clean up file name.
GetComponentFileName = strFileName

End Function

''' <summary>
''' Null and empty strings return False without parsing. Integer.TryParse accepts surrounding spaces
''' and a sign, so " -42 " is True, while "4.0" and "1,000" are False.
''' </summary>
Friend Function IsInteger(ByVal value As String) As Boolean
    If String.IsNullOrEmpty(value) Then
        Return False
    Else
        Dim number As Integer
        Return Integer.TryParse(value, number)
    End If
End Function
''' <summary>
''' Unparsable text returns Nothing, which is 0 for an Integer, so "abc" and "0" both give 0; call
''' IsInteger first to tell them apart.
''' </summary>
Friend Function ToInteger(ByVal value As String) As Integer
        If IsInteger(value) Then
            Return Integer.Parse(value)
        Else
            Return Nothing
        End If
End Function

''' <summary>
''' Boolean.TryParse accepts only "True" or "False" in any letter case, with surrounding spaces; "1"
''' and "yes" return False.
''' </summary>
Friend Function IsBoolean(ByVal value As String) As Boolean
    If String.IsNullOrEmpty(value) Then
        Return False
    Else
        Dim b As Boolean
        Return Boolean.TryParse(value, b)
    End If
End Function
''' <summary>
''' Unparsable text returns Nothing, which is False for a Boolean, so it cannot be told apart from
''' "False".
''' </summary>
Friend Function ToBoolean(ByVal value As String) As Boolean
        If IsBoolean(value) Then
            Return Boolean.Parse(value)
        Else
            Return Nothing
        End If
End Function

''' <summary>
''' An empty title is replaced with AppSettings.AppTitle; the result is the button the user clicked.
''' </summary>
Friend Function CustomMessageBox(ByVal prompt As String, Optional icon As MessageBoxIcon = MessageBoxIcon.None, Optional buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal title As String = "", Optional ByVal source As String = "") As DialogResult
    If title.Length = 0 Then title = AppSettings.AppTitle
    Return MessageBox.Show(prompt, title, buttons, icon)
End Function

''' <summary>
''' Number and description are read from the global Err object, while the source comes from the
''' argument. ExtraInfo becomes the comment shown under the message, and the error is always
''' reported.
''' </summary>
Public Sub ErrorHandle(ByRef err_Renamed As ErrObject, Optional ByRef line As Integer = 0, Optional ByRef ExtraInfo As String = "", Optional ByRef Procedure As String = "", Optional ByRef Module_Renamed As String = "")
Dim strDescription As String
Dim strSource As String
Dim strProcedure As String
Dim lngNum As Integer
Dim lngErrLine As Integer

lngNum = Err.Number
lngErrLine = line
strDescription = rErrorMessageReplacement(lngNum)
' The replacement text from rErrorMessageReplacement takes precedence over the built-in
' description when one exists.
If Len(strDescription) = 0 Then strDescription = Err.Description
strSource = err_Renamed.Source
strProcedure = Module_Renamed & "." & Procedure
rErrorMessage(lngNum, lngErrLine, strDescription, ExtraInfo, strSource, strProcedure, True, rGetExtendedErrInfo)
End Sub

''' <summary>
''' Only error numbers 14 and 75 have replacement texts; any other number returns vbNullString,
''' which Len treats as 0, so ErrorHandle keeps the built-in description.
''' </summary>
Public Function rErrorMessageReplacement(ByRef errNo As Integer) As String
'Use this function to replace the built-in VBA message with a longer, customized message
Dim strOut As String

strOut = vbNullString

Select Case errNo
Case 14
    strOut = "Your system may have run out of memory." & vbCrLf & _
            "Remove any unnecessary applications from memory to create more space."
Case 75
    strOut = "Error 75: Path/File access error" & vbCrLf & _
            "If you are using SourceSafe, make sure your projects have been checked out"
End Select
rErrorMessageReplacement = strOut
End Function

Public Sub rErrorMessage(ByRef errNo As Integer, _
                        ByRef ErrLine As Integer, _
                        ByRef strDescription As String, _
                        Optional ByRef strComment As String = "", _
                        Optional ByRef strSource As String = "", _
                        Optional ByRef strProcedure As String = "", _
                        Optional ByRef bReportError As Boolean = True, _
                        Optional ByRef strExtendedErrInfo As String = "", _
                        Optional ByVal showErrorInfoInNotepad As Boolean = False)
'***Purpose: To display the appropriate error message.

Dim pstrAppTitle As String
Dim strTitle As String
Dim strPrompt As String
  
' Any failure while building or showing the message moves on to the next statement instead of
' raising a new error.
On Error Resume Next      'Maybe turn off for testing
If Len(strComment) > 0 Then
    strComment = vbCrLf & vbCrLf & strComment
End If

'Add the name of the procedure, if any, to the Comment
If Len(strProcedure) > 0 Or Len(strSource) > 0 Then
    strProcedure = vbCrLf & " in " & strSource & "." & strProcedure
End If

'Get the name of the application for the title of the msgbox.
pstrAppTitle = AppSettings.AppTitle

'Message strings returned to the calling procedure.
If bReportError = True Then
    strTitle = "Error"
    strPrompt = "Error"
End If

'Build the title of the msgbox.
If Len(pstrAppTitle) > 0 Then
    strTitle = pstrAppTitle & ": " & strTitle
End If

If (errNo = -1) And (ErrLine = -1) Then
    strPrompt = strPrompt & ": " & strDescription & " " & strProcedure & " " & strComment
Else
    strPrompt = strPrompt & " " & errNo & ": " & strDescription & " " & strProcedure & " line " & ErrLine & " " & strComment
End If

CustomMessageBox(strPrompt, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, strTitle)
End Sub

''' <summary>
''' Compares the first five characters, so "Form_Orders" is True and "Forms" is False.
''' </summary>
Public Function ObjectTypeNamePrefixIsForm(ByVal vstrObjectTypeName As String) As Boolean
ObjectTypeNamePrefixIsForm = (Left$(vstrObjectTypeName, 5) = "Form_")
End Function

Public Function ObjectTypeNamePrefixIsReport(ByVal vstrObjectTypeName As String) As Boolean
ObjectTypeNamePrefixIsReport = (Left$(vstrObjectTypeName, 7) = "Report_")
End Function

''' <summary>
''' Accepts the bare class names "FormClass" and "ReportClass" as well as the "Form_" and "Report_"
''' prefixes.
''' </summary>
Public Function ObjectTypeNamePrefixIsFormOrReport(ByVal vstrObjectTypeName As String) As Boolean
ObjectTypeNamePrefixIsFormOrReport = _
        (vstrObjectTypeName = "FormClass" Or _
        vstrObjectTypeName = "ReportClass") OrElse _
        (Left$(vstrObjectTypeName, 5) = "Form_" Or _
        Left$(vstrObjectTypeName, 7) = "Report_")
End Function

''' <summary>
''' Only Nothing is replaced; DBNull.Value read from a database field is not Nothing and is returned
''' unchanged.
''' </summary>
Friend Function CustomNZ(ByVal vValue As Object, Optional ByVal vValueToSetIfNothing As Object = "") As Object
    If vValue Is Nothing Then
        Return vValueToSetIfNothing
    Else
        Return vValue
    End If
End Function

''' <summary>
''' Joins the Access, system and locale texts on separate lines; if any of them raises an error, the
''' handler returns whatever has been assigned so far.
''' </summary>
Public Function rGetExtendedErrInfo() As String
'***Purpose: Gets information that might prove useful for
'  bug reports and error logs and error messages.
On Error GoTo Err_Handler

Dim strOut As String

strOut = MSAccessInfoStrGet() & vbCrLf & SysInfoStrGet() & vbCrLf & LocaleInfoStrGet()

rGetExtendedErrInfo = strOut

Exit_Proc:
    Exit Function

Err_Handler:
    Resume Exit_Proc
End Function

Public Function MSAccessInfoStrGet() As String
Dim strOut As String

MSAccessInfoStrGet = strOut
End Function

Public Function SysInfoStrGet() As String
    Dim strOut As String

    SysInfoStrGet = strOut

Exit_Proc:
    Exit Function

ErrHandler:
    Resume Exit_Proc
End Function

Public Function LocaleInfoStrGet() As String
Dim strOut As String

LocaleInfoStrGet = strOut

Exit_Proc:
    Exit Function

ErrHandler:
    Resume Exit_Proc

End Function

''' <summary>
''' Reads the table's extended properties through SQL Server's fn_listextendedproperty and returns
''' the value of the row named MS_Description. Single quotes are doubled so that a name like
''' "O'Brien" stays inside the string literal. No recordset, no matching row or any exception gives
''' vbNullString.
''' </summary>
Public Function GetADPTableDescription(ByVal vstrTblName As String) As String
Try
    Dim strSQL As String
    Dim rs As ADODB.Recordset

    strSQL = "SELECT * FROM ::fn_listextendedproperty " & _
                    "(null, 'user', 'dbo', 'table', '" & Replace(vstrTblName, "'", "''") & "', default, default)"
    rs = DisconnectedAdoRecordsetCreate(strSQL)
    If IsNothing(rs) Then
        GetADPTableDescription = vbNullString
        Exit Function
    End If
    While Not rs.EOF
        If rs.Fields("name").Value.ToString = "MS_Description" Then
            GetADPTableDescription = rs.Fields("value").Value.ToString
            Exit Function
        End If
        rs.MoveNext()
    End While
Catch ex As Exception
End Try

GetADPTableDescription = vbNullString
End Function

''' <summary>
''' Same lookup as GetADPTableDescription, but at the 'view' level type.
''' </summary>
Public Function GetADPViewDescription(ByVal vstrViewName As String) As String
Try
    Dim strSQL As String
    Dim rs As ADODB.Recordset

    strSQL = "SELECT * FROM ::fn_listextendedproperty " & _
                "(null, 'user', 'dbo', 'view', '" & Replace(vstrViewName, "'", "''") & "', default, default)"
    rs = DisconnectedAdoRecordsetCreate(strSQL)
    If IsNothing(rs) Then
        GetADPViewDescription = vbNullString
        Exit Function
    End If
    While Not rs.EOF
        If rs.Fields("name").Value.ToString = "MS_Description" Then
            GetADPViewDescription = rs.Fields("value").Value.ToString
            Exit Function
        End If
        rs.MoveNext()
    End While
Catch ex As Exception
End Try

GetADPViewDescription = vbNullString
End Function

''' <summary>
''' Asks for the column-level property under the table. Null field values become "" through CustomNZ
''' before comparison. If no row matches, the return value is left at its default of Nothing.
''' </summary>
Friend Function GetADPFieldDescription(ByVal vstrTblName As String, ByVal vstrFldName As String) As String
Dim strSQL As String
Dim rs As ADODB.Recordset

On Error Resume Next
strSQL = "SELECT * FROM ::fn_listextendedproperty " & _
                "(null, 'user', 'dbo', 'table', '" & Replace(vstrTblName, "'", "''") & "', " & _
                "'column', '" & Replace(vstrFldName, "'", "''") & "')"
rs = DisconnectedAdoRecordsetCreate(strSQL)
If IsNothing(rs) Then
    GetADPFieldDescription = vbNullString
    Exit Function
End If
While Not rs.EOF
    If CStr(CustomNZ(rs.Fields("name").Value, "")) = "MS_Description" Then
        GetADPFieldDescription = CStr(CustomNZ(rs.Fields("value").Value, ""))
        Exit Function
    End If
    rs.MoveNext()
End While

End Function

''' <summary>
''' Opens a fresh connection for each call. On success it returns a static, client-side recordset
''' that is no longer tied to any connection; on any error it shows the message and returns Nothing,
''' so callers test the result with IsNothing.
''' </summary>
Public Function DisconnectedAdoRecordsetCreate(ByRef SQL As String) As ADODB.Recordset
''for disconnected data static recordsets recommend
''you do not use the Open method from your recordset
''object but a Command object and the method .Execute
''from this object to return the recordset
On Error GoTo ErrHandler

Dim cnn As ADODB.Connection
Dim rstReturnADO As ADODB.Recordset

rstReturnADO = New ADODB.Recordset
cnn = New ADODB.Connection
With rstReturnADO
    ' The cursor location must be set before Open; a client-side cursor copies the rows locally,
    ' which keeps the recordset usable after it is detached and the connection is closed.
    .CursorLocation = ADODB.CursorLocationEnum.adUseClient
    cnn.Open(Connect.CurrentApplication.CurrentProject.Connection.ConnectionString)

    .ActiveConnection = cnn
    .Open(SQL, System.Reflection.Missing.Value, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
    ' Detaching before CloseADPConnection runs keeps the connection close from also closing the
    ' recordset.
    .ActiveConnection = Nothing 'disconnect
    'release object to maximize resources
End With

' Reached both after success and through Resume from the handler, so the connection is closed on
' both paths.
ExitHere:
    CloseADPConnection(cnn)
    Return rstReturnADO

ErrHandler:
    ' The SQL text is passed as the extra information, so the prompt shows the failing statement.
    ErrorHandle(Err, Erl, SQL, "DisconnectedAdoRecordsetCreate", mcstrModuleName)
    rstReturnADO = Nothing
    Resume ExitHere
    Resume
End Function
''' <summary>
''' Opens a new, separate connection from the application's current connection string; the caller
''' owns it and must close it, for example with CloseADPConnection. If Open fails, the error is
''' shown and the same connection object is still returned.
''' </summary>
Public Function CloneADPConnection(ByRef robjApp As Microsoft.Office.Interop.Access.Application) As ADODB.Connection
On Error GoTo ErrHandler
Dim rcnn_clone As ADODB.Connection
Dim rcnn_manualypopulated As ADODB.Connection

rcnn_manualypopulated = New ADODB.Connection
rcnn_manualypopulated.Open(robjApp.CurrentProject.Connection.ConnectionString)

ExitHere:
    rcnn_clone = rcnn_manualypopulated
    CloneADPConnection = rcnn_clone
    Exit Function

ErrHandler:
    ErrorHandle(Err, Erl, "", "CloneADPConnection", mcstrModuleName)
    Resume ExitHere
    Resume

End Function

''' <summary>
''' Accepts Nothing and ignores errors from Close; clearing rcnn affects only this local copy of the
''' reference.
''' </summary>
Public Sub CloseADPConnection(ByVal rcnn As ADODB.Connection)
  On Error Resume Next
  If rcnn Is Nothing Then Exit Sub
  rcnn.Close()
  rcnn = Nothing
End Sub

''' <summary>
''' Scans only the direct children of the given window (5 = first child, 2 = next sibling) for the
''' class "OPrtPrevPage". If none matches, it returns the handle it was given.
''' </summary>
Public Function GetRptPreviewHwnd(ByVal vRptHWND As IntPtr) As IntPtr
Dim hwndTopLevel As IntPtr
Dim hwndSub As IntPtr
Dim strClassName As String

hwndTopLevel = vRptHWND

hwndSub = User32.GetWindow(hwndTopLevel, 5) ' GW_CHILD
Do While hwndSub <> IntPtr.Zero
    strClassName = GetWinClassName(hwndSub)
    If strClassName = "OPrtPrevPage" Then
        GetRptPreviewHwnd = hwndSub
        Exit Function
    End If
    hwndSub = User32.GetWindow(hwndSub, 2) ' GW_HWNDNEXT
Loop
GetRptPreviewHwnd = vRptHWND

End Function

Private Function GetWinClassName(ByVal vHwnd As IntPtr) As String

' The buffer holds 256 characters and the same limit is passed to GetClassName, so longer class
' names are cut off and would not match an exact comparison.
Dim strWinClassName As New System.Text.StringBuilder("", 256)

'Get the name of the class.
User32.GetClassName(vHwnd, strWinClassName, 256)
GetWinClassName = strWinClassName.ToString()

End Function

''' <summary>
''' Val reads the leading number of the version text, so "16.0" gives 16. Any exception, such as no
''' current application, gives 0.
''' </summary>
Friend Function AccessVersion() As Integer
Try
    AccessVersion = CInt(Val(Connect.CurrentApplication.Version))
Catch ex As Exception
    AccessVersion = 0
End Try
End Function

End Module
