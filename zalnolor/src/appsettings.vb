Imports System.Reflection
Imports System.Collections.Specialized
Imports System.Text.RegularExpressions
Imports System.Environment
Imports System.IO
Imports System.Web
Imports lorbetec

''' <summary>
''' This holds only shared state. Values are computed on first read and cached in the shared fields
''' for the life of the process.
''' </summary>
Class AppSettings
   Friend Const BRIREREN As String = "BrireRen"
   Friend Const FORMS_FILE As String = "forms.htm"
   Friend Const REPORTS_FILE As String = "reports.htm"
   Friend Const TABLES_FILE As String = "tables.htm"
   Friend Const QUERIES_FILE As String = "queries.htm"
   Friend Const MACROS_FILE As String = "macros.htm"
   Friend Const FILE_WITH_TARGET_FOLDERS_FOR_CHM As String = "CopyHelpFileTo.txt"
   Private Shared _strAppBase As String
   Private Shared _strLicenseFile As String
   Private Shared _strRuntimeVersion As String
   Private Shared _strPictureFolder As String
   Private Shared _strRootFolder As String
   Private Shared _strXmlFolder As String
   Private Shared _strHelpProvider As String
   Private Shared _strHelpProjectFile As String
   Private Shared _strFramePage As String

   Private Const DefaultEmailTo As String = "support@docbuilder.example"
   Private Shared _objCommandLineArgs As System.Collections.Specialized.NameValueCollection = Nothing
   Private Shared _objAssemblyExecutedAttribs As System.Collections.Specialized.NameValueCollection = Nothing
   Private Shared _objAssemblyAttribs As System.Collections.Specialized.NameValueCollection = Nothing
   Private Shared _boolAddJavaScript As Boolean = False

   Private Shared _strScriptFile As String = Nothing

   ''' <summary>
   ''' The private constructor prevents instances, because every member is shared.
   ''' </summary>
   Private Sub New()
   End Sub

   ' GET INFO FROM ASSEMBLY HEADER ****************************************************************************************************
   'Tool Properties from the assembly header
   Friend Shared ReadOnly Property DebugMode() As Boolean
      Get
         ' The mere presence of a "debug" key turns debug mode on, whatever its value. Without it,
         ' debug mode follows whether a debugger is attached.
         If CommandLineArgs("debug") Is Nothing Then
            Return System.Diagnostics.Debugger.IsAttached
         End If
         Return True
      End Get
   End Property
   Friend Shared ReadOnly Property ParentAppProduct() As String
      ' * 2012-09-06 - hgtool embeded in BrireRen.
      Get
         ' This reads the entry assembly, not this one, and caches it apart from the App*
         ' attributes, so the host product name is reported here.
         If _objAssemblyAttribs Is Nothing Then _objAssemblyAttribs = GetAssemblyAttribs(False)
         Return _objAssemblyAttribs("Product")
      End Get
   End Property
   Friend Shared ReadOnly Property AppBuildDate() As String
      Get
         ' The executing assembly's attributes are read once and shared by all the App*
         ' properties.
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("BuildDate")
      End Get
   End Property
   Friend Shared ReadOnly Property AppProduct() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("Product")
      End Get
   End Property
   Friend Shared ReadOnly Property AppCompany() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("Company")
      End Get
   End Property
   Friend Shared ReadOnly Property AppCopyright() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("Copyright")
      End Get
   End Property
   Friend Shared ReadOnly Property AppDescription() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("Description")
      End Get
   End Property
   Friend Shared ReadOnly Property AppTitle() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("Title")
      End Get
   End Property
   Friend Shared ReadOnly Property AppFullName() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("FullName")
      End Get
   End Property
   Friend Shared ReadOnly Property CommandLineArgs() As System.Collections.Specialized.NameValueCollection
      Get
         If _objCommandLineArgs Is Nothing Then _objCommandLineArgs = GetCommandLineArgs()
         Return _objCommandLineArgs
      End Get
   End Property
   Friend Shared ReadOnly Property CommandLineHelpRequested() As Boolean
      Get
         If _objCommandLineArgs Is Nothing Then _objCommandLineArgs = GetCommandLineArgs()
         If Not _objCommandLineArgs.HasKeys Then Return False
         Dim strKey As String
         For Each strKey In _objCommandLineArgs.AllKeys
            ' The key or value only has to start with "help" or "?", ignoring case, so a key such
            ' as "helpfile" also counts.
            If Regex.IsMatch(strKey, "^(help|\?)", RegexOptions.IgnoreCase) Then Return True
            ' This applies the same prefix test to the value, so a positional "/?" that was stored
            ' as arg1="?" is found here.
            If Regex.IsMatch(_objCommandLineArgs(strKey), "^(help|\?)", RegexOptions.IgnoreCase) Then Return True
         Next
         Return False
      End Get
   End Property
   Friend Shared ReadOnly Property RuntimeVersion() As String
      Get
         ' This keeps only the first three parts of the runtime version, for example "4.0.30319"
         ' from "4.0.30319.42000".
         If _strRuntimeVersion Is Nothing Then _strRuntimeVersion = Regex.Match(Environment.Version.ToString, "\d+.\d+.\d+").ToString
         Return _strRuntimeVersion
      End Get
   End Property
   Friend Shared ReadOnly Property AppVersion() As String
      Get
         If _objAssemblyExecutedAttribs Is Nothing Then _objAssemblyExecutedAttribs = GetAssemblyAttribs()
         Return _objAssemblyExecutedAttribs("Version")
      End Get
   End Property
   Friend Shared ReadOnly Property AppBase() As String
      ' "The APPBASE for this AppDomain would actually be the directory of the application."
      Get
         ' Convert.ToString turns a missing APPBASE entry into an empty string instead of Nothing.
         If _strAppBase Is Nothing Then _strAppBase = Convert.ToString(AppDomain.CurrentDomain.GetData("APPBASE"))
         Return _strAppBase
      End Get
   End Property
   Friend Shared ReadOnly Property AppHelpFileName() As String
      Get
         ' The help file takes the executing assembly's base name, so "tool.exe" gives "tool.chm".
         Return Path.GetFileNameWithoutExtension(Assembly.GetExecutingAssembly.Location) & ".chm"
      End Get
   End Property
   Friend Shared ReadOnly Property AppHelpFileFullName() As String
      Get
         Return Path.Combine(AppPath, AppHelpFileName)
      End Get
   End Property
   Friend Shared ReadOnly Property AppPath() As String
      Get
         Return Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
      End Get
   End Property
   Friend Shared ReadOnly Property AppFileName() As String
      Get
         Return Path.GetFileName(Assembly.GetExecutingAssembly.Location)
      End Get
   End Property
   Private Shared Function GetAssembly(ByVal GetExecutingAssembly As Boolean) As System.Reflection.Assembly
      ' Return the executing assembly.
      If GetExecutingAssembly Then
         Return System.Reflection.Assembly.GetExecutingAssembly
      ElseIf System.Reflection.Assembly.GetEntryAssembly Is Nothing Then
         ' GetEntryAssembly returns Nothing when the process was not started from a managed
         ' executable.
         Return System.Reflection.Assembly.GetCallingAssembly
      Else
         Return System.Reflection.Assembly.GetEntryAssembly
      End If

      ' Return the entry or calling assembly.
      ' AppSettings.AppProduct = "BrireRen", even we are working with HtmlCleaner_Module.
   End Function
   Private Shared Function GetAssemblyAttribs(Optional ByVal GetExecutingAssembly As Boolean = True) As System.Collections.Specialized.NameValueCollection
      ' The Assembly name we want to search.
      Dim objAssembly As Assembly
      Dim objItem As Object
      Dim arrobjCustomAttribute() As Object

      ' Store retrieved attributes.
      Dim objNVC As New NameValueCollection

      ' Get the application assembly.
      objAssembly = GetAssembly(GetExecutingAssembly)

      ' "Use the GetCustomAttributes(Boolean) method to get all the custom attributes of an Assembly, 
      ' pass the objAssembly object's GetCustomAttributes method the objConfigAssembly object, 
      ' store the result in an array of custom attribute objects, and return the array:"

      ' Retrieves an array of the custom attributes applied to this assembly,
      ' identified by System.Type.
      ' Set False to ignore the specified attibute's inheritance chain. 
      ' This happens when the class is derived from the specified attribute class.
      arrobjCustomAttribute = objAssembly.GetCustomAttributes(False)

      Dim strKeyName As String, strKeyValue As String
      For Each objItem In arrobjCustomAttribute
         strKeyName = objItem.GetType.ToString
         strKeyValue = ""
         Select Case strKeyName
            Case "System.Reflection.AssemblyTrademarkAttribute"
               strKeyName = "Trademark"
               strKeyValue = CType(objItem, AssemblyTrademarkAttribute).Trademark.ToString
            Case "System.Reflection.AssemblyProductAttribute"
               strKeyName = "Product"
               strKeyValue = CType(objItem, AssemblyProductAttribute).Product.ToString
            Case "System.Reflection.AssemblyCopyrightAttribute"
               strKeyName = "Copyright"
               strKeyValue = CType(objItem, AssemblyCopyrightAttribute).Copyright.ToString
            Case "System.Reflection.AssemblyCompanyAttribute"
               strKeyName = "Company"
               strKeyValue = CType(objItem, AssemblyCompanyAttribute).Company.ToString
            Case "System.Reflection.AssemblyTitleAttribute"
               strKeyName = "Title"
               strKeyValue = CType(objItem, AssemblyTitleAttribute).Title.ToString
            Case "System.Reflection.AssemblyDescriptionAttribute"
               strKeyName = "Description"
               strKeyValue = CType(objItem, AssemblyDescriptionAttribute).Description.ToString
         End Select
         ' Only the first non-empty value per key is kept. Attribute types not listed above leave
         ' the value empty and are skipped.
         If strKeyValue <> "" AndAlso objNVC(strKeyName) = "" Then objNVC.Add(strKeyName, strKeyValue)
      Next

      With objNVC
         ' BuildDate, Version and FullName are always added, so these keys are present even when
         ' the descriptive attributes are missing.
         .Add("BuildDate", AssemblyBuildDate(objAssembly).ToString)
         .Add("Version", objAssembly.GetName.Version.ToString)
         .Add("FullName", objAssembly.FullName)
      End With

      Return objNVC

   End Function

   ' *** CommandLine Functions **********************************************************************************************************************
   ' Command line format: "Command parameter1 parameter2 parameter3. 
   ' Blank leading and terminating parameters are ignored. 
   ' Blank intermediate parameters are returned as name value pairs
   Private Shared Sub GetURLCommandLineArgs(ByVal strURL As String, ByRef objNameValueCollection As System.Collections.Specialized.NameValueCollection)
      ' If a URL is passed on the command line, store its key=value pairs.
      Dim objMatch As Match
      Dim objMatchCollection As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(strURL, "(?<Key>[^=#&?]+)=(?<Value>[^=#&]*)")
      For Each objMatch In objMatchCollection
         objNameValueCollection.Add(objMatch.Groups("Key").ToString, objMatch.Groups("Value").ToString)
      Next
   End Sub
   Private Shared Function IsURL(ByVal strAny As String) As Boolean
      If strAny.IndexOf("&") > -1 OrElse strAny.StartsWith("?") Then Return 1
      If Not strAny.ToLower.StartsWith("http://") Then Return 0
      Return 1
   End Function
   Private Shared Function RemoveArgPrefix(ByVal strArg As String) As String
      ' Only one leading "-" or "/" is removed, so "/help" becomes "help".
      If strArg.StartsWith("-") Or strArg.StartsWith("/") Then Return strArg.Substring(1)
      Return strArg
   End Function
   Private Shared Function GetKeyValueCommandLineArg(ByVal strArg As String, ByRef objNameValueCollection As System.Collections.Specialized.NameValueCollection) As Boolean
      ' Separate key=value into a NameValuePair if possible. Filter -key or /key to key.
      Dim objMatchCollection As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(strArg, "(?<Key>^[^=]+)=(?<Value>[^= ]*$)")
      If objMatchCollection.Count = 0 Then Return False
      Dim objMatch As System.Text.RegularExpressions.Match
      For Each objMatch In objMatchCollection
         ' NameValueCollection.Add appends to an existing key, so a repeated key reads back as
         ' comma-joined values.
         objNameValueCollection.Add(RemoveArgPrefix(objMatch.Groups("Key").ToString), objMatch.Groups("Value").ToString)
      Next
      Return True
   End Function
   Private Shared Function GetCommandLineArgs() As System.Collections.Specialized.NameValueCollection
      ' *** CommandLine Constants **********************************************************************************************************
      ' Command line format: "Command parameter1 parameter2 parameter3. 
      ' Blank leading and terminating parameters are ignored. 
      ' Blank intermediate parameters are returned as name value pairs

      Dim strArgs() As String
      Dim objNVC As NameValueCollection
      Dim strArg As String

      ' Split the command line into arguments, stored in strArgs
      strArgs = System.Environment.GetCommandLineArgs()
      objNVC = New NameValueCollection

      ' * Put the arguments into NVC as Arg0, Arg1... or KeyName=KeyValue.

      ' * Start the parameter counter to store the command line arguments.
      If strArgs.Length > 0 Then
         Dim intCommandLineParameterCount As Integer = 0

         ' Loop through each argument.
         ' Array starts at '0'. GetCommandLineArgs(0) returns the full pathname.
         ' Is arg URL, KeyValuePair or parameter.
         For Each strArg In strArgs
            ' The order matters. The URL test runs first, then key=value, and anything else is
            ' positional. Element 0 is the executable path, so it normally becomes arg0.
            If IsURL(strArg) Then
               GetURLCommandLineArgs(strArg, objNVC)
            ElseIf Not GetKeyValueCommandLineArg(strArg, objNVC) Then
               ' Positional names are numbered only among positional arguments. For example, "x
               ' k=v y" gives arg1=x and arg2=y after the path in arg0.
               objNVC.Add("arg" & CStr(intCommandLineParameterCount), RemoveArgPrefix(strArg))
               intCommandLineParameterCount += 1
            End If
         Next
      End If

      Return objNVC
   End Function

   ' *** Time Functions *****************************************************************************************************************
   ' Get assembly linker timestamp (overritable by AssemblyBuildDate).
   Private Shared Function AssemblyFileTime(ByVal objAssembly As System.Reflection.Assembly) As DateTime
      ' Make sure a value is assigned even if an error occurs.
      ' The assembly is a file so you can get information about it (like the last 
      ' linker write time) as if it were a file.
      Try
         Return System.IO.File.GetLastWriteTime(objAssembly.Location)
      Catch ex As Exception
         ' A missing or unreadable assembly file yields DateTime.MaxValue instead of an exception,
         ' so BuildDate still gets a value.
         Return System.DateTime.MaxValue
      End Try
   End Function

   ' Get assembly build date from the version number (overritable by AssemblyFileTime).
   Private Shared Function AssemblyBuildDate(ByVal objAssembly As System.Reflection.Assembly, Optional ByVal blnForceFileDate As Boolean = False) As DateTime
      ' Flow:
      ' * Get AssemblyVersion attributes.
      ' * Assign first day and ordinal value of Build property to the default build date.
      ' * Adjust for daylight saving time.
      ' * Assign the file date time if the build date is in the future, the build number is below 730, or revision number is '0'.

      Dim objVersion As System.Version = objAssembly.GetName().Version
      Dim dtimBuild As System.DateTime
      ' When forced, the version number is ignored and only the file's write time is used.
      If blnForceFileDate Then Return AssemblyFileTime(objAssembly) ' * Old style date: 1.0.14.292.

      ' The version is read as a date stamp. Build is days since 1 January 2000 and Revision is
      ' seconds since midnight divided by two. For example, Revision 10000 gives 20000 seconds,
      ' which is 05:33:20.
      dtimBuild = CDate("01/01/2000").AddDays(objVersion.Build).AddSeconds(objVersion.Revision * 2)
      ' Add one hour when the decoded local time falls in daylight saving time for that year.
      If TimeZone.IsDaylightSavingTime(dtimBuild, TimeZone.CurrentTimeZone.GetDaylightChanges(dtimBuild.Year)) Then dtimBuild = dtimBuild.AddHours(1)
      ' Fall back to the file's write time when the decoded date is in the future, when Build is
      ' under 730 (less than two years past the base), or when Revision is 0. Any of these means
      ' the version was not an automatic date stamp.
      If dtimBuild > System.DateTime.Now Or objVersion.Build < 730 Or objVersion.Revision = 0 Then dtimBuild = AssemblyFileTime(objAssembly)

      Return dtimBuild
   End Function

   Friend Shared Function AppDataFolder() As String
      ' This is the per-user roaming application data folder plus "BrireRen". It is not
      ' created here.
      Return Path.Combine(GetFolderPath(SpecialFolder.ApplicationData), BRIREREN)
   End Function
   Friend Shared Function CommonAppDataFolder() As String
      Return Path.Combine(GetFolderPath(SpecialFolder.CommonApplicationData), BRIREREN)
   End Function
   Friend Shared ReadOnly Property ScriptFile() As String
      Get
         If _strScriptFile Is Nothing Then
            ' This is cached after the first read. The folder is not created, so the file's folder
            ' may not exist yet.
            _strScriptFile = Path.Combine(AppDataFolder(), "jsopenframe.txt")
         End If
         Return _strScriptFile
      End Get
   End Property
   Friend Shared ReadOnly Property LicenseFile() As String
      Get
         If _strLicenseFile Is Nothing Then
            _strLicenseFile = Path.Combine(AppDataFolder(), "brireren_licenses.xml")
         End If
         Return _strLicenseFile
      End Get
   End Property
   Friend Shared Property RootFolder() As String
      Get
         Return _strRootFolder
      End Get
      Set(ByVal value As String)
         _strRootFolder = value
      End Set
   End Property
   Friend Shared ReadOnly Property PictureFolderName() As String
      Get
         Return "images"
      End Get
   End Property
   Friend Shared Property PictureFolder() As String
      Get
         If _strPictureFolder Is Nothing Then
            ' RootFolder must be set before the first read. The folder is created on that read and
            ' then cached until ResetParameters.
            _strPictureFolder = Path.Combine(RootFolder, PictureFolderName)
            If Not Directory.Exists(_strPictureFolder) Then Directory.CreateDirectory(_strPictureFolder)
         End If
         Return _strPictureFolder
      End Get
      Set(ByVal value As String)
         _strPictureFolder = value
      End Set
   End Property
   Friend Shared Property XmlFolder() As String
      Get
         If _strXmlFolder Is Nothing Then
            ' Each time the cache is empty, a fresh numbered folder is chosen and created. Because
            ' of this, ResetParameters leads to a new XML folder rather than reusing the old one.
            _strXmlFolder = Path.Combine(RootFolder, NewXmlFolderName)
            If Not Directory.Exists(_strXmlFolder) Then Directory.CreateDirectory(_strXmlFolder)
         End If
         Return _strXmlFolder
      End Get
      Set(ByVal value As String)
         _strXmlFolder = value
      End Set
   End Property
   Friend Shared ReadOnly Property AccessForm2htmlFile() As String
      Get
         ' The XSL template is chosen from DefaultUseXhtml, so it follows the options file at the
         ' moment of the call.
         If DefaultUseXhtml Then Return Path.Combine(AppPath, "accessform2xhtml.xsl")
         Return Path.Combine(AppPath, "accessform2html.xsl")
      End Get
   End Property
   Friend Shared ReadOnly Property AccessReport2htmlFile() As String
      Get
         If DefaultUseXhtml Then Return Path.Combine(AppPath, "accessreport2xhtml.xsl")
         Return Path.Combine(AppPath, "accessreport2html.xsl")
      End Get
   End Property
   Friend Shared Function NewXmlFolderName() As String
      ' The names follow the pattern "xml_" + yyMMdd + "_" + n. If _1 and _2 already exist under
      ' RootFolder, _3 is returned.
      Dim strFolderBase As String = "xml_" & Date.Now().ToString("yyMMdd")
      Dim intCount As Integer = 0
      Dim strFolderName As String
      Do
         intCount += 1
         strFolderName = strFolderBase & "_" & CStr(intCount)
         ' This only checks for existence. Creating the folder is left to XmlFolder.
         If Not Directory.Exists(Path.Combine(RootFolder, strFolderName)) Then Exit Do
      Loop
      Return strFolderName
   End Function
   Friend Shared Property HelpProjectFile() As String
      Get
         Return _strHelpProjectFile
      End Get
      Set(ByVal value As String)
         _strHelpProjectFile = value
      End Set
   End Property
   Friend Shared ReadOnly Property AliasFile() As String
      Get
         ' The alias and map files go in RootFolder, not beside the project. For example,
         ' "Sales.hhp" gives "Sales_alias.txt".
         Return Path.Combine(RootFolder, Path.GetFileNameWithoutExtension(HelpProjectFile) & "_alias.txt")
      End Get
   End Property
   Friend Shared ReadOnly Property MapFile() As String
      Get
         Return Path.Combine(RootFolder, Path.GetFileNameWithoutExtension(HelpProjectFile) & "_map.txt")
      End Get
   End Property
   Friend Shared Property HelpProvider() As String
      Get
         Return _strHelpProvider
      End Get
      Set(ByVal value As String)
         _strHelpProvider = value
      End Set
   End Property
   Friend Shared ReadOnly Property AddHelpProvider() As Boolean
      Get
         ' HelpProvider must have been set before this is read. An empty string means no help
         ' provider.
         Return HelpProvider.Length > 0
      End Get
   End Property
   Friend Shared Property FramePage() As String
      Get
         Return _strFramePage
      End Get
      Set(ByVal value As String)
         _strFramePage = value
      End Set
   End Property
   Friend Shared Property AddJavaScript() As Boolean
      Get
         Return _boolAddJavaScript
      End Get
      Set(ByVal value As Boolean)
         _boolAddJavaScript = value
      End Set
   End Property
   ''' <summary>
   ''' This clears the cached folders so the next reads derive them again from the current
   ''' RootFolder.
   ''' </summary>
   Friend Shared Sub ResetParameters()
      _strPictureFolder = Nothing
      _strXmlFolder = Nothing
   End Sub
   Friend Shared ReadOnly Property OptionsFile() As String
      Get
         ' Replaced Help Alchemy HelpSystem.hproj file with BrireRen xxx.hproj file from July 18, 2012.
         ' Read the HTML DOCTYPE from the hproj file.
         Dim strOptionsFile As String = String.Empty
         ' The result is empty when the project file does not exist. Otherwise the sibling
         ' ".hproj" with the same base name is preferred, for example "C:\h\Sales.hhp" gives
         ' "C:\h\Sales.hproj".
         If File.Exists(HelpProjectFile) Then
            strOptionsFile = Path.Combine(Path.GetDirectoryName(HelpProjectFile), Path.GetFileNameWithoutExtension(HelpProjectFile) & ".hproj")
            If Not File.Exists(strOptionsFile) Then
               ' When the project has no .hproj of its own, the shared per-user HelpCapture.hproj
               ' is used instead.
               strOptionsFile = Path.Combine(AppDataFolder(), "HelpCapture.hproj")
            End If
         End If
         Return strOptionsFile
      End Get
   End Property
   Friend Shared ReadOnly Property DefaultDocType() As String
      Get
         Try
            ' The options file is read again on every access. Any read or parse error is swallowed
            ' and the default below is used.
            If File.Exists(OptionsFile) Then Return DocTypeClassifier.GetDocTypeFromConfig(OptionsFile)
         Catch ex As Exception
         End Try

         Return "strict" ' BAD-HACK: use default only
      End Get
   End Property
   Friend Shared ReadOnly Property DefaultUseXhtml() As Boolean
      Get
         Try
            ' As with DefaultDocType, errors are swallowed and the file is reread on every access.
            If System.IO.File.Exists(OptionsFile) Then Return DocTypeClassifier.GetUseXhtmlFromConfig(OptionsFile)
         Catch ex As Exception
         End Try

         Return False ' BAD-HACK: use default only
      End Get
   End Property
End Class
