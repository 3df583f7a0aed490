' A plain stand-in for Managed DirectX's DirectDraw (Microsoft.DirectX.DirectDraw), a Windows
' device library that no registry serves for Mono. It holds only the members DirectDrawEngine
' calls. The primary surface draws a surface's bitmap into the device's window with GDI+,
' stretched nearest-neighbour; the other calls do nothing, and no exception is thrown.
Namespace Microsoft.DirectX.DirectDraw

    Public Enum CreateFlags
        [Default]
    End Enum

    Public Enum CooperativeLevelFlags
        Normal
        FullscreenExclusive
    End Enum

    Public Enum DrawFlags
        None
    End Enum

    Public Class Device
        Friend Window As Form

        Public Sub New(ByVal Flags As CreateFlags)
        End Sub

        Public Sub SetCooperativeLevel(ByVal Target As Form, ByVal Level As CooperativeLevelFlags)
            Window = Target
        End Sub
    End Class

    Public Class SurfaceCaps
        Public PrimarySurface As Boolean
        Public OffScreenPlain As Boolean
    End Class

    Public Class SurfaceDescription
        Public ReadOnly Property SurfaceCaps As New SurfaceCaps
    End Class

    Public Class Clipper
        Public Window As Form

        Public Sub New(ByVal Dev As Device)
        End Sub
    End Class

    Public Class Surface
        Implements IDisposable

        Public Clipper As Clipper
        Private Dev As Device
        Private Image As Bitmap

        Public Sub New(ByVal Description As SurfaceDescription, ByVal Dev As Device)
            Me.Dev = Dev
        End Sub

        Public Sub New(ByVal Image As Bitmap, ByVal Description As SurfaceDescription, ByVal Dev As Device)
            Me.Dev = Dev
            Me.Image = Image
        End Sub

        Public Sub Restore()
        End Sub

        ' Dest is in screen coordinates, as on the desktop-wide primary surface; it is turned back
        ' into the window's client coordinates.
        Public Sub Draw(ByVal Dest As Rectangle, ByVal Source As Surface, ByVal Flags As DrawFlags)
            Dim G As Graphics = Dev.Window.CreateGraphics()
            G.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            G.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
            G.DrawImage(Source.Image, Dev.Window.RectangleToClient(Dest))
            G.Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class WrongModeException
        Inherits Exception
    End Class

    Public Class UnsupportedModeException
        Inherits Exception
    End Class

    Public Class SurfaceLostException
        Inherits Exception
    End Class

    Public Class InvalidRectangleException
        Inherits Exception
    End Class

End Namespace
