Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports XenAPI

Namespace Xen.Backup

    ''' <summary>
    ''' Helper class - Tools for working with ZIP files
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ZipTool

        ''' <summary>
        ''' Determines whether a file exists on the ZIP file. If the file exists, true is returned. In addition, the FileIndex will be filled with the current file index
        ''' </summary>
        Public Shared Function FileExists(ByVal ZipFileName As String, ByVal ArchivePath As String, ByRef FileIndex As Integer) As Boolean
            Using zip As New ZipFile(ArchivePath)
                ' The lookup ignores case; FindEntry returns -1 when the entry is not present.
                FileIndex = zip.FindEntry(ZipFileName, True)
                Return FileIndex > -1
            End Using
        End Function

        ''' <summary>
        ''' Reads the content of a single file from a ZIP Archive as a string
        ''' </summary>
        Public Shared Function GetFileAsString(ByVal FileIndex As Integer, ByVal ArchivePath As String) As String
            Dim Result As String = String.Empty

            Using zip As New ZipFile(ArchivePath)
                Dim zipe As ZipEntry = zip.EntryByIndex(FileIndex)

                ' Fetch the stream of the file
                Using zipinp As Stream = zip.GetInputStream(zipe)

                    Dim check As Integer
                    ' VB array bounds are inclusive, so the buffer holds 32769 bytes.
                    Dim meta(32768) As Byte
                    check = 0

                    ' Read the file as byte stream
                    Do
                        ' Read 32k bytes
                        check = zipinp.Read(meta, 0, meta.Length)

                        ' Read returns 0 only at the end of the entry.
                        If check = 0 Then Exit Do

                        ' Chunks are appended in read order; an empty entry yields String.Empty.
                        Result &= BinaryTool.GetStringFromBytes(meta, 0, check)

                    Loop
                End Using
            End Using

            Return Result
        End Function

    End Class

End Namespace
