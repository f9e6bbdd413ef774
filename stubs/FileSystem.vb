' STAND-IN for one member of Mono's Visual Basic runtime, compiled in only off Windows:
' My.Computer.FileSystem.FileExists, which under Mono does not see a file through MONO_IOMAP
' (C:\qman\counters.dat is not found where the same FileSystem's writes put it, C:/qman/ under
' the working folder). My.Computer.FileSystem gives the program's calls to the runtime's
' FileSystem as they are, and FileExists looks for the file with forward slashes.
Imports Microsoft.VisualBasic.FileIO

Namespace My

    Partial Friend Class MyComputer

        Private ReadOnly mappedFileSystem As New MappedFileSystem

        Public Shadows ReadOnly Property FileSystem As MappedFileSystem
            Get
                Return mappedFileSystem
            End Get
        End Property

    End Class

    Friend Class MappedFileSystem

        Public Function FileExists(ByVal file As String) As Boolean
            Return FileIO.FileSystem.FileExists(file.Replace("\"c, "/"c))
        End Function

        Public ReadOnly Property CurrentDirectory As String
            Get
                Return FileIO.FileSystem.CurrentDirectory
            End Get
        End Property

        Public Sub CreateDirectory(ByVal directory As String)
            FileIO.FileSystem.CreateDirectory(directory)
        End Sub

        Public Sub DeleteFile(ByVal file As String)
            FileIO.FileSystem.DeleteFile(file)
        End Sub

        Public Function ReadAllBytes(ByVal file As String) As Byte()
            Return FileIO.FileSystem.ReadAllBytes(file)
        End Function

        Public Sub WriteAllBytes(ByVal file As String, ByVal data() As Byte, ByVal append As Boolean)
            FileIO.FileSystem.WriteAllBytes(file, data, append)
        End Sub

        Public Sub WriteAllText(ByVal file As String, ByVal text As String, ByVal append As Boolean)
            FileIO.FileSystem.WriteAllText(file, text, append)
        End Sub

    End Class

End Namespace
