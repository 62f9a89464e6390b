' Handles Outlook mail messages for a command-line helper. It reads its settings from the command
' line, then does one of three things: saves Inbox items as MSG files through an Outlook COM
' instance, prints a message file through Outlook, or unpacks a message into an output folder.
' Unpacked output can be MSG, MHT, HTML or text, with optional attachment files and header
' summaries. The public m_ fields hold the parsed options and later steps read them, so
' MSGHelperLoadCMD must run first. Files produced are appended to m_saOutFilesList, which
' OLCloseHelperApp writes to the log between data markers before ending the process with an exit
' code.
Imports Rebex.Mail
Imports System.Text
Imports System.IO
Imports System.Web

Friend Class CMessageProcessor
    Inherits CCommon

    ''' <summary>
    ''' Outlook enumeration values passed to late-bound COM calls: olDiscard to Close, olMSG to
    ''' SaveAs and olFolderInbox to GetDefaultFolder.
    ''' </summary>
    Const olDoc = 4
    Const olDiscard = 1
    Const olMSG = 3
    Const olFolderInbox = 6
    '
    Const sOutlookServerName = "Outlook.Application"
    '   Service objects
    Public m_sMSGFile As String
    Public m_sOutFolder As String
    Public m_sOutputFMT As String
    Public m_bSplitAttachment As Boolean = False
    Public m_bUnreadOnly As Boolean = False
    Public m_bMSDHeader2TXT As Boolean = False
    ''' <summary>
    ''' Paths of output files in the order they were created; OLCloseHelperApp logs them as f1, f2,
    ''' ... entries.
    ''' </summary>
    Public m_saOutFilesList As New List(Of String)
    '
    Public m_sPrinterName As String
    Public m_nCopiesToPrint As Integer = 0
    '
    Public Function MSGHelperLoadCMD() As Boolean
        ' Fills the option fields from the command line and always returns True; missing options
        ' take the defaults given here, e.g. -unread defaults to True, -copies to 1 and -outfmt to
        ' "mht".
        Dim clp As New CCmdLineParser(System.Environment.GetCommandLineArgs)

        ' The log path is set before any other logging so that every later message from this run
        ' goes to the chosen log.
        SetLogFilePath(clp.GetFeatureValue("-log", "no"))

        SpannedMsgToLog("MSGHelperLoadCMD() begins")

        SpannedMsgToLog("MSGHelperLoadCMD() command line:<br>" + vbCrLf + clp.GetCommandLine())
        SpannedMsgToLog("MSGHelperLoadCMD() parsed features list:<br>" + vbCrLf + clp.GetFeaturesList())
        '
        ' Commands preparation
        '
        m_sHelperAction = clp.GetFeatureValue("-verb", "")
        '
        m_sMSGFile = clp.GetFeatureValue("-src", "")
        m_sOutFolder = clp.GetFeatureValue("-outdir", "")
        '
        m_bSplitAttachment = clp.GetBooleanFeatureValue("-att", False)
        m_bUnreadOnly = clp.GetBooleanFeatureValue("-unread", True)
        '
        m_sPrinterName = clp.GetFeatureValue("-prn", "")
        m_nCopiesToPrint = clp.GetIntegerFeatureValue("-copies", 1)
        '
        m_bMSDHeader2TXT = clp.GetBooleanFeatureValue("-getheader", False)
        '
        m_sOutputFMT = clp.GetFeatureValue("-outfmt", "mht")
        '
        SpannedMsgToLog("MSGHelperLoadCMD() succeed")
        Return True
    End Function
    '
    Public Function ConvertEML2MSG(ByVal sEMLFile As String, ByVal sMSGFile As String) As Boolean
        ' Loads the EML with Rebex and saves it as Outlook MSG with attachments kept; any load or
        ' save exception is logged and reported as False.
        Dim mail As MailMessage
        '
        SpannedMsgToLog("ConvertEML2MSG(): Attempt to convert file '" + sEMLFile + "' to '" + sMSGFile + "'")
        '
        Try
            mail = New MailMessage()
            mail.Load(sEMLFile)

            Return Message2MSG(mail, sMSGFile, False)
        Catch ex As Exception
            ErrorMsgToLog("ConvertEML2MSG() failed! Exception message: " + ex.Message)
        End Try
        Return False
    End Function
    '
    Public Function OutlookQuit(ByVal x As Object) As Boolean
        ' Passed as the quit callback to GetCOMServerObject; x is late-bound, so Quit is resolved
        ' at run time on the Outlook object.
        x.Quit()
        SpannedMsgToLog("OutlookQuit() function succeed.")
        Return True
    End Function
    '
    Public Function Message2MSG(ByVal mail As MailMessage, ByVal sOutMSG As String,
                                ByVal bRemoveAttachment As Boolean) As Boolean

        ' With bRemoveAttachment set, attachments are removed from index 0 until none remain;
        ' ConvertEML2MSG and Message2Folder both pass False, so attachments are kept.
        If bRemoveAttachment Then
            While (mail.Attachments.Count > 0)
                mail.Attachments.RemoveAt(0)
            End While
        End If
        mail.Save(sOutMSG, MailFormat.OutlookMsg)

        Return True
    End Function
    '
    Public Function MSG2MHT(ByVal mail As MailMessage, ByVal sOutMHT As String) As Boolean

        ' The signature is stripped and an encrypted message is decrypted in place; one that
        ' cannot be decrypted yields False and no file is written.
        If mail.IsSigned Then
            mail.RemoveSignature()
        End If
        If mail.IsEncrypted Then
            If Not mail.CanDecrypt Then
                ErrorMsgToLog("MSG2MHT - Unable to decrypt e-mail message.")
                Return False
            End If
            mail.Decrypt()
        End If
        ' All attachments are dropped, so the MHT holds only the message body.
        While mail.Attachments.Count > 0
            mail.Attachments.RemoveAt(0)
        End While

        ' A text-only body is HTML-encoded and wrapped in pre so its characters and line breaks
        ' survive as HTML, e.g. "a < b" becomes "<pre>a &lt; b</pre>".
        If Not mail.HasBodyHtml AndAlso mail.HasBodyText Then
            mail.BodyHtml = "<pre>" + HttpUtility.HtmlEncode(mail.BodyText) + "</pre>"
        End If

        Dim i As Integer = 0
        ' Keeps only text/html views; the index advances only when a view is kept, because
        ' RemoveAt shifts the next view into slot i. Example: [text/plain, text/html] removes
        ' index 0, then keeps the HTML view now at 0 and stops at i = 1.
        While (i <= mail.AlternateViews.Count - 1)
            If (mail.AlternateViews(i).ContentType.MediaType = "text/html") Then
                i = i + 1
            Else
                mail.AlternateViews.RemoveAt(i)
            End If
        End While

        ' When no HTML view is left, a single-space HTML body is set so the saved message still
        ' has an HTML body.
        If mail.AlternateViews.Count = 0 Then
            mail.BodyHtml = " "
        End If

        mail.Save(sOutMHT)

        Return True
    End Function
    '
    Public Function PrintMessageFile(ByRef sMsgFile As String) As Boolean
        Dim rc As Boolean = False
        Dim mailDoc, olApp As Object
        '
        Dim objPrinterInfo As CPrinterInfo = New CPrinterInfo
        '
        Dim sWinDefPrinter As String = objPrinterInfo.GetDefaultPrinterName()
        ' With -getheader the header summary is read from the file as given, before any EML
        ' conversion.
        If (m_bMSDHeader2TXT) Then               ' Need to get header information
            GetMessageFileHeader(sMsgFile)
        End If

        ' An EML is first converted to a uniquely named MSG in the same folder. The EML is removed
        ' whether or not the conversion succeeded; the caller's path then names the MSG, which the
        ' caller removes.
        If (Me.GetFileExt(sMsgFile).ToLower.CompareTo(".eml") = 0) Then
            ' The temporary MSG name is the EML name plus ".msg" in the same folder, made unique.
            Dim sTmpMsgFile As String = CreateUnicueFileName(CombinePath(GetFileDirectory(sMsgFile), GetFileName(sMsgFile) + ".msg"))
            Dim bConverted As Boolean = ConvertEML2MSG(sMsgFile, sTmpMsgFile)
            RemoveFile(sMsgFile)
            If Not bConverted Then
                Return False
            End If
            sMsgFile = sTmpMsgFile
        End If

        ' m_sPrinterName is made the Windows default printer for Outlook's PrintOut, and
        ' sWinDefPrinter is restored on every return path below.
        objPrinterInfo.SetDefaultPrinter(m_sPrinterName)
        '
        Try
            ' Initialize COM Server object for .CreateItemFromTemplate
            Me.m_bOlwaysCreateNewCOMServerInstance = False
            ' If Outlook cannot be obtained, the default printer is restored and False returned;
            ' no document exists yet to close.
            olApp = Me.GetCOMServerObject(sOutlookServerName, AddressOf Me.OutlookQuit)
        Catch exc As Exception
            ErrorMsgToLog("PrintMessageFile(): 'Outlook.Application' instance creation failed! Exception message: '" + exc.Message + "'.")
            objPrinterInfo.SetDefaultPrinter(sWinDefPrinter)
            Return False
        End Try
        '
        ' Loading MSG file into Outlook
        Try
            SpannedMsgToLog("PrintMessageFile(): Attempt to open file '" + sMsgFile + "'.")
            ' The major version is the text before the first "." or ","; e.g. "16.0.0.1234" gives
            ' 16, so OpenSharedItem is used, while 11 and below use CreateItemFromTemplate. A
            ' version string with neither separator makes Substring throw, which is logged here as
            ' a load failure.
            Dim sVersion As Object = olApp.Version.Substring(0, olApp.Version.IndexOfAny(New Char() {"."c, ","c}))
            If Convert.ToInt32(sVersion) < 12 Then
                mailDoc = olApp.CreateItemFromTemplate(sMsgFile)
            Else
                mailDoc = olApp.Session.OpenSharedItem(sMsgFile)
            End If
        Catch exc As Exception
            ErrorMsgToLog("PrintMessageFile(): '" + sMsgFile + "' file loading failed! Exception message: '" + exc.Message + "'.")
            ReleaseCOMServerObject()
            objPrinterInfo.SetDefaultPrinter(sWinDefPrinter)
            Return False
        End Try
        ' Print loaded e-mail message
        Try
            ' A non-COM result skips printing and leaves rc False.
            If (System.Runtime.InteropServices.Marshal.IsComObject(mailDoc)) Then
                SpannedMsgToLog("PrintMessageFile(): Document is loaded: '" + sMsgFile + "'.")
                '
                For icp As Integer = 1 To m_nCopiesToPrint
                    ' Print the document.
                    SpannedMsgToLog("PrintMessageFile(): Attempt to print MSG file.")
                    '
                    mailDoc.PrintOut()
                    ' The counter rises once per printed copy; with -copies 0 or less the loop is
                    ' skipped, yet rc still becomes True.
                    m_ProcessedPagesCounter = m_ProcessedPagesCounter + 1
                    '
                    SpannedMsgToLog("PrintMessageFile(): PrintOut() successd.")
                Next
                rc = True                   ' Success state
            End If
        Catch exc As Exception
            ErrorMsgToLog("PrintMessageFile(): failed attempt in accessing to Outlook message file! Exception message: '" + exc.Message + "'.")
        End Try
        '
        ' Close doc
        Try
            SpannedMsgToLog("PrintMessageFile(): try close Outlook document.")
            ' Runs even after a print failure: the item is closed without saving and its COM
            ' reference fully released before Outlook itself is released.
            mailDoc.Close(olDiscard)
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(mailDoc)
        Catch exc As Exception
            ErrorMsgToLog("PrintMessageFile(): Outlook message closing failed! Exception message: '" + exc.Message + "'.")
        End Try
        '
        ' Quit OutLook
        ReleaseCOMServerObject()
        objPrinterInfo.SetDefaultPrinter(sWinDefPrinter)

        Return rc
    End Function
    '
    Public Function Message2Folder(ByVal sSrcFile As String, ByVal sOutMsgFmt As String) As Boolean
        ' Unpacks one message: creates the output folder, optionally writes the header file and
        ' attachments, then saves the body in sOutMsgFmt.
        Dim rc As Boolean = False
        '
        If (Not Me.CreateFolder(m_sOutFolder)) Then
            SpannedMsgToLog("Message2Folder() failed! Unable to create output folder '" + m_sOutFolder + "'!")
            Return rc
        End If
        '
        ' Load e-mail message file
        Try
            Dim mail As New MailMessage()
            mail.Load(sSrcFile)
            '
            If m_bMSDHeader2TXT Then
                GetMessageFileHeader(mail, sSrcFile)
            End If
            '
            Dim sOutMsgFile As String = GetFileName(sSrcFile) + "." + sOutMsgFmt
            ' The output name is reserved and listed before the body is written, so it stays
            ' listed even when a later case writes nothing.
            sOutMsgFile = CreateUnicueFileName(CombinePath(m_sOutFolder, sOutMsgFile))
            m_saOutFilesList.Add(sOutMsgFile)
            '
            If (m_bSplitAttachment) Then
                For Each att As Attachment In mail.Attachments
                    ' Each attachment is saved under a unique name in the output folder before the
                    ' body, whatever the chosen format.
                    Dim sFile As String = CreateUnicueFileName(CombinePath(m_sOutFolder, GetAttachmentFileName(att.FileName)))
                    att.Save(sFile)
                    m_saOutFilesList.Add(sFile)
                Next
            End If
            ' An unmatched format, or html/txt with an empty body, falls through to return rc,
            ' which is False.
            Select Case sOutMsgFmt.ToLower
                Case "msg"
                    Return Message2MSG(mail, sOutMsgFile, False)
                Case "mht"
                    Return MSG2MHT(mail, sOutMsgFile)
                Case "html"
                    If mail.BodyHtml.Length > 0 Then
                        Dim sw As New StreamWriter(sOutMsgFile, False, System.Text.UTF8Encoding.UTF8)
                        sw.Write(mail.BodyHtml)
                        sw.Close()
                        Return True
                    End If
                Case "txt"
                    If mail.BodyText.Length > 0 Then
                        Dim sw As New StreamWriter(sOutMsgFile, False, System.Text.UTF8Encoding.UTF8)
                        sw.Write(mail.BodyText)
                        sw.Close()
                        Return True
                    End If
            End Select
        Catch ex As Exception
            ' Failures in this method go to the console, not the log.
            Console.WriteLine("Error in Message2Folder('" + sSrcFile + "', '" + m_sOutFolder + "'). Exception message: " + ex.Message)
            Return False
        End Try
        '
        Return rc
    End Function
    '
    Private Function GetAttachmentFileName(ByVal sName As String) As String
        ' Path.GetFileName keeps only the last path segment of the cleaned name, so the attachment
        ' file is created directly in the output folder; a null, empty or dots-and-spaces-only
        ' name such as ".." becomes "attachment".
        Dim sFile As String = Path.GetFileName(ClearFileName(If(sName, "")))
        If String.IsNullOrEmpty(sFile) OrElse sFile.Trim("."c, " "c).Length = 0 Then
            sFile = "attachment"
        End If
        Return sFile
    End Function
    '
    Public Function ProcessMSGFile() As Boolean
        Dim bRC As Boolean = False
        '
        SpannedMsgToLog("ProcessMSGFile(): Attempt to process document file '" + m_sMSGFile + "'.")
        If Not Me.IsFileExists(m_sMSGFile) Then
            ErrorMsgToLog("ProcessMSGFile(): Unable to find file '" + m_sMSGFile + "'.")
            Return False
        End If

        ' The verb runs on the file returned by GetProcessableDocumentFile, which is removed
        ' afterwards whatever the outcome; for print, PrintMessageFile may replace sFileTmp with
        ' its converted MSG, and that is the file removed here.
        Dim sFileTmp As String = Me.GetProcessableDocumentFile(m_sMSGFile, "OutlookHelper")
        If (Not Me.CanReadTheFile(sFileTmp)) Then
            ErrorMsgToLog("ProcessMSGFile(): Unable to read from file '" + sFileTmp + "'.")
            RemoveFile(sFileTmp)
            Return False
        End If
        '
        Select Case m_sHelperAction
            ' Verbs other than print and unpack leave bRC False.
            Case m_sPRINT
                bRC = Me.PrintMessageFile(sFileTmp)
            Case m_sUNPACK
                bRC = Me.Message2Folder(sFileTmp, m_sOutputFMT)
        End Select
        Me.RemoveFile(sFileTmp)

        Return bRC
    End Function
    '
    Public Function DownloadMSGFiles() As Boolean
        ' Saves Inbox items as MSG files in m_sOutFolder, either all of them or only unread ones
        ' when m_bUnreadOnly is set; returns True once at least one file is saved, so an empty
        ' Inbox or no unread mail gives False.
        Dim bRC As Boolean = False
        '
        SpannedMsgToLog("DownloadMSGFiles(): entry point.")
        '
        Dim objInboxEntry, objInbox, olApp As Object
        Dim sFile As String = Nothing

        Try
            Me.m_bOlwaysCreateNewCOMServerInstance = False
            olApp = Me.GetCOMServerObject(sOutlookServerName, AddressOf Me.OutlookQuit)
        Catch exc As Exception
            ErrorMsgToLog("DownloadMSGFiles(): 'Outlook.Application' instance creation failed! Exception message: '" + exc.Message + "'.")
            Return False
        End Try
        ' 
        objInbox = olApp.Session.GetDefaultFolder(olFolderInbox)
        ' Each entry is closed with discard and its COM reference released right after saving,
        ' before its header is read back from the saved file.
        For Each objInboxEntry In objInbox.Items
            sFile = Nothing
            If m_bUnreadOnly Then      ' Load Unread entries only
                If (objInboxEntry.UnRead) Then    ' If mail is unread
                    ' File names come from the cleaned subject plus ".msg", made unique so
                    ' messages with the same subject do not overwrite each other.
                    sFile = CreateUnicueFileName(Me.CombinePath(m_sOutFolder, ClearFileName(objInboxEntry.Subject + ".msg")))
                    Me.SpannedMsgToLog("DownloadMSGFiles(): Attempt to create file '" + sFile + "'")
                    objInboxEntry.SaveAs(sFile, olMSG)
                    Me.SpannedMsgToLog("DownloadMSGFiles(): File '" + sFile + "' is created.")
                    Me.m_saOutFilesList.Add(sFile)
                    bRC = True
                End If
            Else                       ' Download all messages
                sFile = CreateUnicueFileName(Me.CombinePath(m_sOutFolder, ClearFileName(objInboxEntry.Subject + ".msg")))
                Me.SpannedMsgToLog("DownloadMSGFiles(): Attempt to create file '" + sFile + "'")
                objInboxEntry.SaveAs(sFile, olMSG)
                Me.SpannedMsgToLog("DownloadMSGFiles(): File '" + sFile + "' is created.")
                Me.m_saOutFilesList.Add(sFile)
                bRC = True
            End If
            '
            objInboxEntry.Close(olDiscard)
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objInboxEntry)
            '
            If sFile Is Nothing Then
                Continue For
            End If
            If (m_bMSDHeader2TXT) Then      ' Need to get subject, from, to information
                Me.GetMessageFileHeader(sFile)
            End If
        Next
        Me.ReleaseCOMServerObject()
        '
        Return bRC
    End Function
    '
    Public Function GetMessageFileHeader(ByVal msg As MailMessage, ByVal sFile As String) As Boolean
        ' Writes From, Sent, To, Cc, Subject and attachment names to a unique "-headers.txt" file
        ' named after sFile, e.g. "From:" then a tab and the address; Subject has no tab, and the
        ' attachment names end the file joined by "; " with no final newline.
        Dim bRC As Boolean = False
        '
        If (Not Me.CreateFolder(m_sOutFolder)) Then
            ErrorMsgToLog("GetMessageFileHeader() failed! Unable to create output folder '" + m_sOutFolder + "'!")
            Return bRC
        End If
        '
        Dim sHeaderFile As String = CombinePath(m_sOutFolder, GetFileName(sFile) + "-headers.txt")
        sHeaderFile = CreateUnicueFileName(sHeaderFile)
        '
        Dim oHeaderFile As New StreamWriter(sHeaderFile, False, System.Text.UTF8Encoding.UTF8)
        ' Load e-mail message file

        Try
            If IsNothing(msg.From) Then
                oHeaderFile.WriteLine("From:")
            Else
                oHeaderFile.WriteLine("From: " + vbTab + msg.From.ToString)
            End If
            If IsNothing(msg.Date) Then
                oHeaderFile.WriteLine("Sent:")
            Else
                oHeaderFile.WriteLine("Sent: " + vbTab + msg.Date.ToString)
            End If
            If IsNothing(msg.To) Then
                oHeaderFile.WriteLine("To:")
            Else
                oHeaderFile.WriteLine("To: " + vbTab + msg.To.ToString)
            End If
            If IsNothing(msg.CC) Then
                oHeaderFile.WriteLine("Cc:")
            Else
                oHeaderFile.WriteLine("Cc: " + vbTab + msg.CC.ToString)
            End If
            If IsNothing(msg.Subject) Then
                oHeaderFile.WriteLine("Subject:")
            Else
                oHeaderFile.WriteLine("Subject: " + msg.Subject)
            End If
            '
            oHeaderFile.Write("Attachments: ")
            Dim nAttachmentsCount As Integer = msg.Attachments.Count
            For ni As Integer = 0 To nAttachmentsCount - 1
                Dim attachment As Rebex.Mail.Attachment = msg.Attachments(ni)
                oHeaderFile.Write(attachment.FileName)
                If (ni < nAttachmentsCount - 1) Then
                    oHeaderFile.Write("; ")
                End If
            Next
            bRC = True
        Catch exc As Exception
            ErrorMsgToLog("GetMessageFileHeader() failed in processing message file '" + sFile + "'!")
        End Try

        ' The writer is closed on both paths, but the file is listed only when every line was
        ' written; after an exception a partial file stays on disk unlisted.
        oHeaderFile.Close()

        If bRC Then
            Me.m_saOutFilesList.Add(sHeaderFile)
        End If

        Return bRC
    End Function
    '
    Public Function GetMessageFileHeader(ByVal sFile As String) As Boolean
        ' A load failure is only logged; the header file is still written from whatever msg then
        ' holds.
        Dim msg As New MailMessage()
        Try
            msg.Load(sFile)
        Catch exc As Exception
            ErrorMsgToLog("GetMessageFileHeader() failed in loading message file '" + sFile + "'!")
        End Try

        Return Me.GetMessageFileHeader(msg, sFile)
    End Function
    '
    Public Sub OLCloseHelperApp(Optional ByVal rc As Boolean = False)
        ' For download and unpack, the run time and, on success, the output file list are logged
        ' before exiting; other verbs go to CloseHelperApp.
        SpannedMsgToLog("OLCloseHelperApp() begins")
        '
        Clean()
        '
        Select Case m_sHelperAction
            Case m_sDOWNLOAD, m_sUNPACK
                ' nSec stays -1 when no start time is recorded.
                Dim nSec As Integer = -1
                If Not IsNothing(m_HelperStartTime) Then
                    nSec = (DateAndTime.Now.ToLocalTime - m_HelperStartTime).TotalSeconds
                End If
                SpannedMsgToLog("TimeSpent= " + nSec.ToString() + " sec")
                If rc Then
                    ' The data block lists FilesCount, then f1="path", f2="path", ... in creation
                    ' order.
                    TextMsgToLog("<!--data-->")
                    '
                    ' Add output data into log file
                    '
                    TextMsgToLog("FilesCount=" & m_saOutFilesList.Count)
                    Dim cnt As Integer = 1
                    For Each s As String In m_saOutFilesList
                        TextMsgToLog("f" & cnt & "=""" & s & """")
                        cnt = cnt + 1
                    Next
                    TextMsgToLog("<!--/data-->")
                    SpannedMsgToLog("CloseHelperApp( 'success' )")
                    SpannedMsgToLog("------------------------------")
                    ' ExitProcess gets 0 on success and 1 on failure.
                    ExitProcess(0)
                Else
                    SpannedMsgToLog("CloseHelperApp( 'FAIL!' )")
                    SpannedMsgToLog("------------------------------")
                    ExitProcess(1)
                End If
            Case Else
                CloseHelperApp(rc)
        End Select
    End Sub
    '
    '
End Class
