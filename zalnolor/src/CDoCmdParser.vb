' Breaks a single VBA DoCmd statement into an action name, an object type name, an object name and
' a message code, exposed through read-only properties. Parse drops the "DoCmd." prefix and takes
' the text up to the first space or tab as the action. It splits the rest on commas and fills the
' properties according to the action, using getObjectTypeName to map a type argument and
' StripQuotesIfAny to clean a name argument. The properties hold the result of the last Parse
' call, so Parse has to run before they are read.
Option Compare Text


Friend Class CDoCmdParser

    Const mcstrModuleName As String = "CDoCmdParser"
    
    'Class variables
    Private mstrActionName As String
    ''' <summary>
    ''' Written only by Parse. ObjTypeName, ObjName and MsgCode are reset only once an action name
    ''' has been found, so a line rejected before that point leaves the previous values in place.
    ''' </summary>
    Private mstrObjTypeName As String
    Private mstrObjName As String
    Private mstrMsgCode As String
    
    
    Public Sub DebugPrint()
    
    End Sub
    
    ''' <summary>
    ''' Joins the four results with "*": after parsing DoCmd.OpenForm "Orders" it returns
    ''' "DoCmd.Open*OpenForm*Form*Orders".
    ''' </summary>
    Public Function DebugPrintStr() As String
    
        DebugPrintStr = mstrMsgCode & "*" & mstrActionName & "*" & mstrObjTypeName & "*" & mstrObjName
        
    End Function
    
    Public ReadOnly Property ActionName() As String
        Get
            Return mstrActionName
        End Get
    End Property
    
    Public ReadOnly Property ObjTypeName() As String
        Get
            Return mstrObjTypeName
        End Get
    End Property
    
    ''' <summary>
    ''' Prefixes "ac" to the stored type name, so "Form" gives "acForm", RunMacro's "macro" gives
    ''' "acmacro", and an empty type gives just "ac".
    ''' </summary>
    Public ReadOnly Property ObjTypeCode() As String
        Get
            Return "ac" & mstrObjTypeName
        End Get
    End Property
    
    Public ReadOnly Property ObjName() As String
        Get
            Return mstrObjName
        End Get
    End Property
    
    Public ReadOnly Property MsgCode() As String
        Get
            Return mstrMsgCode
        End Get
    End Property
    
    ''' <summary>
    ''' Maps either the constant name or its digit to a type name. The argument is matched as
    ''' passed, before any trimming, and Option Compare Text makes the match ignore case, so
    ''' "acform" also gives "Form".
    ''' </summary>
    Private Function getObjectTypeName(ByVal vstr As String) As String
        
        '    Name             Value ICON    Description
        '    acTable          0
        '    acQuery          1   *
        '    acForm           2   =
        '    acReport         3   %
        '    acMacro          4   o?
        '    acModule         5   self
        '    acDataAccessPage 6   Internet Explorer 5.0 (IE5)
        '    acServerView     7
        '    acStoredProcedure9
        
        Select Case vstr
            Case "acTable", "0"
                getObjectTypeName = "Table"
            Case "acQuery", "1"
                getObjectTypeName = "Query"
            Case "acForm", "2"
                getObjectTypeName = "Form"
            Case "acReport", "3"
                getObjectTypeName = "Report"
            Case "acMacro", "4"
                getObjectTypeName = "Macro"
            Case "acModule", "5"
                getObjectTypeName = "Module"
            Case "acDataAccessPage", "6"
                getObjectTypeName = "DataAccessPage"
            Case "acServerView", "7"
                getObjectTypeName = "View"
            Case "acStoredProcedure", "9"
                getObjectTypeName = "StoredProcedure"
            ' Unknown types, including an empty argument, yield an empty string.
            Case Else
                getObjectTypeName = String.Empty
        End Select
    
    End Function
    
    ''' <summary>
    ''' Returns 0 when the action matches one of the cases below. It keeps the initial non-zero
    ''' value when the line is not a DoCmd statement, has no action or has an unrecognised action,
    ''' and returns the error number if a run-time error occurs.
    ''' </summary>
    Public Function Parse(ByVal vstrCodeLine As String) As Integer
        'Parse VBA DoCmd statements, (Runmacro, close, save, etc.)
        Dim argArray As Object
        Dim varArg As Object
        Dim intI As Integer, intPtr As Integer, strActionName As String
        Dim intLen As Integer, intNewLen As Integer
        Dim lngPos As Integer
        Dim strVBAExpression As String, strACCStatement As String
        Dim intCharPos As Integer, strChar As String, intQuotePos1 As Integer
        Dim strObjRef As String, strObjSuffix As String, strObjRefPrefix As String
        Dim intQuotePos2 As Integer, strTest As String, strMethodName As String
        
        On Error GoTo Parse_Err
        
        Parse = -2147222009
        strACCStatement = Trim(vstrCodeLine)
        mstrActionName = ""
        
        ' Under Option Compare Text the prefix test ignores case, so "docmd.Close" is accepted;
        ' Mid from position 7 then drops those six characters.
        If Left(strACCStatement, 6) <> "DoCmd." Then
            Exit Function
        End If
        
        strACCStatement = Mid(strACCStatement, 7)
        
        ' Scans for the first space or tab. For example, OpenForm "Orders", acNormal yields the
        ' action OpenForm with the remainder "Orders", acNormal, while Close with no whitespace
        ' becomes the action and leaves an empty remainder. If nothing follows the prefix, the
        ' loop never runs and the action stays empty.
        For intI = 1 To Len(strACCStatement)
            If Mid(strACCStatement, intI, 1) = " " Or Mid(strACCStatement, intI, 1) = vbTab Then
                mstrActionName = Left(strACCStatement, intI - 1)
                strACCStatement = Trim(Mid(strACCStatement, intI))
                Exit For
            ElseIf intI = Len(strACCStatement) Then
                mstrActionName = Trim(strACCStatement)
                strACCStatement = ""
                Exit For
            End If
        Next intI
        
        If Len(mstrActionName) = 0 Then Exit Function
        
        ' Splits on every comma, so argArray(0) is the first argument; later items keep their
        ' leading space, which the Trim calls below remove.
        argArray = Split(strACCStatement, Delimiter:=",")
        mstrObjTypeName = ""
        mstrObjName = ""
        mstrMsgCode = ""

        ' Action names also match without regard to case. Each Open action fixes the type from the
        ' action and takes only the first argument as the name, while Close and Save read the type
        ' from the first argument and the name from the second.
        Select Case mstrActionName
        Case "RunMacro" 'runmacro macroname, runcount
            mstrMsgCode = "DoCmd.Run"
            ' Only the macro name is kept; a run count argument is not read.
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            mstrObjTypeName = "macro"
            Parse = 0
        Case "PrintOut"
            mstrMsgCode = "DoCmd.PrintOut"
            Parse = 0
        Case "Close" 'close objecttype, objname
            If UBound(argArray) >= 0 Then mstrObjTypeName = Trim(Me.getObjectTypeName(argArray(0)))
            If UBound(argArray) >= 1 Then mstrObjName = Trim(StripQuotesIfAny(argArray(1)))
            mstrMsgCode = "DoCmd.Close"
            Parse = 0
       Case "Save"  'objttype, objname
            If UBound(argArray) >= 0 Then mstrObjTypeName = Trim(Me.getObjectTypeName(argArray(0)))
            If UBound(argArray) >= 1 Then mstrObjName = Trim(StripQuotesIfAny(argArray(1)))
            mstrMsgCode = "DoCmd.Save"
            Parse = 0
        
        'DoCmd.OpenTable tblName, DataMode, LockType
        Case "OpenTable"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "Table"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
        'DoCmd.OpenQuery queryname, [view],[data mode]
        Case "OpenQuery"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "Query"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
        'DoCmd.OpenView viewname, View, Datamode
        Case "OpenView"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "View"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
        'OpenStoredProcedure procedurename, View, DataMode
        Case "OpenStoredProcedure"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "StoredProcedure"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
            
        'DoCmd.OpenForm formname, View, FilterName, WhereCondition, DataMode, WindowMode, OpenArgs
        Case "OpenForm"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "Form"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
        
        'DoCmd.OpenReport reportname, View, FilterName, WhereCondition
        Case "OpenReport"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "Report"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
        
        'DoCmd.OpenDataAccessPage dataaccesspagename, View
        Case "OpenDataAccessPage"
            mstrMsgCode = "DoCmd.Open"
            mstrObjTypeName = "DataAccessPage"
            If UBound(argArray) >= 0 Then mstrObjName = Trim(StripQuotesIfAny(argArray(0)))
            Parse = 0
        
        Case "PrintOut"
            mstrMsgCode = "DoCmd.PrintOut"
            Parse = 0
    
        
        End Select
Parse_End:
        Exit Function
        
Parse_Err:
        Parse = Err.Number
        ErrorHandle(Err, Erl, "", "Parse", mcstrModuleName)
        Resume Parse_End
    End Function
    
    ''' <summary>
    ''' Removes every double-quote character, inner ones included, so "Orders" with its quotes
    ''' becomes Orders; single quotes are left alone.
    ''' </summary>
    Private Function StripQuotesIfAny(ByVal vstr As String) As String
        'Purpose:  Returns string with leading and trailing quotes removed
        'Inputs:   vstr: string with, or without, leading and trailing double  quotes
        'Returns:  vstr with leading +trailing quotes removed
        'Revisions:  3/14/99: (rev 1) don't change single quotes, this corrupts strings    with apostrophes.
        
        On Error Resume Next
        
        StripQuotesIfAny = Replace(vstr, Chr(34), "")
        Exit Function
        
    End Function
    
End Class
