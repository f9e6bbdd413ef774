Imports System.Printing

''' <summary>
''' Sends data to a printer as it is, past the printer driver.
''' </summary>
Public Module mdlPrintRaw

    Public Class RawPrinter

        ''' <summary>
        ''' Sends the string to the named print queue as one raw job, one byte per character.
        ''' </summary>
        Public Shared Sub PrintRaw(ByVal printerName As String, ByVal data As String)
            Dim bytes() As Byte = System.Text.Encoding.GetEncoding(28591).GetBytes(data)
            Dim job As PrintSystemJobInfo = New LocalPrintServer().GetPrintQueue(printerName).AddJob("Nozzle Check")
            job.JobStream.Write(bytes, 0, bytes.Length)
            job.JobStream.Close()
        End Sub

    End Class

End Module
