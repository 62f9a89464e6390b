''' <summary>
''' Entry point: parses the options, then runs DownloadMSGFiles for the download verb or
''' ProcessMSGFile otherwise, and passes the result to OLCloseHelperApp.
''' </summary>
Module Module1

    Sub Main()
        Dim oMSGProcessor As New CMessageProcessor
        '
        If (Not (oMSGProcessor.MSGHelperLoadCMD())) Then
            oMSGProcessor.OLCloseHelperApp(False)
        End If

        Select Case oMSGProcessor.m_sHelperAction
            Case CMessageProcessor.m_sDOWNLOAD
                oMSGProcessor.OLCloseHelperApp(oMSGProcessor.DownloadMSGFiles())
            Case Else
                oMSGProcessor.OLCloseHelperApp(oMSGProcessor.ProcessMSGFile())
        End Select
    End Sub

End Module
