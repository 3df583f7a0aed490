''' <summary>
''' Asks which of the worlds in a zip archive to open.
''' </summary>
Public Class MultiWorld

    Public Overloads Function ShowDialog(ByVal Worlds() As String) As DialogResult
        lstWorlds.Items.Clear()
        lstWorlds.Items.AddRange(Worlds)
        lstWorlds.SelectedIndex = 0
        Return ShowDialog()
    End Function

    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return lstWorlds.SelectedIndex
        End Get
    End Property

End Class
