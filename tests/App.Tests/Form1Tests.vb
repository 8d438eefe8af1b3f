Namespace IconExtract
''' <summary>
''' Drives Form1 as the program shows it, on TGA sheets written into a new root folder.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named by a fresh GUID, and
    ''' Dispose deletes it with everything written there.
    ''' </summary>
    Private ReadOnly _Root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly _Form As New Form1()

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_Root, "uifiles", "default"))
        ' Drag item cells are 40x40 on magenta, each with a 20x20 square of its own colour.
        Dim dragitem As Func(Of Integer, Integer, Color) = Function(x, y) If(x Mod 40 >= 10 AndAlso x Mod 40 < 30 AndAlso y Mod 40 >= 10 AndAlso y Mod 40 < 30, Color.FromArgb((x \ 40) * 40, (y \ 40) * 40, 96), Color.Magenta)
        ' Gem sheets use 24x24 cells, each coloured by its cell column and row, so the pixel at
        ' (30, 5) lies in column 1, row 0 and is (24, 0, 48).
        WriteSheet("gemicons1", Function(x, y) Color.FromArgb((x \ 24) * 24, (y \ 24) * 24, 48))
        WriteSheet("dragitem2", dragitem)
        WriteSheet("dragitem1", dragitem)
        ' spells01 sits in the same folder, but the listing tests expect only the dragitem and
        ' gemicons sheets, so it must stay out of FoundList.
        WriteSheet("spells01", dragitem)
        ' The form is shown before any click, since Button.PerformClick does nothing while the
        ' button cannot be selected.
        _Form.Show()
        Find(Of TextBox)("LoadFromBox").Text = _Root
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Form.Dispose()
        Directory.Delete(_Root, True)
    End Sub

    ''' <summary>
    ''' Writes a 240x240 uncompressed 32-bit TGA with its origin at the bottom left, so the last
    ''' row comes first.
    ''' </summary>
    Private Sub WriteSheet(name As String, pick As Func(Of Integer, Integer, Color))
        Using w As New BinaryWriter(File.Create(Path.Combine(_Root, "uifiles", "default", name & ".tga")))
            ' Header: no ID field, no colour map, image type 2 (uncompressed true colour) and a
            ' zero origin.
            w.Write(New Byte() {0, 0, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0})
            ' BinaryWriter writes both shorts little-endian, as TGA expects for width and height.
            w.Write(CShort(240))
            w.Write(CShort(240))
            ' 32 bits per pixel; the descriptor 8 gives 8 alpha bits and leaves the top-left
            ' origin bit clear, so rows run from the bottom.
            w.Write(New Byte() {32, 8})
            For y = 239 To 0 Step -1
                For x = 0 To 239
                    ' ToArgb written little-endian yields the bytes blue, green, red, alpha, which
                    ' is TGA's pixel order.
                    w.Write(pick(x, y).ToArgb())
                Next
            Next
        End Using
    End Sub

    Private Function Find(Of T As Control)(name As String) As T
        ' Controls(name) searches only the form's direct children by Name.
        Return CType(_Form.Controls(name), T)
    End Function

    Private Sub Click(name As String)
        Find(Of Button)(name).PerformClick()
    End Sub

    Private Function Names(list As String) As String()
        Return Find(Of ListView)(list).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    Private Sub SelectOnly(list As String, ParamArray texts As String())
        For Each item As ListViewItem In Find(Of ListView)(list).Items
            ' Every item is set, so earlier selections are cleared as the new ones are made.
            item.Selected = texts.Contains(item.Text)
        Next
    End Sub

    <Fact>
    Public Sub StartOpensTheWindow()
        ' Runs the built assembly as a separate mono process.
        Dim started As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """") With {.UseShellExecute = False})
        Try
            ' WaitForExit returns False if the process is still running after 5 seconds, which
            ' counts as the window staying open.
            Assert.False(started.WaitForExit(5000))
        Finally
            If Not started.HasExited Then started.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub LoadListsDragitemAndGemiconsSheetsSorted()
        ' A root without uifiles\default lists nothing.
        Find(Of TextBox)("LoadFromBox").Text = Path.Combine(_Root, "uifiles")
        Click("LoadTGAButton")
        Assert.Empty(Names("FoundList"))

        Find(Of TextBox)("LoadFromBox").Text = _Root
        Click("LoadTGAButton")

        ' Names come back in ordinal order, whatever order the files were written in.
        Assert.Equal({"dragitem1", "dragitem2", "gemicons1"}, Names("FoundList"))
    End Sub

    <Fact>
    Public Sub MoveButtonsKeepBothListsSorted()
        Click("LoadTGAButton")

        SelectOnly("FoundList", "dragitem1", "gemicons1")
        Click("AddSelectedButton")
        SelectOnly("FoundList", "dragitem2")
        Click("AddSelectedButton")
        Assert.Empty(Names("FoundList"))
        Assert.Equal({"dragitem1", "dragitem2", "gemicons1"}, Names("ProcessList"))

        SelectOnly("ProcessList", "dragitem2")
        Click("RemoveSelectedButton")
        ' RemoveAll runs after a partial remove, so both paths must return their items to
        ' FoundList in sorted order.
        Click("RemoveAllButton")
        Assert.Equal({"dragitem1", "dragitem2", "gemicons1"}, Names("FoundList"))
        Assert.Empty(Names("ProcessList"))

        Click("AddAllButton")
        Assert.Equal({"dragitem1", "dragitem2", "gemicons1"}, Names("ProcessList"))
    End Sub

    <Fact>
    Public Sub SelectingANameShowsItsSheet()
        Click("LoadTGAButton")
        Dim preview As PictureBox = Find(Of PictureBox)("picsource")

        SelectOnly("FoundList", "gemicons1")
        Assert.Equal(Color.FromArgb(24, 0, 48), CType(preview.Image, Bitmap).GetPixel(30, 5))

        SelectOnly("FoundList", "dragitem1")
        Click("AddSelectedButton")
        SelectOnly("ProcessList", "dragitem1")
        ' Pixel (0, 0) is in the magenta border of the first drag cell.
        Assert.Equal(Color.Magenta.ToArgb(), CType(preview.Image, Bitmap).GetPixel(0, 0).ToArgb())
    End Sub

    <Fact>
    Public Sub ProcessWritesNumberedIconsIntoTheOutputFolder()
        Dim output As String = Path.Combine(_Root, "out")
        Directory.CreateDirectory(output)
        Find(Of TextBox)("SaveToBox").Text = output
        Click("LoadTGAButton")
        SelectOnly("FoundList", "dragitem1", "gemicons1")
        Click("AddSelectedButton")

        Click("ProcessButton")

        ' A 240x240 sheet gives 6x6 = 36 drag cells of 40 pixels, numbered from 500, and 10x10 =
        ' 100 gem cells of 24 pixels, numbered from 0.
        Dim expected = Enumerable.Range(500, 36).Select(Function(n) "item_" & n & ".gif").Concat(Enumerable.Range(0, 100).Select(Function(n) n & ".gif"))
        Assert.Equal(expected.OrderBy(Function(n) n), Directory.GetFiles(output).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        ' Cells go column by column, so item_501 is the cell below the first one.
        Using icon As New Bitmap(Path.Combine(output, "item_501.gif"))
            ' Column 0, row 1 gives (0, 40, 96); (20, 20) falls inside that cell's coloured
            ' square.
            Assert.Equal(Color.FromArgb(0, 40, 96), icon.GetPixel(20, 20))
            Assert.NotEqual(Color.Magenta.ToArgb(), icon.GetPixel(1, 1).ToArgb())
        End Using
        ' Gems go row by row, so 1 is the second cell of the top row, scaled up.
        Using icon As New Bitmap(Path.Combine(output, "1.gif"))
            ' Gem cells are 24x24 on the sheet, so this size shows they were scaled to 40x40.
            Assert.Equal(New Size(40, 40), icon.Size)
            Assert.Equal(Color.FromArgb(24, 0, 48), icon.GetPixel(20, 20))
        End Using
    End Sub

End Class
End Namespace
