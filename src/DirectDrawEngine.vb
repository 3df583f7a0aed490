' Draws a GDI+ bitmap onto the screen with DirectDraw, either inside a form's client area or
' across the whole primary screen. The constructor sets the device's cooperative level, creates
' the primary surface (clipped to the form when windowed) and calls Resized to size the bitmap
' buffer. Each Update builds a temporary off-screen surface from the caller's bitmap, draws it
' onto the primary surface and disposes it again. Lost surfaces are recovered through
' RestoreSurfaces.
Imports System.Windows.Forms
Imports Microsoft.DirectX.DirectDraw
Imports System.Drawing

Public Class DirectDrawEngine

    Public Interpolation As Boolean


    ''' <summary>
    ''' Created once in the constructor; every surface and the clipper are tied to it.
    ''' </summary>
    Private Dev As Device
    Private Target As Form

    'Background surface
    Private BackgroundBuffer As Bitmap
    Private BackgroundSurface As Surface
    Private BackgroundDesc As SurfaceDescription

    'Foreground surface
    Private ForegroundSurface As Surface
    Private ForegroundDesc As SurfaceDescription


    'Primary surface
    Private Primary As Surface
    Private PrimaryDesc As SurfaceDescription
    Private PrimaryClipper As Clipper

    Private FullScreen As Boolean

    Public Sub New(ByVal TargetForm As Form, ByVal TargetFullScreen As Boolean)

        Target = TargetForm

        Dev = New Device(CreateFlags.Default)

        FullScreen = TargetFullScreen

        If FullScreen Then
            Dev.SetCooperativeLevel(Target, CooperativeLevelFlags.FullscreenExclusive)
        Else
            Dev.SetCooperativeLevel(Target, CooperativeLevelFlags.Normal)
        End If

        PrimaryDesc = New SurfaceDescription()
        With PrimaryDesc
            .SurfaceCaps.PrimarySurface = True
        End With
        Primary = New Surface(PrimaryDesc, Dev)
        If Not FullScreen Then
            ' The primary surface covers the whole desktop, so in windowed mode this clipper keeps
            ' drawing inside the form's visible area.
            PrimaryClipper = New Clipper(Dev)
            PrimaryClipper.Window = Target
            Primary.Clipper = PrimaryClipper
        End If

        BackgroundDesc = New SurfaceDescription()
        With BackgroundDesc
            .SurfaceCaps.OffScreenPlain = True
        End With

        Resized()

    End Sub

    Private Sub RestoreSurfaces()

        Try
            ' A WrongModeException is swallowed, so recovery is simply retried after the next
            ' loss.
            Primary.Restore()
            ' A surface lost while it was being made leaves BackgroundSurface as Nothing.
            If Not BackgroundSurface Is Nothing Then BackgroundSurface.Restore()
        Catch ex As WrongModeException
        End Try

    End Sub

    Public Sub Resized()

        BackgroundDesc = New SurfaceDescription()
        With BackgroundDesc
            .SurfaceCaps.OffScreenPlain = True
        End With

        Dim ClientArea As Rectangle
        If FullScreen Then
            ClientArea = Screen.PrimaryScreen.Bounds
        Else
            ' Converted to screen coordinates because the primary surface is addressed in screen
            ' space.
            ClientArea = Target.RectangleToScreen(Target.ClientRectangle)
        End If

        If Not BackgroundBuffer Is Nothing Then BackgroundBuffer.Dispose()
        BackgroundBuffer = New Bitmap(ClientArea.Width, ClientArea.Height, Imaging.PixelFormat.Format32bppPArgb)

        Try
        Catch ex As Exception
            RestoreSurfaces()
        End Try

    End Sub

    Public Sub Update(ByVal BackgroundData As Bitmap, ByVal Rect As Rectangle)

        Dim Dest As Rectangle


        If FullScreen Then
            Dest = Screen.PrimaryScreen.Bounds
        Else
            ' For example, Rect (0,0,640,480) on a form whose client origin sits at screen
            ' (100,50) gives Dest (100,50,640,480).
            Dest = Target.RectangleToScreen(Rect)
        End If

        If Not BackgroundSurface Is Nothing Then
            BackgroundSurface.Dispose()
            BackgroundSurface = Nothing
        End If

        Try
            ' The surface is rebuilt on every call from the bitmap passed in.
            BackgroundSurface = New Surface(BackgroundData, BackgroundDesc, Dev)
            Primary.Draw(Dest, BackgroundSurface, DrawFlags.None)

        Catch we As UnsupportedModeException
        Catch er As SurfaceLostException
            ' The frame is dropped and the surfaces are restored so that the next Update can draw.
            RestoreSurfaces()
        Catch ue As InvalidRectangleException
            'Ignore rectangle exceptions
        Catch ex As Exception
        End Try

        ' The surface is freed after every frame whatever the outcome, so it is Nothing between
        ' calls.
        If Not BackgroundSurface Is Nothing Then
            BackgroundSurface.Dispose()
            BackgroundSurface = Nothing
        End If

    End Sub

End Class
