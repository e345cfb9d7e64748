' Converts data to and from the gzip format, either between in-memory byte arrays or between
' files, with two helpers bridging a file on one side and an array on the other. Output from the
' compressing methods can be read back by the matching decompressing ones.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.IO.Compression

Public Class GZipUtils

    Public Shared Function Compress(ByVal bytes As Byte()) As Byte()
        Using memory As New MemoryStream()
            Using gzip As New GZipStream(memory, CompressionMode.Compress)
                gzip.Write(bytes, 0, bytes.Length)
                ' Closing flushes the last compressed block and the gzip footer into memory;
                ' reading the array before this would give truncated output.
                gzip.Close()
                Compress = memory.ToArray()
            End Using
        End Using
    End Function

    Public Shared Function Decompress(ByVal bytes As Byte()) As Byte()
        Using memory As New MemoryStream(bytes)
            Using gzip As New GZipStream(memory, CompressionMode.Decompress)
                Using destination As New MemoryStream()
                    ' The whole decompressed result is buffered in memory before being returned.
                    gzip.CopyTo(destination)
                    Decompress = destination.ToArray()
                End Using
            End Using
        End Using
    End Function

    Public Shared Function CompressFileToBytes(ByVal originalFileName As String) As Byte()
        CompressFileToBytes = GZipUtils.Compress(File.ReadAllBytes(originalFileName))
    End Function

    Public Shared Sub DecompressBytesToFile(ByVal bytes() As Byte, ByVal decompressedFileName As String)
        Using compressedFile As New MemoryStream(bytes)
            Using decompressedStream As New GZipStream(compressedFile, CompressionMode.Decompress)
                ' FileMode.Create overwrites an existing file, and the file is created before any
                ' decompression, so corrupt input can leave a partial file.
                Using decompressedFile As New FileStream(decompressedFileName, FileMode.Create)
                    decompressedStream.CopyTo(decompressedFile)
                End Using
            End Using
        End Using
    End Sub

    Public Shared Sub CompressFile(ByVal originalFileName As String, ByVal compressedFileName As String)
        Using originalFile As FileStream = File.Open(originalFileName, FileMode.Open)
            Using compressedFile As FileStream = File.Create(compressedFileName)
                ' The gzip stream is innermost, so it is disposed first and writes its footer
                ' before the output file closes.
                Using gzip As New GZipStream(compressedFile, CompressionMode.Compress)
                    originalFile.CopyTo(gzip)
                End Using
            End Using
        End Using
    End Sub

    Public Shared Sub DecompressFile(ByVal compressedFileName As String, ByVal decompressedFileName As String)
        Using compressedFile As FileStream = File.Open(compressedFileName, FileMode.Open)
            Using decompressedFile As FileStream = File.Create(decompressedFileName)
                Using decompressionStream As New GZipStream(compressedFile, CompressionMode.Decompress)
                    decompressionStream.CopyTo(decompressedFile)
                End Using
            End Using
        End Using
    End Sub

End Class
