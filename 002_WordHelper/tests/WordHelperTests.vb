''' <summary>
''' The three jobs started through WordHelper.exe with the Word stand-in, and the rules they rest
''' on: the command line check, the page range syntax and intersection, and the MHT charset.
''' </summary>
Public Class WordHelperTests
    Implements IDisposable

    Private ReadOnly m_sBinFolder As String = Path.GetDirectoryName(GetType(WordHelperTests).Assembly.Location)
    Private ReadOnly m_sWorkFolder As String = Path.Combine(Path.GetTempPath(), "WordHelperTests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_sWorkFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_sWorkFolder, True)
    End Sub

    ''' <summary>
    ''' Starts WordHelper.exe under mono in the work folder; gives the exit code and console output.
    ''' </summary>
    Private Function RunHelper(ByVal sArgs As String, ByRef sConsole As String) As Integer
        ' The executable path is quoted so that a bin folder with spaces stays one argument; sArgs
        ' is passed as is, so a "" in it becomes an empty argument.
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(m_sBinFolder, "WordHelper.exe") & """ " & sArgs)
        ' Running in the work folder makes relative names such as doc.mht and log.htm resolve
        ' there.
        oInfo.WorkingDirectory = m_sWorkFolder
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        oInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        Using oProcess As Process = Process.Start(oInfo)
            ' Output is read to the end before WaitForExit, so a full pipe cannot stall the child
            ' process.
            sConsole = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Return oProcess.ExitCode
        End Using
    End Function

    <Theory>
    <InlineData("doc.mht", "print doc.mht PDF 2 1 1-3,5 """" log.htm")>
    <InlineData("doc.docx", "convert doc.docx pdf/a 0- out.pdf 1 """" log.htm")>
    <InlineData("doc.doc", "getinfo doc.doc """" PDF 2- 1 log.htm")>
    Public Sub JobOpensTheDocumentThroughWordAndStopsAtTheCOMCheck(ByVal sDoc As String, ByVal sArgs As String)
        ' The same small MIME header with a utf-8 charset is written under each extension; the job
        ' stops before the content matters.
        File.WriteAllText(Path.Combine(m_sWorkFolder, sDoc), "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/html; charset=""utf-8""" & vbCrLf)

        ' Passing Nothing discards the console output; these cases are judged by the log.
        Assert.Equal(1, RunHelper(sArgs, Nothing))

        Dim sLog As String = File.ReadAllText(Path.Combine(m_sWorkFolder, "log.htm"))
        Assert.Contains("WordHelperLoadCMD() succeed", sLog)
        Assert.Contains("working copy", sLog)
        Assert.Contains("GetCOMServerObject('Word.Application') succeed.", sLog)
        Assert.DoesNotContain("FAIL in changing application visibility", sLog)
        Assert.Contains("OpenWordFile(): OpenNoRepairDialog() succeed!", sLog)
        Assert.Contains("'WordDoc is not a COM object!'", sLog)
        Assert.Contains("WordQuit() function succeed.", sLog)
        Assert.Contains("CloseHelperApp( 'FAIL!' )", sLog)
        ' CloseHelperApp cleans Temp/WordHelper even on failure, so no working copy is left
        ' behind.
        Assert.Empty(Directory.GetFiles(Path.Combine(Path.GetTempPath(), "WordHelper")))
    End Sub

    <Theory>
    <InlineData("", "WordHelperLoadCMD(): Not enough quantity of arguments error!")>
    <InlineData("convert doc.docx pdf 0-", "Recieved only 5 of 9.")>
    <InlineData("unknown doc.docx", "")>
    Public Sub RefusedCommandLineEndsWithExitCodeOne(ByVal sArgs As String, ByVal sMessage As String)
        Dim sConsole As String = Nothing

        ' For "unknown" the expected message is empty, so only the exit code is really checked.
        Assert.Equal(1, RunHelper(sArgs, sConsole))
        Assert.Contains(sMessage, sConsole)
    End Sub

    <Theory>
    <InlineData("7", "7", "7")>
    <InlineData("2-5", "2", "5")>
    <InlineData("3-", "3", "-1")>
    <InlineData("3--1", "3", "-1")>
    Public Sub RangeSyntax(ByVal sText As String, ByVal sFirst As String, ByVal sLast As String)
        Dim oRanges As New CWordRangesCollection()
        oRanges.Add(sText)

        ' Each text yields exactly one range, kept as the strings the command line gave.
        Assert.Equal(1, oRanges.GetItemsQuantity())
        Assert.Equal(sFirst, oRanges.GeItem(0).m_sFirst)
        Assert.Equal(sLast, oRanges.GeItem(0).m_sLast)
    End Sub

    <Fact>
    Public Sub RangeListKeepsItsOrder()
        Dim oRanges As New CWordRangesCollection()
        ' The list is not sorted: "4-6,1" keeps 4..6 first and 1..1 second.
        oRanges.Add("4-6,1")

        Assert.Equal(2, oRanges.GetItemsQuantity())
        Assert.Equal("4", oRanges.GeItem(0).m_sFirst)
        Assert.Equal("1", oRanges.GeItem(1).m_sLast)
    End Sub

    <Theory>
    <InlineData("2", "4", "2", "4", 3)>
    <InlineData("8", "12", "8", "10", 3)>
    <InlineData("3", "-1", "3", "10", 8)>
    Public Sub IntersectionWithTheDocument(ByVal sFirst As String, ByVal sLast As String, ByVal sFirstIn As String, ByVal sLastIn As String, ByVal nLength As Integer)
        ' The integers become the strings "1" and "10". For 8..12, the first page is max(8,1)=8
        ' and the last is min(12,10)=10, giving length 3; for 3..-1 the open end takes the other's
        ' 10, giving length 8.
        Dim oRange As CWordRange = New CWordRange(sFirst, sLast).IntersectionWith(New CWordRange(1, 10))

        Assert.Equal(sFirstIn, oRange.m_sFirst)
        Assert.Equal(sLastIn, oRange.m_sLast)
        Assert.Equal(nLength, oRange.Length())
    End Sub

    <Fact>
    Public Sub IntersectionWithoutOverlapIsNothing()
        ' The first page is max(12,1)=12 and the last is min(14,10)=10; 12 > 10, so there is no
        ' overlap.
        Assert.Null(New CWordRange(12, 14).IntersectionWith(New CWordRange(1, 10)))
    End Sub

    <Theory>
    <InlineData("Content-Type: text/html; charset=""UTF-8"";" & vbCrLf & "Content-Type: text/css; charset=""UTF-8"";", 65001)>
    <InlineData("Content-Type: text/html; charset=""utf-8"";" & vbCrLf & "Content-Type: text/css; charset=""windows-1252"";", -1)>
    <InlineData("Content-Type: text/html;" & vbCrLf, -1)>
    <InlineData("Content-Type: text/html; charset=""iso-8859-1"";", -1)>
    Public Sub MHTEncoding(ByVal sText As String, ByVal nEncoding As Integer)
        Dim sFile As String = Path.Combine(m_sWorkFolder, "doc.mht")
        File.WriteAllText(sFile, sText)

        ' Only when every charset in the file is UTF-8, in any case, is 65001 returned; a mixed,
        ' missing or other charset gives -1.
        Assert.Equal(nEncoding, New CWordProcessor().GetMHTEncoding(sFile))
    End Sub

End Class
