''' <summary>
''' Printer facts from System.Drawing.Printing, and the Windows default printer switch.
''' </summary>
Public Class CPrinterInfo

    Private Declare Auto Function WinSetDefaultPrinter Lib "winspool.drv" Alias "SetDefaultPrinter" (ByVal pszPrinter As String) As Boolean

    Public Function GetDefaultPrinterName() As String
        Return New PrinterSettings().PrinterName
    End Function

    ''' <summary>
    ''' False where winspool cannot be called.
    ''' </summary>
    Public Function SetDefaultPrinter(ByVal sPrinterName As String) As Boolean
        Try
            Return WinSetDefaultPrinter(sPrinterName)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' PaperSize gives hundredths of an inch.
    ''' </summary>
    Public Function GetSelectedPaperWidth(ByVal sPrinterName As String) As Double
        Dim oSettings As New PrinterSettings()
        oSettings.PrinterName = sPrinterName
        Return oSettings.DefaultPageSettings.PaperSize.Width / 100.0
    End Function

    Public Function GetSelectedPaperHeight(ByVal sPrinterName As String) As Double
        Dim oSettings As New PrinterSettings()
        oSettings.PrinterName = sPrinterName
        Return oSettings.DefaultPageSettings.PaperSize.Height / 100.0
    End Function

    Public Function InchesToTwips(ByVal dInches As Double) As Integer
        Return dInches * 1440
    End Function
End Class
