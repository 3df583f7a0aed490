Namespace Roton
''' <summary>
''' Every element of ZZT and Super ZZT. A file stores an element as its game's index, which a
''' Library maps to and from these IDs.
''' </summary>
Public Enum ElementID
    Empty
    BoardEdge
    Messenger
    Monitor
    Player
    Ammo
    Torch
    Gem
    Key
    Door
    Scroll
    Passage
    Duplicator
    Bomb
    Energizer
    Star
    Clockwise
    Counter
    Bullet
    Water
    Lava
    Forest
    Solid
    Normal
    Breakable
    Boulder
    SliderNS
    SliderEW
    Fake
    Invisible
    BlinkWall
    Transporter
    Line
    Ricochet
    BlinkRayH
    Bear
    Ruffian
    [Object]
    Slime
    Shark
    SpinningGun
    Pusher
    Lion
    Tiger
    BlinkRayV
    Head
    Segment
    Floor
    WaterN
    WaterS
    WaterW
    WaterE
    Roton
    DragonPup
    Pairer
    Spider
    Web
    Stone
    'The text elements stay together and in this order; GameForm draws them as a range.
    BlueText
    GreenText
    CyanText
    RedText
    PurpleText
    YellowText
    WhiteText
End Enum

''' <summary>
''' An element with its character (code page 437) and its default colour.
''' </summary>
Public Class Element
    Public ID As ElementID
    Public Character As Byte
    Public Color As Byte

    Public Sub New(ByVal ID As ElementID, ByVal Character As Byte, ByVal Color As Byte)
        Me.ID = ID
        Me.Character = Character
        Me.Color = Color
    End Sub
End Class

''' <summary>
''' The elements of one game, by the index that its files store.
''' </summary>
Public Class Library
    Private Elements(255) As Element
    Private Indices As New Dictionary(Of ElementID, Integer)

    'The index that a file stores for an element.
    Default Public ReadOnly Property Item(ByVal ID As ElementID) As Integer
        Get
            Return Indices(ID)
        End Get
    End Property

    'An index the game does not use loads as Empty.
    Public Function GetElementFromIndex(ByVal Index As Integer) As Element
        If Elements(Index) Is Nothing Then Return GetElementFromID(ElementID.Empty)
        Return Elements(Index)
    End Function

    Public Function GetElementFromID(ByVal ID As ElementID) As Element
        Return Elements(Indices(ID))
    End Function

    Friend Sub Add(ByVal Index As Integer, ByVal E As Element)
        Elements(Index) = E
        Indices(E.ID) = Index
    End Sub
End Class

