<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mainfrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mergeList = New System.Windows.Forms.ListView
        Me.FileColumn = New System.Windows.Forms.ColumnHeader
        Me.FolderColumn = New System.Windows.Forms.ColumnHeader
        Me.TitleColumn = New System.Windows.Forms.ColumnHeader
        Me.AddButton = New System.Windows.Forms.Button
        Me.EditTagButton = New System.Windows.Forms.Button
        Me.TitleCheckBox = New System.Windows.Forms.CheckBox
        Me.imageTaggin = New System.Windows.Forms.PictureBox
        Me.FormatLabel = New System.Windows.Forms.Label
        Me.FormatComboBox = New System.Windows.Forms.ComboBox
        Me.ConvertButton = New System.Windows.Forms.Button
        Me.CancelConvertButton = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'mergeList
        '
        Me.mergeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FileColumn, Me.FolderColumn, Me.TitleColumn})
        Me.mergeList.FullRowSelect = True
        Me.mergeList.HideSelection = False
        Me.mergeList.Location = New System.Drawing.Point(12, 12)
        Me.mergeList.MultiSelect = False
        Me.mergeList.Name = "mergeList"
        Me.mergeList.ShowItemToolTips = True
        Me.mergeList.Size = New System.Drawing.Size(560, 260)
        Me.mergeList.TabIndex = 0
        Me.mergeList.UseCompatibleStateImageBehavior = False
        Me.mergeList.View = System.Windows.Forms.View.Details
        '
        'FileColumn
        '
        Me.FileColumn.Text = "File"
        Me.FileColumn.Width = 180
        '
        'FolderColumn
        '
        Me.FolderColumn.Text = "Folder"
        Me.FolderColumn.Width = 200
        '
        'TitleColumn
        '
        Me.TitleColumn.Text = "Title"
        Me.TitleColumn.Width = 170
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(12, 282)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(98, 28)
        Me.AddButton.TabIndex = 1
        Me.AddButton.Text = "Add files..."
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'EditTagButton
        '
        Me.EditTagButton.Location = New System.Drawing.Point(116, 282)
        Me.EditTagButton.Name = "EditTagButton"
        Me.EditTagButton.Size = New System.Drawing.Size(98, 28)
        Me.EditTagButton.TabIndex = 2
        Me.EditTagButton.Text = "Edit tag"
        Me.EditTagButton.UseVisualStyleBackColor = True
        '
        'TitleCheckBox
        '
        Me.TitleCheckBox.Location = New System.Drawing.Point(222, 287)
        Me.TitleCheckBox.Name = "TitleCheckBox"
        Me.TitleCheckBox.Size = New System.Drawing.Size(200, 20)
        Me.TitleCheckBox.TabIndex = 3
        Me.TitleCheckBox.Text = "Show titles in the list"
        Me.TitleCheckBox.UseVisualStyleBackColor = True
        '
        'imageTaggin
        '
        Me.imageTaggin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageTaggin.Location = New System.Drawing.Point(508, 282)
        Me.imageTaggin.Name = "imageTaggin"
        Me.imageTaggin.Size = New System.Drawing.Size(64, 64)
        Me.imageTaggin.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imageTaggin.TabIndex = 4
        Me.imageTaggin.TabStop = False
        '
        'FormatLabel
        '
        Me.FormatLabel.Location = New System.Drawing.Point(12, 325)
        Me.FormatLabel.Name = "FormatLabel"
        Me.FormatLabel.Size = New System.Drawing.Size(50, 13)
        Me.FormatLabel.TabIndex = 5
        Me.FormatLabel.Text = "Format:"
        '
        'FormatComboBox
        '
        Me.FormatComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FormatComboBox.Items.AddRange(New Object() {"MP3", "WMA"})
        Me.FormatComboBox.Location = New System.Drawing.Point(64, 321)
        Me.FormatComboBox.Name = "FormatComboBox"
        Me.FormatComboBox.Size = New System.Drawing.Size(80, 21)
        Me.FormatComboBox.TabIndex = 6
        '
        'ConvertButton
        '
        Me.ConvertButton.Location = New System.Drawing.Point(12, 356)
        Me.ConvertButton.Name = "ConvertButton"
        Me.ConvertButton.Size = New System.Drawing.Size(98, 28)
        Me.ConvertButton.TabIndex = 7
        Me.ConvertButton.Text = "Convert"
        Me.ConvertButton.UseVisualStyleBackColor = True
        '
        'CancelConvertButton
        '
        Me.CancelConvertButton.Location = New System.Drawing.Point(116, 356)
        Me.CancelConvertButton.Name = "CancelConvertButton"
        Me.CancelConvertButton.Size = New System.Drawing.Size(98, 28)
        Me.CancelConvertButton.TabIndex = 8
        Me.CancelConvertButton.Text = "Cancel"
        Me.CancelConvertButton.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(222, 360)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(350, 20)
        Me.ProgressBar1.TabIndex = 9
        '
        'mainfrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 396)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.CancelConvertButton)
        Me.Controls.Add(Me.ConvertButton)
        Me.Controls.Add(Me.FormatComboBox)
        Me.Controls.Add(Me.FormatLabel)
        Me.Controls.Add(Me.imageTaggin)
        Me.Controls.Add(Me.TitleCheckBox)
        Me.Controls.Add(Me.EditTagButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.mergeList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "mainfrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MP3 / WMA converter"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mergeList As System.Windows.Forms.ListView
    Friend WithEvents FileColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents TitleColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents EditTagButton As System.Windows.Forms.Button
    Friend WithEvents TitleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents imageTaggin As System.Windows.Forms.PictureBox
    Friend WithEvents FormatLabel As System.Windows.Forms.Label
    Friend WithEvents FormatComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConvertButton As System.Windows.Forms.Button
    Friend WithEvents CancelConvertButton As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
End Class
