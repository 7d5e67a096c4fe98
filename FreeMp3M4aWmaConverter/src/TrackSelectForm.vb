''' <summary>
''' The track chooser: the demuxer fills TrackComboBox and shows it; closing keeps the chosen index
''' in AppConfig.SelectedTrack and empties the list for the next file.
''' </summary>
Public Class TrackSelectForm

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Close()
    End Sub

    Private Sub TrackSelectForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        AppConfig.SelectedTrack = TrackComboBox.SelectedIndex
        TrackComboBox.Items.Clear()
    End Sub

End Class
