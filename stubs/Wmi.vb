' STAND-IN for GetObject("winmgmts:...") (Windows Management Instrumentation), compiled in only
' off Windows, where Mono's GetObject with a moniker fails. GetObject in the program's namespace
' binds ahead of Microsoft.VisualBasic's: for a "winmgmts:" path it gives a service whose
' ExecQuery answers IsPrinterOff's query on Win32_Printer from the spool folder of the
' System.Printing stand-in, a queue being offline while its folder holds the marker "offline".
' Any other path goes on to Microsoft.VisualBasic's GetObject.
Imports System.IO
Imports System.Printing
Imports System.Text.RegularExpressions

Public Module WmiGetObject

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
            Return New WmiService()
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function

End Module

Public Class WmiService

    ' SELECT * FROM Win32_Printer WHERE Name = '<name>' [AND WorkOffline = TRUE]
    Public Function ExecQuery(ByVal query As String) As WmiObjectSet
        Dim found As New WmiObjectSet
        Dim criteria As Match = Regex.Match(query, "FROM\s+Win32_Printer\s+WHERE\s+Name\s*=\s*'((?:[^'\\]|\\.)*)'", RegexOptions.IgnoreCase)
        If criteria.Success Then
            Dim queueFolder As String = Path.Combine(LocalPrintServer.SpoolFolder(), Regex.Replace(criteria.Groups(1).Value, "\\(.)", "$1"))
            Dim offlineOnly As Boolean = Regex.IsMatch(query, "AND\s+WorkOffline\s*=\s*TRUE", RegexOptions.IgnoreCase)
            If Directory.Exists(queueFolder) AndAlso (Not offlineOnly OrElse File.Exists(Path.Combine(queueFolder, "offline"))) Then
                found.Count = 1
            End If
        End If
        Return found
    End Function

End Class

Public Class WmiObjectSet
    Public Property Count As Integer
End Class
