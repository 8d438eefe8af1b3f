' Lists TGA sprite sheets whose names contain "dragitem" or "gemicons" from the uifiles\default
' subfolder of a chosen root, and lets the user move them between a found list and a process list.
' Selection handlers record the order in which items were selected, so the preview box always
' shows the sheet selected most recently. Processing loads each queued sheet with
' TargaImage.LoadTargaImage, cuts fixed-size cells out of it with Copy and saves each cell as a
' numbered GIF in the output folder.
Imports IconExtract.Paloma
Imports System.Drawing.Imaging

Namespace IconExtract
Public Class Form1
    ''' <summary>
    ''' Palette of the last image handled by CreateTransparentImage1; at the end it is replaced with
    ''' the new image's palette.
    ''' </summary>
    Private cp As ColorPalette
    ''' <summary>
    ''' Palette index that CreateTransparentImage1 makes fully transparent.
    ''' </summary>
    Private CurrentEntry As Integer

    ''' <summary>
    ''' Joined to the root folder by plain string concatenation rather than Path.Combine, so the
    ''' leading backslash supplies the separator.
    ''' </summary>
    Private Const uiFolder As String = "\uifiles\default"

    Private Sub Sort(ByRef lv As ListView)
        ' The sorter is built for column 0 in ascending order; assigning a new sorter makes the
        ' ListView re-sort straight away.
        Dim lwSort As New ListViewSorter(0, ListViewSorter.EnumSortOrder.Ascending)
        lv.ListViewItemSorter = lwSort
    End Sub

    ''' <summary>
    ''' Builds an 8bpp indexed copy of img: every palette entry is opaque except CurrentEntry, and
    ''' the raw index bytes are copied across. Reading one byte per pixel assumes that img is itself
    ''' 8bpp indexed. The original bitmap is disposed, and because img is ByRef the caller's
    ''' variable ends up pointing at the new bitmap.
    ''' </summary>
    Private Function CreateTransparentImage1(ByRef img As Bitmap) As Bitmap

        Dim newimg As New Bitmap(img.Width, img.Height, PixelFormat.Format8bppIndexed)
        Dim newpal As ColorPalette = newimg.Palette
        Dim c As Color
        Dim bmd As BitmapData
        Dim bmds As BitmapData
        Dim x, y As Integer
        cp = img.Palette
        Dim i As Integer = 0
        'Copy palette, and add "alpha" to them
        For Each c In cp.Entries
            'default to existing palette
            newpal.Entries(i) = Color.FromArgb(255, c)
            ' Assumes the source palette has no more entries than the 256 available in an 8bpp
            ' palette.
            i += 1
        Next
        'Set transparent value(s)
        newpal.Entries(CurrentEntry) = Color.FromArgb(0, cp.Entries(CurrentEntry))
        ' Palette returns a copy, so the edited palette must be assigned back before it takes
        ' effect.
        newimg.Palette = newpal

        bmds = img.LockBits(New Rectangle(0, 0, img.Width, img.Height), ImageLockMode.ReadOnly, img.PixelFormat)
        bmd = newimg.LockBits(New Rectangle(0, 0, newimg.Width, newimg.Height), ImageLockMode.WriteOnly, newimg.PixelFormat)
        For y = 0 To img.Height - 1
            For x = 0 To img.Width - 1
                ' Each pixel is one byte, so its offset is Stride times the row plus the column;
                ' Stride includes row padding. For example, with a stride of 12, pixel x=3, y=2 is
                ' at offset 27.
                Runtime.InteropServices.Marshal.WriteByte(bmd.Scan0, bmd.Stride * y + x, Runtime.InteropServices.Marshal.ReadByte(bmds.Scan0, bmds.Stride * y + x))
            Next
        Next
        img.UnlockBits(bmds)
        newimg.UnlockBits(bmd)

        ' The source is disposed only after both UnlockBits calls; disposing it earlier would
        ' invalidate its locked data.
        img.Dispose()
        img = newimg
        cp = img.Palette
        Return img
    End Function

    ''' <summary>
    ''' Draws the section of srcBitmap at 0,0 on a new bitmap of the section's size. Areas of the
    ''' section that fall outside the source stay transparent. The caller owns the returned bitmap.
    ''' </summary>
    Public Shared Function Copy(ByVal srcBitmap As Bitmap, ByVal section As Rectangle) As Bitmap

        ' Create the new bitmap and associated graphics object
        Dim bmp As New Bitmap(section.Width, section.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)

        ' Draw the specified section of the source bitmap to the new one
        g.DrawImage(srcBitmap, 0, 0, section, GraphicsUnit.Pixel)

        ' Clean up
        g.Dispose()

        ' Return the bitmap
        Return bmp

    End Function

    Private Sub LoadTGAButton_Click(sender As Object, e As EventArgs) Handles LoadTGAButton.Click
        ' The files are read from the uifiles\default subfolder of the root, so that is the folder
        ' checked.
        If System.IO.Directory.Exists(LoadFromBox.Text + uiFolder) Then
            ' The found list is rebuilt only when the folder exists; otherwise it is left as it
            ' was.
            FoundList.Items.Clear()
            Dim tgalist As New System.IO.DirectoryInfo(LoadFromBox.Text + uiFolder)
            For Each tgafile In tgalist.GetFiles("*.tga")
                ' Removes the four characters of ".tga", so "dragitem3.tga" becomes "dragitem3".
                Dim filename As String = Mid(tgafile.Name, 1, Len(tgafile.Name) - 4)
                ' Only these two sheet kinds have a slicing layout in ProcessButton_Click.
                If filename.Contains("dragitem") Or filename.Contains("gemicons") Then FoundList.Items.Add(filename)
            Next
        End If

        Sort(FoundList)
    End Sub

    Private Sub AddSelectedButton_Click(sender As Object, e As EventArgs) Handles AddSelectedButton.Click
        ' Walks backwards because each Remove shrinks SelectedItems; going forwards would skip
        ' items.
        For i = FoundList.SelectedItems.Count - 1 To 0 Step -1
            With FoundList.SelectedItems(i)
                ' Only the text moves across, as a new item. Inserting at 0 is fine because the
                ' list is re-sorted afterwards.
                ProcessList.Items.Insert(0, .Text)
                FoundList.Items.Remove(FoundList.SelectedItems(i))
            End With
        Next
        Sort(ProcessList)
    End Sub

    Private Sub RemoveSelectedButton_Click(sender As Object, e As EventArgs) Handles RemoveSelectedButton.Click
        For i = ProcessList.SelectedItems.Count - 1 To 0 Step -1
            With ProcessList.SelectedItems(i)
                FoundList.Items.Insert(0, .Text)
                ProcessList.Items.Remove(ProcessList.SelectedItems(i))
            End With
        Next
        Sort(FoundList)
    End Sub

    Private Sub AddAllButton_Click(sender As Object, e As EventArgs) Handles AddAllButton.Click
        For i = FoundList.Items.Count - 1 To 0 Step -1
            With FoundList.Items(i)
                ProcessList.Items.Insert(0, .Text)
                FoundList.Items.Remove(FoundList.Items(i))
            End With
        Next
        Sort(ProcessList)
    End Sub

    Private Sub RemoveAllButton_Click(sender As Object, e As EventArgs) Handles RemoveAllButton.Click
        For i = ProcessList.Items.Count - 1 To 0 Step -1
            With ProcessList.Items(i)
                FoundList.Items.Insert(0, .Text)
                ProcessList.Items.Remove(ProcessList.Items(i))
            End With
        Next
        Sort(FoundList)
    End Sub

    Private Sub BrowseTGAFolderButton_Click(sender As Object, e As EventArgs) Handles BrowseTGAFolderButton.Click
        With FolderBrowserDialog1
            .Description = "Browse for folder containing TGA files"
            ' One dialog is shared by both browse buttons, so the description is set again each
            ' time.
            If .ShowDialog = Windows.Forms.DialogResult.OK Then LoadFromBox.Text = .SelectedPath
        End With
    End Sub

    Private Sub BrowseIconButton_Click(sender As Object, e As EventArgs) Handles BrowseIconButton.Click
        With FolderBrowserDialog1
            .Description = "Browse for folder to store icon files"
            If .ShowDialog = Windows.Forms.DialogResult.OK Then SaveToBox.Text = .SelectedPath
        End With
    End Sub



    ''' <summary>
    ''' Selected FoundList items in the order they were selected, so the last node is the newest
    ''' selection. ItemSelectionChanged appends to it and SelectedIndexChanged prunes it.
    ''' </summary>
    Private _FoundListSelected As New LinkedList(Of ListViewItem)
    Private Sub FoundList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FoundList.SelectedIndexChanged
        Dim lstview As ListView = TryCast(sender, ListView)
        If lstview IsNot Nothing Then
            ' With nothing selected the history is cleared and the method returns early, so the
            ' preview keeps its last image.
            If lstview.SelectedItems.Count = 0 Then
                _FoundListSelected.Clear()
                Exit Sub
            Else
                ' Relies on the newest item having already been appended by ItemSelectionChanged.
                ' If that item is still selected, older nodes that are no longer selected are
                ' dropped; the loop stops at Last, which is known to be selected.
                If lstview.SelectedItems.Contains(_FoundListSelected.Last.Value) Then
                    'If the last one added is still in the list, walk the linked list and remove unselected items
                    Dim ll As LinkedListNode(Of ListViewItem) = _FoundListSelected.First
                    While ll IsNot _FoundListSelected.Last
                        If Not lstview.SelectedItems.Contains(ll.Value) Then
                            Dim nextNode As LinkedListNode(Of ListViewItem) = ll.Next
                            _FoundListSelected.Remove(ll)
                            ll = nextNode
                        Else
                            ll = ll.Next
                        End If
                    End While
                Else
                    'The last item added has been deselected, remove it.
                    _FoundListSelected.Remove(_FoundListSelected.Last)
                End If
            End If

        End If
        ' The preview shows the most recently selected sheet. The sheet it replaces is disposed.
        Dim previous As Image = picsource.Image
        ' The path is built in the same way as in ProcessButton_Click.
        picsource.Image = TargaImage.LoadTargaImage(LoadFromBox.Text & uiFolder & "\" & _FoundListSelected.Last.Value.Text & ".tga")
        If previous IsNot Nothing Then previous.Dispose()

    End Sub

    Private Sub FoundList_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles FoundList.ItemSelectionChanged
        If e.IsSelected Then _FoundListSelected.AddLast(e.Item)
    End Sub


    ''' <summary>
    ''' Same selection-order tracking as _FoundListSelected, but for ProcessList; both lists drive
    ''' the same preview box.
    ''' </summary>
    Private _ProcessListSelected As New LinkedList(Of ListViewItem)
    Private Sub ProcessList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ProcessList.SelectedIndexChanged
        Dim lstview As ListView = TryCast(sender, ListView)
        If lstview IsNot Nothing Then
            If lstview.SelectedItems.Count = 0 Then
                _ProcessListSelected.Clear()
                Exit Sub
            Else
                If lstview.SelectedItems.Contains(_ProcessListSelected.Last.Value) Then
                    'If the last one added is still in the list, walk the linked list and remove unselected items
                    Dim ll As LinkedListNode(Of ListViewItem) = _ProcessListSelected.First
                    While ll IsNot _ProcessListSelected.Last
                        If Not lstview.SelectedItems.Contains(ll.Value) Then
                            Dim nextNode As LinkedListNode(Of ListViewItem) = ll.Next
                            _ProcessListSelected.Remove(ll)
                            ll = nextNode
                        Else
                            ll = ll.Next
                        End If
                    End While
                Else
                    'The last item added has been deselected, remove it.
                    _ProcessListSelected.Remove(_ProcessListSelected.Last)
                End If
            End If

        End If
        Dim previous As Image = picsource.Image
        picsource.Image = TargaImage.LoadTargaImage(LoadFromBox.Text & uiFolder & "\" & _ProcessListSelected.Last.Value.Text & ".tga")
        If previous IsNot Nothing Then previous.Dispose()

    End Sub

    Private Sub ProcessList_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles ProcessList.ItemSelectionChanged
        If e.IsSelected Then _ProcessListSelected.AddLast(e.Item)
    End Sub

    Private Sub ProcessButton_Click(sender As Object, e As EventArgs) Handles ProcessButton.Click
        Dim img As Bitmap
        Dim img2, img3 As Bitmap
        Dim g As Graphics
        Dim _Start As Integer

        ' An empty queue would produce no output at all, so the user is told instead.
        If ProcessList.Items.Count = 0 Then
            MsgBox("Nothing to process!", MsgBoxStyle.OkOnly, "Empty list")
            Exit Sub
        End If
        For Each lvitem As ListViewItem In ProcessList.Items
            img = TargaImage.LoadTargaImage(LoadFromBox.Text & uiFolder & "\" & lvitem.Text & ".tga")
            ' The preview's previous image is disposed before it is replaced. The sheet stays in
            ' use as the preview until the next item replaces it.
            If picsource.Image IsNot Nothing Then picsource.Image.Dispose()
            picsource.Image = img
            If lvitem.Text.Contains("dragitem") Then
                ' Takes the text from character 9 onwards, just after the eight-letter prefix, so
                ' "dragitem3" gives 3. CInt throws if the rest of the name is not a number.
                _Start = CInt(Mid(lvitem.Text, 9))
                ' Each drag sheet holds 36 items, numbered from 500. Sheet 1 gives 500 to 535;
                ' sheet 3 gives 572 to 607.
                _Start = 500 + ((_Start - 1) * 36)
                ' A 6 by 6 grid of 40 pixel cells read column by column: r runs down a column and
                ' then moves right. For example, r=8 gives left 40, top 40.
                For r = 1 To 36
                    Dim left As Integer = 0, top As Integer = 0
                    Select Case r
                        Case 1 To 6
                            left = 0
                            top = (r - 1) * 40
                        Case 7 To 12
                            left = 40
                            top = (r - 6 - 1) * 40
                        Case 13 To 18
                            left = 80
                            top = (r - 12 - 1) * 40
                        Case 19 To 24
                            left = 120
                            top = (r - 18 - 1) * 40
                        Case 25 To 30
                            left = 160
                            top = (r - 24 - 1) * 40
                        Case 31 To 36
                            left = 200
                            top = (r - 30 - 1) * 40
                    End Select
                    img2 = Copy(img, New Rectangle(left, top, 40, 40))
                    If mypic.Image IsNot Nothing Then mypic.Image.Dispose()
                    mypic.Image = img2
                    ' The colour at pixel 1,1 is taken as the background, and every pixel of that
                    ' colour becomes transparent.
                    img2.MakeTransparent(img2.GetPixel(1, 1))
                    ' Lets the preview repaint and the window respond during the long loop.
                    Application.DoEvents()
                    ' Saves as item_<number>.gif in the output folder; a duplicate number
                    ' overwrites the earlier file.
                    img2.Save(System.IO.Path.Combine(SaveToBox.Text, "item_" & _Start.ToString & ".gif"), Imaging.ImageFormat.Gif)
                    _Start += 1
                Next
            ElseIf lvitem.Text.Contains("gemicons") Then
                _Start = CInt(Mid(lvitem.Text, 9))
                ' Each gem sheet holds 100 icons. Sheet 1 gives 0 to 99 and sheet 2 gives 100 to
                ' 199.
                _Start = (_Start - 1) * 100
                ' A 10 by 10 grid of 24 pixel cells read row by row. For example, x=23 gives left
                ' 48, top 48.
                For x = 1 To 100
                    Dim left As Integer = 0, top As Integer = 0
                    Select Case x
                        Case 1 To 10
                            left = (x - 1) * 24
                            top = 0
                        Case 11 To 20
                            left = (x - 10 - 1) * 24
                            top = 24
                        Case 21 To 30
                            left = (x - 20 - 1) * 24
                            top = 48
                        Case 31 To 40
                            left = (x - 30 - 1) * 24
                            top = 72
                        Case 41 To 50
                            left = (x - 40 - 1) * 24
                            top = 96
                        Case 51 To 60
                            left = (x - 50 - 1) * 24
                            top = 120
                        Case 61 To 70
                            left = (x - 60 - 1) * 24
                            top = 144
                        Case 71 To 80
                            left = (x - 70 - 1) * 24
                            top = 168
                        Case 81 To 90
                            left = (x - 80 - 1) * 24
                            top = 192
                        Case 91 To 100
                            left = (x - 90 - 1) * 24
                            top = 216
                    End Select
                    img2 = Copy(img, New Rectangle(left, top, 24, 24))
                    ' The 24 pixel icon is scaled up to 40 by 40, the same size as the drag items.
                    ' No colour keying is done here, so any transparency comes from the sheet's
                    ' own alpha.
                    img3 = New Bitmap(40, 40)
                    g = Graphics.FromImage(img3)
                    g.DrawImage(img2, 0, 0, 40, 40)
                    g.Dispose()
                    img2.Dispose()
                    If mypic.Image IsNot Nothing Then mypic.Image.Dispose()
                    mypic.Image = img3
                    Application.DoEvents()
                    ' Gem icons are saved with only the number as the file name, without a prefix.
                    img3.Save(System.IO.Path.Combine(SaveToBox.Text, _Start.ToString & ".gif"), Imaging.ImageFormat.Gif)
                    _Start += 1
                Next
            End If
        Next
    End Sub

End Class
End Namespace
