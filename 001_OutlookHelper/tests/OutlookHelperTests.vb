''' <summary>
''' Runs OutlookHelper.exe under Mono as a separate process for the unpack, print and download jobs,
''' and checks its exit code, output files and log; the command-line parser is also tested directly.
''' Each test writes its mail files into a fresh temp folder, which Dispose deletes with all its
''' contents. The print and download runs end at COM steps that the runtime cannot complete, so
''' those tests check the order of log steps and the files written up to that point. The parser
''' tests split a command string on spaces, so no value there can hold a space.
''' </summary>
Public Class OutlookHelperTests
    Implements IDisposable
    ''' <summary>
    ''' A multipart/mixed mail: an alternative part with a plain and an HTML body, then one text
    ''' attachment. Both bodies carry the same sentence, the HTML one escaped as &amp;lt;, so the
    ''' expected text shows which body a format picked.
    ''' </summary>
    Private Const sREPORT_MAIL As String =
        "From: Ann Sender <ann@example.com>" + vbCrLf + "To: Bob <bob@example.com>" + vbCrLf +
        "Cc: Carl <carl@example.com>" + vbCrLf + "Subject: Quarterly report" + vbCrLf +
        "Date: Mon, 03 Mar 2025 10:00:00 +0000" + vbCrLf + "MIME-Version: 1.0" + vbCrLf +
        "Content-Type: multipart/mixed; boundary=""b1""" + vbCrLf + vbCrLf +
        "--b1" + vbCrLf + "Content-Type: multipart/alternative; boundary=""b2""" + vbCrLf + vbCrLf +
        "--b2" + vbCrLf + "Content-Type: text/plain; charset=utf-8" + vbCrLf + vbCrLf +
        "Figures < last year" + vbCrLf +
        "--b2" + vbCrLf + "Content-Type: text/html; charset=utf-8" + vbCrLf + vbCrLf +
        "<p>Figures &lt; last year</p>" + vbCrLf + "--b2--" + vbCrLf +
        "--b1" + vbCrLf + "Content-Type: text/plain; name=""notes.txt""" + vbCrLf +
        "Content-Disposition: attachment; filename=""notes.txt""" + vbCrLf + vbCrLf +
        "attached notes" + vbCrLf + "--b1--" + vbCrLf
    ''' <summary>
    ''' Headers followed by an empty plain body, used where a body file is required.
    ''' </summary>
    Private Const sEMPTY_MAIL As String =
        "From: a@example.com" + vbCrLf + "To: b@example.com" + vbCrLf + "Subject: Empty" + vbCrLf +
        "MIME-Version: 1.0" + vbCrLf + "Content-Type: text/plain" + vbCrLf + vbCrLf

    ''' <summary>
    ''' One folder per test instance holds the mails, the output folder and the log.
    ''' </summary>
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "outlook-" + Guid.NewGuid().ToString("N"))
    Private ReadOnly m_sOut As String = Path.Combine(m_sDir, "out")
    Private ReadOnly m_sLog As String = Path.Combine(m_sDir, "log.html")
    ''' <summary>
    ''' Stays Nothing unless a test sets it; RunHelper passes it to the helper as OUTLOOK_INBOX.
    ''' </summary>
    Private m_sInbox As String = Nothing

    Public Sub New()
        Directory.CreateDirectory(m_sDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_sDir, True)
    End Sub

    Private Function RunHelper(ParamArray saArgs As String()) As Integer
        ' Every argument is wrapped in double quotes and the quoted arguments are joined by
        ' spaces, so ("-verb", "unpack") becomes OutlookHelper.exe "-verb" "unpack" and a path
        ' with spaces stays one argument.
        Dim psi As New ProcessStartInfo("mono", "OutlookHelper.exe """ + String.Join(""" """, saArgs) + """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        ' The helper is found by its relative name in the test binaries folder.
        psi.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Lets the runtime map backslashed and case-mismatched paths, so Windows-style paths built
        ' by the helper still resolve.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("OUTLOOK_INBOX") = m_sInbox
        Using p As Process = Process.Start(psi)
            ' Standard error is drained in the background while standard output is read to the
            ' end, so neither pipe fills up and stalls the child process.
            p.StandardError.ReadToEndAsync()
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Private Function Unpack(ByVal sSrc As String, ByVal sFmt As String, ByVal sOut As String) As Integer
        Return RunHelper("-verb", "unpack", "-src", sSrc, "-outdir", sOut, "-outfmt", sFmt, "-log", m_sLog)
    End Function

    Private Function WriteMail(ByVal sName As String, ByVal sText As String) As String
        Dim sFile As String = Path.Combine(m_sDir, sName)
        File.WriteAllText(sFile, sText)
        Return sFile
    End Function

    <Fact>
    Public Sub UnpackWritesMessageAttachmentAndHeaderAndListsThem()
        Dim sMail As String = WriteMail("report.eml", sREPORT_MAIL)

        ' -att and -getheader are bare switches, which the parser reads as True.
        Assert.Equal(0, RunHelper("-verb", "unpack", "-src", sMail, "-outdir", m_sOut, "-outfmt", "mht", "-att", "-getheader", "-log", m_sLog))

        Assert.Contains("text/html", File.ReadAllText(Path.Combine(m_sOut, "report.mht")))
        Assert.Equal("attached notes", File.ReadAllText(Path.Combine(m_sOut, "notes.txt")))
        Dim saHeader As String() = File.ReadAllLines(Path.Combine(m_sOut, "report-headers.txt"))
        ' Six header lines in a fixed order: sender, sent time, recipient, copy recipient, subject
        ' and attachment names.
        Assert.Equal(6, saHeader.Length)
        Assert.Contains("ann@example.com", saHeader(0))
        Assert.StartsWith("Sent: ", saHeader(1))
        Assert.Contains("bob@example.com", saHeader(2))
        Assert.Contains("carl@example.com", saHeader(3))
        Assert.Equal("Subject: Quarterly report", saHeader(4))
        Assert.Equal("Attachments: notes.txt", saHeader(5))
        ' The helper writes its output paths with backslashed folders.
        Dim sLog As String = File.ReadAllText(m_sLog).Replace("\", "/")
        ' Three files: the message, its attachment and the header text.
        Assert.Contains("FilesCount=3", sLog)
        For Each sName As String In {"report.mht", "notes.txt", "report-headers.txt"}
            ' Each written path is listed in the log inside double quotes.
            Assert.Contains("""" + Path.Combine(m_sOut, sName) + """", sLog)
        Next
    End Sub

    <Theory>
    <InlineData("html", "<p>Figures &lt; last year</p>")>
    <InlineData("txt", "Figures < last year")>
    Public Sub MsgSourceUnpacksToBodyFile(ByVal sFmt As String, ByVal sBody As String)
        ' The first run turns the .eml into report.msg in the work folder; the second unpacks that
        ' .msg, so the msg reading path is what gets tested.
        Assert.Equal(0, Unpack(WriteMail("report.eml", sREPORT_MAIL), "msg", m_sDir))

        Assert.Equal(0, Unpack(Path.Combine(m_sDir, "report.msg"), sFmt, m_sOut))

        Assert.Contains(sBody, File.ReadAllText(Path.Combine(m_sOut, "report." + sFmt)))
    End Sub

    <Theory>
    <InlineData("html")>
    <InlineData("txt")>
    Public Sub EmptyBodyFailsForHtmlAndTxt(ByVal sFmt As String)
        ' Exit code 1 together with the FAIL line is the failure path of CloseHelperApp.
        Assert.Equal(1, Unpack(WriteMail("empty.eml", sEMPTY_MAIL), sFmt, m_sOut))
        Assert.Contains("CloseHelperApp( 'FAIL!' )", File.ReadAllText(m_sLog))
    End Sub

    <Theory>
    <InlineData("none.eml", "mht", "Unable to find file")>
    <InlineData("report.eml", "pdf", "CloseHelperApp( 'FAIL!' )")>
    Public Sub MissingSourceOrUnknownFormatFails(ByVal sSrc As String, ByVal sFmt As String, ByVal sError As String)
        WriteMail("report.eml", sREPORT_MAIL)
        ' Only report.eml exists, so "none.eml" fails on the missing source, and "pdf" fails as an
        ' unpack format even with a valid mail.
        Assert.Equal(1, Unpack(Path.Combine(m_sDir, sSrc), sFmt, m_sOut))
        Assert.Contains(sError, File.ReadAllText(m_sLog))
    End Sub

    <Fact>
    Public Sub PrintConvertsOpensAndStopsAtTheComCheck()
        Dim sMail As String = WriteMail("report.eml", sREPORT_MAIL)

        ' Under Mono the opened item is no COM object, so nothing is printed and the job fails.
        Assert.Equal(1, RunHelper("-verb", "print", "-src", sMail, "-prn", "PDF", "-copies", "2", "-getheader", "-outdir", m_sOut, "-log", m_sLog))

        Assert.True(File.Exists(Path.Combine(m_sOut, "report-headers.txt")))
        Dim sLog As String = File.ReadAllText(m_sLog)
        Dim nAt As Integer = 0
        For Each sStep As String In {"ConvertEML2MSG(): Attempt", "GetCOMServerObject('Outlook.Application') succeed.",
                                     "PrintMessageFile(): Attempt to open file", "try close Outlook document.", "OutlookQuit() function succeed."}
            ' Each search starts at the previous hit, so the steps must appear in the log in this
            ' order, not merely be present.
            nAt = sLog.IndexOf(sStep, nAt)
            Assert.True(nAt >= 0, sStep)
        Next
        Assert.DoesNotContain("file loading failed", sLog)
        ' The helper worked on a converted copy, so the source mail is still there.
        Assert.True(File.Exists(sMail))
    End Sub

    <Fact>
    Public Sub DownloadSavesInboxItemUntilTheComRelease()
        m_sInbox = Path.Combine(m_sDir, "inbox")
        Directory.CreateDirectory(m_sOut)
        Dim sMail As String = WriteMail("report.eml", sREPORT_MAIL)
        ' The same mail is unpacked twice into the inbox folder, so the download job finds items
        ' there.
        Assert.Equal(0, Unpack(sMail, "msg", m_sInbox))
        Assert.Equal(0, Unpack(sMail, "msg", m_sInbox))

        ' Mono refuses FinalReleaseComObject for the stand-in's item, which ends the run after it.
        Assert.NotEqual(0, RunHelper("-verb", "download", "-outdir", m_sOut, "-unread", "0", "-log", m_sLog))

        Dim sSaved As String = Path.Combine(m_sOut, "Quarterly report.msg")
        ' The saved file is named after the subject line, and nothing else is in the output
        ' folder.
        Assert.Equal({sSaved}, Directory.GetFiles(m_sOut))
        Assert.Contains("File '" + sSaved + "' is created.", File.ReadAllText(m_sLog).Replace("\", "/"))
    End Sub

    <Theory>
    <InlineData("-att", False, True)>
    <InlineData("-att -log x", False, True)>
    <InlineData("-att yes", False, True)>
    <InlineData("-att FALSE", True, False)>
    <InlineData("-log x", False, False)>
    Public Sub BooleanFeatureRules(ByVal sArgs As String, ByVal bDefault As Boolean, ByVal bExpected As Boolean)
        ' A dummy program name comes first, as in a real argument array; it does not start with
        ' "-", so the parser skips it.
        Dim clp As New OutlookHelper.CCmdLineParser(("x.exe " + sArgs).Split(" "c))
        ' "-att -log x" leaves -att bare because the next argument is a feature, so it is True;
        ' "-att FALSE" lowercases to "false" and beats the default True.
        Assert.Equal(bExpected, clp.GetBooleanFeatureValue("-att", bDefault))
    End Sub

    <Theory>
    <InlineData("-copies 3", 3)>
    <InlineData("-copies two", 1)>
    Public Sub IntegerFeatureRules(ByVal sArgs As String, ByVal nExpected As Integer)
        Dim clp As New OutlookHelper.CCmdLineParser(("x.exe " + sArgs).Split(" "c))
        ' "two" fails Integer.TryParse, so the default 1 is returned.
        Assert.Equal(nExpected, clp.GetIntegerFeatureValue("-copies", 1))
    End Sub

    <Fact>
    Public Sub FeatureValueIsTheNextArgumentUnlessAFeature()
        Dim clp As New OutlookHelper.CCmdLineParser({"x.exe", "-src", "a.eml", "-att", "-log", "l.html"})
        Assert.Equal("a.eml", clp.GetFeatureValue("-src", "no"))
        Assert.Equal("", clp.GetFeatureValue("-att", "no"))
        Assert.Equal("no", clp.GetFeatureValue("-outdir", "no"))
        ' Each feature is listed as name=value; the bare -att shows an empty value.
        Assert.Equal("-src=a.eml<br>" + vbCrLf + "-att=<br>" + vbCrLf + "-log=l.html", clp.GetFeaturesList())
    End Sub
End Class
