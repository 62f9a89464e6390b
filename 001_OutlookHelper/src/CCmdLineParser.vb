''' <summary>
''' Reads "-name [value]" features from the command line. A feature's value is the next argument
''' unless that one starts with "-"; a feature without a value holds "".
''' </summary>
Friend Class CCmdLineParser

    Private m_saArgs As String()
    Private m_oFeatures As New Dictionary(Of String, String)

    Public Sub New(ByVal saArgs As String())
        m_saArgs = saArgs
        For i As Integer = 0 To saArgs.Length - 1
            If saArgs(i).StartsWith("-") Then
                If i < saArgs.Length - 1 AndAlso Not saArgs(i + 1).StartsWith("-") Then
                    m_oFeatures(saArgs(i)) = saArgs(i + 1)
                    i = i + 1
                Else
                    m_oFeatures(saArgs(i)) = ""
                End If
            End If
        Next
    End Sub

    Public Function GetFeatureValue(ByVal sName As String, ByVal sDefault As String) As String
        If m_oFeatures.ContainsKey(sName) Then
            Return m_oFeatures(sName)
        End If
        Return sDefault
    End Function

    ''' <summary>
    ''' A bare switch, 1, true or yes is True; 0, false or no is False; anything else the default.
    ''' </summary>
    Public Function GetBooleanFeatureValue(ByVal sName As String, ByVal bDefault As Boolean) As Boolean
        Dim sValue As String = GetFeatureValue(sName, Nothing)
        If sValue Is Nothing Then
            Return bDefault
        End If
        Select Case sValue.ToLower()
            Case "", "1", "true", "yes"
                Return True
            Case "0", "false", "no"
                Return False
        End Select
        Return bDefault
    End Function

    Public Function GetIntegerFeatureValue(ByVal sName As String, ByVal nDefault As Integer) As Integer
        Dim n As Integer
        If Integer.TryParse(GetFeatureValue(sName, Nothing), n) Then
            Return n
        End If
        Return nDefault
    End Function

    Public Function GetCommandLine() As String
        Return String.Join(" ", m_saArgs)
    End Function

    Public Function GetFeaturesList() As String
        Return String.Join("<br>" + vbCrLf, m_oFeatures.Select(Function(kv) kv.Key + "=" + kv.Value))
    End Function

End Class
