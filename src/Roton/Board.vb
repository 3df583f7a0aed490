Namespace Roton
''' <summary>
''' One board: its tiles row by row, its things (thing 0 is the player) and its settings.
''' </summary>
Public Class Board
    Public Name As String = ""
    Public Tiles() As Tile
    Public Things As New List(Of Thing)
    Public MaxShots As Integer
    Public IsDark As Boolean
    Public ExitN, ExitS, ExitW, ExitE As Integer
    Public RestartZap As Boolean
    Public EnterX, EnterY As Integer
    Public TimeLimit As Integer
    Public ReadOnly Width, Height As Integer
    Private Edge, Empty, Player As Element

    Public Sub New(ByVal Width As Integer, ByVal Height As Integer, ByVal MaxThings As Integer, ByVal Edge As Element, ByVal Empty As Element, ByVal Player As Element)
        Me.Width = Width
        Me.Height = Height
        Me.Edge = Edge
        Me.Empty = Empty
        Me.Player = Player
        EmptyTiles()
    End Sub

    Public ReadOnly Property Area() As Integer
        Get
            Return Width * Height
        End Get
    End Property

    'Outside the board reads as its edge, and a write there is dropped: LoadZZT writes at thing
    '0's place, which may be off the board.
    Default Public Property Item(ByVal X As Integer, ByVal Y As Integer) As Tile
        Get
            If X < 0 OrElse Y < 0 OrElse X >= Width OrElse Y >= Height Then Return New Tile(Edge, 0)
            Return Tiles(Y * Width + X)
        End Get
        Set(ByVal Value As Tile)
            If X < 0 OrElse Y < 0 OrElse X >= Width OrElse Y >= Height Then Exit Property
            Tiles(Y * Width + X) = Value
        End Set
    End Property

    'Empties the board and puts a player in its middle.
    Public Sub Clear()
        EmptyTiles()
        Things.Clear()
        Dim P As New Thing
        With P
            .X = Width \ 2
            .Y = Height \ 2
            .Cycle = 1
            .UnderElement = Empty
        End With
        Things.Add(P)
        Me(P.X, P.Y) = New Tile(Player, Player.Color)
    End Sub

    Private Sub EmptyTiles()
        ReDim Tiles(Area - 1)
        For Index As Integer = 0 To Area - 1
            Tiles(Index) = New Tile(Empty, 0)
        Next
    End Sub
End Class

Public Class Tile
    Public Element As Element
    Public Color As Byte

    Public Sub New(ByVal Element As Element, ByVal Color As Byte)
        Me.Element = Element
        Me.Color = Color
    End Sub
End Class

''' <summary>
''' A thing on a board (a stat): its place, its parameters, the tile under it and its code.
''' </summary>
Public Class Thing
    Public X, Y As Integer
    Public XStep, YStep As Integer
    Public Cycle As Integer
    Public P1, P2, P3 As Integer
    Public Follower, Leader As Integer
    Public UnderElement As Element
    Public UnderColor As Byte
    Public CurrentInstruction As Integer
    Public Length As Integer
    Public Code As CodeContainer
End Class

''' <summary>
''' A thing's code. Things that share code hold the same container, so it is compared by
''' reference.
''' </summary>
Public Class CodeContainer
    Public Code As String

    Public Sub New(ByVal Code As String)
        Me.Code = Code
    End Sub
End Class
End Namespace
