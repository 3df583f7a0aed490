Imports Minodex.Roton

''' <summary>
''' The windows, on the display that the README's test command gives them.
''' </summary>
Public Class FormTests

    'MainForm as the window system drives it: a drop raises its DragDrop event, and a key goes to its
    'shortcuts. It is started with no worlds: Shown would open the test host's own arguments.
    Private Class DropTarget
        Inherits MainForm

        ''' <summary>
        ''' Shown is emptied so the window opens with no worlds; everything it shows must come
        ''' through Drop, DropText or Press.
        ''' </summary>
        Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        End Sub

        ''' <summary>
        ''' The data carries the paths as a file drop, with zero key state and zero coordinates,
        ''' which is how the window system delivers files dragged from a file manager.
        ''' </summary>
        Public Sub Drop(ByVal ParamArray Files() As String)
            OnDragDrop(New DragEventArgs(New DataObject(DataFormats.FileDrop, Files), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
        End Sub

        ''' <summary>
        ''' The same drop as Drop, but carrying plain text rather than a file list.
        ''' </summary>
        Public Sub DropText(ByVal Text As String)
            OnDragDrop(New DragEventArgs(New DataObject(DataFormats.Text, Text), 0, 0, 0, DragDropEffects.All, DragDropEffects.All))
        End Sub

        Public Sub Press(ByVal Key As Keys)
            ' The message gets the key code alone, because the And strips the modifiers: for
            ' Control Or O it holds only O. The full value, modifiers included, goes as keyData,
            ' where shortcuts such as Ctrl+O are matched.
            ProcessCmdKey(Message.Create(Handle, &H100, CType(Key And Keys.KeyCode, IntPtr), IntPtr.Zero), Key)
        End Sub
    End Class

    'Answers the next file dialog with Path, as a user who types it and presses Enter.
    Private Shared Sub Answer(ByVal Path As String)
        ' It polls every 100 ms from the UI thread, so it keeps ticking inside the modal loop of a
        ' dialog that Press opens later. That is why Answer must be called before the key press
        ' that raises the dialog.
        Dim Clock As New Timer With {.Interval = 100}
        AddHandler Clock.Tick, Sub()
                                   For Each Dialog As Form In Application.OpenForms
                                       If Dialog.Modal Then
                                           ' The timer is disposed on the first modal form it
                                           ' finds, so each call answers exactly one dialog. Until
                                           ' a modal form appears it keeps polling.
                                           Clock.Dispose()
                                           For Each Box As Control In Dialog.Controls
                                               ' Only the editable combo box, the file name field,
                                               ' takes the path.
                                               If TypeOf Box Is ComboBox AndAlso DirectCast(Box, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then Box.Text = Path
                                           Next
                                           ' Clicking the accept button does what pressing Enter
                                           ' would.
                                           DirectCast(Dialog.AcceptButton, Button).PerformClick()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Clock.Start()
    End Sub

    <Fact>
    Public Sub GameWindowDrawsEachTileInItsColours()
        Dim Env As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        With Env.Boards(0)
            Put(Env, Env.Boards(0), 0, 0, ElementID.Gem, &H1E)
            Put(Env, Env.Boards(0), 1, 0, ElementID.BlueText, 4)
            Put(Env, Env.Boards(0), 2, 0, ElementID.Object, &HC)
            ' The object's P1 of 4 gives it the same character 4 as the other two tiles. Its
            ' colour is taken from the red tile placed under it.
            .Things.Add(NewThing(Env, 2, 0, 4, Nothing))
        End With
        ' A font whose character 4 has only its top left pixel set.
        Dim Font(3583) As Byte
        ' With 14 bytes per character, character 4 starts at offset 56. Bit &H80 of its first byte
        ' is the leftmost pixel of the top row.
        Font(4 * 14) = &H80
        ' Reload sends the world through a save and a load, so the window gets it as it would from
        ' a file.
        Dim Window As New GameForm(Reload(Env), Font)
        Window.Show()
        Dim Started As Date = Now
        ' Messages are pumped for a second so the window is shown and painted before the screen is
        ' copied.
        Do While Now < Started.AddSeconds(1)
            Application.DoEvents()
        Loop
        Dim Shot As New Bitmap(24, 1)
        ' The screen is read rather than the form's own drawing, so the window has to be visible
        ' on top. Tiles are 8 pixels wide, so the 24 pixels cover the top row of the first three
        ' tiles.
        Graphics.FromImage(Shot).CopyFromScreen(Window.PointToScreen(Point.Empty), Point.Empty, Shot.Size)
        Window.Close()

        ' The gem's colour byte, yellow on blue; the text's, white on blue; the object's, red.
        Dim Expected() As Integer = {&HFFFFFF55, &HFF0000AA, &HFFFFFFFF, &HFF0000AA, &HFFFF5555, &HFF000000}
        ' At each tile's x of 0, 8 and 16, the first pixel is character 4's set pixel, the
        ' foreground, and the next pixel is background.
        Dim Seen() As Integer = {Shot.GetPixel(0, 0).ToArgb, Shot.GetPixel(1, 0).ToArgb, Shot.GetPixel(8, 0).ToArgb, _
            Shot.GetPixel(9, 0).ToArgb, Shot.GetPixel(16, 0).ToArgb, Shot.GetPixel(17, 0).ToArgb}
        Assert.Equal(Expected, Seen)
    End Sub

    <Fact>
    Public Sub DroppedWorldsOpenEachInAGameWindow()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Dim Town As Environment = Roton.File.Create(EnvironmentGameType.ZZT), Super As Environment = Roton.File.Create(EnvironmentGameType.SuperZZT)
        Town.World.Name = "TOWN"
        Super.World.Name = "SUPER"
        Using Zip As New IO.Compression.ZipArchive(IO.File.Create(IO.Path.Combine(Folder, "town.zip")), IO.Compression.ZipArchiveMode.Create)
            Zip.CreateEntry("readme.txt")
            Using Entry As IO.Stream = Zip.CreateEntry("town.zzt").Open()
                ' Bytes is called twice here and saves the world each time. The two calls give
                ' equal contents.
                Entry.Write(Bytes(Town), 0, Bytes(Town).Length)
            End Using
        End Using
        IO.File.WriteAllBytes(IO.Path.Combine(Folder, "super.szt"), Bytes(Super))
        IO.File.WriteAllText(IO.Path.Combine(Folder, "notes.txt"), "Not a world.")

        Dim Main As New DropTarget
        Main.Show()
        ' Text, a missing file and a folder open nothing.
        Main.DropText("town.zzt")
        ' Besides the text, this drops the zip, which holds a readme and town.zzt, then a
        ' non-world text file, a missing file, the folder itself and the .szt. Only TOWN and SUPER
        ' may open, and in the order they were dropped.
        Main.Drop(IO.Path.Combine(Folder, "town.zip"), IO.Path.Combine(Folder, "notes.txt"), IO.Path.Combine(Folder, "gone.zzt"), Folder, IO.Path.Combine(Folder, "super.szt"))
        Dim Names As New List(Of String)
        For Each Child As GameForm In Main.MdiChildren
            Names.Add(Child.Text)
        Next
        ' The active child and environment are read before any window closes, so they can be
        ' compared afterwards.
        Dim ActiveWindow As GameForm = Main.ActiveMdiChild
        Dim Active As Environment = Main.ActiveEnvironment
        For Each Child As Form In Main.MdiChildren
            Child.Close()
        Next
        ' Once every child is closed, the save target must be gone.
        Dim Closed As Environment = Main.ActiveEnvironment
        Main.Close()
        Assert.Equal(New String() {"TOWN", "SUPER"}, Names)
        ' Save follows the active window, and goes with the last one.
        Assert.Same(ActiveWindow.Environment, Active)
        Assert.Null(Closed)
    End Sub

    <Fact>
    Public Sub OpenAndSaveAskAgainAfterAFailure()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Dim Town As Environment = Roton.File.Create(EnvironmentGameType.ZZT)
        Town.World.Name = "TOWN"
        IO.File.WriteAllBytes(IO.Path.Combine(Folder, "town.zzt"), Bytes(Town))
        ' A world whose header ends after its type.
        IO.File.WriteAllBytes(IO.Path.Combine(Folder, "cut.zzt"), New Byte() {&HFF, &HFF, 0, 0})

        Dim Main As New DropTarget
        Main.Show()
        Answer(IO.Path.Combine(Folder, "cut.zzt"))
        ' ProcessCmdKey lets the load failure out of Press. The next Ctrl+O must still show a
        ' fresh dialog.
        Assert.Throws(Of IO.EndOfStreamException)(Sub() Main.Press(Keys.Control Or Keys.O))
        Answer(IO.Path.Combine(Folder, "town.zzt"))
        Main.Press(Keys.Control Or Keys.O)
        Dim Opened As String = Main.ActiveEnvironment.World.Name
        ' A folder that takes no files refuses the save.
        Answer("/proc/town.zzt")
        ' ThrowsAny is used because the exception type depends on the platform.
        Assert.ThrowsAny(Of Exception)(Sub() Main.Press(Keys.Control Or Keys.S))
        Answer(IO.Path.Combine(Folder, "saved.zzt"))
        Main.Press(Keys.Control Or Keys.S)
        Main.Close()
        Assert.Equal("TOWN", Opened)
        ' The file is loaded back to check that the save actually wrote the world.
        Assert.Equal("TOWN", Roton.File.Load(IO.File.OpenRead(IO.Path.Combine(Folder, "saved.zzt"))).World.Name)
    End Sub

    <Fact>
    Public Sub FontIsTheFirstUsableOneBesideTheWorld()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        Dim Font(3583) As Byte
        ' The set byte makes this array differ from any all-zero fallback, so the assert below can
        ' tell it apart.
        Font(100) = 7
        ' GetFont is not public, so it is reached by reflection. Main is never shown.
        Dim GetFont As Reflection.MethodInfo = GetType(MainForm).GetMethod("GetFont", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim Main As New MainForm
        Dim World As String = IO.Path.Combine(Folder, "town.zzt")
        Dim VGA() As Byte = GetFont.Invoke(Main, New Object() {World})
        ' With no font file beside the world, a full 3584-byte font is still returned.
        Assert.Equal(3584, VGA.Length)
        ' A .com that is no font is passed over for the .chr.
        IO.File.WriteAllBytes(IO.Path.Combine(Folder, "town.com"), New Byte(99) {})
        IO.File.WriteAllBytes(IO.Path.Combine(Folder, "town.chr"), Font)
        Assert.Equal(Font, GetFont.Invoke(Main, New Object() {World}))
        Main.Close()
    End Sub

End Class
