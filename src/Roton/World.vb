Namespace Roton
''' <summary>
''' The player's state and the world's settings, as a world file's header holds them.
''' </summary>
Public Class World
    Public Ammo, Gems, Health, Board As Integer
    Public Keys(6) As Boolean
    Public Torches, TorchCycles, EnergyCycles, Score, TimePassed, Stones As Integer
    Public Name As String = ""
    Public Flags As New List(Of String)
    Public SavedGame As Boolean
End Class

''' <summary>
''' A high-score file's entries.
''' </summary>
Public Class HighScoreList
    Public Structure HighScore
        Public Name As String
        Public Score As Integer
    End Structure

    Public Scores() As HighScore

    Public Sub New(ByVal Count As Integer)
        ReDim Scores(Count - 1)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return Scores.Length
        End Get
    End Property
End Class
End Namespace
