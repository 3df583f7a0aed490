''' <summary>
''' Plays one world. A timer ticks its environment and draws the board shown into a frame, which
''' DirectDrawEngine puts on the window; the window's key presses go to the environment.
''' </summary>
Public Class GameForm

    Public ReadOnly Environment As Roton.Environment
    Private CharacterSet() As Byte
    Private Engine As DirectDrawEngine
    Private Frame As Bitmap

    'The sixteen text-mode colours.
    Private Shared ReadOnly Palette() As Integer = {&HFF000000, &HFF0000AA, &HFF00AA00, &HFF00AAAA, _
        &HFFAA0000, &HFFAA00AA, &HFFAA5500, &HFFAAAAAA, &HFF555555, &HFF5555FF, &HFF55FF55, _
        &HFF55FFFF, &HFFFF5555, &HFFFF55FF, &HFFFFFF55, &HFFFFFFFF}

    Public Sub New(ByVal Env As Roton.Environment, ByVal CharacterSet() As Byte)
        InitializeComponent()
        Environment = Env
        Me.CharacterSet = CharacterSet
        'The window starts at its board's size, 8 by 14 pixels a tile.
        ClientSize = New Size(Env.CurrentBoard.Width * 8, Env.CurrentBoard.Height * 14)
        Text = Env.World.Name
    End Sub

    Private Sub GameForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Engine = New DirectDrawEngine(Me, False)
        tmrGame.Start()
    End Sub

    Private Sub GameForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize also comes while the window is being made, before Load makes the engine.
        If Not (Engine Is Nothing) Then Engine.Resized()
    End Sub

    Private Sub GameForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Environment.KeyDown(e.KeyCode)
    End Sub

    Private Sub tmrGame_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrGame.Tick
        Environment.Tick()
        Text = Environment.World.Name
        DrawFrame()
        Engine.Update(Frame, ClientRectangle)
    End Sub

    ''' <summary>
    ''' Draws the board shown into Frame: each tile's character in the tile's colours. A text
    ''' element's character is its colour byte, drawn in the element's colour, and an object's is its
    ''' thing's P1. The message goes on the bottom row.
    ''' </summary>
    Private Sub DrawFrame()
        Dim B As Roton.Board = Environment.CurrentBoard
        Dim Pixels(B.Area * 8 * 14 - 1) As Integer
        For Y As Integer = 0 To B.Height - 1
            For X As Integer = 0 To B.Width - 1
                With B(X, Y)
                    If .Element.ID >= Roton.ElementID.BlueText Then
                        DrawCharacter(Pixels, B.Width, X, Y, .Color, .Element.Color)
                    Else
                        DrawCharacter(Pixels, B.Width, X, Y, .Element.Character, .Color)
                    End If
                End With
            Next
        Next
        For Each T As Roton.Thing In B.Things
            If B(T.X, T.Y).Element.ID = Roton.ElementID.Object Then
                DrawCharacter(Pixels, B.Width, T.X, T.Y, T.P1, B(T.X, T.Y).Color)
            End If
        Next
        If Environment.Message <> "" Then
            Dim Characters() As Byte = System.Text.Encoding.GetEncoding(437).GetBytes(" " + Environment.Message + " ")
            For Index As Integer = 0 To Characters.Length - 1
                DrawCharacter(Pixels, B.Width, (B.Width - Characters.Length) \ 2 + Index, B.Height - 1, Characters(Index), &HF)
            Next
        End If

        If Frame Is Nothing OrElse Frame.Width <> B.Width * 8 OrElse Frame.Height <> B.Height * 14 Then
            Frame = New Bitmap(B.Width * 8, B.Height * 14, Imaging.PixelFormat.Format32bppArgb)
        End If
        Dim Data As Imaging.BitmapData = Frame.LockBits(New Rectangle(Point.Empty, Frame.Size), _
         Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
        Runtime.InteropServices.Marshal.Copy(Pixels, 0, Data.Scan0, Pixels.Length)
        Frame.UnlockBits(Data)
    End Sub

    'The font has 14 rows a character, one byte a row, the highest bit leftmost. The colour's low
    'four bits are the foreground and bits 4 to 6 the background; bit 7, blink, is not shown.
    Private Sub DrawCharacter(ByVal Pixels() As Integer, ByVal Columns As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Character As Integer, ByVal Color As Integer)
        Dim Fore As Integer = Palette(Color And 15), Back As Integer = Palette((Color >> 4) And 7)
        For Row As Integer = 0 To 13
            Dim Bits As Integer = CharacterSet(Character * 14 + Row)
            Dim Start As Integer = ((Y * 14 + Row) * Columns + X) * 8
            For Column As Integer = 0 To 7
                If (Bits And (&H80 >> Column)) <> 0 Then
                    Pixels(Start + Column) = Fore
                Else
                    Pixels(Start + Column) = Back
                End If
            Next
        Next
    End Sub

End Class
