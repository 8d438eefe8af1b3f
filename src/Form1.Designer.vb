Namespace IconExtract
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picsource = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LoadFromBox = New System.Windows.Forms.TextBox()
        Me.BrowseTGAFolderButton = New System.Windows.Forms.Button()
        Me.BrowseIconButton = New System.Windows.Forms.Button()
        Me.SaveToBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.AddSelectedButton = New System.Windows.Forms.Button()
        Me.RemoveSelectedButton = New System.Windows.Forms.Button()
        Me.AddAllButton = New System.Windows.Forms.Button()
        Me.RemoveAllButton = New System.Windows.Forms.Button()
        Me.mypic = New System.Windows.Forms.PictureBox()
        Me.LoadTGAButton = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.FoundList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ProcessList = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ProcessButton = New System.Windows.Forms.Button()
        CType(Me.picsource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mypic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picsource
        '
        Me.picsource.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picsource.Location = New System.Drawing.Point(345, 92)
        Me.picsource.Name = "picsource"
        Me.picsource.Size = New System.Drawing.Size(256, 256)
        Me.picsource.TabIndex = 0
        Me.picsource.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Root EQ Directory:"
        '
        'LoadFromBox
        '
        Me.LoadFromBox.Location = New System.Drawing.Point(128, 22)
        Me.LoadFromBox.Name = "LoadFromBox"
        Me.LoadFromBox.Size = New System.Drawing.Size(246, 20)
        Me.LoadFromBox.TabIndex = 2
        Me.LoadFromBox.Text = "D:\Installs\EverQuest\VoA 4.24.12"
        '
        'BrowseTGAFolderButton
        '
        Me.BrowseTGAFolderButton.Location = New System.Drawing.Point(380, 20)
        Me.BrowseTGAFolderButton.Name = "BrowseTGAFolderButton"
        Me.BrowseTGAFolderButton.Size = New System.Drawing.Size(50, 23)
        Me.BrowseTGAFolderButton.TabIndex = 3
        Me.BrowseTGAFolderButton.Text = "..."
        Me.BrowseTGAFolderButton.UseVisualStyleBackColor = True
        '
        'BrowseIconButton
        '
        Me.BrowseIconButton.Location = New System.Drawing.Point(380, 46)
        Me.BrowseIconButton.Name = "BrowseIconButton"
        Me.BrowseIconButton.Size = New System.Drawing.Size(50, 23)
        Me.BrowseIconButton.TabIndex = 6
        Me.BrowseIconButton.Text = "..."
        Me.BrowseIconButton.UseVisualStyleBackColor = True
        '
        'SaveToBox
        '
        Me.SaveToBox.Location = New System.Drawing.Point(128, 48)
        Me.SaveToBox.Name = "SaveToBox"
        Me.SaveToBox.Size = New System.Drawing.Size(246, 20)
        Me.SaveToBox.TabIndex = 5
        Me.SaveToBox.Text = "D:\Temp\tga\test"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(19, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Save icons to:"
        '
        'AddSelectedButton
        '
        Me.AddSelectedButton.Location = New System.Drawing.Point(138, 146)
        Me.AddSelectedButton.Name = "AddSelectedButton"
        Me.AddSelectedButton.Size = New System.Drawing.Size(75, 23)
        Me.AddSelectedButton.TabIndex = 8
        Me.AddSelectedButton.Text = "->"
        Me.AddSelectedButton.UseVisualStyleBackColor = True
        '
        'RemoveSelectedButton
        '
        Me.RemoveSelectedButton.Location = New System.Drawing.Point(138, 175)
        Me.RemoveSelectedButton.Name = "RemoveSelectedButton"
        Me.RemoveSelectedButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveSelectedButton.TabIndex = 9
        Me.RemoveSelectedButton.Text = "<-"
        Me.RemoveSelectedButton.UseVisualStyleBackColor = True
        '
        'AddAllButton
        '
        Me.AddAllButton.Location = New System.Drawing.Point(138, 204)
        Me.AddAllButton.Name = "AddAllButton"
        Me.AddAllButton.Size = New System.Drawing.Size(75, 23)
        Me.AddAllButton.TabIndex = 10
        Me.AddAllButton.Text = "Add All"
        Me.AddAllButton.UseVisualStyleBackColor = True
        '
        'RemoveAllButton
        '
        Me.RemoveAllButton.Location = New System.Drawing.Point(138, 233)
        Me.RemoveAllButton.Name = "RemoveAllButton"
        Me.RemoveAllButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveAllButton.TabIndex = 11
        Me.RemoveAllButton.Text = "Remove All"
        Me.RemoveAllButton.UseVisualStyleBackColor = True
        '
        'mypic
        '
        Me.mypic.Location = New System.Drawing.Point(607, 92)
        Me.mypic.Name = "mypic"
        Me.mypic.Size = New System.Drawing.Size(40, 40)
        Me.mypic.TabIndex = 15
        Me.mypic.TabStop = False
        '
        'LoadTGAButton
        '
        Me.LoadTGAButton.Location = New System.Drawing.Point(138, 74)
        Me.LoadTGAButton.Name = "LoadTGAButton"
        Me.LoadTGAButton.Size = New System.Drawing.Size(75, 23)
        Me.LoadTGAButton.TabIndex = 16
        Me.LoadTGAButton.Text = "Load TGAs"
        Me.LoadTGAButton.UseVisualStyleBackColor = True
        '
        'FoundList
        '
        Me.FoundList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.FoundList.GridLines = True
        Me.FoundList.Location = New System.Drawing.Point(11, 74)
        Me.FoundList.Name = "FoundList"
        Me.FoundList.Size = New System.Drawing.Size(121, 282)
        Me.FoundList.TabIndex = 17
        Me.FoundList.UseCompatibleStateImageBehavior = False
        Me.FoundList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Found TGA Files"
        Me.ColumnHeader1.Width = 112
        '
        'ProcessList
        '
        Me.ProcessList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.ProcessList.GridLines = True
        Me.ProcessList.Location = New System.Drawing.Point(219, 74)
        Me.ProcessList.Name = "ProcessList"
        Me.ProcessList.Size = New System.Drawing.Size(121, 282)
        Me.ProcessList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ProcessList.TabIndex = 18
        Me.ProcessList.UseCompatibleStateImageBehavior = False
        Me.ProcessList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "TGA to Process"
        Me.ColumnHeader2.Width = 112
        '
        'ProcessButton
        '
        Me.ProcessButton.Location = New System.Drawing.Point(566, 25)
        Me.ProcessButton.Name = "ProcessButton"
        Me.ProcessButton.Size = New System.Drawing.Size(75, 23)
        Me.ProcessButton.TabIndex = 19
        Me.ProcessButton.Text = "Process"
        Me.ProcessButton.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(659, 370)
        Me.Controls.Add(Me.ProcessButton)
        Me.Controls.Add(Me.ProcessList)
        Me.Controls.Add(Me.FoundList)
        Me.Controls.Add(Me.LoadTGAButton)
        Me.Controls.Add(Me.mypic)
        Me.Controls.Add(Me.RemoveAllButton)
        Me.Controls.Add(Me.AddAllButton)
        Me.Controls.Add(Me.RemoveSelectedButton)
        Me.Controls.Add(Me.AddSelectedButton)
        Me.Controls.Add(Me.BrowseIconButton)
        Me.Controls.Add(Me.SaveToBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BrowseTGAFolderButton)
        Me.Controls.Add(Me.LoadFromBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.picsource)
        Me.Name = "Form1"
        Me.Text = "EQ Icon Extractor"
        CType(Me.picsource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mypic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picsource As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LoadFromBox As System.Windows.Forms.TextBox
    Friend WithEvents BrowseTGAFolderButton As System.Windows.Forms.Button
    Friend WithEvents BrowseIconButton As System.Windows.Forms.Button
    Friend WithEvents SaveToBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AddSelectedButton As System.Windows.Forms.Button
    Friend WithEvents RemoveSelectedButton As System.Windows.Forms.Button
    Friend WithEvents AddAllButton As System.Windows.Forms.Button
    Friend WithEvents RemoveAllButton As System.Windows.Forms.Button
    Friend WithEvents mypic As System.Windows.Forms.PictureBox
    Friend WithEvents LoadTGAButton As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents FoundList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ProcessList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ProcessButton As System.Windows.Forms.Button

End Class
End Namespace
