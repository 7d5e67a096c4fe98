Imports System.IO

''' <summary>
''' The main window: the list of files (mergeList), their tags and the conversion.
''' </summary>
Public Class mainfrm

    ''' <summary>
    ''' myTags(i) and myPicTags(i) belong to row i - 1 of mergeList; slot 0 is unused.
    ''' </summary>
    Public myTags() As tagInfoMemory = {Nothing}
    Public myPicTags() As PictureBox = {Nothing}
    ''' <summary>
    ''' The worker instance is taken from SkinModule, and WithEvents is what lets the Progress and
    ''' Finished handlers below attach through their Handles clauses.
    ''' </summary>
    Private WithEvents worker As ConversionWorker = SkinModule.Worker

    Private Sub mainfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Settings are loaded first because the next two lines copy AppConfig values into the
        ' controls.
        SkinModule.LoadSettings()
        ' Any stored format other than 1 falls back to index 0, and setting the index raises
        ' SelectedIndexChanged, which writes it back, so a stored 5 becomes 0.
        FormatComboBox.SelectedIndex = If(AppConfig.SelectedFormat = 1, 1, 0)
        TitleCheckBox.Checked = AppConfig.TitleCheck
    End Sub

    Private Sub mainfrm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        SkinModule.SaveSettings()
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Using dialog As New OpenFileDialog
            dialog.Multiselect = True
            ' A cancelled dialog adds nothing and leaves the list and tag arrays as they were.
            If dialog.ShowDialog(Me) = DialogResult.OK Then AddFiles(dialog.FileNames)
        End Using
    End Sub

    Friend Sub AddFiles(ByVal files() As String)
        For Each file As String In files
            Dim item As New ListViewItem(Path.GetFileName(file))
            item.ToolTipText = file
            item.SubItems.Add(Path.GetDirectoryName(file))
            item.SubItems.Add(String.Empty)
            mergeList.Items.Add(item)
            ' Resizing to the item count keeps both arrays one slot longer than the list, so the
            ' new last row Count - 1 owns slot Count. Example: the first file gives Count 1,
            ' arrays of two slots, and slot 1.
            ReDim Preserve myTags(mergeList.Items.Count)
            ReDim Preserve myPicTags(mergeList.Items.Count)
            myTags(mergeList.Items.Count) = New tagInfoMemory
            myPicTags(mergeList.Items.Count) = New PictureBox
        Next
    End Sub

    Private Sub EditTagButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditTagButton.Click
        If mergeList.SelectedIndices.Count = 0 Then Exit Sub
        Using editor As New tagfrm
            ' Only the first selected row is passed, as its zero-based list index.
            editor.indexTag = mergeList.SelectedIndices(0)
            editor.ShowDialog(Me)
        End Using
    End Sub

    Private Sub TitleCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleCheckBox.CheckedChanged
        AppConfig.TitleCheck = TitleCheckBox.Checked
    End Sub

    Private Sub FormatComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormatComboBox.SelectedIndexChanged
        AppConfig.SelectedFormat = FormatComboBox.SelectedIndex
    End Sub

    Private Sub ConvertButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConvertButton.Click
        If mergeList.Items.Count = 0 Then Exit Sub
        ' The upper bound Count - 1 gives exactly one element per row.
        Dim files(mergeList.Items.Count - 1) As String
        Dim tags(mergeList.Items.Count - 1) As tagInfoMemory
        For index As Integer = 0 To mergeList.Items.Count - 1
            files(index) = mergeList.Items(index).ToolTipText
            ' Row index is shifted by one past the unused slot 0, so row 0 takes myTags(1).
            tags(index) = myTags(index + 1)
        Next
        ' The button stays disabled until the worker raises Finished.
        ConvertButton.Enabled = False
        ProgressBar1.Value = 0
        worker.Start(files, tags)
    End Sub

    Private Sub CancelConvertButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelConvertButton.Click
        worker.Cancel()
    End Sub

    Private Sub worker_Progress(ByVal percent As Integer) Handles worker.Progress
        ' BeginInvoke runs the update on the form's thread, and the clamp keeps the value in 0 to
        ' 100, so 130 shows as 100.
        BeginInvoke(New Action(Sub() ProgressBar1.Value = Math.Max(0, Math.Min(100, percent))))
    End Sub

    Private Sub worker_Finished() Handles worker.Finished
        BeginInvoke(New Action(Sub() ConvertButton.Enabled = True))
    End Sub

End Class
