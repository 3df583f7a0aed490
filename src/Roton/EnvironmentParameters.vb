Namespace Roton
''' <summary>
''' What differs between the two games: board size, thing count, and the key and door messages,
''' where %1 stands for the colour's name.
''' </summary>
Public Class EnvironmentParameters
    Public BoardWidth, BoardHeight, MaxThings As Integer
    Public KoopoBug As Boolean
    Public DoorLockedMessage As String = "The %1 door is locked!"
    Public DoorOpenMessage As String = "The %1 door is now open."
    Public KeyMessage As String = "You now have the %1 key."
    Public KeyAlreadyMessage As String = "You already have a %1 key!"

    Public Shared Function ZZT() As EnvironmentParameters
        Dim P As New EnvironmentParameters
        With P
            .BoardWidth = 60
            .BoardHeight = 25
            .MaxThings = 151
        End With
        Return P
    End Function

    Public Shared Function SuperZZT() As EnvironmentParameters
        Dim P As New EnvironmentParameters
        With P
            .BoardWidth = 96
            .BoardHeight = 80
            .MaxThings = 129
            .KoopoBug = True
        End With
        Return P
    End Function

    'The extensions of world files, without their dot.
    Public Shared Function EnumerateWorldExtensions() As String()
        Return New String() {"ZZT", "SZT"}
    End Function
End Class
End Namespace
