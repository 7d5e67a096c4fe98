Imports FreeMp3M4aWmaConverter

''' <summary>
''' Listing files and editing their tags in the main window and the tag editor, as the program joins
''' them (tagfrm works on My.Forms.mainfrm).
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Shows the program's main window with a.mp3, b.mp3 and c.m4a listed, runs the test and closes
    ''' the window, all on the test's own thread.
    ''' </summary>
    Private Shared Sub WithWindow(ByVal test As Action(Of mainfrm))
        IniFile.SettingsFile = Path.Combine(TestMedia.Folder(), Guid.NewGuid().ToString("N") & ".ini")
        Dim window As mainfrm = FreeMp3M4aWmaConverter.My.MyProject.Forms.mainfrm
        window.Show()
        Try
            window.AddFiles({TestMedia.Sample("a.mp3"), TestMedia.Sample("b.mp3"), TestMedia.Sample("c.m4a")})
            test(window)
        Finally
            window.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Clicks Edit tag; answer gets the tag editor once it shows. False when no editor opened.
    ''' </summary>
    Private Shared Function EditTag(ByVal window As mainfrm, ByVal answer As Action(Of tagfrm)) As Boolean
        Dim opened As Boolean = False
        Using watcher As New Timer
            watcher.Interval = 100
            AddHandler watcher.Tick,
                Sub()
                    Dim editor As tagfrm = Application.OpenForms.OfType(Of tagfrm)().FirstOrDefault(Function(form) form.Visible)
                    If editor Is Nothing Then Return
                    watcher.Stop()
                    opened = True
                    answer(editor)
                End Sub
            watcher.Start()
            window.EditTagButton.PerformClick()
            Application.DoEvents()
        End Using
        Return opened
    End Function

    Private Shared Sub Fill(ByVal editor As tagfrm, ByVal title As String, ByVal track As String)
        editor.artistText.Text = "Band"
        editor.albumText.Text = "Best Of"
        editor.titleText.Text = title
        editor.genreText.SelectedItem = "Rock"
        editor.TrackText.Text = track
        editor.yearText.Text = "1999"
        editor.commentText.Text = "Live"
    End Sub

    <Fact>
    Public Sub AddListsEachFileWithItsPathTitleColumnAndTags()
        WithWindow(
            Sub(window)
                Assert.Equal(3, window.mergeList.Items.Count)
                Assert.Equal("b.mp3", window.mergeList.Items(1).Text)
                Assert.Equal(TestMedia.Sample("b.mp3"), window.mergeList.Items(1).ToolTipText)
                Assert.Equal(3, window.mergeList.Items(1).SubItems.Count)
                Assert.Equal(4, window.myTags.Length)
                Assert.Equal(4, window.myPicTags.Length)
                Assert.Equal(3, window.myTags.Skip(1).Distinct().Count())
            End Sub)
    End Sub

    ''' <summary>
    ''' The list is longer than the view and scrolled down: OK tags the chosen row and no other.
    ''' </summary>
    <Fact>
    Public Sub OkWritesTheChosenRowsTagAndItsTitleColumn()
        WithWindow(
            Sub(window)
                window.AddFiles(Enumerable.Repeat(TestMedia.Sample("d.wav"), 30).ToArray())
                window.TitleCheckBox.Checked = True
                window.mergeList.EnsureVisible(window.mergeList.Items.Count - 1)
                Dim row As Integer = window.mergeList.TopItem.Index + 1
                Assert.True(row > 1)
                window.mergeList.Items(row).Selected = True
                Assert.True(EditTag(window, Sub(editor)
                                                Fill(editor, "New Title", "4")
                                                editor.Button1.PerformClick()
                                            End Sub))
                Dim tags As tagInfoMemory = window.myTags(row + 1)
                Assert.Equal({"Band", "Best Of", "New Title", "Rock", "4", "1999", "Live"}, {tags.myArtist, tags.myAlbum, tags.myTrackTile, tags.myTrackGenre, tags.myTrackPosition, tags.myTrackYear, tags.myComment})
                Assert.Equal("New Title", window.mergeList.Items(row).SubItems(2).Text)
                Assert.Equal(1, window.myTags.Skip(1).Count(Function(entry) entry.isTagged))
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelAndEditWithoutARowChangeNothing()
        WithWindow(
            Sub(window)
                window.TitleCheckBox.Checked = True
                Assert.False(EditTag(window, Sub(editor) editor.Button2.PerformClick()))
                window.mergeList.Items(0).Selected = True
                Assert.True(EditTag(window, Sub(editor)
                                                Fill(editor, "Ignored", "9")
                                                editor.Button2.PerformClick()
                                            End Sub))
                Assert.Equal("", window.myTags(1).myTrackTile)
                Assert.False(window.myTags(1).isTagged)
                Assert.Equal("", window.mergeList.Items(0).SubItems(2).Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' OK to All: every row gets the common fields; the rows not yet custom read their own title
    ''' and track number from their files (b.mp3: Second Song, 7; c.m4a has none).
    ''' </summary>
    <Fact>
    Public Sub OkToAllGivesCommonFieldsAndEachFileItsOwnTitleAndTrack()
        WithWindow(
            Sub(window)
                window.mergeList.Items(0).Selected = True
                Assert.True(EditTag(window, Sub(editor)
                                                Fill(editor, "Opening", "1")
                                                editor.Button3.PerformClick()
                                            End Sub))
                Dim titles = window.myTags.Skip(1).Select(Function(tags) tags.myTrackTile & "/" & tags.myTrackPosition)
                Assert.Equal({"Opening/1", "Second Song/7", "/"}, titles)
                Assert.All(window.myTags.Skip(1), Sub(tags) Assert.Equal("Band|Best Of|Rock|1999|Live", String.Join("|", tags.myArtist, tags.myAlbum, tags.myTrackGenre, tags.myTrackYear, tags.myComment)))
            End Sub)
    End Sub

End Class
