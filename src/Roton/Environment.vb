Namespace Roton
''' <summary>
''' A world as it is played: its boards, elements and settings, and the game that runs them.
''' The game here is a plain stand-in for the ZZT engine, whose creatures, object code and sound
''' would outgrow all its callers. It runs the title screen, the player's walk through keys,
''' doors and board exits, the pause, messages, and the keys that save and load.
''' </summary>
Public Class Environment

    Public Enum OOPCodeSets
        Standard
        'Bob's Quest, where some flags stand for the colours of bananas.
        BQuest
    End Enum

    Public World As World
    Public Boards As New List(Of Board)
    Public Library As Library
    Public Parameters As EnvironmentParameters
    Public SoundBank As SoundBank
    Public Type As EnvironmentGameType
    Public State As New EnvironmentState
    Public Cache As FileCache
    Private _CodeSet As OOPCodeSets

    'The message on the board's bottom row, and the ticks it stays for (three seconds at
    'GameForm's 55 ms a tick).
    Public Message As String = ""
    Private MessageTicks As Integer
    Private Const MessageDuration As Integer = 55
    Private Shared ReadOnly ColorNames() As String = {"Blue", "Green", "Cyan", "Red", "Purple", "Yellow", "White"}

    Public Event LoadGame(ByVal E As Environment)
    Public Event LoadWorld(ByVal E As Environment)
    Public Event SaveGame(ByVal E As Environment)
    Public Event SaveWorld(ByVal E As Environment)

    Public ReadOnly Property CodeSet() As OOPCodeSets
        Get
            Return _CodeSet
        End Get
    End Property

    Public Sub SetCodeSet(ByVal CodeSet As OOPCodeSets)
        _CodeSet = CodeSet
    End Sub

    ''' <summary>
    ''' Takes another environment's world into this one, so that this one's window and event
    ''' handlers stay. It starts again from that environment's own state.
    ''' </summary>
    Public Sub ApplyEnvironment(ByVal Env As Environment)
        With Env
            World = .World
            Boards = .Boards
            Library = .Library
            Parameters = .Parameters
            SoundBank = .SoundBank
            Type = .Type
            State = .State
            Cache = .Cache
            _CodeSet = .CodeSet
        End With
        Message = ""
    End Sub

    'The board on screen: the title board on the title screen, else the player's.
    Public ReadOnly Property CurrentBoard() As Board
        Get
            If State.TitleScreen Then Return Boards(0)
            Return Boards(World.Board)
        End Get
    End Property

    Public Sub Tick()
        With State
            Select Case .Execution
                Case EnvironmentGameExecutionState.Init
                    .TitleScreen = True
                    .Execution = EnvironmentGameExecutionState.Running
                Case EnvironmentGameExecutionState.GameInit
                    .TitleScreen = False
                    .Execution = EnvironmentGameExecutionState.Running
            End Select
        End With
        If MessageTicks > 0 Then
            MessageTicks -= 1
            If MessageTicks = 0 Then Message = ""
        End If
    End Sub

    Public Sub KeyDown(ByVal Key As Keys)
        If State.TitleScreen Then
            Select Case Key
                Case Keys.P
                    State.Execution = EnvironmentGameExecutionState.GameInit
                Case Keys.W
                    RaiseEvent LoadWorld(Me)
                Case Keys.R
                    RaiseEvent LoadGame(Me)
            End Select
        Else
            Select Case Key
                Case Keys.Up
                    Move(0, -1)
                Case Keys.Down
                    Move(0, 1)
                Case Keys.Left
                    Move(-1, 0)
                Case Keys.Right
                    Move(1, 0)
                Case Keys.P
                    State.GamePaused = True
                Case Keys.S
                    World.SavedGame = True
                    RaiseEvent SaveGame(Me)
            End Select
        End If
    End Sub

    Private Sub Move(ByVal XStep As Integer, ByVal YStep As Integer)
        'A move ends the pause.
        State.GamePaused = False
        Dim B As Board = CurrentBoard
        Dim X As Integer = B.Things(0).X + XStep, Y As Integer = B.Things(0).Y + YStep
        If X < 0 OrElse Y < 0 OrElse X >= B.Width OrElse Y >= B.Height Then
            ChangeBoard(B, X, Y)
            Exit Sub
        End If
        Dim Target As Tile = B(X, Y), Color As Integer
        Select Case Target.Element.ID
            Case ElementID.Key
                'A key's colour is its foreground, without the bright bit; colour 0 has no key.
                Color = Target.Color And 7
                If Color = 0 Then Exit Sub
                If World.Keys(Color - 1) Then
                    ShowMessage(Parameters.KeyAlreadyMessage, Color)
                    Exit Sub
                End If
                World.Keys(Color - 1) = True
                ShowMessage(Parameters.KeyMessage, Color)
            Case ElementID.Door
                'A door's colour is its background.
                Color = (Target.Color >> 4) And 7
                If Color = 0 Then Exit Sub
                If Not World.Keys(Color - 1) Then
                    ShowMessage(Parameters.DoorLockedMessage, Color)
                    Exit Sub
                End If
                World.Keys(Color - 1) = False
                ShowMessage(Parameters.DoorOpenMessage, Color)
            Case Else
                If Not Walkable(Target) Then Exit Sub
        End Select
        'A key taken or a door opened leaves an empty tile, which the player enters.
        If Not Walkable(Target) Then B(X, Y) = New Tile(Library.GetElementFromID(ElementID.Empty), 0)
        MovePlayer(B, X, Y)
    End Sub

    'A step off the edge goes to the board of that exit, entering at its opposite edge in the same
    'row or column, where the tile there can be walked on or the player already stands.
    Private Sub ChangeBoard(ByVal B As Board, ByVal X As Integer, ByVal Y As Integer)
        Dim Destination As Integer
        If Y < 0 Then
            Destination = B.ExitN
            Y = B.Height - 1
        ElseIf Y >= B.Height Then
            Destination = B.ExitS
            Y = 0
        ElseIf X < 0 Then
            Destination = B.ExitW
            X = B.Width - 1
        Else
            Destination = B.ExitE
            X = 0
        End If
        If Destination = 0 Then Exit Sub
        Dim NB As Board = Boards(Destination)
        If Not (Walkable(NB(X, Y)) OrElse (NB.Things(0).X = X AndAlso NB.Things(0).Y = Y)) Then Exit Sub
        MovePlayer(NB, X, Y)
        World.Board = Destination
    End Sub

    'The tile left behind becomes what was under the player, and the tile entered goes under it.
    Private Sub MovePlayer(ByVal B As Board, ByVal X As Integer, ByVal Y As Integer)
        With B.Things(0)
            Dim PlayerTile As Tile = B(.X, .Y)
            B(.X, .Y) = New Tile(.UnderElement, .UnderColor)
            .UnderElement = B(X, Y).Element
            .UnderColor = B(X, Y).Color
            B(X, Y) = PlayerTile
            .X = X
            .Y = Y
        End With
    End Sub

    Private Shared Function Walkable(ByVal T As Tile) As Boolean
        Select Case T.Element.ID
            Case ElementID.Empty, ElementID.Fake, ElementID.Floor
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Sub ShowMessage(ByVal Text As String, ByVal Color As Integer)
        Message = Text.Replace("%1", ColorNames(Color - 1))
        MessageTicks = MessageDuration
    End Sub
End Class

''' <summary>
''' Where the game stands: the title screen, play, the pause or the editor.
''' </summary>
Public Class EnvironmentState
    Public EditorMode As Boolean
    Public TitleScreen As Boolean
    Public GamePaused As Boolean
    Public WorldLoaded As Boolean
    Public Execution As EnvironmentGameExecutionState
End Class

Public Enum EnvironmentGameExecutionState
    'Starts the title screen.
    Init
    'Starts play, on the player's board.
    GameInit
    'The title screen or play, once started.
    Running
End Enum

Public Enum EnvironmentGameType
    ZZT
    SuperZZT
End Enum
End Namespace
