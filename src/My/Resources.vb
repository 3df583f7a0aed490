Namespace My.Resources
    ''' <summary>
    ''' The resources embedded in the assembly (see Minodex.vbproj).
    ''' </summary>
    Friend Module Resources

        'The built-in VGA font: 256 characters of 14 rows, one byte a row, in code page 437 order.
        Friend ReadOnly Property vga_rom() As Byte()
            Get
                Dim Data As New IO.MemoryStream, Source As IO.Stream = GetStream("vga_rom.bin")
                Source.CopyTo(Data)
                Source.Dispose()
                Return Data.ToArray
            End Get
        End Property

        Friend ReadOnly Property Minodex() As Icon
            Get
                Return New Icon(GetStream("Minodex.ico"))
            End Get
        End Property

        Private Function GetStream(ByVal Name As String) As IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream(Name)
        End Function

    End Module
End Namespace
