' Drives Word through late-bound COM automation to print a document, export it to PDF, PDF/A or
' XPS, or count its pages, as chosen on the command line. WordHelperLoadCMD must run first: it
' fills the public fields and m_sHelperAction, which ProcessWordFile reads. ProcessWordFile makes
' a working copy and obtains the Word.Application server. It opens the copy through OpenWordFile
' and, for print and convert, round-trips it through SaveAs to .doc. It then dispatches to
' PrintWordFile, ConvertWordFile or GetWordFileInfo, and finally closes the document, releases the
' server and deletes the working copy. The page ranges in m_PagesRange are shared by all actions,
' and so is m_ProcessedPagesCounter: each action adds the pages its ranges cover within the
' document's real page count.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection.Assembly
Imports System.Windows.Xps.Packaging

Class CWordProcessor
    Inherits CCommon

    ''' <summary>
    ''' Numeric values of Word enumerations, written out because every Word call here is late bound
    ''' on Object and cannot reach the named enumeration members.
    ''' </summary>
    Private Const wdPrintRangeOfPages As Integer = 4

    Private Const wdStatisticPages As Integer = 2

    Private Const wdAlertsNone As Integer = 0

    Private Const wdDoNotSaveChanges As Integer = 0
    Private Const wdPropertyPages As Integer = 14
    Private Const wdPrintAllDocument As Integer = 0

    ''' <summary>
    ''' 65001 is the UTF-8 code page number; GetMHTEncoding returns it so OpenWordFile can pass it
    ''' as the Encoding argument.
    ''' </summary>
    Private Const msoEncodingUTF8 As Int32 = 65001

    Private Const wdExportFormatPDF As Integer = 17
    Private Const wdExportFormatXPS As Integer = 18
    Private Const wdExportOptimizeForPrint As Integer = 0
    Private Const wdExportAllDocument As Integer = 0
    Private Const wdExportFromTo As Integer = 3
    Private Const wdExportDocumentWithMarkup As Integer = 7
    Private Const wdExportCreateWordBookmarks As Integer = 2
    Private Const wdExportDocumentContent As Integer = 0

    ''' <summary>
    ''' Public fields filled by WordHelperLoadCMD and read by the action methods.
    ''' m_bFitPagesToPrinterPageSize is not set by the parser, so it stays False unless a caller
    ''' sets it.
    ''' </summary>
    Public m_sPrinterName As String = Nothing
    Public m_nCopiesToPrint As Integer = 0
    Public m_bCollatePrintedCopies As Boolean
    Public m_bFitPagesToPrinterPageSize As Boolean = False
    Public m_sOutputFMT As String = Nothing
    Public m_sOutputFilePath As String = Nothing
    Public m_bOwervriteExistingFile As Boolean
    Public m_sDocFile As String = Nothing
    ''' <summary>
    ''' Each action's range argument is handed to Add as raw text. The action methods then walk the
    ''' items by index and read m_sFirst and m_sLast from each CWordRange.
    ''' </summary>
    Public m_PagesRange As New CWordRangesCollection()

    ''' <summary>
    ''' OpenWordFile hands this value to Word as the document password on both open paths.
    ''' </summary>
    Public m_sPassword As String = Nothing

    ''' <summary>
    ''' Element 0 of GetCommandLineArgs is the program path, so the action name is element 1. Each
    ''' action needs a fixed count that includes element 0: 9 for print and convert, 8 for getinfo.
    ''' An action that matches none of the three cases leaves bResult False.
    ''' </summary>
    Public Function WordHelperLoadCMD() As Boolean

        Dim bResult As Boolean = False
        Dim sArgs() As String = System.Environment.GetCommandLineArgs()

        ' Logging is set to "no" before any argument is checked. Only after a full argument set is
        ' read is it set again from that action's last argument.
        SetLogFilePath("no")
        ' At least the program path and an action name are needed before the action can be
        ' matched.
        If sArgs.Length < 2 Then
            MsgToConsole("WordHelperLoadCMD(): Not enough quantity of arguments error!")
            Return False
        End If

        m_sHelperAction = sArgs.GetValue(1).ToString.ToLower
        Select Case m_sHelperAction
            Case m_sPRINT
                ' Print layout: 2 document, 3 printer, 4 copies, 5 collate as an integer, 6 page
                ' range, 7 password, 8 log setting. Non-numeric text in 4 or 5 makes
                ' Convert.ToInt32 throw out of this method.
                Dim iTargetNumberOfArgs As Integer = 9
                If sArgs.Length < iTargetNumberOfArgs Then
                    Me.MsgToConsole("WordHelperLoadCMD(): Not enough quantity of arguments error! Recieved only " & sArgs.Length & " of " & iTargetNumberOfArgs & ".")
                    Return False
                End If

                m_sDocFile = sArgs.GetValue(2)
                m_sPrinterName = sArgs.GetValue(3)
                m_nCopiesToPrint = Convert.ToInt32(sArgs.GetValue(4))
                ' The flag arrives as an integer, and any nonzero value becomes True. For example,
                ' "0" gives False while "1" or "2" gives True.
                m_bCollatePrintedCopies = Convert.ToBoolean(Convert.ToInt32(sArgs.GetValue(5)))
                m_PagesRange.Add(sArgs.GetValue(6))
                m_sPassword = sArgs.GetValue(7)
                Call SetLogFilePath(sArgs.GetValue(8).ToString.ToLower)
                bResult = True
            Case m_sCONVERT
                ' Convert layout: 2 document, 3 output format (lower-cased for the comparisons in
                ' ExportWordFile), 4 page range, 5 output path, 6 overwrite as an integer, 7
                ' password, 8 log setting.
                Dim iTargetNumberOfArgs As Integer = 9
                If sArgs.Length < iTargetNumberOfArgs Then
                    Me.MsgToConsole("WordHelperLoadCMD(): Not enough quantity of arguments error! Recieved only " & sArgs.Length & " of " & iTargetNumberOfArgs & ".")
                    Return False
                End If

                m_sDocFile = sArgs.GetValue(2)
                m_sOutputFMT = sArgs.GetValue(3).ToLower()
                m_PagesRange.Add(sArgs.GetValue(4))
                m_sOutputFilePath = sArgs.GetValue(5)
                m_bOwervriteExistingFile = Convert.ToBoolean(Convert.ToInt32(sArgs.GetValue(6)))
                m_sPassword = sArgs.GetValue(7)
                Call SetLogFilePath(sArgs.GetValue(8).ToString.ToLower)
                bResult = True
            Case m_sGETINFO
                ' Getinfo layout: 2 document, 3 password, 4 printer, 5 page range, 6 copies, 7 log
                ' setting. Printer and copies are needed because the page count depends on the
                ' printer and is multiplied by copies.
                Dim iTargetNumberOfArgs As Integer = 8
                If sArgs.Length < iTargetNumberOfArgs Then
                    Me.MsgToConsole("WordHelperLoadCMD(): Not enough quantity of arguments error! Recieved only " & sArgs.Length & " of " & iTargetNumberOfArgs & ".")
                    Return False
                End If

                m_sDocFile = sArgs.GetValue(2)
                m_sPassword = sArgs.GetValue(3)
                m_sPrinterName = sArgs.GetValue(4)
                m_PagesRange.Add(sArgs.GetValue(5))
                m_nCopiesToPrint = Convert.ToInt32(sArgs.GetValue(6))
                Call SetLogFilePath(sArgs.GetValue(7).ToString.ToLower)
                bResult = True
        End Select
        Call SpannedMsgToLog("WordHelperLoadCMD() succeed")
        Return bResult
    End Function


    '///////////////////////////////////////////////////

    Public Function WordQuit(ByVal x As Object) As Boolean
        ' Passed to GetCOMServerObject as the routine bound to the Word server. Quit is called
        ' late bound, any exception from it propagates to the caller, and otherwise the method
        ' returns True.
        x.Quit()

        Call SpannedMsgToLog("WordQuit() function succeed.")
        Return True
    End Function

    ''' <summary>
    ''' Returns False instead of throwing, so the retry loop in OpenWordFile can call it repeatedly.
    ''' </summary>
    Public Function ActivateDOC(ByRef WordDoc As Object) As Boolean
        'Can help to avoid OLE failures.

        Try
            Call SpannedMsgToLog("ActivateDOC(): try activate the document.")
            WordDoc.Activate()
        Catch ex As Exception
            Call ErrorMsgToLog("ActivateDOC(): document activation failed! Exception message: '" & ex.Message & "'.")
            Return False
        End Try
        Call SpannedMsgToLog("ActivateDOC() succed.")
        Return True
    End Function

    ''' <summary>
    ''' Returns 65001 only when every "charset=" occurrence in the file carries the same text and
    ''' that text is utf-8 in any letter case; otherwise it returns -1. The whole file is read as
    ''' text, and each search restarts after the previous tag.
    ''' </summary>
    Public Function GetMHTEncoding(ByVal sFile As String) As Integer
        Dim sText As String = File.ReadAllText(sFile)
        Dim sCharsetTag As String = "charset="
        Dim sCharset As String
        Dim Entry As DictionaryEntry
        Dim oLowerValue As Object
        Dim TrimChars() As Char = {""""c}
        Dim EndChars() As Char = {ControlChars.Cr, ","c, ";"c, ">"c, ")"c}
        Dim oCharsets As New Hashtable()
        Dim nPos As Integer = 0

        While True
            ' A file with no "charset=" at all exits here with an empty table and falls to -1
            ' below.
            nPos = sText.IndexOf(sCharsetTag)
            If nPos < 0 Then
                Exit While
            End If
            ' Each value runs from after "charset=" to the first CR, comma, semicolon, '>' or ')',
            ' or to the end of the text, with double quotes trimmed. For example,
            ' 'charset="utf-8";' gives utf-8.
            sText = sText.Substring(nPos + sCharsetTag.Length)
            Dim nEnd As Integer = sText.IndexOfAny(EndChars)
            sCharset = sText.Substring(0, If(nEnd < 0, sText.Length, nEnd))
            sCharset = sCharset.Trim(TrimChars)
            Try
                ' Hashtable keys are case-sensitive here. "utf-8" twice gives one key, because the
                ' duplicate Add throws and the exception is swallowed. "utf-8" followed by "UTF-8"
                ' gives two keys and returns -1 at once.
                oCharsets.Add(sCharset, sCharset)
                If oCharsets.Count > 1 Then
                    Return -1
                End If
            Catch ex As Exception
            End Try
        End While

        ' Catches the case where no charset was found at all; more than one distinct value has
        ' already returned above.
        If 1 <> oCharsets.Count Then
            Return -1
        End If

        For Each Entry In oCharsets
            ' Lower-casing happens only for this comparison, after distinct values were counted,
            ' so a single "UTF-8" still maps to 65001.
            oLowerValue = Entry.Value.ToLower
            If oLowerValue = "utf-8" Then
                Return msoEncodingUTF8
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' bOpenNoRepairDialog works both ways. On entry, True asks for OpenNoRepairDialog first and
    ''' False goes straight to Open(). On a successful return it is True only if OpenNoRepairDialog
    ''' succeeded. Returns False if neither open works, if the result is not a COM object, or if
    ''' activation keeps failing.
    ''' </summary>
    Public Function OpenWordFile(ByRef WordApp As Object,
                                 ByVal sProcessableDocument As String,
                                 ByVal sPassword As String,
                                 ByRef WordDoc As Object,
                                 ByRef bOpenNoRepairDialog As Boolean) As Boolean
        ' -1 means no encoding is passed, so Word detects it itself. Only .mht files get an
        ' explicit encoding, and only when GetMHTEncoding finds a single utf-8 charset.
        Dim nUbicodeEncoding = -1
        If GetFileExt(sProcessableDocument).ToLower = ".mht" Then
            nUbicodeEncoding = GetMHTEncoding(sProcessableDocument)
        End If

        Try
            If Not bOpenNoRepairDialog Then
                ' Throwing here routes the caller's False request into the Catch block, which
                ' holds the Open() path.
                Throw New Exception("OpenWordFile(): Go use Open() instead of OpenNoRepairDialog()!")
            End If
            Call SpannedMsgToLog("OpenWordFile(): Attempt to open file '" & sProcessableDocument & "'.")
            If -1 <> nUbicodeEncoding Then
                ' Arguments by position: read-only True, no conversion prompt, not added to recent
                ' files, the password, optional Encoding in slot 11, Visible False, OpenAndRepair
                ' True and NoEncodingDialog True.
                WordDoc = WordApp.Documents.OpenNoRepairDialog(sProcessableDocument, False, True, False, m_sPassword, , , , , , nUbicodeEncoding, False, True, , True, )
            Else
                WordDoc = WordApp.Documents.OpenNoRepairDialog(sProcessableDocument, False, True, False, m_sPassword, , , , , , , False, True, , True, )
            End If
            Call SpannedMsgToLog("OpenWordFile(): OpenNoRepairDialog() succeed!")
            bOpenNoRepairDialog = True
        Catch ex As Exception
            ' The flag is cleared before the fallback, so the caller learns the document came from
            ' Open(). ProcessWordFile skips its SaveAs round trip in that case.
            bOpenNoRepairDialog = False
            Try
                Call SpannedMsgToLog("OpenWordFile(): OpenNoRepairDialog() failed! Exception message: '" & ex.Message & "'. Try use Open() method.")
                If -1 <> nUbicodeEncoding Then
                    ' The fallback passes 1 in the ReadOnly slot and the same password, plus the
                    ' encoding when one was found.
                    WordDoc = WordApp.Documents.Open(sProcessableDocument, , 1, , m_sPassword, , , , , , nUbicodeEncoding)
                Else
                    WordDoc = WordApp.Documents.Open(sProcessableDocument, , 1, , m_sPassword)
                End If
                Call SpannedMsgToLog("OpenWordFile(): Open() succeed!")
            Catch ex1 As Exception
                Call ErrorMsgToLog("OpenWordFile(): '" & sProcessableDocument & "' file loading failed! Exception message: '" & ex1.Message & "'.")
                Return False
            End Try
        End Try

        'Can help to avoid OLE failures.
        Try
            Call SpannedMsgToLog("OpenWordFile(): before 'IsComObject(WordDoc)' call.")
            ' Fails fast if Open returned something other than a COM document. The activation loop
            ' below needs a live document.
            If Not Marshal.IsComObject(WordDoc) Then
                Throw New Exception("WordDoc is not a COM object!")
            End If
            Call SpannedMsgToLog("OpenWordFile(): Document is loaded: '" & sProcessableDocument & "'.")
            Dim iIterations As Integer = 1

            ' Activation is retried every 2 seconds. Failures at attempts 1 to 64 each sleep and
            ' retry, so it waits about 128 seconds in all. A failure on attempt 65 closes and
            ' releases the document without saving and throws, and the Catch below turns that into
            ' False.
            While Me.ActivateDOC(WordDoc) = False
                If iIterations > 64 Then
                    Try
                        WordDoc.Saved = True
                        WordDoc.Close(wdDoNotSaveChanges)
                        Marshal.FinalReleaseComObject(WordDoc)
                    Catch er As Exception
                        Call ErrorMsgToLog("OpenWordFile(): failed attempt in skiping Word document activation! Exception message: '" & er.Message & "'.")
                    End Try
                    Throw New Exception("Quantity of failed attemts of the document activations is " & iIterations)
                End If
                Dim sVersion = WordApp.Version 'It can sometimes release the lock!!!
                Threading.Thread.Sleep(2000)
                iIterations = iIterations + 1
            End While
        Catch ex As Exception
            Call ErrorMsgToLog("OpenWordFile(): failed attempt in accessing to Word document! Exception message: '" & ex.Message & "'.")
            Return False
        End Try

        Try
            ' These display settings are cosmetic, so errors are logged and the open still counts
            ' as successful. Saved = True marks the document as unchanged after the property
            ' changes.
            WordApp.ActiveWindow.Visible = False
            WordDoc.ShowGrammaticalErrors = False
            WordDoc.ShowSpellingErrors = False

            WordDoc.Saved = True
        Catch ex As Exception
            Call ErrorMsgToLog("OpenWordFile(): failed attempt in changing Word document features! Exception message: '" & ex.Message & "'.")
            'Retrun False forbidden!!!
        End Try




        Return True
    End Function

    '///////////////////////////////////////////////////

    Public Function ProcessWordFile() As Boolean
        ' Every exit after the working copy is created removes sProcessableDocument, and every
        ' exit after the server is obtained also releases it. Callers therefore need no cleanup of
        ' their own.
        Dim bOpenNoRepairDialog As Boolean
        Dim bResult As Boolean
        Dim sProcessableDocument As String
        Dim WordApp As Object = Nothing
        Dim WordDoc As Object = Nothing

        bResult = False

        'Try to prepare document: extract doc/docx if it is a ZIP archive + extract secuired files.
        Call SpannedMsgToLog("ProcessWordFile(): Attempt to process document file '" & m_sDocFile & "'.")

        If Not IsFileExists(m_sDocFile) Then
            Call ErrorMsgToLog("ProcessWordFile(): Unable to find file '" & m_sDocFile & "'.")
            Return False
        End If

        ' Later steps open, rename and delete this derived file, never m_sDocFile itself.
        sProcessableDocument = GetProcessableDocumentFile(m_sDocFile, "WordHelper")

        If Not CanReadTheFile(sProcessableDocument) Then
            Call ErrorMsgToLog("ProcessWordFile(): Unable to read from file '" & sProcessableDocument & "'.")
            Call RemoveFile(sProcessableDocument)
            Return False
        End If

        Try
            'Word application creation.
            m_bOlwaysCreateNewCOMServerInstance = False
            WordApp = Me.GetCOMServerObject("Word.Application", AddressOf Me.WordQuit)
        Catch ex As Exception
            Call ErrorMsgToLog("ProcessWordFile(): 'Word.Application' instance creation failed! Exception message: '" & ex.Message & "'.")
            Call RemoveFile(sProcessableDocument)
            Return False
        End Try

        Try
            ' The active printer is read only for the log, and a failure here does not stop
            ' processing.
            Call SpannedMsgToLog("ProcessWordFile(): WordApp.ActivePrinter = '" & WordApp.ActivePrinter & "'.")
        Catch ex As Exception
            Call ErrorMsgToLog("ProcessWordFile(): Unable to read WordApp.ActivePrinter value! Exception message: '" & ex.Message & "'.")
        End Try

        Try
            ' These settings are applied only when this call created the Word server. An instance
            ' obtained another way keeps its own options.
            If Me.GetCOMServerCreationStatus() = iCOMServerCreationStatus.nCreateObject Then
                WordApp.Visible = False

                WordApp.DisplayAlerts = wdAlertsNone
                WordApp.DisplayRecentFiles = False

                WordApp.FeatureInstall = 0

                ' 3 is the Office value that forces macros off for files opened through
                ' automation. DisableAutoMacros(1) below also stops auto-run macros.
                WordApp.AutomationSecurity = 3

                Dim oOptions As Object = WordApp.Options

                oOptions.WarnBeforeSavingPrintingSendingMarkup = False
                oOptions.BackgroundSave = True
                oOptions.SavePropertiesPrompt = False

                oOptions.PromptUpdateStyle = False
                oOptions.ConfirmConversions = False
                WordApp.WordBasic.DisableAutoMacros(1)

                oOptions.DoNotPromptForConvert = True
                oOptions.UpdateFieldsAtPrint = False
                oOptions.UpdateLinksAtPrint = False

                WordApp.DisplayDocumentInformationPanel = False
            End If

        Catch ex As Exception
            Call ErrorMsgToLog("ProcessWordFile(): FAIL in changing application visibility. Exception message: '" & ex.Message & "'.")
        End Try
        Try
            Call SpannedMsgToLog("ProcessWordFile(): Attempt to skip word addins loading to increase document processing speed.")
            ' Unload(False) unloads the loaded add-ins without removing them from the add-ins
            ' list. A failure is only logged.
            WordApp.AddIns.Unload(False)
        Catch ex As Exception
            Call ErrorMsgToLog("ProcessWordFile(): FAIL in WordApp.AddIns.Unload() call. Exception message: '" & ex.Message & "'.")
        End Try

        ' True makes the first open attempt use OpenNoRepairDialog.
        bOpenNoRepairDialog = True
        If Not Me.OpenWordFile(WordApp, sProcessableDocument, m_sPassword, WordDoc, bOpenNoRepairDialog) Then
            'I think that there is no need to force the closing of the document,
            'in case of the Window procedure failures before the document opening
            'resulting in the document not being opened and no memory released.
            Call Me.ReleaseCOMServerObject()
            ' The open failed, so there is no document to close. Only the server is released and
            ' the working copy deleted.
            Call Me.RemoveFile(sProcessableDocument)
            Return False
        End If

        Try
            'Repair the mht files by applying the WordProcessor.SaveAs method.
            Select Case m_sHelperAction
                ' This runs only when OpenNoRepairDialog succeeded. The document is saved under a
                ' new unique name and reopened, then saved again under a second unique name and
                ' reopened. Each earlier file is deleted. sProcessableDocument ends up pointing at
                ' the final copy, so the cleanup at the end of this method removes it.
                Case m_sPRINT, m_sCONVERT
                    If bOpenNoRepairDialog Then
                        Dim sNewFile As String

                        sNewFile = Me.CreateUnicueFileName(CombinePath(Me.GetFileDirectory(sProcessableDocument), Me.GetFileName(sProcessableDocument) & ".doc"))
                        WordDoc.SaveAs(sNewFile)
                        WordDoc.Close(wdDoNotSaveChanges)
                        Marshal.FinalReleaseComObject(WordDoc)
                        WordDoc = Nothing

                        If Not Me.RemoveFile(sProcessableDocument) Then Call Me.ErrorMsgToLog("Unable to remove file '" & sProcessableDocument & "'")
                        ' This open updates bOpenNoRepairDialog, so the flag records which open
                        ' path produced the second file.
                        If Not Me.OpenWordFile(WordApp, sNewFile, m_sPassword, WordDoc, bOpenNoRepairDialog) Then Throw New Exception("Unable to open file '" & sNewFile & "'")

                        sProcessableDocument = Me.CreateUnicueFileName(CombinePath(Me.GetFileDirectory(sProcessableDocument), Me.GetFileName(sProcessableDocument) & ".doc"))
                        WordDoc.SaveAs(sProcessableDocument)
                        WordDoc.Close(wdDoNotSaveChanges)
                        Marshal.FinalReleaseComObject(WordDoc)
                        WordDoc = Nothing
                        Call Me.RemoveFile(sNewFile)

                        ' The expressions Not bOpenNoRepairDialog and (bOpenNoRepairDialog) are
                        ' passed ByRef as temporaries, so the variable itself is not changed. The
                        ' first try uses the opposite of the last open path. For example, after
                        ' OpenNoRepairDialog it goes straight to Open(). The second try uses the
                        ' same path as before.
                        If Not Me.OpenWordFile(WordApp, sProcessableDocument, m_sPassword, WordDoc, Not bOpenNoRepairDialog) Then
                            If Not Me.OpenWordFile(WordApp, sProcessableDocument, m_sPassword, WordDoc, (bOpenNoRepairDialog)) Then
                                Throw New Exception("Unable to open file '" & sNewFile & "'")
                            End If
                        End If
                    End If
            End Select

            ' An unknown action is logged and leaves bResult False. The document is still closed
            ' below.
            Select Case m_sHelperAction
                Case m_sPRINT
                    bResult = Me.PrintWordFile(WordDoc)
                Case m_sCONVERT
                    bResult = Me.ConvertWordFile(WordDoc)
                Case m_sGETINFO
                    bResult = Me.GetWordFileInfo(WordDoc)
                Case Else
                    Call ErrorMsgToLog("ProcessWordFile() error: Invalid action name: '" & m_sHelperAction & "'!")
            End Select

            Try
                Call SpannedMsgToLog("ProcessWordFile(): try close Word document.")
                ' The document is closed even when the action failed. It is marked saved and
                ' closed without saving, so the working copy is never written back here.
                WordDoc.Saved = True
                WordDoc.Close(wdDoNotSaveChanges)
                Marshal.FinalReleaseComObject(WordDoc)
                WordDoc = Nothing
            Catch ex As Exception
                Call ErrorMsgToLog("ProcessWordFile(): Word document closing failed! Exception message: '" & ex.Message & "'.")
            End Try

        Catch ex As Exception
            Call ErrorMsgToLog("ProcessWordFile(): failed attempt in accessing to Word document! Exception message: '" & ex.Message & "'.")
        End Try

        ' Reached after success and after any exception caught above. Only the early returns skip
        ' it, and they do their own release and removal.
        Call Me.ReleaseCOMServerObject()
        Call Me.RemoveFile(sProcessableDocument)
        Return bResult
    End Function

    ''' <summary>
    ''' The printer is set before Repaginate because the page count depends on the active printer's
    ''' layout. For each range, the overlap with pages 1 to the computed count, times
    ''' m_nCopiesToPrint, is added to m_ProcessedPagesCounter. For example, with 2 copies each page
    ''' in the overlap adds 2. Ranges entirely outside the document add nothing.
    ''' </summary>
    Private Function GetWordFileInfo(ByRef WordDoc As Object) As Boolean
        Dim bResult As Boolean = False

        Try
            Dim oResult As Object
            Dim nRangesQuantity As Integer
            Dim nRangeIndx As Integer
            Dim CurRange As CWordRange

            Call SpannedMsgToLog("GetWordFileInfo(): Attempt to change 'WordDoc.Application.ActivePrinter' to: '" & m_sPrinterName & "'")
            WordDoc.Application.ActivePrinter = m_sPrinterName
            Call SpannedMsgToLog("GetWordFileInfo(): Attempt to call WordDoc.Repaginate()")
            WordDoc.Repaginate()
            Call SpannedMsgToLog("GetWordFileInfo(): Attempt to call WordDoc.ComputeStatistics(wdStatisticPages)")

            oResult = WordDoc.ComputeStatistics(wdStatisticPages)

            nRangesQuantity = m_PagesRange.GetItemsQuantity
            For nRangeIndx = 0 To nRangesQuantity - 1
                ' IntersectionWith returns Nothing when the range lies outside the document, and
                ' that case is skipped.
                CurRange = m_PagesRange.GeItem(nRangeIndx).IntersectionWith(New CWordRange(1, oResult))

                If Not IsNothing(CurRange) Then
                    m_ProcessedPagesCounter += CurRange.Length() * m_nCopiesToPrint
                End If
            Next
            bResult = True

        Catch ex As Exception
            Call ErrorMsgToLog("GetWordFileInfo(): failed attempt in getting to Word document info! Exception message: '" & ex.Message & "'.")
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Counts pages the same way as GetWordFileInfo, but it takes the page count from an XPS export
    ''' instead of ComputeStatistics. The export goes to a uniquely named file in the helper folder,
    ''' which is deleted after reading.
    ''' </summary>
    Private Function GetWordFileInfo01(ByRef WordDoc As Object) As Boolean
        Dim bResult As Boolean = False

        Try
            Dim nDocumentPageQuantity As Integer
            Dim nRangesQuantity As Integer
            Dim nRangeIndx As Integer
            Dim sTempXPSFile As String
            Dim CurRange As CWordRange


            Call SpannedMsgToLog("GetWordFileInfo(): Attempt to change 'WordDoc.Application.ActivePrinter' to: '" & m_sPrinterName & "'")
            WordDoc.Application.ActivePrinter = m_sPrinterName
            sTempXPSFile = Me.CreateUnicueFileName(CombinePath(GetHelperFolderPath(), Me.GetFileName(m_sDocFile) & ".xps"))

            WordDoc.ExportAsFixedFormat(sTempXPSFile,
                                               wdExportFormatXPS,
                                               False,
                                               wdExportOptimizeForPrint,
                                               wdExportAllDocument,
                                               ,
                                               ,
                                               wdExportDocumentContent,
                                               True,
                                               True,
                                               wdExportCreateWordBookmarks,
                                               True,
                                               True,
                                               )

            nDocumentPageQuantity = 0
            ' Using disposes the package before RemoveFile, so the file is no longer held open
            ' when it is deleted.
            Dim oXPSDocument = New XpsDocument(sTempXPSFile, IO.FileAccess.Read)
            Using oXPSDocument
                Dim oSequence As Windows.Documents.FixedDocumentSequence = oXPSDocument.GetFixedDocumentSequence()
                ' Only the first document reference in the XPS sequence is counted.
                Dim reference As Windows.Documents.DocumentReference = oSequence.References(0)
                Dim doc As Windows.Documents.FixedDocument = reference.GetDocument(False)

                nDocumentPageQuantity = doc.DocumentPaginator.PageCount
            End Using

            Call RemoveFile(sTempXPSFile)


            nRangesQuantity = m_PagesRange.GetItemsQuantity
            For nRangeIndx = 0 To nRangesQuantity - 1
                CurRange = m_PagesRange.GeItem(nRangeIndx).IntersectionWith(New CWordRange(1, nDocumentPageQuantity))
                If Not IsNothing(CurRange) Then
                    m_ProcessedPagesCounter += CurRange.Length() * m_nCopiesToPrint
                End If
            Next
            bResult = True
        Catch ex As Exception
            Call ErrorMsgToLog("GetWordFileInfo(): failed attempt in getting to Word document info! Exception message: '" & ex.Message & "'.")
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Copies below 1 and a failed printer change both abort before anything prints. If paper-size
    ''' lookup fails, it falls back to the PrintOut call without paper dimensions.
    ''' </summary>
    Private Function PrintWordFile(ByRef WordDoc As Object) As Boolean
        Dim bResult As Boolean = False
        Dim sPrintRange As String
        Dim nTwipsPaperWidth As Integer = -1
        Dim nTwipsPaperHeight As Integer = -1

        If m_nCopiesToPrint < 1 Then
            Call ErrorMsgToLog(" PrintWordFile() failed: m_nCopiesToPrint = " & m_nCopiesToPrint)
            Return False
        End If


        Try
            WordDoc.Application.ActivePrinter = m_sPrinterName
            Call SpannedMsgToLog(" PrintWordFile(): New ActivePrinter value is: '" & WordDoc.Application.ActivePrinter & "'.")
        Catch ex As Exception
            Call ErrorMsgToLog(" PrintWordFile(): ActivePrinter value changing failed! Exception message = '" & ex.Message & "'.")
            Return False
        End Try

        Try

            If m_bFitPagesToPrinterPageSize Then
                Dim oPrinterInfo As New CPrinterInfo()

                ' Paper size is looked up only when fitting to the printer page size. Both values
                ' are converted from inches to twips for the longer PrintOut form.
                nTwipsPaperWidth = oPrinterInfo.InchesToTwips(oPrinterInfo.GetSelectedPaperWidth(m_sPrinterName))
                nTwipsPaperHeight = oPrinterInfo.InchesToTwips(oPrinterInfo.GetSelectedPaperHeight(m_sPrinterName))
                Call SpannedMsgToLog(" PrintWordFile(): twipsPaperWidth = " & nTwipsPaperWidth & ", twipsPaperHeight = " & nTwipsPaperHeight)
            End If

        Catch exGetPaperSize As Exception
            Call ErrorMsgToLog(" PrintWordFile(): Twips page size request failed! Exception message = '" & exGetPaperSize.Message & "'.")
            nTwipsPaperWidth = -1
            nTwipsPaperWidth = -1
        End Try

        Try


            ' The ranges are joined into one Word page string. For example, (1,3), (5,5) and
            ' (7,-1) give "1-3,5,7-999999", where -1 means an open end. If any range is 0 to -1,
            ' the print range becomes the whole document for the entire call.
            sPrintRange = ""
            Dim nNumberOfRanges As Integer
            Dim iRangeIndx As Integer
            Dim wdPrintRange As Integer
            Dim CurRange As CWordRange
            Dim sFirst As String
            Dim sLast As String

            nNumberOfRanges = m_PagesRange.GetItemsQuantity
            If nNumberOfRanges > 0 Then
                wdPrintRange = wdPrintRangeOfPages

                For iRangeIndx = 0 To nNumberOfRanges - 1

                    CurRange = m_PagesRange.GeItem(iRangeIndx)

                    sFirst = CurRange.m_sFirst
                    sLast = CurRange.m_sLast

                    If sLast = "-1" Then sLast = "999999"

                    If sPrintRange.Length <> 0 Then
                        sPrintRange = sPrintRange & ","
                    End If

                    If sFirst = sLast Then
                        sPrintRange = sPrintRange & sFirst
                    Else
                        sPrintRange = sPrintRange & sFirst & "-" & sLast
                    End If

                    If "0" = sFirst And "999999" = sLast Then
                        wdPrintRange = wdPrintAllDocument
                    End If

                    Try
                        ' The page count is recomputed for each range, and a failure only skips
                        ' counting for that range. Counting happens before PrintOut, so these
                        ' pages are added even if the print call later throws.
                        Dim oResult As Object = WordDoc.ComputeStatistics(wdStatisticPages)
                        Dim CurRangeIntersection As CWordRange = New CWordRange(sFirst, sLast).IntersectionWith(New CWordRange(1, oResult))

                        If Not IsNothing(CurRangeIntersection) Then
                            m_ProcessedPagesCounter += CurRangeIntersection.Length() * m_nCopiesToPrint
                        End If

                    Catch ex As Exception
                        Call ErrorMsgToLog(" PrintWordFile(): Unable to calculate processed pages quantity! Exception message = '" & ex.Message & "'.")
                    End Try
                Next


                ' The short form omits the paper dimensions. Both forms pass background printing
                ' False, the range type, copies, the page string and the collate flag.
                If nTwipsPaperWidth = -1 Or nTwipsPaperHeight = -1 Then
                    'This is for backward compatibility!!!
                    Call SpannedMsgToLog(" PrintWordFile(): try call PrintOut( False, , " & wdPrintRange & ", , , , , " & m_nCopiesToPrint & ", '" & sPrintRange & "', , , " & m_bCollatePrintedCopies & ", , , 1, 1 )")
                    WordDoc.PrintOut(False, , wdPrintRange, , , , , m_nCopiesToPrint, sPrintRange, , , m_bCollatePrintedCopies, , , 1, 1)
                Else
                    Call SpannedMsgToLog(" PrintWordFile(): try call PrintOut( False, , " & wdPrintRange & ", , , , , " & m_nCopiesToPrint & ", '" & sPrintRange & "', , , " & m_bCollatePrintedCopies & ", , , 1, 1, " & nTwipsPaperWidth & ", " & nTwipsPaperHeight & " )")
                    WordDoc.PrintOut(False, , wdPrintRange, , , , , m_nCopiesToPrint, sPrintRange, , , m_bCollatePrintedCopies, , , 1, 1, nTwipsPaperWidth, nTwipsPaperHeight)
                End If

                ' An empty range collection leaves bResult False and logs the error below.
                bResult = True
                Call SpannedMsgToLog(" PrintWordFile(): PrintOut succeed")
            Else
                Call ErrorMsgToLog(" PrintWordFile(): Document printing failed! No page ranges to print!")
            End If
        Catch ex As Exception
            bResult = False
            Call ErrorMsgToLog(" PrintWordFile(): Document printing failed! Exception message = '" & ex.Message & "'.")
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Each range is exported separately through ExportWordFile. The result is True if at least one
    ''' export succeeded, and later failures do not reset it. An exception, such as non-numeric
    ''' range text failing CLng, sets it back to False.
    ''' </summary>
    Private Function ConvertWordFile(ByRef WordDoc As Object) As Boolean
        Dim bResult As Boolean = False

        Try
            Dim nNumberOfRanges As Integer
            Dim iRangeIndx As Integer
            Dim CurRange As CWordRange

            nNumberOfRanges = m_PagesRange.GetItemsQuantity
            If nNumberOfRanges > 0 Then
                For iRangeIndx = 0 To nNumberOfRanges - 1
                    CurRange = m_PagesRange.GeItem(iRangeIndx)

                    Call SpannedMsgToLog(" ConvertWordFile(): try call ExportWordFile()")

                    If Me.ExportWordFile(WordDoc, CLng(CurRange.m_sFirst), CLng(CurRange.m_sLast)) Then
                        bResult = True


                        Dim oResult As Object = WordDoc.ComputeStatistics(wdStatisticPages)
                        Dim CurRangeIntersection As CWordRange = CurRange.IntersectionWith(New CWordRange(1, oResult))

                        If Not IsNothing(CurRangeIntersection) Then
                            ' Unlike printing, the converted page count is not multiplied by
                            ' copies. Each page in the range's overlap with the document adds 1.
                            m_ProcessedPagesCounter += CurRangeIntersection.Length()
                        End If

                        Call SpannedMsgToLog(" ConvertWordFile(): ExportWordFile() succeed")
                    Else
                        Call ErrorMsgToLog(" ConvertWordFile(): ExportWordFile() failed!")
                    End If

                Next
            Else
                Call ErrorMsgToLog(" ConvertWordFile(): Document converting failed! No page ranges to convert!")
            End If
        Catch ex As Exception
            bResult = False
            Call ErrorMsgToLog(" ConvertWordFile(): Document converting failed! Exception message = '" & ex.Message & "'.")
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' The output format is chosen from m_sOutputFMT: "pdf" and "pdf/a" use PDF, with PDF/A also
    ''' setting the last argument (ISO 19005-1) to True, and "xps" uses XPS. The file is exported to
    ''' a temporary file in the helper folder and then moved to the target path.
    ''' </summary>
    Private Function ExportWordFile(ByRef WordDoc As Object, ByVal nStart As Int64, ByVal nEnd As Int64) As Boolean
        Dim bResult As Boolean = False
        Dim bIsPdfA As Boolean = False
        Dim nExportFormat As Integer

        Dim sExportFilePath As String = m_sOutputFilePath
        If "pdf" = m_sOutputFMT Then
            nExportFormat = wdExportFormatPDF
        ElseIf "pdf/a" = m_sOutputFMT Then
            nExportFormat = wdExportFormatPDF
            bIsPdfA = True
        ElseIf "xps" = m_sOutputFMT Then
            nExportFormat = wdExportFormatXPS
        End If

        ' Without overwrite, the target gets a unique name, so an existing file is left alone.
        If Not (m_bOwervriteExistingFile) Then
            sExportFilePath = Me.CreateUnicueFileName(sExportFilePath)
        End If

        ' The temporary file takes the target's file name inside the helper folder, made unique
        ' there. On failure it is deleted.
        Dim sTempExportFile As String = Me.CreateUnicueFileName(CombinePath(GetHelperFolderPath(), GetFileNameExt(sExportFilePath)))

        Try
            ' (0,-1) exports the whole document. Any other pair becomes a From-To export with the
            ' start raised to at least 1 and -1 as an end mapped to 999999. For example, (0,5)
            ' exports pages 1 to 5.
            If (0 = nStart And -1 = nEnd) Then
                Call SpannedMsgToLog(" ExportWordFile(): try call ExportAsFixedFormat('" & sTempExportFile & "', " & nExportFormat & ", False ," & wdExportOptimizeForPrint & ", " & wdExportAllDocument & ", , , " & wdExportDocumentWithMarkup & ", True, True, " & wdExportCreateWordBookmarks & ", True, True, " & bIsPdfA & ")")
                WordDoc.ExportAsFixedFormat(sTempExportFile, nExportFormat, False, wdExportOptimizeForPrint, wdExportAllDocument, , , wdExportDocumentContent, True, True, wdExportCreateWordBookmarks, True, True, bIsPdfA)
            Else
                nStart = CMath.Maximum(1, nStart)
                If -1 = nEnd Then nEnd = 999999
                Call SpannedMsgToLog(" ExportWordFile(): try call ExportAsFixedFormat('" & sTempExportFile & "', " & nExportFormat & ", False ," & wdExportOptimizeForPrint & ", " & wdExportFromTo & ", " & nStart & ", " & nEnd & ", " & wdExportDocumentWithMarkup & ", True, True, " & wdExportCreateWordBookmarks & ", True, True, " & bIsPdfA & ")")
                WordDoc.ExportAsFixedFormat(sTempExportFile, nExportFormat, False, wdExportOptimizeForPrint, wdExportFromTo, nStart, nEnd, wdExportDocumentContent, True, True, wdExportCreateWordBookmarks, True, True, bIsPdfA)
            End If

            bResult = True

        Catch ex As Exception
            Call ErrorMsgToLog("  ExportWordFile(): Document export attempt failed!' Exception message = '" & ex.Message & "'.")
            Call Me.RemoveFile(sTempExportFile)
            Return False
        End Try

        If bResult Then
            Call SpannedMsgToLog("  ExportWordFile(): Document is exported to '" & sTempExportFile & "' (" & Me.GetFileLength(sTempExportFile).ToString & " bytes).")
            ' The result now depends on the move. A failed move returns False even though the
            ' export itself worked.
            bResult = Me.MoveFile(sTempExportFile, sExportFilePath)
        Else
            Call ErrorMsgToLog("  ExportWordFile(): Document export attempt failed!'")
        End If

        Return bResult
    End Function

End Class
