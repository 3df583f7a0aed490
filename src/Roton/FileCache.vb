Namespace Roton
''' <summary>
''' The files that a world can reach: the folder it was opened from, and the files of the zip
''' archive it came in, held in memory.
''' </summary>
Public Class FileCache
    Public Path As String
    Private Files As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)

    Public Sub ImportZipArchive(ByVal Source As IO.Stream)
        Dim Archive As New IO.Compression.ZipArchive(Source, IO.Compression.ZipArchiveMode.Read, True)
        For Each Entry As IO.Compression.ZipArchiveEntry In Archive.Entries
            Dim Data As New IO.MemoryStream, EntryStream As IO.Stream = Entry.Open()
            EntryStream.CopyTo(Data)
            EntryStream.Dispose()
            Files(Entry.FullName) = Data.ToArray
        Next
        Archive.Dispose()
    End Sub

    Public ReadOnly Property FileList() As String()
        Get
            Return Files.Keys.ToArray
        End Get
    End Property

    'Names are found whatever their case; MainForm upper-cases the names it lists.
    Public Function LoadFileStream(ByVal Name As String) As IO.Stream
        Return New IO.MemoryStream(Files(Name), False)
    End Function
End Class
End Namespace
