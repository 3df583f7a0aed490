''' <summary>
''' Worlds for the tests, made and read through Roton.File as the program does.
''' </summary>
Friend Module Worlds

    Friend Function Bytes(ByVal Env As Roton.Environment) As Byte()
        Dim Target As New IO.MemoryStream
        Roton.File.Save(Target, Env)
        Return Target.ToArray
    End Function

    'A world saved and opened again, as from a file.
    Friend Function Reload(ByVal Env As Roton.Environment) As Roton.Environment
        Return Roton.File.Load(New IO.MemoryStream(Bytes(Env)))
    End Function

    Friend Sub Put(ByVal Env As Roton.Environment, ByVal B As Roton.Board, ByVal X As Integer, ByVal Y As Integer, ByVal ID As Roton.ElementID, ByVal Color As Byte)
        B(X, Y) = New Roton.Tile(Env.Library.GetElementFromID(ID), Color)
    End Sub

    Friend Function NewThing(ByVal Env As Roton.Environment, ByVal X As Integer, ByVal Y As Integer, ByVal P1 As Integer, ByVal Code As Roton.CodeContainer) As Roton.Thing
        Dim T As New Roton.Thing
        With T
            .X = X
            .Y = Y
            .P1 = P1
            .Code = Code
            .UnderElement = Env.Library.GetElementFromID(Roton.ElementID.Empty)
        End With
        Return T
    End Function

End Module
