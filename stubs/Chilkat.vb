' Stand-in for Chilkat's Zip component, which is not to be had here: only what pmXLSRanking calls.
' UnlockComponent is the component's licence check and stays in force: it refuses every code. OpenZip
' and Unzip still do the real work with System.IO.Compression.
Namespace Chilkat

    Public Class Zip
        Implements IDisposable

        Private oArchive As ZipArchive

        Public Function UnlockComponent(ByVal sUnlockCode As String) As Boolean
            Return False
        End Function

        Public Function OpenZip(ByVal sZipFile As String) As Boolean
            Try
                oArchive = ZipFile.OpenRead(sZipFile)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ' Extracts the archive into the folder and returns how many files it held, or -1 on failure.
        Public Function Unzip(ByVal sOutPath As String) As Integer
            Try
                oArchive.ExtractToDirectory(sOutPath, True)
                Return oArchive.Entries.Where(Function(e) e.Name <> "").Count()
            Catch ex As Exception
                Return -1
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            oArchive?.Dispose()
        End Sub
    End Class

End Namespace
