Imports System.IO
Imports System.Text

Namespace Roton
''' <summary>
''' Shared routines that read and write world, board, character and high-score files. BinaryReader
''' and BinaryWriter make every multi-byte field little-endian.
''' </summary>
Public NotInheritable Class File

    'Loads an individual character file.
    Public Shared Function LoadCharacterFile(ByVal Source As Stream, ByVal Length As Integer) As Byte()
        ' ReadBytes returns fewer than Length bytes if the stream ends early, so the size checks
        ' below see the real amount read.
        Dim FileData() As Byte, BR As BinaryReader
        'Begin with a zero-byte array as a result; if all goes well, something else will
        'replace this array.
        Dim Temp(-1) As Byte
        'Create a new BinaryReader object to load the stream from.
        BR = New BinaryReader(Source)
        'Read the character file from the file stream into a byte array
        FileData = BR.ReadBytes(Length)
        ' A file of exactly 3584 bytes is taken unchanged.
        If FileData.Length = 3584 Then
            'This is an unencoded character file; read it exactly as it was given
            ReDim Temp(3583)
            Array.Copy(FileData, Temp, 3584)
        ElseIf (FileData.Length > 3584) AndAlso (FileData(0) = 235) AndAlso (FileData(1) = 71) AndAlso (FileData(2) = 162) AndAlso (FileData(3) = 5) Then
            'This is a LZDS-encoded character file.
            ReDim Temp(FileData.Length - 1444)
            ' The payload starts 1442 bytes in. For example, a 5027-byte file yields 3584 bytes,
            ' copied from offsets 1442 through 5025.
            Array.ConstrainedCopy(FileData, 1442, Temp, 0, Temp.Length)
        End If
        ' Input matching neither form, including a stream shorter than Length, returns an empty
        ' array rather than Nothing.
        LoadCharacterFile = Temp
    End Function

    ''' <summary>
    ''' Code page 437 is single-byte, and every reader and writer here uses it. Character counts and
    ''' byte counts are therefore equal throughout.
    ''' </summary>
    Private Shared ReadOnly Encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(437)
    Private Shared ReadOnly Unicode As System.Text.Encoding = System.Text.Encoding.Unicode

    'Loads a World from a Stream object. The type of World is determined from the stream. Presently this reader supports
    'ZZT, Super ZZT, and Extended ZZT.
    Public Shared Function Load(ByVal Source As Stream) As Environment
        Dim WorldTypeID As Short, BR As ZZTBinaryReader
        BR = New ZZTBinaryReader(Source)
        WorldTypeID = BR.ReadInt16
        Dim W As Environment
        Select Case WorldTypeID
            Case -1
                'ZZT
                W = LoadZZT(BR)
            Case -2
                'Super ZZT
                W = LoadSuperZZT(BR)
            Case -13
                'Extended ZZT
                W = LoadExtendedZZT(BR)
            ' An unrecognised type ID returns Nothing, and no state is set.
            Case Else
                W = Nothing
        End Select
        'Now set a few world parameters.
        If Not (W Is Nothing) Then
            'Turn the Koopo bug off for this game; the Koopo bug attaches %tx%ty%p1 style
            'lines to broadcasts, which appeared only in Super ZZT.
            W.Parameters.KoopoBug = False
            'The game state is different between a SAVED game and a LOADED game.
            With W.State
                ' A saved game goes straight to GameInit and skips the title screen.
                If W.World.SavedGame Then
                    .TitleScreen = False
                    .Execution = EnvironmentGameExecutionState.GameInit
                Else
                    .TitleScreen = True
                    .Execution = EnvironmentGameExecutionState.Init
                End If
                .WorldLoaded = True
            End With
        End If
        Return W
    End Function

    Private Shared Function LoadZZT(ByVal SourceReader As ZZTBinaryReader) As Environment
        Dim NW As New Environment, ZZTLib As Library
        'We don't need to create an ElementStack for ZZT; that's exclusive to Super
        'ZZT and Extended ZZT. All changable stats in World now take the place of our
        'previous stack.
        Dim BoardCount As Integer
        ZZTLib = LibraryDefault.ZZT()
        'Load the first 510 bytes into memory.
        Dim WorldInfo() As Byte = SourceReader.ReadBytes(510)
        Dim WorldInfoStream As New MemoryStream(WorldInfo)
        Dim WorldInfoReader As New ZZTBinaryReader(WorldInfoStream)
        BoardCount = WorldInfoReader.ReadInt16()
        NW.Library = ZZTLib
        NW.World = LoadZZTWorld(WorldInfoReader)
        NW.SoundBank = SoundBankDefault.ZZT()
        ' The file stores the board count minus one, so this loop runs BoardCount + 1 times.
        ' SaveZZT writes Count - 1 to match, and a stored 0 loads one board.
        For CurrentBoard As Integer = 0 To BoardCount
            Dim CB As Board
            CB = LoadZZTBoard(SourceReader, ZZTLib)
            ' Things(0) is treated as the player, so the tile at its position is replaced with a
            ' Player tile in the Player element's own color. This can only happen once the board's
            ' things are loaded.
            If CB.Things.Count > 0 Then
                CB(CB.Things(0).X, CB.Things(0).Y) = New Tile(ZZTLib.GetElementFromID(ElementID.Player), ZZTLib.GetElementFromID(ElementID.Player).Color)
            End If
            NW.Boards.Add(CB)
        Next
        'Set the game type and parameters object.
        NW.Type = EnvironmentGameType.ZZT
        NW.Parameters = EnvironmentParameters.ZZT()
        'Check compatibility modes.
        Dim N As String
        N = NW.World.Name
        ' These names are compared exactly, including case, against the world name read from the
        ' header.
        If (N = "BQUE") OrElse (N = "BQUEST") OrElse (N = "BQUEST-B") OrElse (N = "BQUEST-C") Then
            'In Bob's Quest, some flags represent colors of bananas.
            NW.SetCodeSet(Environment.OOPCodeSets.BQuest)
            NW.Parameters.DoorLockedMessage = "The %1 Banana required"
            NW.Parameters.DoorOpenMessage = "The %1 Banana was given."
            NW.Parameters.KeyMessage = "You have the Ban-%1-ana."
            NW.Parameters.KeyAlreadyMessage = "Can't carry 2 Ban-%1-ana!"
        End If

        WorldInfoStream.Dispose()
        Return NW
    End Function

    Private Shared Function LoadZZTWorld(ByVal Reader As ZZTBinaryReader) As World
        Dim W As New World
        'Print the ammo, gems, and keys. First flag is also printed out on the title
        'screen of older games, but it can also be the length in @ 3.0, and can also
        'contain "$^#" or something equally arbitrary.
        With W
            .Ammo = Reader.ReadInt16
            .Gems = Reader.ReadInt16
            'The subroutine indices to keys will now begin with 0, so that Boolean(Color)
            'will return the value we want.
            Dim CurrentIndex As Integer
            ReDim .Keys(6)
            For CurrentIndex = 0 To 6
                ' Any nonzero byte counts as a held key, and SaveZZTWorld writes it back as 1.
                .Keys(CurrentIndex) = Not (Reader.ReadByte = 0)
            Next
            .Health = Reader.ReadInt16
            .Board = Reader.ReadInt16
            .Torches = Reader.ReadInt16
            .TorchCycles = Reader.ReadInt16
            .EnergyCycles = Reader.ReadInt16
            ' This field is discarded, and SaveZZTWorld writes it back as 0.
            Reader.ReadInt16()
            .Score = Reader.ReadInt16
            .Name = Reader.ReadZZTString(20)

            For CurrentIndex = 0 To 9
                Dim Temp As String
                'Get a flag string.
                Temp = Reader.ReadZZTString(20)
                ' Empty slots are skipped, so flags are packed together in their original order.
                ' On save they are written back from the first slot onward.
                If Not (Temp = "") Then
                    'Attach it to the flags.
                    .Flags.Add(Temp)
                End If
            Next

            .TimePassed = Reader.ReadInt16
            Reader.ReadInt16()
            .SavedGame = Not (Reader.ReadByte = 0)
        End With
        Return W
    End Function

    Private Shared Function LoadZZTBoard(ByVal SourceReader As ZZTBinaryReader, ByVal Library As Library) As Board
        Dim Params As EnvironmentParameters
        Dim NB As Board
        Params = EnvironmentParameters.ZZT()
        NB = New Board(Params.BoardWidth, Params.BoardHeight, Params.MaxThings, Library.GetElementFromID(ElementID.BoardEdge), Library.GetElementFromID(ElementID.Empty), Library.GetElementFromID(ElementID.Player))
        Params = Nothing
        'First, read the length of the next data block (size of the board) and load
        'the block into memory.
        Dim BoardLength As Short = SourceReader.ReadInt16
        ' Each board is read into its own buffer. A parse error or a short board therefore still
        ' leaves SourceReader at the start of the next board.
        Dim BoardInfo() As Byte = SourceReader.ReadBytes(BoardLength)
        Dim BoardStream As New MemoryStream(BoardInfo)
        Dim BoardReader As New ZZTBinaryReader(BoardStream)
        'Read the board name.
        With NB
            .Name = BoardReader.ReadZZTString(50)
            ' Any exception past the name returns the board as far as it was filled, instead of
            ' passing the error to the caller.
            Try
                'Load the tiles in the board. If a RLE loading error occured, no tiles
                'are returned - this alerts the program to the error.
                .Tiles = LoadRLE(BoardReader, NB.Area, Library)
                'Load other board parameters
                .MaxShots = BoardReader.ReadByte
                .IsDark = Not (BoardReader.ReadByte = 0)
                .ExitN = BoardReader.ReadByte
                .ExitS = BoardReader.ReadByte
                .ExitW = BoardReader.ReadByte
                .ExitE = BoardReader.ReadByte
                .RestartZap = Not (BoardReader.ReadByte = 0)
                BoardReader.ReadBytes(59)
                .EnterX = BoardReader.ReadByte
                .EnterY = BoardReader.ReadByte
                .TimeLimit = BoardReader.ReadInt16
                BoardReader.ReadBytes(16)
                ' The fixed fields after the tiles are read even when RLE decoding failed. The
                ' board is then cleared, and no things are read.
                If .Tiles Is Nothing Then
                    .Clear()
                    Return NB
                End If
                'To determine the presence of a player object, loading must be delayed
                'until all the things on a board are loaded.
                Dim ThingCount As Integer
                ThingCount = BoardReader.ReadInt16
                ' The stored thing count is also one less than the real count. A stored 0 loads
                ' one thing, and a stored -1 loads none.
                For CurrentThing As Integer = 0 To ThingCount
                    Dim TempThing As Thing
                    TempThing = LoadThing(BoardReader, Library)
                    ' ZZT things carry 8 extra bytes after the fixed fields. They are skipped here
                    ' and written as nulls by SaveZZTBoard, while Super ZZT things have none.
                    BoardReader.ReadBytes(8)
                    'Load non-extra codes.
                    If TempThing.Length > 0 Then
                        Dim Code As String
                        ' Code page 437 maps one byte to one character, so this consumes exactly
                        ' Length bytes of code.
                        Code = New String(BoardReader.ReadChars(TempThing.Length))
                        Dim Temp As New CodeContainer(Code)
                        TempThing.Code = Temp
                    End If
                    .Things.Add(TempThing)
                Next
                'Get things' pointers
                LoadThingPointers(NB)
            Catch ex As Exception
                'If an error occured during this board's loading, return immediately.
                Return NB
            End Try
        End With
        BoardStream.Dispose()
        Return NB

    End Function
    Private Shared Function LoadSuperZZT(ByVal SourceReader As ZZTBinaryReader) As Environment
        Dim NW As New Environment, ZZTLib As Library
        Dim BoardCount As Integer
        ZZTLib = LibraryDefault.SuperZZT()
        'Load the first 1022 bytes into memory.
        Dim WorldInfo() As Byte = SourceReader.ReadBytes(1022)
        Dim WorldInfoStream As New MemoryStream(WorldInfo)
        Dim WorldInfoReader As New ZZTBinaryReader(WorldInfoStream)
        BoardCount = WorldInfoReader.ReadInt16()
        NW.Library = ZZTLib
        NW.World = LoadSuperZZTWorld(WorldInfoReader)
        NW.SoundBank = SoundBankDefault.SuperZZT()
        For CurrentBoard As Integer = 0 To BoardCount
            Dim CB As Board
            CB = LoadSuperZZTBoard(SourceReader, ZZTLib)
            If CB.Things.Count > 0 Then
                CB(CB.Things(0).X, CB.Things(0).Y) = New Tile(ZZTLib.GetElementFromID(ElementID.Player), ZZTLib.GetElementFromID(ElementID.Player).Color)
            End If
            NW.Boards.Add(CB)
        Next
        'Set the game type and parameters object.
        NW.Type = EnvironmentGameType.SuperZZT
        NW.Parameters = EnvironmentParameters.SuperZZT()
        WorldInfoStream.Dispose()
        Return NW
    End Function

    Private Shared Function LoadSuperZZTWorld(ByVal Reader As ZZTBinaryReader) As World
        Dim W As New World
        'Print the ammo, gems, and keys. First flag is also printed out on the title
        'screen of older games, but it can also be the length in @ 3.0, and can also
        'contain "$^#" or something equally arbitrary.
        With W
            .Ammo = Reader.ReadInt16
            .Gems = Reader.ReadInt16
            'The subroutine indices to keys will now begin with 0, so that Boolean(Color)
            'will return the value we want.
            Dim CurrentIndex As Integer
            ReDim .Keys(6)
            For CurrentIndex = 0 To 6
                .Keys(CurrentIndex) = Not (Reader.ReadByte = 0)
            Next
            .Health = Reader.ReadInt16
            .Board = Reader.ReadInt16
            ' This slot is discarded, and SaveSuperZZTWorld writes it back as 0.
            Reader.ReadInt16()
            .EnergyCycles = Reader.ReadInt16
            Reader.ReadInt16()
            .Score = Reader.ReadInt16
            .Name = Reader.ReadZZTString(20)

            For CurrentIndex = 0 To 15
                Dim Temp As String
                'Get a flag string.
                Temp = Reader.ReadZZTString(20)
                If Not (Temp = "") Then
                    'Attach it to the flags.
                    .Flags.Add(Temp)
                End If
            Next

            .TimePassed = Reader.ReadInt16
            Reader.ReadInt16()
            .SavedGame = Not (Reader.ReadByte = 0)
            ' Stones follows SavedGame, and SaveSuperZZTWorld writes it in the same position.
            .Stones = Reader.ReadInt16
        End With
        Return W
    End Function

    Private Shared Function LoadSuperZZTBoard(ByVal SourceReader As ZZTBinaryReader, ByVal Library As Library) As Board
        Dim Params As EnvironmentParameters
        Dim NB As Board
        Params = EnvironmentParameters.SuperZZT()
        NB = New Board(Params.BoardWidth, Params.BoardHeight, Params.MaxThings, Library.GetElementFromID(ElementID.BoardEdge), Library.GetElementFromID(ElementID.Empty), Library.GetElementFromID(ElementID.Player))
        Params = Nothing
        'First, read the length of the next data block (size of the board) and load
        'the block into memory.
        Dim BoardLength As Short = SourceReader.ReadInt16
        Dim BoardInfo() As Byte = SourceReader.ReadBytes(BoardLength)
        Dim BoardStream As New MemoryStream(BoardInfo)
        Dim BoardReader As New ZZTBinaryReader(BoardStream)
        'Read the board name.
        With NB
            .Name = BoardReader.ReadZZTString(60)
            Try
                'Load the tiles in the board. If a RLE loading error occured, no tiles
                'are returned - this alerts the program to the error.
                .Tiles = LoadRLE(BoardReader, NB.Area, Library)
                'Load other board parameters
                .MaxShots = BoardReader.ReadByte
                .ExitN = BoardReader.ReadByte
                .ExitS = BoardReader.ReadByte
                .ExitW = BoardReader.ReadByte
                .ExitE = BoardReader.ReadByte
                .RestartZap = Not (BoardReader.ReadByte = 0)
                .EnterX = BoardReader.ReadByte
                .EnterY = BoardReader.ReadByte
                BoardReader.ReadInt16()
                BoardReader.ReadInt16()
                .TimeLimit = BoardReader.ReadInt16
                BoardReader.ReadBytes(14)
                If .Tiles Is Nothing Then
                    .Clear()
                    Return NB
                End If
                'To determine the presence of a player object, loading must be delayed
                'until all the things on a board are loaded.
                Dim ThingCount As Integer
                ThingCount = BoardReader.ReadInt16
                For CurrentThing As Integer = 0 To ThingCount
                    Dim TempThing As Thing
                    TempThing = LoadThing(BoardReader, Library)
                    If TempThing.Length > 0 Then
                        Dim Code As String
                        Code = New String(BoardReader.ReadChars(TempThing.Length))
                        Dim Temp As New CodeContainer(Code)
                        TempThing.Code = Temp
                    End If
                    .Things.Add(TempThing)
                Next
                'Get things' pointers
                LoadThingPointers(NB)
            Catch ex As Exception
                'If an error occured during this board's loading, return immediately.
                Return NB
            End Try
        End With
        BoardStream.Dispose()
        Return NB
    End Function

    Private Shared Function LoadExtendedZZT(ByVal Reader As BinaryReader) As Environment
        Return Nothing
    End Function
    Private Shared Function LoadExtendedZZTBoard(ByVal Reader As BinaryReader, ByVal Library As Library) As Board
        Return Nothing
    End Function
    Private Shared Function LoadExtendedZZTWorld(ByVal Reader As BinaryReader) As World
        Return Nothing
    End Function

    Private Shared Function LoadThing(ByVal Source As BinaryReader, ByVal Library As Library) As Thing
        Dim I As New Thing
        With I
            ' Coordinates are stored 1-based. A byte of 1 loads as 0, and a byte of 0 loads as -1.
            ' SaveThing adds the 1 back.
            .X = Source.ReadByte - 1
            .Y = Source.ReadByte - 1
            .XStep = Source.ReadInt16
            .YStep = Source.ReadInt16
            .Cycle = Source.ReadInt16
            .P1 = Source.ReadByte
            .P2 = Source.ReadByte
            .P3 = Source.ReadByte
            .Follower = Source.ReadInt16
            .Leader = Source.ReadInt16
            ' The file holds a library index, not an element ID. SaveThing maps the element back
            ' through Library(ID).
            .UnderElement = Library.GetElementFromIndex(Source.ReadByte)
            .UnderColor = Source.ReadByte
            ' These four bytes are discarded, and SaveThing always writes them as zero.
            Source.ReadInt32()
            .CurrentInstruction = Source.ReadInt16
            .Length = Source.ReadInt16
        End With
        Return I
    End Function

    Private Shared Sub LoadThingPointers(ByRef Board As Board)
        Dim CurrentThing As Integer
        'In the actual ZZT games, pointers only occured if a thing ran beyond the end
        'of the board, and pointer indices could not point to things on other boards.
        'In SuperZZT and ZZT for **, pointers were extended to allow the pointing to things
        'on other boards. Here, we still allow pointing to other boards, but just prevent
        'newly created pointers from pointing beyond the end of the board.
        With Board
            For CurrentThing = 0 To .Things.Count - 1
                With .Things(CurrentThing)
                    ' A negative Length of -n makes this thing share the code of thing n. The
                    ' lower bound keeps n inside this board's thing list. A Length of zero or more
                    ' means the thing has its own code, or none.
                    If .Length < 0 AndAlso .Length > -Board.Things.Count Then
                        '(Length * -1) is the pointer index
                        .Code = Board.Things(-.Length).Code
                    End If
                End With
            Next
        End With
    End Sub

    Private Shared Function LoadExtendedThing(ByVal Source As BinaryReader, ByVal Library As Library) As Thing
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads (count, element index, color) triples until Area tiles are filled. It returns Nothing
    ''' if the last run does not end exactly at the final tile.
    ''' </summary>
    Private Shared Function LoadRLE(ByVal Source As BinaryReader, ByVal Area As Integer, ByVal Library As Library) As Tile()
        'When planning for Extended ZZT, I realized that RLE could not efficiently handle
        'ALL tile colors. For example, green is considered very "common", but an actual
        'color number cannot be given in ZZT. (This is due to the use of a Normal/High flag;
        'there are 16 possible colors but only eight given values.)
        Dim Tiles As New System.Collections.Generic.List(Of Tile)
        Dim ID, Color As Byte
        Dim RunLength As Integer
        For BoardTile As Integer = 0 To Area - 1
            If RunLength = 0 Then
                RunLength = Source.ReadByte
                ID = Source.ReadByte
                Color = Source.ReadByte
                ' A stored run length of 0 stands for 256 tiles. SaveRLE caps runs at 255, so it
                ' never writes this value.
                If RunLength = 0 Then RunLength = 256
            End If
            Tiles.Add(New Tile(Library.GetElementFromIndex(ID), Color))
            RunLength -= 1
        Next
        'If this occurs, an error during RLE loading occured.
        If RunLength > 0 Then Return Nothing
        Return Tiles.ToArray
    End Function

    'Import a board of the selected type from a file stream.
    Public Shared Function ImportBoard(ByVal Source As Stream, ByVal T As EnvironmentGameType) As Board
        Select Case T
            Case EnvironmentGameType.ZZT
                Return ImportZZTBoard(Source)
            Case EnvironmentGameType.SuperZZT
                Return ImportSuperZZTBoard(Source)
            Case Else
                Return Nothing
        End Select
    End Function
    Private Shared Function ImportZZTBoard(ByVal Source As Stream) As Board
        Dim BR As New ZZTBinaryReader(Source)
        ' Unlike LoadZZT, this does not overwrite the tile under Things(0).
        Return LoadZZTBoard(BR, LibraryDefault.ZZT())
    End Function
    Private Shared Function ImportSuperZZTBoard(ByVal Source As Stream) As Board
        Dim BR As New ZZTBinaryReader(Source)
        Return LoadSuperZZTBoard(BR, LibraryDefault.SuperZZT())
    End Function
    'Create a world of the selected type.
    Public Shared Function Create(ByVal NewWorldType As EnvironmentGameType) As Environment
        Select Case NewWorldType
            Case EnvironmentGameType.ZZT
                Return CreateZZT()
            Case EnvironmentGameType.SuperZZT
                Return CreateSuperZZT()
            Case Else
                Return Nothing
        End Select
    End Function
    Private Shared Function CreateZZT() As Environment
        Dim NW As New Environment
        With NW
            .Type = EnvironmentGameType.ZZT
            .Library = LibraryDefault.ZZT()
            .Parameters = EnvironmentParameters.ZZT()
            .Boards.Add(CreateBlankBoard(.Parameters.BoardWidth, .Parameters.BoardHeight, .Library, .Parameters.MaxThings))
            ' A new world starts with one cleared board and a default World.
            .Boards(0).Clear()
            .World = New World
        End With
        Return NW
    End Function
    Private Shared Function CreateSuperZZT() As Environment
        Dim NW As New Environment
        With NW
            .Type = EnvironmentGameType.SuperZZT
            .Library = LibraryDefault.SuperZZT()
            .Parameters = EnvironmentParameters.SuperZZT()
            .Boards.Add(CreateBlankBoard(.Parameters.BoardWidth, .Parameters.BoardHeight, .Library, .Parameters.MaxThings))
            .Boards(0).Clear()
            .World = New World
        End With
        Return NW
    End Function
    Private Shared Function CreateBlankBoard(ByVal W As Integer, ByVal H As Integer, ByVal L As Library, ByVal Things As Integer) As Board
        Return New Board(W, H, Things, L.GetElementFromID(ElementID.BoardEdge), L.GetElementFromID(ElementID.Empty), L.GetElementFromID(ElementID.Player))
    End Function

    'Save a copy of the world into a stream object. The World's type is determined as
    'specified in World.
    Public Shared Sub Save(ByVal TargetStream As Stream, ByVal Source As Environment)
        Dim TargetBuffer As New MemoryStream, TargetWriter As New ZZTBinaryWriter(TargetBuffer)
        Select Case Source.Type
            Case EnvironmentGameType.ZZT
                SaveZZT(TargetWriter, Source)
            Case EnvironmentGameType.SuperZZT
                SaveSuperZZT(TargetWriter, Source)
        End Select
        ' The whole file is built in memory and then written in one call. A Type other than the
        ' two handled writes zero bytes.
        TargetStream.Write(TargetBuffer.ToArray, 0, TargetBuffer.Length)
        TargetBuffer.Dispose()
    End Sub

    Private Shared Sub SaveZZT(ByVal Target As ZZTBinaryWriter, ByVal Source As Environment)
        Target.WriteInt16(-1)
        Target.WriteInt16(Source.Boards.Count - 1)
        SaveZZTWorld(Target, Source.World)
        For CurrentBoard As Integer = 0 To Source.Boards.Count - 1
            SaveZZTBoard(Target, Source.Boards(CurrentBoard), Source.Library)
        Next
    End Sub

    Private Shared Sub SaveZZTWorld(ByVal Target As ZZTBinaryWriter, ByVal W As World)
        ' The header has a fixed size of 508 bytes, so any tail left unwritten stays zero.
        ' Together with the board count written by the caller, it spans 510 bytes.
        Dim WInfoAsArray(507) As Byte, WInfo As New MemoryStream(WInfoAsArray), WInfoWriter As New ZZTBinaryWriter(WInfo)
        Dim Flags() As String = W.Flags.ToArray
        ' This pads the list to exactly 10 slots; the Nothing entries are written as empty
        ' strings. Any flags past the tenth are dropped.
        ReDim Preserve Flags(9)
        WInfoWriter.BaseStream.Position = 0
        With W
            WInfoWriter.WriteInt16(.Ammo)
            WInfoWriter.WriteInt16(.Gems)
            For CurrentKey As Integer = 0 To 6
                WInfoWriter.WriteBoolean(.Keys(CurrentKey))
            Next
            WInfoWriter.WriteInt16(.Health)
            WInfoWriter.WriteInt16(.Board)
            WInfoWriter.WriteInt16(.Torches)
            WInfoWriter.WriteInt16(.TorchCycles)
            WInfoWriter.WriteInt16(.EnergyCycles)
            WInfoWriter.WriteInt16(0)
            WInfoWriter.WriteInt16(.Score)
            WInfoWriter.WriteZZTString(.Name, 20)
            For CurrentFlag As Integer = 0 To 9
                WInfoWriter.WriteZZTString(Flags(CurrentFlag), 20)
            Next
            WInfoWriter.WriteInt16(.TimePassed)
            WInfoWriter.WriteInt16(0)
            WInfoWriter.WriteBoolean(.SavedGame)
        End With
        Target.Write(WInfo.ToArray)
        WInfo.Dispose()
    End Sub
    Private Shared Sub SaveZZTBoard(ByVal Target As ZZTBinaryWriter, ByVal B As Board, ByVal Library As Library)
        ' The board is built in a separate stream so that its byte length can be written in front
        ' of it. This matches the length-prefixed block read by LoadZZTBoard.
        Dim BoardData As New IO.MemoryStream, BoardWriter As New ZZTBinaryWriter(BoardData)
        With B
            'Write board info.
            BoardWriter.WriteZZTString(.Name, 50)
            SaveRLE(BoardWriter, .Tiles, Library)
            BoardWriter.WriteByte(.MaxShots)
            BoardWriter.WriteBoolean(.IsDark)
            BoardWriter.WriteByte(.ExitN)
            BoardWriter.WriteByte(.ExitS)
            BoardWriter.WriteByte(.ExitW)
            BoardWriter.WriteByte(.ExitE)
            BoardWriter.WriteBoolean(.RestartZap)
            BoardWriter.WriteNulls(59)
            BoardWriter.WriteByte(.EnterX)
            BoardWriter.WriteByte(.EnterY)
            BoardWriter.WriteInt16(.TimeLimit)
            BoardWriter.WriteNulls(16)
            With B.Things
                BoardWriter.WriteInt16((.Count) - 1)
                ' This must run before the loop below. It sets every Length that SaveThing writes,
                ' and that Length decides whether code characters follow. The count written just
                ' above is not changed by it.
                SaveConsolidateThings(B)
                For CurrentThing As Integer = 0 To (.Count) - 1
                    SaveThing(BoardWriter, B.Things(CurrentThing), Library)
                    BoardWriter.WriteNulls(8)
                    If B.Things(CurrentThing).Length > 0 Then
                        BoardWriter.WriteChars(B.Things(CurrentThing).Code.Code)
                    End If
                Next
            End With
        End With
        'Write the board.
        Target.WriteInt16(BoardData.Length)
        Target.Write(BoardData.ToArray)
        BoardData.Dispose()
    End Sub
    Private Shared Sub SaveSuperZZT(ByVal Target As ZZTBinaryWriter, ByVal Source As Environment)
        Target.WriteInt16(-2)
        Target.WriteInt16(Source.Boards.Count - 1)
        SaveSuperZZTWorld(Target, Source.World)
        For CurrentBoard As Integer = 0 To Source.Boards.Count - 1
            SaveSuperZZTBoard(Target, Source.Boards(CurrentBoard), Source.Library)
        Next
    End Sub
    Private Shared Sub SaveSuperZZTWorld(ByVal Target As ZZTBinaryWriter, ByVal W As World)
        Dim WInfoAsArray(1019) As Byte, WInfo As New MemoryStream(WInfoAsArray), WInfoWriter As New ZZTBinaryWriter(WInfo)
        Dim Flags() As String = W.Flags.ToArray
        ReDim Preserve Flags(15)
        WInfoWriter.BaseStream.Position = 0
        With W
            WInfoWriter.WriteInt16(.Ammo)
            WInfoWriter.WriteInt16(.Gems)
            For CurrentKey As Integer = 0 To 6
                WInfoWriter.WriteBoolean(.Keys(CurrentKey))
            Next
            WInfoWriter.WriteInt16(.Health)
            WInfoWriter.WriteInt16(.Board)
            WInfoWriter.WriteInt16(0)
            WInfoWriter.WriteInt16(.EnergyCycles)
            WInfoWriter.WriteInt16(0)
            WInfoWriter.WriteInt16(.Score)
            WInfoWriter.WriteZZTString(.Name, 20)
            For CurrentFlag As Integer = 0 To 15
                WInfoWriter.WriteZZTString(Flags(CurrentFlag), 20)
            Next
            WInfoWriter.WriteInt16(.TimePassed)
            WInfoWriter.WriteInt16(0)
            WInfoWriter.WriteBoolean(.SavedGame)
            WInfoWriter.WriteInt16(.Stones)
        End With
        Target.Write(WInfo.ToArray)
        WInfo.Dispose()
    End Sub
    Private Shared Sub SaveSuperZZTBoard(ByVal Target As ZZTBinaryWriter, ByVal B As Board, ByVal Library As Library)
        Dim BoardData As New IO.MemoryStream, BoardWriter As New ZZTBinaryWriter(BoardData)
        With B
            'Write board info.
            BoardWriter.WriteZZTString(.Name, 60)
            SaveRLE(BoardWriter, .Tiles, Library)
            BoardWriter.WriteByte(.MaxShots)
            BoardWriter.WriteByte(.ExitN)
            BoardWriter.WriteByte(.ExitS)
            BoardWriter.WriteByte(.ExitW)
            BoardWriter.WriteByte(.ExitE)
            BoardWriter.WriteBoolean(.RestartZap)
            BoardWriter.WriteByte(.EnterX)
            BoardWriter.WriteByte(.EnterY)
            BoardWriter.WriteInt16(0)
            BoardWriter.WriteInt16(0)
            BoardWriter.WriteInt16(.TimeLimit)
            BoardWriter.WriteNulls(14)
            With B.Things
                BoardWriter.WriteInt16((.Count) - 1)
                SaveConsolidateThings(B)
                For CurrentThing As Integer = 0 To (.Count) - 1
                    SaveThing(BoardWriter, B.Things(CurrentThing), Library)
                    If B.Things(CurrentThing).Length > 0 Then
                        BoardWriter.WriteChars(B.Things(CurrentThing).Code.Code)
                    End If
                Next
            End With
        End With
        'Write the board.
        Target.WriteInt16(BoardData.Length)
        Target.Write(BoardData.ToArray)
        BoardData.Dispose()
    End Sub
    Private Shared Sub SaveThing(ByVal Target As ZZTBinaryWriter, ByVal T As Thing, ByVal Library As Library)
        With T
            'Things in ZZT store co-ordinates at [1, Area], not [0, Area - 1]. Compensate.
            Target.WriteByte(.X + 1)
            Target.WriteByte(.Y + 1)
            Target.WriteInt16(.XStep)
            Target.WriteInt16(.YStep)
            Target.WriteInt16(.Cycle)
            Target.WriteByte(.P1)
            Target.WriteByte(.P2)
            Target.WriteByte(.P3)
            Target.WriteInt16(.Follower)
            Target.WriteInt16(.Leader)
            Target.WriteByte(Library(.UnderElement.ID))
            Target.WriteByte(.UnderColor)
            'Four bytes are reserved for padding later; keep them usable by filling them
            'with nulls.
            Target.WriteInt32(0)
            Target.WriteInt16(.CurrentInstruction)
            Target.WriteInt16(.Length)
        End With
    End Sub

    Private Shared Sub SaveRLE(ByVal Target As ZZTBinaryWriter, ByVal Tiles As Tile(), ByVal Library As Library)
        Dim CurrentColor As Byte, Area, CurrentRunOfElement As Integer, CurrentIndex As Integer
        Area = Tiles.Length
        ' Tiles(0) is read unconditionally, so Tiles must not be empty.
        CurrentColor = Tiles(0).Color
        Dim CurrentElement As Byte
        CurrentElement = Library(Tiles(0).Element.ID)
        CurrentRunOfElement = 1
        CurrentIndex = 1
        Do
            'Compare the most current tile to the current repeating pattern color and tile.
            'If it matches the pattern, increase the current run length. Otherwise, store
            'the repeating pattern and begin searching for another one.
            Dim IterColor, IterElement As Byte
            IterColor = Tiles(CurrentIndex).Color And &HFF
            IterElement = Library(Tiles(CurrentIndex).Element.ID)
            'Compare the colors first, since this check takes the least amount of time if
            'they match and we get a lot of colors that don't match.
            Dim PatternEnds As Boolean
            If CurrentColor <> IterColor Then
                PatternEnds = True
                'Check for a tile mismatch.
            ElseIf CurrentElement <> IterElement Then
                PatternEnds = True
                'Check the run length.
            ElseIf CurrentRunOfElement = 255 Then
                PatternEnds = True
            Else
                PatternEnds = False
            End If
            If PatternEnds Then
                'The end of the most current repeating pattern was found. Save this pattern
                'and start a new search for another one.
                Target.WriteByte(CurrentRunOfElement)
                Target.WriteByte(CurrentElement)
                Target.WriteByte(CurrentColor)
                ' The count is reset to 0 because the step below adds one for the tile that starts
                ' the new run.
                CurrentRunOfElement = 0
                CurrentElement = IterElement
                CurrentColor = IterColor
                'This affects subsequent steps.
            End If
            CurrentRunOfElement += 1
            CurrentIndex += 1
            'CurrentIndex has been incremented by this statement; this is not an error.
        Loop While CurrentIndex < Area
        ' The loop writes a run only on a mismatch, so the last run is always written here.
        Target.WriteByte(CurrentRunOfElement)
        Target.WriteByte(CurrentElement)
        Target.WriteByte(CurrentColor)
    End Sub

    Private Shared Sub SaveConsolidateThings(ByVal B As Board)
        With B
            Dim CurrentThing, IterIndex As Integer
            For CurrentThing = 0 To .Things.Count - 1
                If .Things(CurrentThing).Code Is Nothing Then
                    .Things(CurrentThing).Length = 0
                    Continue For
                End If
                Dim Match As Boolean
                Match = False
                For IterIndex = 0 To (CurrentThing - 1)
                    If Not (.Things(IterIndex).Code Is Nothing) Then
                        If .Things(IterIndex).Code.Equals(.Things(CurrentThing).Code) Then
                            'Store a negative pointer to the same code object.
                            .Things(CurrentThing).Length = -IterIndex
                            Match = True
                            Exit For
                        End If
                    End If
                Next
                If Not (Match) Then
                    'Store the length of the code.
                    .Things(CurrentThing).Length = .Things(CurrentThing).Code.Code.Length
                End If
            Next
        End With
    End Sub
    Public Shared Sub ExportBoard(ByVal Target As Stream, ByVal B As Board, ByVal T As EnvironmentGameType)
        Select Case T
            Case EnvironmentGameType.ZZT
                ExportZZTBoard(Target, B)
            Case EnvironmentGameType.SuperZZT
                ExportSuperZZTBoard(Target, B)
        End Select
    End Sub
    Private Shared Sub ExportZZTBoard(ByVal Target As Stream, ByVal B As Board)
        ' An exported board has no world header. ImportBoard reads this same layout, and element
        ' indices are mapped through the default library.
        Dim BW As New ZZTBinaryWriter(Target)
        SaveZZTBoard(BW, B, LibraryDefault.ZZT())
    End Sub
    Private Shared Sub ExportSuperZZTBoard(ByVal Target As Stream, ByVal B As Board)
        Dim BW As New ZZTBinaryWriter(Target)
        SaveSuperZZTBoard(BW, B, LibraryDefault.SuperZZT())
    End Sub

    ''' <summary>
    ''' Each entry is a length byte, then NameLength characters, then an Int16 score. With a
    ''' NameLength of 50, each entry takes 53 bytes.
    ''' </summary>
    Public Shared Sub SaveHighScores(ByVal Source As HighScoreList, ByVal Target As Stream, ByVal NameLength As Integer)
        Dim BW As New ZZTBinaryWriter(Target)
        For CurrentScore As Integer = 0 To Source.Count - 1
            With Source
                BW.WriteZZTString(.Scores(CurrentScore).Name, NameLength)
                BW.WriteInt16(.Scores(CurrentScore).Score)
            End With
        Next
        ' The writer is flushed rather than disposed, because disposing a BinaryWriter also closes
        ' Target.
        BW.Flush()
    End Sub
    Public Shared Function LoadHighScores(ByVal Source As Stream, ByVal Count As Integer, ByVal NameLength As Integer) As HighScoreList
        Dim BR As New ZZTBinaryReader(Source), HSL As New HighScoreList(Count)
        For CurrentScore As Integer = 0 To Count - 1
            With HSL
                .Scores(CurrentScore).Name = BR.ReadZZTString(NameLength)
                .Scores(CurrentScore).Score = BR.ReadInt16
            End With
        Next

        LoadHighScores = HSL
    End Function


    ''' <summary>
    ''' A BinaryReader that uses code page 437 by default and adds length-prefixed, fixed-width
    ''' strings.
    ''' </summary>
    Private Class ZZTBinaryReader
        Inherits BinaryReader

        Public Sub New(ByVal input As Stream)
            MyBase.New(input, File.Encoding)
        End Sub
        Public Sub New(ByVal Input As Stream, ByVal Enc As System.Text.Encoding)
            MyBase.New(Input, Enc)
        End Sub

        Public Function ReadZZTString(ByVal FixedLength As Integer) As String
            Dim StringLength As Byte
            StringLength = ReadByte()
            'Return a fixed-length string from the data.
            Dim RawString As String
            ' All FixedLength characters are read even for shorter strings, which keeps the next
            ' field aligned. Substring then drops the padding. A length byte larger than
            ' FixedLength makes Substring throw.
            RawString = New String(ReadChars(FixedLength))
            Return RawString.Substring(0, StringLength)
        End Function


    End Class
    Private Class ZZTBinaryWriter
        Inherits BinaryWriter

        Public Sub New(ByVal output As System.IO.Stream)
            MyBase.New(output, File.Encoding)
        End Sub
        Public Sub New(ByVal output As System.IO.Stream, ByVal Enc As System.Text.Encoding)
            MyBase.New(output, Enc)
        End Sub

        Public Sub WriteZZTString(ByVal OutputString As String, ByVal FixedLength As Integer)
            If OutputString Is Nothing Then OutputString = ""
            Dim L As Byte = Math.Min(OutputString.Length, FixedLength)
            Dim S() As Char = CType(OutputString, Char())
            ' This pads the string with null characters up to FixedLength, or cuts it short. The
            ' length byte written first counts only the characters kept, as the reader expects.
            ReDim Preserve S(FixedLength - 1)
            'Write the array to the data stream.
            Write(L)
            Write(S)
        End Sub
        Public Sub WriteByte(ByVal V As Integer)
            ' Only the low 8 bits are kept, so 256 becomes 0 and -1 becomes 255.
            Dim Out As Byte = V And &HFF
            Write(Out)
        End Sub
        Public Sub WriteInt16(ByVal V As Integer)
            'Since the end bits of Integers are the lowest, extract the end two bytes.
            Dim Out As Short
            ' Shifting left and then arithmetically right by 16 sign-extends the low 16 bits, so
            ' the Short assignment cannot overflow. For example, 65535 becomes -1 and 40000
            ' becomes -25536, while values already in Short range pass through unchanged.
            Out = (V << 16) >> 16
            'Write the short.
            Write(Out)
        End Sub
        Public Sub WriteInt32(ByVal V As Integer)
            Write(V)
        End Sub
        Public Sub WriteChars(ByVal S As String)
            Write(CType(S, Char()))
        End Sub
        Public Sub WriteBoolean(ByVal V As Boolean)
            If V Then
                Write(CByte(1))
            Else
                Write(CByte(0))
            End If
        End Sub
        Public Sub WriteNulls(ByVal Count As Integer)
            Dim NullByte As Byte = 0
            For CurrentNull As Integer = 0 To Count - 1
                Write(NullByte)
            Next

        End Sub

    End Class

End Class
End Namespace
