''' <summary>
''' A dialog that edits the tags of one track and stores them in mainfrm's myTags and myPicTags
''' arrays. indexTag is the zero-based row of mainfrm.mergeList, and the arrays are read one slot
''' higher, so slot 0 is never written here. Button1 saves the fields to the chosen track only.
''' Button3 saves them too, then copies the album, artist, genre, year and comment to every track.
''' Button2 closes without saving. The caller must set indexTag before a save button is clicked.
''' </summary>
Public Class tagfrm
    ''' <summary>
    ''' Row in mainfrm.mergeList; a value with no matching array slot makes the saves throw.
    ''' </summary>
    Public indexTag As Integer
    ''' <summary>
    ''' These texts replace the designer texts before first display.
    ''' </summary>
    Private Sub tagfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = ResourceText.TAGfrm_Label1_Text
        Label2.Text = ResourceText.TAGfrm_Label2_Text
        Label3.Text = ResourceText.TAGfrm_Label3_Text
        Label4.Text = ResourceText.TAGfrm_Label4_Text
        Label5.Text = ResourceText.TAGfrm_Label5_Text
        Label6.Text = ResourceText.TAGfrm_Label6_Text
        Label7.Text = ResourceText.TAGfrm_Label7_Text
        Button2.Text = ResourceText.TAGfrm_Button2_Text
        Button3.Text = ResourceText.TAGfrm_Button3_Text
        Button1.Text = ResourceText.TAGfrm_Button1_Text
        Me.Text = ResourceText.TAGfrm_Text
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The entry written is myTags(indexTag + 1), the chosen row's own.
        My.Forms.mainfrm.myTags(indexTag + 1).isCustom = True
        My.Forms.mainfrm.myTags(indexTag + 1).myAlbum = Trim(albumText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myArtist = Trim(artistText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackTile = Trim(titleText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackGenre = genreText.Text.ToString()
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackPosition = Trim(TrackText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackYear = Trim(yearText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myComment = Trim(commentText.Text)
        ' The picture is taken from mainfrm's imageTaggin, not from a control on this form.
        My.Forms.mainfrm.myPicTags(indexTag + 1).Image = My.Forms.mainfrm.imageTaggin.Image
        My.Forms.mainfrm.myTags(indexTag + 1).isTagged = True
        ' Only column 2 (the title) of the chosen row is refreshed, and only when TitleCheck is
        ' on.
        If AppConfig.TitleCheck = True Then
            My.Forms.mainfrm.mergeList.Items(indexTag).SubItems(2).Text = My.Forms.mainfrm.myTags(indexTag + 1).myTrackTile
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        My.Forms.mainfrm.myTags(indexTag + 1).isCustom = True
        My.Forms.mainfrm.myTags(indexTag + 1).myAlbum = Trim(albumText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myArtist = Trim(artistText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackTile = Trim(titleText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackGenre = genreText.Text.ToString()
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackPosition = Trim(TrackText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myTrackYear = Trim(yearText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).myComment = Trim(commentText.Text)
        My.Forms.mainfrm.myTags(indexTag + 1).isTagged = True
        For I As Integer = 1 To My.Forms.mainfrm.myTags.Length - 1
            ' Title and track number are never copied across tracks. A track not yet edited gets
            ' both reloaded from its own file, while an edited track keeps its own.
            If My.Forms.mainfrm.myTags(I).isCustom = False Then
                Dim reader As New MediaInfoReader
                ' The row's ToolTipText is used as the media file path.
                reader.Open(My.Forms.mainfrm.mergeList.Items(I - 1).ToolTipText)
                My.Forms.mainfrm.myTags(I).myTrackTile = reader.GetValue(StreamKind.General, 0, "Title", InfoKind.Text, InfoKind.Name)
                My.Forms.mainfrm.myTags(I).myTrackPosition = reader.GetValue(StreamKind.General, 0, "Track/Position", InfoKind.Text, InfoKind.Name)
                reader.Close()
            End If
            ' Marking every slot custom stops a later Button3 run from reloading that track's
            ' title and number from the file.
            My.Forms.mainfrm.myTags(I).isCustom = True
            My.Forms.mainfrm.myTags(I).myAlbum = Trim(albumText.Text)
            My.Forms.mainfrm.myTags(I).myArtist = Trim(artistText.Text)
            My.Forms.mainfrm.myTags(I).myTrackGenre = genreText.Text.ToString()
            My.Forms.mainfrm.myTags(I).myTrackYear = Trim(yearText.Text)
            My.Forms.mainfrm.myTags(I).myComment = Trim(commentText.Text)
            My.Forms.mainfrm.myTags(I).isTagged = True
        Next
        ' Only the chosen row's list title is refreshed. Other rows keep their text even when
        ' their titles were reloaded.
        If AppConfig.TitleCheck = True Then
            My.Forms.mainfrm.mergeList.Items(indexTag).SubItems(2).Text = My.Forms.mainfrm.myTags(indexTag + 1).myTrackTile
        End If
        ' Only the chosen track gets the picture; the loop above does not copy it.
        My.Forms.mainfrm.myPicTags(indexTag + 1).Image = My.Forms.mainfrm.imageTaggin.Image
        Me.Close()
    End Sub
End Class
