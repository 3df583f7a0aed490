Imports Minodex.Roton

''' <summary>
''' The game as GameForm drives it: key presses, and a tick for each frame.
''' </summary>
Public Class GameTests

    'A ZZT world of a title board and board 1, opened as from a file. The player of each board
    'stands in its middle, at (30, 12).
    Private Function Open() As Environment
        Dim Env As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        ' A fresh board 0 from a second new world becomes board 1. Starting on board 1 and
        ' reloading makes the world open as from a file.
        Env.Boards.Add(Roton.File.Create(EnvironmentGameType.ZZT).Boards(0))
        Env.World.Board = 1
        Env = Reload(Env)
        ' One tick sets up the title screen on board 0, as TitleScreenPlaysOrAsksForAWorldOrGame
        ' checks.
        Env.Tick()
        Return Env
    End Function

    Private Function Play() As Environment
        Dim Env As Environment = Open()
        ' P on the title screen, followed by a tick, moves play to board 1.
        Env.KeyDown(Keys.P)
        Env.Tick()
        Return Env
    End Function

    <Fact>
    Public Sub TitleScreenPlaysOrAsksForAWorldOrGame()
        Dim Env As Environment = Open()
        Dim Raised As New List(Of String)
        AddHandler Env.LoadWorld, Sub(E As Environment) Raised.Add("world")
        AddHandler Env.LoadGame, Sub(E As Environment) Raised.Add("game")
        Assert.True(Env.State.TitleScreen)
        Assert.Same(Env.Boards(0), Env.CurrentBoard)
        ' W and R only raise the events. They leave the title screen, which still needs P and a
        ' tick.
        Env.KeyDown(Keys.W)
        Env.KeyDown(Keys.R)
        Assert.Equal(New String() {"world", "game"}, Raised)
        Env.KeyDown(Keys.P)
        Env.Tick()
        Assert.False(Env.State.TitleScreen)
        Assert.Same(Env.Boards(1), Env.CurrentBoard)
    End Sub

    <Fact>
    Public Sub PlayerWalksOnFloorsAndLeavesThemBehind()
        Dim Env As Environment = Play()
        Dim B As Board = Env.CurrentBoard
        Put(Env, B, 31, 12, ElementID.Fake, &H7)
        Put(Env, B, 31, 11, ElementID.Solid, &HE)
        ' Things(0) is the player. The Right press moves it onto the fake at x 31. The solid tile
        ' then blocks the Up press, so it stays at (31, 12).
        Env.KeyDown(Keys.Right)
        Env.KeyDown(Keys.Up)
        Assert.Equal(31, B.Things(0).X)
        Assert.Equal(12, B.Things(0).Y)
        Assert.Equal(ElementID.Player, B(31, 12).Element.ID)
        Env.KeyDown(Keys.Left)
        ' The fake was kept under the player and is put back with its colour 7.
        Assert.Equal(ElementID.Fake, B(31, 12).Element.ID)
        Assert.Equal(&H7, B(31, 12).Color)
    End Sub

    <Fact>
    Public Sub KeyIsTakenOnceForEachColour()
        Dim Env As Environment = Play()
        Dim B As Board = Env.CurrentBoard
        Put(Env, B, 31, 12, ElementID.Key, &H9)
        ' Colours &H9 and &H1 both count as Blue and share Keys(0).
        Put(Env, B, 32, 12, ElementID.Key, &H1)
        Env.KeyDown(Keys.Right)
        Assert.True(Env.World.Keys(0))
        Assert.Equal("You now have the Blue key.", Env.Message)
        ' A taken key leaves empty floor under the player.
        Assert.Equal(ElementID.Empty, B.Things(0).UnderElement.ID)
        Env.KeyDown(Keys.Right)
        ' The second blue key blocks the move, so the player stays at x 31.
        Assert.Equal(31, B.Things(0).X)
        Assert.Equal("You already have a Blue key!", Env.Message)
    End Sub

    <Fact>
    Public Sub DoorOpensOnlyWithTheKeyOfItsColour()
        Dim Env As Environment = Play()
        Dim B As Board = Env.CurrentBoard
        Put(Env, B, 31, 12, ElementID.Door, &H4F)
        Env.KeyDown(Keys.Right)
        Assert.Equal(30, B.Things(0).X)
        Assert.Equal("The Red door is locked!", Env.Message)
        ' The test expects door colour &H4F to need Keys(3), named Red. Opening the door uses the
        ' key up.
        Env.World.Keys(3) = True
        Env.KeyDown(Keys.Right)
        Assert.Equal(31, B.Things(0).X)
        Assert.False(Env.World.Keys(3))
        Assert.Equal("The Red door is now open.", Env.Message)
        ' The message goes after three seconds of ticks.
        For Tick As Integer = 1 To 55
            Env.Tick()
        Next
        Assert.Equal("", Env.Message)
    End Sub

    <Fact>
    Public Sub StepOffTheEdgeGoesThroughItsExit()
        Dim Env As Environment = Play()
        Env.Boards.Add(Roton.File.Create(EnvironmentGameType.ZZT).Boards(0))
        Dim B As Board = Env.CurrentBoard, East As Board = Env.Boards(2)
        ' Thirty presses from x 30 would reach 60, but the player stops at 59, the last column,
        ' while ExitE is still unset.
        For Steps As Integer = 1 To 30
            Env.KeyDown(Keys.Right)
        Next
        Assert.Equal(59, B.Things(0).X)
        B.ExitE = 2
        Put(Env, East, 0, 12, ElementID.Solid, &HE)
        ' A solid tile on the matching edge of the east board blocks the crossing, so the current
        ' board stays 1.
        Env.KeyDown(Keys.Right)
        Assert.Equal(1, Env.World.Board)
        Put(Env, East, 0, 12, ElementID.Empty, 0)
        Env.KeyDown(Keys.Right)
        Assert.Same(East, Env.CurrentBoard)
        Assert.Equal(0, East.Things(0).X)
        Assert.Equal(12, East.Things(0).Y)
        ' On entry the player moves from East's own start at (30, 12), which is left empty.
        Assert.Equal(ElementID.Empty, East(30, 12).Element.ID)
    End Sub

    <Fact>
    Public Sub PauseLastsUntilAMove()
        Dim Env As Environment = Play()
        Env.KeyDown(Keys.P)
        ' During play, P takes effect only on the next tick.
        Env.Tick()
        Assert.True(Env.State.GamePaused)
        ' A move both ends the pause and is carried out.
        Env.KeyDown(Keys.Right)
        Assert.False(Env.State.GamePaused)
        Assert.Equal(31, Env.CurrentBoard.Things(0).X)
    End Sub

    <Fact>
    Public Sub SaveKeyGivesASavedGameThatRestoresInPlace()
        Dim Env As Environment = Play()
        Dim Saving As Environment = Nothing
        AddHandler Env.SaveGame, Sub(E As Environment) Saving = E
        Env.KeyDown(Keys.Right)
        Env.KeyDown(Keys.S)
        Assert.Same(Env, Saving)
        Assert.True(Env.World.SavedGame)
        Dim Restored As Environment = Reload(Env)
        ' A saved game resumes on its saved board at x 31, not on the title screen.
        Restored.Tick()
        Assert.Same(Restored.Boards(1), Restored.CurrentBoard)
        Assert.Equal(31, Restored.CurrentBoard.Things(0).X)
    End Sub

    <Fact>
    Public Sub AppliedWorldKeepsTheHandlersAndStartsOver()
        Dim Env As Environment = Play()
        Dim Raised As Integer
        AddHandler Env.LoadGame, Sub(E As Environment) Raised += 1
        Dim Other As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        Other.World.Name = "BQUEST"
        ' The loaded world replaces the current one, but handlers already attached to Env stay.
        Env.ApplyEnvironment(Reload(Other))
        Env.Tick()
        Assert.True(Env.State.TitleScreen)
        Assert.Equal("BQUEST", Env.World.Name)
        ' The world name BQUEST selects the BQuest code set.
        Assert.Equal(Environment.OOPCodeSets.BQuest, Env.CodeSet)
        ' R raises LoadGame on the title screen, so a count of one shows the handler survived.
        Env.KeyDown(Keys.R)
        Assert.Equal(1, Raised)
    End Sub

End Class