''' <summary>
''' The element tables of the two games.
''' </summary>
Public NotInheritable Class LibraryDefault
    'One row an element: ID, ZZT index, Super ZZT index (-1 where the game lacks it), character,
    'default colour. A text element's character is its tile's colour byte, so it has none here.
    Private Shared ReadOnly Table(,) As Integer = { _
        {ElementID.Empty, 0, 0, 32, 0}, {ElementID.BoardEdge, 1, 1, 32, 0}, _
        {ElementID.Messenger, 2, 2, 32, 0}, {ElementID.Monitor, 3, 3, 32, 0}, _
        {ElementID.Player, 4, 4, 2, &H1F}, {ElementID.Ammo, 5, 5, 132, &H3}, _
        {ElementID.Torch, 6, -1, 157, &H6}, {ElementID.Gem, 7, 7, 4, 0}, _
        {ElementID.Key, 8, 8, 12, 0}, {ElementID.Door, 9, 9, 10, 0}, _
        {ElementID.Scroll, 10, 10, 232, &HF}, {ElementID.Passage, 11, 11, 240, &HF}, _
        {ElementID.Duplicator, 12, 12, 250, &HF}, {ElementID.Bomb, 13, 13, 11, 0}, _
        {ElementID.Energizer, 14, 14, 127, &H5}, {ElementID.Star, 15, 72, 47, &HF}, _
        {ElementID.Clockwise, 16, 16, 179, 0}, {ElementID.Counter, 17, 17, 92, 0}, _
        {ElementID.Bullet, 18, 69, 248, &HF}, {ElementID.Water, 19, -1, 176, &HF9}, _
        {ElementID.Lava, -1, 19, 111, &H4E}, {ElementID.Forest, 20, 20, 176, &H20}, _
        {ElementID.Solid, 21, 21, 219, 0}, {ElementID.Normal, 22, 22, 178, 0}, _
        {ElementID.Breakable, 23, 23, 177, 0}, {ElementID.Boulder, 24, 24, 254, 0}, _
        {ElementID.SliderNS, 25, 25, 18, 0}, {ElementID.SliderEW, 26, 26, 29, 0}, _
        {ElementID.Fake, 27, 27, 178, 0}, {ElementID.Invisible, 28, 28, 32, 0}, _
        {ElementID.BlinkWall, 29, 29, 206, 0}, {ElementID.Transporter, 30, 30, 197, 0}, _
        {ElementID.Line, 31, 31, 206, 0}, {ElementID.Ricochet, 32, 32, 42, &HA}, _
        {ElementID.BlinkRayH, 33, 70, 205, 0}, {ElementID.Bear, 34, 34, 153, &H6}, _
        {ElementID.Ruffian, 35, 35, 5, &HD}, {ElementID.Object, 36, 36, 2, 0}, _
        {ElementID.Slime, 37, 37, 42, 0}, {ElementID.Shark, 38, -1, 94, &H7}, _
        {ElementID.SpinningGun, 39, 39, 24, 0}, {ElementID.Pusher, 40, 40, 16, 0}, _
        {ElementID.Lion, 41, 41, 234, &HC}, {ElementID.Tiger, 42, 42, 227, &HB}, _
        {ElementID.BlinkRayV, 43, 71, 186, 0}, {ElementID.Head, 44, 44, 233, 0}, _
        {ElementID.Segment, 45, 45, 79, 0}, {ElementID.Floor, -1, 47, 176, 0}, _
        {ElementID.WaterN, -1, 48, 30, 0}, {ElementID.WaterS, -1, 49, 31, 0}, _
        {ElementID.WaterW, -1, 50, 17, 0}, {ElementID.WaterE, -1, 51, 16, 0}, _
        {ElementID.Roton, -1, 59, 148, &HD}, {ElementID.DragonPup, -1, 60, 237, &H4}, _
        {ElementID.Pairer, -1, 61, 229, &H1}, {ElementID.Spider, -1, 62, 15, 0}, _
        {ElementID.Web, -1, 63, 197, 0}, {ElementID.Stone, -1, 64, 90, 0}, _
        {ElementID.BlueText, 47, 73, 0, &H1F}, {ElementID.GreenText, 48, 74, 0, &H2F}, _
        {ElementID.CyanText, 49, 75, 0, &H3F}, {ElementID.RedText, 50, 76, 0, &H4F}, _
        {ElementID.PurpleText, 51, 77, 0, &H5F}, {ElementID.YellowText, 52, 78, 0, &H6F}, _
        {ElementID.WhiteText, 53, 79, 0, &HF}}

    Public Shared Function ZZT() As Library
        Return FromTable(1)
    End Function

    Public Shared Function SuperZZT() As Library
        Return FromTable(2)
    End Function

    Private Shared Function FromTable(ByVal IndexColumn As Integer) As Library
        Dim L As New Library
        For Row As Integer = 0 To Table.GetLength(0) - 1
            If Table(Row, IndexColumn) >= 0 Then
                L.Add(Table(Row, IndexColumn), New Element(Table(Row, 0), Table(Row, 3), Table(Row, 4)))
            End If
        Next
        Return L
    End Function
End Class

''' <summary>
''' The sounds of a game. No sound is played, and nothing calls a member of it.
''' </summary>
Public Class SoundBank
End Class

Public NotInheritable Class SoundBankDefault
    Public Shared Function ZZT() As SoundBank
        Return New SoundBank
    End Function

    Public Shared Function SuperZZT() As SoundBank
        Return New SoundBank
    End Function
End Class
End Namespace
