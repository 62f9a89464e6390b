''' <summary>
''' Base of the helper processors: the helper actions, logging (inherited from CLogging), file
''' helpers over one CFileTools instance, the COM server the helper drives, and the process end.
''' </summary>
Public Class CCommon
    Inherits OneNoteHelper.CLogging

    ''' <summary>
    ''' Action words that name a helper job; the Word helper tests pass print, convert and getinfo
    ''' as the first argument.
    ''' </summary>
    Public Const m_sPRINT As String = "print"
    Public Const m_sCONVERT As String = "convert"
    Public Const m_sGETINFO As String = "getinfo"
    Public Const m_sUNPACK As String = "unpack"
    Public Const m_sDOWNLOAD As String = "download"

    ''' <summary>
    ''' Records how the current COM server was obtained, so ReleaseCOMServerObject quits only a
    ''' server this process created and leaves running one it attached to.
    ''' </summary>
    Public Enum iCOMServerCreationStatus
        nGetObject
        nCreateObject
    End Enum

    ''' <summary>
    ''' Callback that closes the server it is given; ReleaseCOMServerObject calls it only for a
    ''' created server and does not read its result.
    ''' </summary>
    Public Delegate Function COMServerQuit(ByVal x As Object) As Boolean

    Public m_sHelperAction As String = ""
    Public m_bOlwaysCreateNewCOMServerInstance As Boolean = False
    ''' <summary>
    ''' Reported as ProcessedPages in the data block that CloseHelperApp writes on success.
    ''' </summary>
    Public m_ProcessedPagesCounter As Integer = 0
    ''' <summary>
    ''' Set when the object is built; CloseHelperApp measures the run time from this value.
    ''' </summary>
    Public m_HelperStartTime As Date = DateAndTime.Now

    ''' <summary>
    ''' One file-tools instance serves every file wrapper below.
    ''' </summary>
    Private m_oFileTools As New CFileTools()
    Private m_oCOMServer As Object = Nothing
    Private m_oCOMServerQuit As COMServerQuit = Nothing
    Private m_nCOMServerCreationStatus As iCOMServerCreationStatus

    ''' <summary>
    ''' Ends the process at once with the given exit code, so nothing after the call in
    ''' CloseHelperApp runs.
    ''' </summary>
    <DllImport("kernel32.dll")>
    Public Shared Sub ExitProcess(ByVal uExitCode As UInteger)
    End Sub

    Public Function GetFileExt(ByVal sPath As String) As String
        Return m_oFileTools.GetFileExt(sPath)
    End Function

    Public Function GetFileName(ByVal sPath As String) As String
        Return m_oFileTools.GetFileName(sPath)
    End Function

    Public Function GetFileNameExt(ByVal sPath As String) As String
        Return m_oFileTools.GetFileNameExt(sPath)
    End Function

    Public Function GetFileDirectory(ByVal sPath As String) As String
        Return m_oFileTools.GetFileDirectory(sPath)
    End Function

    Public Function ClearFileName(ByVal sName As String) As String
        Return m_oFileTools.ClearFileName(sName)
    End Function

    Public Function IsFileExists(ByRef sPath As String) As Boolean
        Return m_oFileTools.IsFileExists(sPath)
    End Function

    Public Function CreateUnicueFileName(ByRef sPath As String) As String
        Return m_oFileTools.CreateUnicueFileName(sPath)
    End Function

    Public Function RemoveFile(ByRef sPath As String) As Boolean
        Return m_oFileTools.DeleteFile(sPath)
    End Function

    ''' <summary>
    ''' Both names of one file need no copy: CFileTools would delete the target before copying.
    ''' Backslashes are read as separators where the system does not use them.
    ''' </summary>
    Public Function MoveFile(ByRef sSrcPath As String, ByRef sDstPath As String) As Boolean
        ' Both paths are made absolute after backslashes are mapped, then compared ignoring case;
        ' on a system with '/' separators, 'dir\b.pdf' and 'dir/b.pdf' give the same full path.
        Dim sSrc As String = Path.GetFullPath(sSrcPath.Replace("\"c, Path.DirectorySeparatorChar))
        If String.Compare(sSrc, Path.GetFullPath(sDstPath.Replace("\"c, Path.DirectorySeparatorChar)), True) = 0 Then
            ' For the same file nothing is moved, and the result only tells whether the file
            ' exists.
            Return IsFileExists(sSrcPath)
        End If
        Return m_oFileTools.MoveFile(sSrcPath, sDstPath)
    End Function

    Public Function CombinePath(ByVal sFolder As String, ByVal sName As String) As String
        Return Path.Combine(sFolder, sName)
    End Function

    Public Function CreateFolder(ByVal sFolder As String) As Boolean
        Try
            ' CreateDirectory also succeeds when the folder already exists, so this can be called
            ' on every use.
            Directory.CreateDirectory(sFolder)
            Return True
        Catch ex As Exception
            ErrorMsgToLog("CreateFolder('" + sFolder + "') failed! Exception message: " + ex.Message)
            Return False
        End Try
    End Function

    Public Function CanReadTheFile(ByRef sPath As String) As Boolean
        Try
            ' The stream is opened and closed at once; any failure, such as a missing, locked or
            ' forbidden file, yields False.
            Using oStream As FileStream = File.OpenRead(sPath)
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetFileLength(ByVal sPath As String) As Long
        ' FileInfo.Length throws for a missing file, and that exception reaches the caller.
        Return New FileInfo(sPath).Length
    End Function

    ''' <summary>
    ''' A folder under the temp path named after the helper's assembly, made on demand.
    ''' </summary>
    Public Function GetHelperFolderPath() As String
        ' The name comes from the assembly of the runtime type, so a subclass in the WordHelper
        ' assembly works in Temp/WordHelper, the folder the Word tests check is empty.
        Dim sFolder As String = CombinePath(Path.GetTempPath(), Me.GetType().Assembly.GetName().Name)
        CreateFolder(sFolder)
        Return sFolder
    End Function

    ''' <summary>
    ''' Copies the document into the helper folder under a unique name that keeps its file name, so
    ''' output names follow the source. sPrefix names the helper that asks, for the log.
    ''' </summary>
    Public Function GetProcessableDocumentFile(ByRef sFile As String, ByRef sPrefix As String) As String
        ' File.Copy does not overwrite and would throw on an existing copy, so the unique name
        ' matters: a second copy of Report.doc gets a numbered name while the first one remains.
        Dim sCopy As String = CreateUnicueFileName(CombinePath(GetHelperFolderPath(), GetFileNameExt(sFile)))
        File.Copy(sFile, sCopy)
        SpannedMsgToLog(sPrefix + ": working copy '" + sCopy + "' of '" + sFile + "'.")
        Return sCopy
    End Function

    Public Sub Clean()
        ' This is the same folder as GetHelperFolderPath, computed without creating it, so a run
        ' that never made the folder returns at once.
        Dim sFolder As String = CombinePath(Path.GetTempPath(), Me.GetType().Assembly.GetName().Name)
        If Not Directory.Exists(sFolder) Then Return
        ' Only top-level files are removed; subfolders stay, and a failed deletion is ignored.
        For Each sFile As String In Directory.GetFiles(sFolder)
            RemoveFile(sFile)
        Next
    End Sub

    ''' <summary>
    ''' Unless a new instance is always asked for, a running server is taken first; otherwise one is
    ''' created, and only that one is quit by ReleaseCOMServerObject.
    ''' </summary>
    Public Function GetCOMServerObject(ByRef sServerName As String, ByVal oQuit As COMServerQuit) As Object
        ' Cleared first so that the Nothing check below reflects only this call.
        m_oCOMServer = Nothing
        If Not m_bOlwaysCreateNewCOMServerInstance Then
            Try
                ' Without a path, GetObject attaches to a running instance and throws when there
                ' is none; that exception is logged, and a new instance is created below.
                m_oCOMServer = GetObject(, sServerName)
                m_nCOMServerCreationStatus = iCOMServerCreationStatus.nGetObject
            Catch ex As Exception
                SpannedMsgToLog("GetCOMServerObject(): no running '" + sServerName + "' instance.")
            End Try
        End If
        If m_oCOMServer Is Nothing Then
            ' A failure here is not caught; its exception goes to the caller.
            m_oCOMServer = CreateObject(sServerName)
            m_nCOMServerCreationStatus = iCOMServerCreationStatus.nCreateObject
        End If
        ' Kept for ReleaseCOMServerObject, which calls it with this server.
        m_oCOMServerQuit = oQuit
        SpannedMsgToLog("GetCOMServerObject('" + sServerName + "') succeed.")
        Return m_oCOMServer
    End Function

    Public Function GetCOMServerCreationStatus() As iCOMServerCreationStatus
        Return m_nCOMServerCreationStatus
    End Function

    Public Sub ReleaseCOMServerObject()
        If m_oCOMServer Is Nothing Then Return
        Try
            ' An attached server is only released, never quit, so an instance that was already
            ' running stays open.
            If m_nCOMServerCreationStatus = iCOMServerCreationStatus.nCreateObject AndAlso m_oCOMServerQuit IsNot Nothing Then
                m_oCOMServerQuit(m_oCOMServer)
            End If
            Marshal.ReleaseComObject(m_oCOMServer)
        Catch ex As Exception
            ErrorMsgToLog("ReleaseCOMServerObject() failed! Exception message: " + ex.Message)
        End Try
        ' Cleared even after a failure, so a second call returns at once.
        m_oCOMServer = Nothing
    End Sub

    Public Sub CloseHelperApp(Optional ByVal rc As Boolean = False)
        ' Runs first because ExitProcess below ends the process, and nothing could run after it.
        Clean()
        ' Assigning the Double TotalSeconds to Integer rounds to the nearest whole number with
        ' halves to even: 2.5 s logs 2, and 3.5 s logs 4.
        Dim nSec As Integer = (DateAndTime.Now - m_HelperStartTime).TotalSeconds
        SpannedMsgToLog("TimeSpent= " + nSec.ToString() + " sec")
        If rc Then
            ' The data block brackets values meant to be read back from the log, here the page
            ' counter.
            TextMsgToLog("<!--data-->")
            TextMsgToLog("ProcessedPages=" & m_ProcessedPagesCounter)
            TextMsgToLog("<!--/data-->")
            SpannedMsgToLog("CloseHelperApp( 'success' )")
            SpannedMsgToLog("------------------------------")
            ' Exit code 0 means success and 1 means failure, which is what the test runs assert.
            ExitProcess(0)
        Else
            SpannedMsgToLog("CloseHelperApp( 'FAIL!' )")
            SpannedMsgToLog("------------------------------")
            ExitProcess(1)
        End If
    End Sub
End Class
