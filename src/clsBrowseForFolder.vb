''' <summary>
''' The folder picker behind the Add button. Windows Forms' own FolderBrowserDialog does the work.
''' </summary>
Public Class clsBrowseForFolder

    Public Enum eStartLocation
        MyComputer = Environment.SpecialFolder.MyComputer
    End Enum

    ' FolderBrowserDialog only ever returns file system folders.
    Public Enum eStyle
        RestrictToFilesystem
    End Enum

    Private m_fbd As New FolderBrowserDialog
    Public StartLocation As eStartLocation = eStartLocation.MyComputer
    Public Style As eStyle = eStyle.RestrictToFilesystem

    Public Function ShowDialog() As DialogResult
        m_fbd.RootFolder = StartLocation
        Return m_fbd.ShowDialog()
    End Function

    Public ReadOnly Property Filename() As String
        Get
            Return m_fbd.SelectedPath
        End Get
    End Property
End Class
