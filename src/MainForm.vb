' Runs a window that hosts each loaded game as a child window and moves world files between disk,
' the Roton loader and those windows. Worlds come in from the Open and Restore menus, drag and
' drop, the command line, or a running game's own load requests. Most go through LoadWorldFile,
' which gives the environment a file cache rooted at the world's folder and lets the user pick a
' world from a zip. StartGame then routes the environment's load and save events back to this form
' and opens a GameForm using a font found beside the world. ActiveEnvironment follows the active
' child window and turns Save on or off, while the SFDOpen and OFDOpen flags drop a second save or
' open request while its dialog is already showing.
Imports Minodex.Roton.EnvironmentParameters
Public Class MainForm

    ''' <summary>
    ''' Backing field for ActiveEnvironment; the Save menu reads it directly, so it should change
    ''' only through the property, which keeps the menu's enabled state in step.
    ''' </summary>
    Private WithEvents _ActiveEnvironment As Roton.Environment
    ''' <summary>
    ''' Setting Nothing disables Save and any environment enables it, so the Save menu cannot be
    ''' clicked while there is no environment to save.
    ''' </summary>
    Public Property ActiveEnvironment() As Roton.Environment
        Get
            Return _ActiveEnvironment
        End Get
        Set(ByVal Value As Roton.Environment)
            _ActiveEnvironment = Value
            mnuFileSave.Enabled = Not (_ActiveEnvironment Is Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Fallback character set that GetFont returns when no .com or .chr file beside the world
    ''' yields any bytes.
    ''' </summary>
    Private _DefaultFont() As Byte = My.Resources.vga_rom
    ''' <summary>
    ''' Reentry guards for the save and open dialogs; each is set while its dialog shows and cleared
    ''' in a Finally block.
    ''' </summary>
    Private SFDOpen, OFDOpen As Boolean
    Private Z2WebSite As String = "http://zzt.org"
    ''' <summary>
    ''' Built from Z2WebSite, so it must be declared after it, because field initializers run in
    ''' declaration order.
    ''' </summary>
    Private Z2ThreadSite As String = Z2WebSite + "/fora/viewtopic.php?f=9&t=3320"

    ''' <summary>
    ''' Filter index 1 is used for worlds; Restore and a game's load-game event use 3. The picked
    ''' path, not the world inside a zip, is what GetFont searches beside.
    ''' </summary>
    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click

        Dim Env As Roton.Environment = LoadWorld(1)
        If Not (Env Is Nothing) Then
            StartGame(Env, OFDWorld.FileName).Show()
        End If

    End Sub

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click

        Application.Exit()

    End Sub

    Private Sub MainForm_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        Dim Files() As String = DirectCast(e.Data.GetData("FileDrop"), String())
        ' Text and other data that are not files hold no "FileDrop" data, and open nothing.
        If Files Is Nothing Then Exit Sub
        ' Holds one entry per dropped path, with Nothing where a load failed, so index L below
        ' still matches Files(L).
        Dim Resolved As New List(Of Roton.Environment)

        'load every file selected
        For Each Path As String In Files
            ' LoadWorldFile can show the zip world picker, so dropping several archives can prompt
            ' once for each.
            Resolved.Add(LoadWorldFile(Path))
        Next 'path

        ' Bit 8 of KeyState is the Ctrl key. A drop without Ctrl starts a game for each path that
        ' loaded. For example, dropping town.zzt and a missing file starts only town.zzt's game,
        ' with Files(0) used to find its font.
        If (e.KeyState And 8) = 0 Then

            'start every game
            For L As Integer = 0 To Resolved.Count - 1
                If Not (Resolved(L) Is Nothing) Then
                    StartGame(Resolved(L), Files(L))
                End If
            Next
        Else

            For L As Integer = 0 To Resolved.Count - 1
                If Not (Resolved(L) Is Nothing) Then
                End If
            Next
        End If

    End Sub

    Private Sub MainForm_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver

        ' Accepting every effect lets any drag land on the form, and DragDrop then decides what
        ' can be loaded.
        e.Effect = DragDropEffects.All

    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Goes through the property setter so the Save menu starts disabled before any game window
        ' exists.
        ActiveEnvironment = Nothing
        Icon = My.Resources.Minodex

    End Sub

    Private Sub MainForm_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate

        ' Save works on the active game window's environment, and on none when no window is active.
        If ActiveMdiChild Is Nothing Then
            ActiveEnvironment = Nothing
        Else
            ' StartGame is the only place shown that makes a window a child of this form, and it
            ' always makes a GameForm, which is why this cast holds.
            ActiveEnvironment = DirectCast(ActiveMdiChild, GameForm).Environment
        End If

    End Sub

    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click

        FileSave(_ActiveEnvironment)

    End Sub

    Private Sub FileSave(ByVal E As Roton.Environment)

        ' A second request while the dialog is up returns at once rather than opening a nested
        ' dialog.
        If SFDOpen Then Exit Sub
        SFDOpen = True

        'set up the dialog filters
        With E
            ' A game in play is paused before the modal dialog appears; the editor and the title
            ' screen are left as they are.
            If Not (.State.EditorMode OrElse .State.TitleScreen) Then .State.GamePaused = True
            ' A saved game gets .sav whatever its game type. Otherwise ZZT worlds get .zzt, Super
            ' ZZT worlds get .szt, and any other type gets no default extension.
            If .World.SavedGame Then
                SFDWorld.Filter = "Saved games|*.sav|All files|*.*"
                SFDWorld.DefaultExt = "sav"
            Else
                Select Case .Type
                    Case Roton.EnvironmentGameType.ZZT
                        SFDWorld.Filter = "ZZT worlds|*.zzt|All files|*.*"
                        SFDWorld.DefaultExt = "zzt"
                    Case Roton.EnvironmentGameType.SuperZZT
                        SFDWorld.Filter = "Super ZZT worlds|*.szt|All files|*.*"
                        SFDWorld.DefaultExt = "szt"
                    Case Else
                        SFDWorld.Filter = "All files|*.*"
                        SFDWorld.DefaultExt = ""
                End Select
            End If
        End With

        'when the user presses ok, save
        ' A save that fails still closes its file and lets the next save ask again.
        Try
            With SFDWorld
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim FileName As String = .FileName
                    ' FileMode.Create truncates an existing file, so saving over a world replaces
                    ' all of it; other readers may still open the file while it is written.
                    Using SaveWorldStream As New IO.FileStream(FileName, _
                     IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Read)
                        Roton.File.Save(SaveWorldStream, E)
                    End Using
                End If
            End With
        Finally
            SFDOpen = False
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a font with the world's base name in the same folder. For example,
    ''' C:\games\town.zzt becomes C:\games\town, then town.com and town.chr are tried in that order,
    ''' stopping at the first one that loads into a non-empty array. If none does, the built-in VGA
    ''' font is returned.
    ''' </summary>
    Private Function GetFont(ByVal FileName As String) As Byte()

        Dim Extensions() As String = {".com", ".chr"}
        Dim Result(-1) As Byte

        With My.Computer.FileSystem
            ' Only the text after the last dot is cut, so my.world.zzt becomes my.world; a name
            ' without a dot is used unchanged.
            If FileName.Contains(".") Then
                FileName = FileName.Substring(0, FileName.LastIndexOf("."))
            End If

            'search for COM first, then CHR
            For Index As Integer = 0 To Extensions.Length - 1
                If .FileExists(FileName + Extensions(Index)) Then

                    'found
                    Dim CharacterStream As IO.Stream = New IO.FileStream(FileName _
                     + Extensions(Index), IO.FileMode.Open, _
                     IO.FileAccess.Read, IO.FileShare.Read)
                    ' An empty array from LoadCharacterFile keeps the loop going, so the .chr file
                    ' is still tried after an unusable .com file.
                    Result = Roton.File.LoadCharacterFile(CharacterStream, _
                     CType(CharacterStream.Length, Integer))
                    CharacterStream.Dispose()

                    'if valid, finish searching
                    If Result.Length > 0 Then Exit For
                End If
            Next
        End With

        'use VGA font if none available
        If Result.Length = 0 Then
            ' Every game that lacks its own font gets this same _DefaultFont array.
            Result = _DefaultFont
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Keeps the names from a zip listing that end in a dot plus any extension from
    ''' EnumerateWorldExtensions, comparing both in upper case. For example, Town.zzt and
    ''' readme.txt, with ZZT listed, give TOWN.ZZT. Matches are stored in upper case and sorted, so
    ''' a picker index can be used directly on the returned array.
    ''' </summary>
    Private Function LoadWorldGetWorlds(ByVal SourceList() As String)

        Dim Extensions() As String = EnumerateWorldExtensions()
        Dim Ext As Integer 'index of extensions list

        'create matches list
        Dim NewList As New List(Of String)

        'filter files 
        For Each FileMatch As String In SourceList
            Dim FileMatchUpper As String = FileMatch.ToUpper ' to compare

            'if the extension matches a known one, add to list
            For Ext = 0 To Extensions.Length - 1
                If FileMatchUpper.EndsWith("." _
                 + Extensions(Ext).ToUpper) Then
                    NewList.Add(FileMatchUpper)
                    ' Stops at the first matching extension so each name is added only once.
                    Exit For
                End If
            Next 'known extension
        Next 'file in list

        'sort matches
        NewList.Sort()

        'return matches
        Return NewList.ToArray

    End Function

    Private Function LoadWorld(ByVal ExtensionIndex As Integer) As Roton.Environment

        Dim E As Roton.Environment = Nothing

        ' On this early return OFDOpen is left set, because the dialog that is already showing
        ' still owns it.
        If OFDOpen Then Return Nothing
        OFDOpen = True

        'request file
        ' A load that throws still lets the next request show the dialog.
        Try
            With OFDWorld
                .FilterIndex = ExtensionIndex
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                    'load file
                    E = LoadWorldFile(.FileName)
                End If
            End With
        Finally
            OFDOpen = False
        End Try

        'return value
        Return E
    End Function

    Private Function LoadWorldFile(ByVal FileName As String) As Roton.Environment
        Dim E As Roton.Environment = Nothing

        ' A missing file or a folder fails to load, and gives Nothing.
        If Not My.Computer.FileSystem.FileExists(FileName) Then Return E

        'set up cache for this environment
        Dim NewCache As New Roton.FileCache
        ' The cache is rooted at the folder that holds the world or the zip.
        NewCache.Path = My.Computer.FileSystem.GetFileInfo(FileName).DirectoryName

        'open stream
        Dim LoadWorldStream As New IO.FileStream(FileName, _
         IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)

        ' A world or zip that throws while it loads still closes its file.
        Try
            'if zip archive, prompt for world name
            If FileName.ToUpper.EndsWith(".ZIP") Then
                ' Only the .zip suffix, in any case, is checked, so an archive with another name
                ' is read as a plain world.
                NewCache.ImportZipArchive(LoadWorldStream)

                Dim AvailableWorlds As String()
                AvailableWorlds = LoadWorldGetWorlds(NewCache.FileList)

                Dim State As Boolean
                ' With no matches, or a cancelled picker, FileName becomes empty, nothing loads
                ' and Nothing is returned; a single match opens without any prompt.
                If AvailableWorlds.Length > 1 Then
                    'multiple worlds, prompt
                    State = (MultiWorld.ShowDialog(AvailableWorlds) _
                     = Windows.Forms.DialogResult.OK)

                    'set file name or cancel
                    If State Then
                        ' SelectedIndex counts into AvailableWorlds in its sorted order.
                        FileName = AvailableWorlds(MultiWorld.SelectedIndex)
                    Else
                        FileName = ""
                    End If
                ElseIf AvailableWorlds.Length = 1 Then

                    'single world, select it
                    FileName = AvailableWorlds(0)
                Else
                    FileName = ""
                End If

                'open world
                If FileName <> "" Then
                    ' The upper-cased name from LoadWorldGetWorlds is the key looked up in the
                    ' cache.
                    E = Roton.File.Load(NewCache.LoadFileStream(FileName))
                End If
            Else

                'regular file, load normally
                E = Roton.File.Load(LoadWorldStream)
            End If

            'attach cache
            If Not (E Is Nothing) Then
                ' The cache is attached only to a world that loaded, so it stays with that
                ' environment for later file lookups.
                E.Cache = NewCache
            End If
        Finally
            LoadWorldStream.Dispose()
        End Try

        'return world
        Return E
    End Function

    ''' <summary>
    ''' Routes the environment's LoadGame, LoadWorld, SaveGame and SaveWorld events to this form's
    ''' dialogs, then shows a GameForm as a child window with the font found beside FileName, and
    ''' returns that window.
    ''' </summary>
    Private Function StartGame(ByVal Env As Roton.Environment, ByVal FileName As String) As Form

        'hook up handlers
        AddHandler Env.LoadGame, AddressOf LoadGameHandler
        AddHandler Env.LoadWorld, AddressOf LoadWorldHandler
        AddHandler Env.SaveGame, AddressOf SaveGameHandler
        AddHandler Env.SaveWorld, AddressOf SaveWorldHandler

        'load this character set
        Dim GF As Form = New GameForm(Env, GetFont(FileName))
        ' MdiParent must be set before Show so the window opens inside this form and raises
        ' MdiChildActivate, which updates ActiveEnvironment.
        GF.MdiParent = Me
        ' Mono raises no MdiChildActivate when the last window closes, so closing one sets the
        ' active environment too.
        AddHandler GF.FormClosed, AddressOf MainForm_MdiChildActivate
        GF.Show()

        'if first game, make maximized
        If MdiChildren.Length = 1 Then
            ' A count of 1 after Show means no other game window was open.
            GF.WindowState = FormWindowState.Maximized
        End If

        Return GF

    End Function

    Private Function StartEditor(ByVal Env As Roton.Environment, ByVal FileName As String) As Form

        Return Nothing
    End Function

    Private Sub mnuFileEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileEdit.Click
        Dim Env As Roton.Environment = LoadWorld(1)
        If Not Env Is Nothing Then
        End If
    End Sub

    Private Sub mnuFileNewZZT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileNewZZT.Click
    End Sub

    Private Sub mnuFileNewSuperZZT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileNewSuperZZT.Click
    End Sub

    Private Sub mnuArrangeTileH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArrangeH.Click
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub mnuArrangeTileV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArrangeV.Click
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub mnuArrangeCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArrangeCascade.Click
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub mnuFileRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileRestore.Click

        Dim Env As Roton.Environment = LoadWorld(3)
        If Not (Env Is Nothing) Then
            StartGame(Env, OFDWorld.FileName)
        End If

    End Sub

    ''' <summary>
    ''' Alt+Enter switches this form between maximized and normal, Ctrl+Tab goes to the base class
    ''' as a plain Tab, and F12 shows or hides the menu bar. Returning True marks the key as
    ''' handled, so the active game window never receives it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Select Case keyData
            Case Keys.Alt Or Keys.Enter
                If Me.WindowState = FormWindowState.Maximized Then
                    Me.WindowState = FormWindowState.Normal
                Else
                    Me.WindowState = FormWindowState.Maximized
                End If
                Return True
            Case Keys.Control Or Keys.Tab
                Return MyBase.ProcessCmdKey(msg, Keys.Tab)
            Case Keys.F12
                MenuStrip1.Visible = Not MenuStrip1.Visible
                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

    End Function

    ''' <summary>
    ''' Raised by a running environment; going through FileSave gives it the same dialog guard and
    ''' pause as the Save menu.
    ''' </summary>
    Public Sub SaveGameHandler(ByVal E As Roton.Environment)
        FileSave(E)
    End Sub

    Public Sub SaveWorldHandler(ByVal E As Roton.Environment)
        FileSave(E)
    End Sub

    ''' <summary>
    ''' The newly loaded environment is passed to ApplyEnvironment on the game that asked for it, so
    ''' no new window opens; a cancelled or failed load leaves that game unchanged.
    ''' </summary>
    Public Sub LoadGameHandler(ByVal E As Roton.Environment)
        Dim Env As Roton.Environment = LoadWorld(3)
        If Not (Env Is Nothing) Then
            E.ApplyEnvironment(Env)
        End If
    End Sub

    Public Sub LoadWorldHandler(ByVal E As Roton.Environment)
        Dim Env As Roton.Environment = LoadWorld(1)
        If Not (Env Is Nothing) Then
            E.ApplyEnvironment(Env)
        End If
    End Sub

    ''' <summary>
    ''' Runs on Shown so this form is visible before any child opens. Arguments that fail to load
    ''' are dropped, and WorldFiles is kept in step with Worlds so each game gets the font that sits
    ''' beside its own file.
    ''' </summary>
    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        'if any command line args are specified, try to open them
        Dim Args As ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        Dim Worlds As New List(Of Roton.Environment)
        Dim WorldFiles As New List(Of String)

        'create list of starting worlds, keeping track of working files
        For A As Integer = 0 To Args.Count - 1
            Dim Env As Roton.Environment = LoadWorldFile(Args(A))
            If Not (Env Is Nothing) Then
                Worlds.Add(Env)
                WorldFiles.Add(Args(A))
            End If
        Next

        'start every game
        For Index As Integer = 0 To Worlds.Count - 1
            StartGame(Worlds(Index), WorldFiles(Index)).Show()
        Next

    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click

        Dim Message As String = Application.ProductName _
         + " is a ZZT/SuperZZT simulator." + vbCrLf + vbCrLf + "Code by Example Author. (author@mail.example)" _
         + vbCrLf + "For more information, check out http://www.zzt.org"

        MsgBox(Message, MsgBoxStyle.Information, "About " + Application.ProductName)

    End Sub

    Private Sub mnuHelpZ2Forum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpZ2Forum.Click
        ' Process.Start with a web address opens it in the system's default browser.
        System.Diagnostics.Process.Start(Z2ThreadSite)
    End Sub

    Private Sub mnuHelpWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpWebsite.Click
        System.Diagnostics.Process.Start(Z2WebSite)
    End Sub
End Class
