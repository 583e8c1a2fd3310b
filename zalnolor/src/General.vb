''' <summary>
''' Where FileExportLogger writes: the folder (ending in a separator), the log's file name without
''' extension, and whether verbose entries are written.
''' </summary>
Friend Module General

    Friend pstrFilePath As String = System.IO.Path.Combine(AppSettings.AppDataFolder(), "Logs") & System.IO.Path.DirectorySeparatorChar
    Friend pstrVersionedFileNameBase As String = "zalnolor_" & GetType(General).Assembly.GetName().Version.ToString()
    Friend pfVerboseLog As Boolean = False

End Module
