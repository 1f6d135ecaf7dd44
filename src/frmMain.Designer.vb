Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgJobFolders_TotalBytes As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dgJobFolders_Path As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents JobFoldersTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgJobFolders As System.Windows.Forms.DataGrid
    Friend WithEvents JobInfo1 As JobInfo
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveFolder As System.Windows.Forms.Button
    Friend WithEvents dgJobFolders_NumFiles As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents sb As System.Windows.Forms.StatusBar
    Friend WithEvents cmdAddFolder As System.Windows.Forms.Button
    Friend WithEvents SizeStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents ContainedFilesExtensionStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents NameStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents SubFolderStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents ContainedFilesTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents TotalBytesStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents NumFilesStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents ExtensionStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dgJobFolders_Scanned As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents pbDojoLogo As System.Windows.Forms.PictureBox
    Friend WithEvents TypeNameStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents FileTypesTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents mnuFileOutputToBrowser As System.Windows.Forms.MenuItem
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfd As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents dgJobFolders_NumFolders As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSendtoDojo As System.Windows.Forms.MenuItem
    'Creates, lays out and joins the fields above.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.JobInfo1 = New JobInfo
        Me.dgJobFolders = New System.Windows.Forms.DataGrid
        Me.JobFoldersTableStyle = New System.Windows.Forms.DataGridTableStyle
        Me.dgJobFolders_Path = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dgJobFolders_TotalBytes = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dgJobFolders_NumFiles = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dgJobFolders_NumFolders = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dgJobFolders_Scanned = New System.Windows.Forms.DataGridBoolColumn
        Me.ContainedFilesTableStyle = New System.Windows.Forms.DataGridTableStyle
        Me.NameStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ContainedFilesExtensionStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.SizeStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.SubFolderStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.FileTypesTableStyle = New System.Windows.Forms.DataGridTableStyle
        Me.ExtensionStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.TypeNameStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.NumFilesStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.TotalBytesStyle = New System.Windows.Forms.DataGridTextBoxColumn
        Me.cmdAddFolder = New System.Windows.Forms.Button
        Me.cmdRemoveFolder = New System.Windows.Forms.Button
        Me.cmdStart = New System.Windows.Forms.Button
        Me.sb = New System.Windows.Forms.StatusBar
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbDojoLogo = New System.Windows.Forms.PictureBox
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.sfd = New System.Windows.Forms.SaveFileDialog
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem
        Me.mnuFileSave = New System.Windows.Forms.MenuItem
        Me.mnuFileOutputToBrowser = New System.Windows.Forms.MenuItem
        Me.mnuFileSendtoDojo = New System.Windows.Forms.MenuItem
        Me.mnuFileExit = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        CType(Me.dgJobFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgJobFolders
        '
        Me.dgJobFolders.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom _
                    Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgJobFolders.AllowNavigation = False
        Me.dgJobFolders.CaptionText = "Folders to index"
        Me.dgJobFolders.DataMember = "JobFolders"
        Me.dgJobFolders.DataSource = Me.JobInfo1
        Me.dgJobFolders.Location = New System.Drawing.Point(8, 64)
        Me.dgJobFolders.Name = "dgJobFolders"
        Me.dgJobFolders.Size = New System.Drawing.Size(616, 296)
        Me.tt.SetToolTip(Me.dgJobFolders, "Use the Add and Remove buttons above to manage this list")
        '
        'JobFoldersTableStyle
        '
        Me.JobFoldersTableStyle.DataGrid = Me.dgJobFolders
        Me.JobFoldersTableStyle.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() _
                    {Me.dgJobFolders_Path, Me.dgJobFolders_TotalBytes, Me.dgJobFolders_NumFiles, _
                     Me.dgJobFolders_NumFolders, Me.dgJobFolders_Scanned})
        Me.JobFoldersTableStyle.MappingName = "JobFolders"
        Me.JobFoldersTableStyle.ReadOnly = True
        Me.dgJobFolders_Path.HeaderText = "Folder"
        Me.dgJobFolders_Path.MappingName = "Path"
        Me.dgJobFolders_Path.Width = 250
        Me.dgJobFolders_TotalBytes.Format = "N0"
        Me.dgJobFolders_TotalBytes.HeaderText = "Total Bytes"
        Me.dgJobFolders_TotalBytes.MappingName = "TotalBytes"
        Me.dgJobFolders_TotalBytes.Width = 100
        Me.dgJobFolders_NumFiles.HeaderText = "Files"
        Me.dgJobFolders_NumFiles.MappingName = "NumFiles"
        Me.dgJobFolders_NumFolders.HeaderText = "Subfolders"
        Me.dgJobFolders_NumFolders.MappingName = "NumFolders"
        Me.dgJobFolders_Scanned.HeaderText = "Scanned"
        Me.dgJobFolders_Scanned.MappingName = "Scanned"
        '
        'ContainedFilesTableStyle
        '
        Me.ContainedFilesTableStyle.DataGrid = Me.dgJobFolders
        Me.ContainedFilesTableStyle.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() _
                    {Me.NameStyle, Me.ContainedFilesExtensionStyle, Me.SizeStyle, Me.SubFolderStyle})
        Me.ContainedFilesTableStyle.MappingName = "ContainedFiles"
        Me.ContainedFilesTableStyle.ReadOnly = True
        Me.NameStyle.HeaderText = "Name"
        Me.NameStyle.MappingName = "Name"
        Me.NameStyle.Width = 200
        Me.ContainedFilesExtensionStyle.HeaderText = "Extension"
        Me.ContainedFilesExtensionStyle.MappingName = "Extension"
        Me.SizeStyle.Format = "N0"
        Me.SizeStyle.HeaderText = "Size"
        Me.SizeStyle.MappingName = "Size"
        Me.SubFolderStyle.HeaderText = "Subfolder"
        Me.SubFolderStyle.MappingName = "SubFolder"
        Me.SubFolderStyle.Width = 200
        '
        'FileTypesTableStyle
        '
        Me.FileTypesTableStyle.DataGrid = Me.dgJobFolders
        Me.FileTypesTableStyle.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() _
                    {Me.ExtensionStyle, Me.TypeNameStyle, Me.NumFilesStyle, Me.TotalBytesStyle})
        Me.FileTypesTableStyle.MappingName = "FileTypes"
        Me.FileTypesTableStyle.ReadOnly = True
        Me.ExtensionStyle.HeaderText = "Extension"
        Me.ExtensionStyle.MappingName = "Extension"
        Me.TypeNameStyle.HeaderText = "Type"
        Me.TypeNameStyle.MappingName = "TypeName"
        Me.TypeNameStyle.Width = 200
        Me.NumFilesStyle.HeaderText = "Files"
        Me.NumFilesStyle.MappingName = "NumFiles"
        Me.TotalBytesStyle.Format = "N0"
        Me.TotalBytesStyle.HeaderText = "Total Bytes"
        Me.TotalBytesStyle.MappingName = "TotalBytes"
        Me.TotalBytesStyle.Width = 100
        ' Mono's DataGrid drops the relations (the plus signs) of a table whose style has columns,
        ' and fails when it navigates to a styled table: there the grid keeps its own columns.
        If Type.GetType("Mono.Runtime") Is Nothing Then
            Me.dgJobFolders.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() _
                        {Me.JobFoldersTableStyle, Me.ContainedFilesTableStyle, Me.FileTypesTableStyle})
        End If
        '
        'cmdAddFolder, cmdRemoveFolder, cmdStart
        '
        Me.cmdAddFolder.Location = New System.Drawing.Point(144, 24)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.Text = "&Add..."
        Me.tt.SetToolTip(Me.cmdAddFolder, "Add a folder to index")
        Me.cmdRemoveFolder.Enabled = False
        Me.cmdRemoveFolder.Location = New System.Drawing.Point(224, 24)
        Me.cmdRemoveFolder.Name = "cmdRemoveFolder"
        Me.cmdRemoveFolder.Text = "&Remove"
        Me.tt.SetToolTip(Me.cmdRemoveFolder, "Remove the selected folder from the list")
        Me.cmdStart.Enabled = False
        Me.cmdStart.Location = New System.Drawing.Point(304, 24)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Text = "&Start"
        Me.tt.SetToolTip(Me.cmdStart, "Index the folders that have not been scanned yet")
        '
        'sb
        '
        Me.sb.Location = New System.Drawing.Point(0, 370)
        Me.sb.Name = "sb"
        Me.sb.Size = New System.Drawing.Size(632, 22)
        Me.sb.Text = "Ready."
        '
        'pbDojoLogo: a blank placeholder where the logo goes; clicking it opens the web site.
        '
        Me.pbDojoLogo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbDojoLogo.Location = New System.Drawing.Point(8, 8)
        Me.pbDojoLogo.Name = "pbDojoLogo"
        Me.pbDojoLogo.Size = New System.Drawing.Size(120, 48)
        Me.tt.SetToolTip(Me.pbDojoLogo, "Visit our web site")
        '
        'ofd, sfd
        '
        Me.ofd.DefaultExt = "xml"
        Me.ofd.Filter = "Job files (*.xml)|*.xml|All files (*.*)|*.*"
        Me.sfd.DefaultExt = "xml"
        Me.sfd.Filter = "Job files (*.xml)|*.xml|All files (*.*)|*.*"
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuHelp})
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() _
                    {Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileOutputToBrowser, Me.mnuFileSendtoDojo, Me.mnuFileExit})
        Me.mnuFile.Text = "&File"
        Me.mnuFileOpen.Index = 0
        Me.mnuFileOpen.Text = "&Open"
        Me.mnuFileSave.Enabled = False
        Me.mnuFileSave.Index = 1
        Me.mnuFileSave.Text = "&Save"
        Me.mnuFileOutputToBrowser.Enabled = False
        Me.mnuFileOutputToBrowser.Index = 2
        Me.mnuFileOutputToBrowser.Text = "Output to &Browser"
        Me.mnuFileSendtoDojo.Index = 3
        Me.mnuFileSendtoDojo.Text = "Send to &Dojo"
        Me.mnuFileExit.Index = 4
        Me.mnuFileExit.Text = "E&xit"
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpAbout})
        Me.mnuHelp.Text = "&Help"
        Me.mnuHelpAbout.Index = 0
        Me.mnuHelpAbout.Text = "&About"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(632, 392)
        Me.Controls.AddRange(New System.Windows.Forms.Control() _
                    {Me.pbDojoLogo, Me.cmdAddFolder, Me.cmdRemoveFolder, Me.cmdStart, Me.dgJobFolders, Me.sb})
        Me.Menu = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "File Indexer"
        CType(Me.dgJobFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

#End Region
End Class
