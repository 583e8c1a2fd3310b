' Appends timestamped lines to a log file in General.pstrFilePath, named from
' General.pstrVersionedFileNameBase. Every entry opens and closes the shared writer, so no handle
' stays open between calls. CreateLogEntry creates the folder and file when needed and swallows
' all exceptions. Verbose entries are written only when General.pfVerboseLog is set. Warning,
' error and raw-text entries always write, and their I/O exceptions reach the caller.
Imports System.IO
Imports System.Reflection

Module FileExportLogger

    ''' <summary>
    ''' Shared by all routines; it refers to an open writer only between OpenLogFile and
    ''' CloseLogFile.
    ''' </summary>
    Dim wLog As StreamWriter = Nothing
    Dim logName As String = vbNullString
    Dim wMsg As String = Nothing

    ''' <summary>
    ''' Writes "[date time ] - module - event". Any failure, including directory creation, is caught
    ''' and the entry is silently dropped.
    ''' </summary>
    Sub CreateLogEntry(strModule As String, strEvent As String)

        Try


            ' Create instance of FileStream class

            If Not System.IO.Directory.Exists(General.pstrFilePath) Then
                System.IO.Directory.CreateDirectory(General.pstrFilePath)
            End If

            ' Create Log file name
            logName = General.pstrVersionedFileNameBase & ".Log"

            ' When the file is missing, CreateLogFile creates it, logs "Log File created" through
            ' a nested call here, and returns with the writer reopened. The Flush and Close
            ' release that handle before the append below.
            If Not File.Exists(General.pstrFilePath & logName) Then
                Call CreateLogFile()
                wLog.Flush()
                Call CloseLogFile()
            End If

            Call OpenLogFile()

            wLog.WriteLine(String.Format("[{0} {1} ] - {2} - {3}", _
                                      DateTime.Now.ToShortDateString, _
                                      DateTime.Now.ToLongTimeString, _
                                      strModule, strEvent))
            wLog.Flush()
            Call CloseLogFile()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes "[date time ] - module - event: desc" only in verbose mode. There is no Try here, so
    ''' write failures propagate.
    ''' </summary>
    Sub CreateVerboseLogEntry(strModule As String, strEvent As String, strDesc As String)

        If General.pfVerboseLog Then
            ' Create instance of FileStream class
            Call OpenLogFile()

            wLog.WriteLine(String.Format("[{0} {1} ] - {2} - {3}: {4}", _
                                         DateTime.Now.ToShortDateString, _
                                         DateTime.Now.ToLongTimeString, _
                                         strModule, strEvent, strDesc))
            wLog.Flush()

            Call CloseLogFile()
        End If
    End Sub
    ''' <summary>
    ''' Uses a shorter layout, "[date time] module: event", which differs from the dash-separated
    ''' form above.
    ''' </summary>
    Sub CreateVerboseLogEntry(strModule As String, strEvent As String)

        If General.pfVerboseLog Then
            ' Create instance of FileStream class
            Call OpenLogFile()

            wLog.WriteLine("[" & DateTime.Now.ToShortDateString & " " & _
                           DateTime.Now.ToLongTimeString & "] " & _
                           strModule & ": " & strEvent)
            wLog.Flush()

            Call CloseLogFile()
        End If
    End Sub

    ''' <summary>
    ''' Written regardless of the verbose flag, with the message in parentheses after the event.
    ''' </summary>
    Sub CreateWarningLogEntry(strModule As String, strEvent As String, strMsg As String)

            ' Create instance of FileStream class
            Call OpenLogFile()

            wLog.WriteLine("[" & DateTime.Now.ToShortDateString & " " & _
                           DateTime.Now.ToLongTimeString & "] WARNING: " & _
                           strModule & ": " & strEvent & " (" & strMsg & ")")
            wLog.Flush()

            Call CloseLogFile()
    End Sub

    ''' <summary>
    ''' Same layout as warnings, but tagged ERROR, and also written regardless of the verbose flag.
    ''' </summary>
    Sub CreateErrorLogEntry(strModule As String, strEvent As String, strMsg As String)

        ' Create instance of FileStream class

        Call OpenLogFile()

        wLog.WriteLine("[" & DateTime.Now.ToShortDateString & " " & _
                           DateTime.Now.ToLongTimeString & "] ERROR: " & _
                           strModule & ": " & strEvent & " (" & strMsg & ")")
        wLog.Flush()

        Call CloseLogFile()

    End Sub
    ''' <summary>
    ''' CreateText creates or truncates the file. The writer is closed before the nested
    ''' CreateLogEntry, because that call opens the file itself, and is reopened afterwards, so the
    ''' caller must close it.
    ''' </summary>
    Sub CreateLogFile()

        wLog = File.CreateText(General.pstrFilePath _
                + General.pstrVersionedFileNameBase _
                + ".log")
        wMsg = "Log File created: " & logName
        Call CloseLogFile()
        Call CreateLogEntry("General", wMsg)
        Call OpenLogFile()

    End Sub
    ''' <summary>
    ''' Writes the text exactly as given, with no timestamp or module prefix.
    ''' </summary>
    Sub AppendTextToLogFile(strText As String)
        Call OpenLogFile()
        wLog.WriteLine(strText)
        wLog.Flush()
        Call CloseLogFile()
    End Sub
    ''' <summary>
    ''' AppendText opens the file in append mode, creating it if absent, and replaces the shared
    ''' writer reference.
    ''' </summary>
    Sub OpenLogFile()
        wLog = File.AppendText(General.pstrFilePath _
               + General.pstrVersionedFileNameBase _
               + ".log")
    End Sub
    ''' <summary>
    ''' StreamWriter accepts a Close after Dispose, and wLog keeps referring to the closed writer
    ''' until the next open.
    ''' </summary>
    Sub CloseLogFile()
        If wLog IsNot Nothing Then
            wLog.Dispose()
            wLog.Close()
        End If
    End Sub
End Module
