''' <summary>
''' Tests the shared helper base against the real file system and against a COM class created by
''' name. CTestServer carries the ProgID that the COM test asks for, and the quit callback records
''' the object it receives. Each test instance works in its own new temp folder. The working-copy
''' test also empties the helper folder, which every instance shares because it is named after the
''' assembly.
''' </summary>
<ProgId("CommonTests.Server")>
Public Class CTestServer
    Public m_bQuit As Boolean = False
End Class

Public Class CCommonTests
    Private ReadOnly m_oCommon As New CCommon()
    ''' <summary>
    ''' A GUID in the name gives each test instance its own folder, so file names such as Out.pdf
    ''' never meet files from another test.
    ''' </summary>
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "CommonTests " + Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_sDir)
    End Sub

    <Fact>
    Public Sub ProcessableDocumentIsACopyInTheHelperFolderKeepingTheName()
        Dim sSource As String = Path.Combine(m_sDir, "Report.doc")
        File.WriteAllText(sSource, "text")
        ' The helper folder is shared, so it is emptied first; otherwise the unique-name checks
        ' would depend on files left by earlier runs.
        m_oCommon.Clean()

        Dim sCopy As String = m_oCommon.GetProcessableDocumentFile(sSource, "Tests")
        Dim sSecond As String = m_oCommon.GetProcessableDocumentFile(sSource, "Tests")

        Assert.True(File.Exists(Path.Combine(m_oCommon.GetHelperFolderPath(), m_oCommon.GetFileNameExt(sCopy))))
        Assert.Equal("Report", m_oCommon.GetFileName(sCopy))
        Assert.NotEqual(sSource, sCopy)
        Assert.NotEqual(sCopy, sSecond)
        Assert.Equal("text", File.ReadAllText(sSecond))
        m_oCommon.Clean()
        Assert.Empty(Directory.GetFiles(m_oCommon.GetHelperFolderPath()))
    End Sub

    <Fact>
    Public Sub UniqueNameGetsACopyNumberWhenTaken()
        Dim sFile As String = Path.Combine(m_sDir, "Out.pdf")
        ' While no file of that name exists, the path comes back unchanged; only a taken name gets
        ' the " (1)" suffix.
        Assert.Equal("Out.pdf", m_oCommon.GetFileNameExt(m_oCommon.CreateUnicueFileName(sFile)))
        File.WriteAllText(sFile, "")
        Dim sUnique As String = m_oCommon.CreateUnicueFileName(sFile)
        Assert.Equal("Out (1).pdf", m_oCommon.GetFileNameExt(sUnique))
        File.WriteAllText(sUnique, "")
        Assert.True(File.Exists(Path.Combine(m_sDir, "Out (1).pdf")))
        ' Forward slashes are accepted as separators here, and the name comes back without its
        ' extension.
        Assert.Equal("a", m_oCommon.GetFileName("C:/out/a.pdf"))
    End Sub

    <Fact>
    Public Sub MoveFileMovesAndKeepsAFileMovedOntoItself()
        Dim sSource As String = Path.Combine(m_sDir, "a.pdf")
        Dim sTarget As String = Path.Combine(m_sDir, "b.pdf")
        File.WriteAllText(sSource, "pdf")

        Assert.True(m_oCommon.MoveFile(sSource, sTarget))
        Assert.False(File.Exists(sSource))
        ' The backslashed spelling maps to the same full path, so MoveFile takes its same-file
        ' branch: it returns True and leaves the content in place instead of deleting the target.
        Assert.True(m_oCommon.MoveFile(sTarget.Replace("/", "\"), sTarget))
        Assert.Equal("pdf", File.ReadAllText(sTarget))
    End Sub

    <Fact>
    Public Sub CreatedServerIsQuitOnRelease()
        Dim oQuitServer As Object = Nothing
        Dim oServer As Object = m_oCommon.GetCOMServerObject("CommonTests.Server",
            Function(x As Object)
                oQuitServer = x
                Return True
            End Function)

        Assert.IsType(Of CTestServer)(oServer)
        Assert.Equal(CCommon.iCOMServerCreationStatus.nCreateObject, m_oCommon.GetCOMServerCreationStatus())
        m_oCommon.ReleaseCOMServerObject()
        ' The quit callback receives the very object that was returned, which shows that a created
        ' server is quit on release.
        Assert.Same(oServer, oQuitServer)
    End Sub
End Class
