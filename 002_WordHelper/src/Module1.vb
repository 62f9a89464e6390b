''' <summary>
''' Parses the command line, processes the file only if that succeeded, then ends the process with
''' exit code 0 or 1.
''' </summary>
Module Module1

    <STAThread>
    Sub Main()
        Dim oWordProcessor As New CWordProcessor
        Dim bOverallResult As Boolean = False
        If oWordProcessor.WordHelperLoadCMD() Then
            bOverallResult = oWordProcessor.ProcessWordFile()
        End If
        oWordProcessor.CloseHelperApp(bOverallResult)
    End Sub

End Module
