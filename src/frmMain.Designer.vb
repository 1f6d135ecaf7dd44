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
    Friend WithEvents ExtensionStyle_ As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents NameStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents SubFolderStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents ContainedFilesTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents TotalBytesStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents NumFilesStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents ExtensionStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dgJobInfo_Scanned As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents pbDojoLogo As System.Windows.Forms.PictureBox
    Friend WithEvents TypeNameStyle As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents FileTypesTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents mnuFileOutputToBrowser As System.Windows.Forms.MenuItem
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfd As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents dgJobInfo_NumFolders As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
#End Region
End Class
