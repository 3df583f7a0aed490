Imports Minodex.Roton

''' <summary>
''' Most tests build an environment with Roton.File.Create, change it, write it out and read it
''' back, then check what survived. They cover byte-exact world round trips, saved games skipping
''' the title screen, the Bob's Quest code set, damaged tile runs, a player placed off the board,
''' character files, high scores and board export.
''' </summary>
Public Class FileTests

    <Theory>
    <InlineData(EnvironmentGameType.ZZT)>
    <InlineData(EnvironmentGameType.SuperZZT)>
    Public Sub WorldSavesAndLoadsBackByteForByte(ByVal Type As EnvironmentGameType)
        Dim Env As Environment = Roton.File.Create(Type)
        Dim Code As New CodeContainer("@Guard" + vbCr + "#end" + vbCr)
        With Env
            .World.Name = "ROUND"
            ' A name longer than its field is cut to fit.
            .Boards(0).Name = New String("B"c, 70)
            .World.Keys(2) = True
            .World.Flags.Add("OPEN")
            .Boards(0).ExitE = 1
            Put(Env, .Boards(0), 3, 4, ElementID.Object, &HE)
            Put(Env, .Boards(0), 5, 4, ElementID.Object, &HE)
            .Boards(0).Things.Add(NewThing(Env, 3, 4, 1, Code))
            .Boards(0).Things.Add(NewThing(Env, 5, 4, 1, Code))
        End With
        Dim Saved() As Byte = Bytes(Env)
        Dim Loaded As Environment = Roton.File.Load(New IO.MemoryStream(Saved))

        ' Saving the loaded world must give the same bytes, so any field dropped or changed on
        ' load fails here. The 70-character name is cut on the first save, so the second save
        ' matches it.
        Assert.Equal(Saved, Bytes(Loaded))
        Assert.Equal("ROUND", Loaded.World.Name)
        Assert.Equal("@Guard" + vbCr + "#end" + vbCr, Loaded.Boards(0).Things(1).Code.Code)
        Assert.Same(Loaded.Boards(0).Things(1).Code, Loaded.Boards(0).Things(2).Code)
    End Sub

    <Fact>
    Public Sub SavedGameStartsPastTheTitleScreen()
        Dim Env As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        ' A world not marked as a saved game reloads at Init, the title screen.
        Assert.Equal(EnvironmentGameExecutionState.Init, Reload(Env).State.Execution)
        Env.World.SavedGame = True
        With Reload(Env).State
            Assert.False(.TitleScreen)
            Assert.Equal(EnvironmentGameExecutionState.GameInit, .Execution)
        End With
    End Sub

    <Fact>
    Public Sub BobsQuestKeysAreBananas()
        Dim Env As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        Env.World.Name = "BQUEST"
        Env.Boards.Add(Roton.File.Create(EnvironmentGameType.ZZT).Boards(0))
        Env.World.Board = 1
        ' With the player at 30,12, one step right lands on this key. Its colour &H9 And 7 gives
        ' 1, Blue, hence the message's "Blue".
        Put(Env, Env.Boards(1), 31, 12, ElementID.Key, &H9)
        Dim Game As Environment = Reload(Env)
        Assert.Equal(Environment.OOPCodeSets.BQuest, Game.CodeSet)
        ' P on the title screen sets GameInit, and the Tick leaves the title screen, so the arrow
        ' key then moves the player.
        Game.KeyDown(Keys.P)
        Game.Tick()
        Game.KeyDown(Keys.Right)
        Assert.Equal("You have the Ban-Blue-ana.", Game.Message)
        ' The name is matched with its case.
        Env.World.Name = "bquest"
        Assert.Equal(Environment.OOPCodeSets.Standard, Reload(Env).CodeSet)
    End Sub

    <Fact>
    Public Sub BoardWhoseTileRunsOverrunIsCleared()
        Dim Env As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        Put(Env, Env.Boards(0), 0, 0, ElementID.Solid, &HE)
        Env.Boards(0).Things.Add(NewThing(Env, 8, 8, 1, Nothing))
        Env.Boards(0).ExitE = 7
        Dim Data() As Byte = Bytes(Env)
        ' The first run, one Solid tile, follows the 512-byte header, the board's length and its
        ' 51-byte name. Two tiles long, it makes the runs end one tile past the board.
        Data(512 + 2 + 51) = 2
        Dim B As Board = Roton.File.Load(New IO.MemoryStream(Data)).Boards(0)

        Assert.Equal(ElementID.Empty, B(0, 0).Element.ID)
        Assert.Equal(ElementID.Player, B(30, 12).Element.ID)
        Assert.Single(B.Things)
        Assert.Equal(7, B.ExitE)
    End Sub

    <Fact>
    Public Sub PlayerOffTheBoardLeavesItsTilesAlone()
        Dim Env As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        Put(Env, Env.Boards(0), 59, 11, ElementID.Gem, &HA)
        ' With Y left at 12, X = -1 indexes tile 12 × 60 - 1 = 719, the same tile as 59,11. Board
        ' drops the write there, so the gem stays.
        Env.Boards(0).Things(0).X = -1
        Assert.Equal(ElementID.Gem, Reload(Env).Boards(0)(59, 11).Element.ID)
    End Sub

    <Fact>
    Public Sub CharacterFilesLoadInTheirThreeForms()
        ' 3584 bytes are 256 characters of 14 rows, the size DrawCharacter indexes.
        Dim Font(3583) As Byte
        Font(0) = 1
        Font(3583) = 2
        Assert.Equal(Font, Roton.File.LoadCharacterFile(New IO.MemoryStream(Font), 3584))
        ' An LZDS file: a 1442-byte head that starts with its mark, the font, and one byte more.
        Dim Lzds(1442 + 3584) As Byte
        Array.Copy(New Byte() {235, 71, 162, 5}, Lzds, 4)
        Array.Copy(Font, 0, Lzds, 1442, 3584)
        Assert.Equal(Font, Roton.File.LoadCharacterFile(New IO.MemoryStream(Lzds), Lzds.Length))
        ' A stream shorter than the stated 3584 bytes loads as an empty array.
        Assert.Empty(Roton.File.LoadCharacterFile(New IO.MemoryStream(Font, 0, 3000), 3584))
    End Sub

    <Fact>
    Public Sub HighScoresReadBack()
        Dim Scores As New HighScoreList(2)
        Scores.Scores(0).Name = "Ann"
        Scores.Scores(0).Score = 300
        Scores.Scores(1).Name = "Bo"
        Scores.Scores(1).Score = -5
        Dim Target As New IO.MemoryStream
        Roton.File.SaveHighScores(Scores, Target, 50)
        ' Two entries at length 50 take 106 bytes, 53 an entry.
        Assert.Equal(106, Target.Length)
        Target.Position = 0
        Dim Back As HighScoreList = Roton.File.LoadHighScores(Target, 2, 50)
        Assert.Equal("Ann", Back.Scores(0).Name)
        Assert.Equal(-5, Back.Scores(1).Score)
    End Sub

    <Theory>
    <InlineData(EnvironmentGameType.ZZT)>
    <InlineData(EnvironmentGameType.SuperZZT)>
    Public Sub ExportedBoardImportsBack(ByVal Type As EnvironmentGameType)
        Dim Env As Environment = Roton.File.Create(Type)
        Env.Boards(0).Name = "Vault"
        Put(Env, Env.Boards(0), 2, 3, ElementID.Gem, &HA)
        Dim Target As New IO.MemoryStream
        Roton.File.ExportBoard(Target, Env.Boards(0), Type)
        Target.Position = 0
        Dim B As Board = Roton.File.ImportBoard(Target, Type)
        Assert.Equal("Vault", B.Name)
        Assert.Equal(ElementID.Gem, B(2, 3).Element.ID)
        Assert.Equal(&HA, B(2, 3).Color)
        ' The imported board has only the player as a thing.
        Assert.Single(B.Things)
    End Sub

End Class
