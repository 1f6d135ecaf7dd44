' Walks a folder tree from a given root, adding up subfolder, file and byte counts, and fills
' typed DataTables for one job folder: a row per file, a row per extension with its own count and
' byte total, and a row per problem met. Before Scan the caller must set JobFolder and supply
' FileTypes, ContainedFiles and ProblemsTo, since the walk writes to all of them; StatusBar is
' optional and turns on progress text. Scan calls RecurseFolders once, which for each file calls
' CompileFileType, which in turn calls GetFileType for a new extension and then
' AddContainedFileRow. When the walk ends, the totals are copied to the job folder row, and a
' second Scan does nothing until Reset.
Imports System.IO
Imports Microsoft.Win32


Public Class JobRoot

    Private m_strPath As String
    ''' <summary>
    ''' Counts every folder below the root, not the root itself, summed over all levels by
    ''' RecurseFolders.
    ''' </summary>
    Private m_NumSubFolders As Integer = 0
    Private m_NumContainedFiles As Integer = 0
    ''' <summary>
    ''' Sum of file lengths; a Long, so trees holding more than about 2 GB don't overflow it.
    ''' </summary>
    Private m_TotalBytes As Long = 0
    Private m_sb As System.Windows.Forms.StatusBar
    ''' <summary>
    ''' Set only by the StatusBar setter, so progress text is written only once a bar has been
    ''' given.
    ''' </summary>
    Private m_booReportStatus As Boolean = False


    '----------------------------------
    ' To get information on the root folder
    '----------------------------------
    Public ReadOnly Property NumFolders() As Integer
        Get
            Return m_NumSubFolders
        End Get
    End Property

    Public ReadOnly Property NumFiles() As Integer
        Get
            Return m_NumContainedFiles
        End Get
    End Property

    Public ReadOnly Property TotalBytes() As Long
        Get
            Return m_TotalBytes
        End Get
    End Property

    Public WriteOnly Property StatusBar() As System.Windows.Forms.StatusBar

        Set(ByVal Value As System.Windows.Forms.StatusBar)
            m_sb = Value
            m_booReportStatus = True
        End Set

    End Property

    Public WriteOnly Property JobFolder() As JobInfo.JobFoldersRow
        Set(ByVal Value As JobInfo.JobFoldersRow)
            m_ThisFolder = Value
        End Set
    End Property
    ''' <summary>
    ''' Guards Scan: once True, further Scan calls leave the counters and tables alone until Reset.
    ''' </summary>
    Private m_booAlreadyScanned As Boolean = False
    Private m_ContainedFiles As JobInfo.ContainedFilesDataTable
    Private m_booRecordFiles As Boolean = False
    Private m_FileTypes As JobInfo.FileTypesDataTable
    Private m_ThisFolder As JobInfo.JobFoldersRow
    Private m_Problems As JobInfo.ProblemsDataTable
    Public WriteOnly Property ContainedFiles() As JobInfo.ContainedFilesDataTable
        Set(ByVal Value As JobInfo.ContainedFilesDataTable)
            m_ContainedFiles = Value
            m_booRecordFiles = True
        End Set
    End Property

    Public WriteOnly Property ProblemsTo() As JobInfo.ProblemsDataTable
        Set(ByVal Value As JobInfo.ProblemsDataTable)
            m_Problems = Value
        End Set
    End Property

    Public WriteOnly Property FileTypes() As JobInfo.FileTypesDataTable
        Set(ByVal Value As JobInfo.FileTypesDataTable)
            m_FileTypes = Value
        End Set
    End Property
    Public Property Path() As String

        Get
            Return m_strPath
        End Get
        Set(ByVal Value As String)
            ' Checked when set, so a missing folder fails at once with DirectoryNotFoundException,
            ' also from the constructor, rather than during Scan.
            If Directory.Exists(Value) Then
                m_strPath = Value
            Else
                Throw New DirectoryNotFoundException("Cannot find folder """ & _
                Value & """")
            End If
        End Set

    End Property
    Public Sub New(ByVal Path As String)
        Me.Path = Path
    End Sub


    <System.ComponentModel.Description("This is a description")> Public Sub Reset()

        ' The flag and the totals are cleared, so a later Scan counts the tree anew.
        m_booAlreadyScanned = False
        m_NumSubFolders = 0
        m_NumContainedFiles = 0
        m_TotalBytes = 0

    End Sub

    ''' <summary>
    ''' Returns "Finished." also when the tree was scanned before; if something throws here, the
    ''' error goes to frmMain.ErrorBackstop and the function returns Nothing.
    ''' </summary>
    Public Function Scan() As String
        Try
            If Not m_booAlreadyScanned Then

                Dim diStart As New DirectoryInfo(m_strPath)

                RecurseFolders(diStart)
                m_booAlreadyScanned = True

                ' The row gets the totals of this walk; Scanned is written from the flag, so it is
                ' True here.
                With m_ThisFolder
                    .TotalBytes = m_TotalBytes
                    .NumFiles = m_NumContainedFiles
                    .NumFolders = m_NumSubFolders
                    .Scanned = m_booAlreadyScanned
                End With

            End If
            Return "Finished."
        Catch ex As Exception
            frmMain.ErrorBackstop(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' Looks the extension up under HKEY_CLASSES_ROOT in two steps: the key named by the extension
    ''' holds, as its default value, the name of a type key, and that key's default value is the
    ''' readable name. An extension with no key or an empty default, say ".xyz", yields ".xyz File";
    ''' a type key with no name yields the type key name itself. On error it returns Nothing.
    ''' </summary>
    Private Function GetFileType(ByVal Extension As String) As String
        Try
            Dim rk As RegistryKey = Registry.ClassesRoot
            Dim sKeyName As String = String.Empty
            Dim sTypeName As String = String.Empty
            Dim rkFileExtension As RegistryKey
            Dim rkFileTypeName As RegistryKey

            rkFileExtension = rk.OpenSubKey(Extension)
            If Not rkFileExtension Is Nothing Then
                sKeyName = rkFileExtension.GetValue(Nothing, String.Empty)
                rkFileExtension.Close()
            End If

            If sKeyName = String.Empty OrElse rkFileExtension Is Nothing Then
                Return Extension & " File"
            Else
                rkFileTypeName = rk.OpenSubKey(sKeyName)
                If Not rkFileTypeName Is Nothing Then
                    sTypeName = rkFileTypeName.GetValue(Nothing, String.Empty)
                    rkFileTypeName.Close()
                End If

                If sTypeName = String.Empty Then
                    sTypeName = sKeyName
                End If
            End If

            Return sTypeName

        Catch ex As Exception
            frmMain.ErrorBackstop(ex, _
                      System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Function
    ''' <summary>
    ''' Adds this folder's file count, subfolder count and file bytes to the totals, then calls
    ''' itself on each subfolder, so the walk is depth first. Example: a root with 2 files and 1
    ''' subfolder holding 3 files ends with NumFiles 5 and NumFolders 1.
    ''' </summary>
    Private Sub RecurseFolders(ByRef diStart As DirectoryInfo)
        If m_booReportStatus Then
            m_sb.Text = "Scanning " & diStart.FullName
        End If

        ' Starts empty so that, if listing fails below, the loop at the end has nothing to walk.
        Dim adiSubFolders() As DirectoryInfo = {}
        Try
            With diStart
                ' Counts are added before the byte loop, so a failure later in this folder leaves
                ' the file and folder counts raised while the bytes and rows are only partly
                ' added.
                m_NumContainedFiles = m_NumContainedFiles + _
                                      .GetFiles.Length
                adiSubFolders = .GetDirectories
                m_NumSubFolders = m_NumSubFolders + _
                                  adiSubFolders.Length
            End With

            Dim fi As FileInfo

            For Each fi In diStart.GetFiles
                m_TotalBytes = m_TotalBytes + fi.Length
                CompileFileType(fi)

            Next fi
        Catch exUN As UnauthorizedAccessException
            ' Denied or too-long folders leave at once, so none of their subfolders are walked.
            RecordProblem("Access permission denied", _
                          "For folder: """ & diStart.FullName & """")
            If m_booReportStatus Then
                m_sb.Text = "Acess denied!  Moving on..."
            End If
            Exit Sub
        Catch exPTL As PathTooLongException
            RecordProblem("Path is too long for your operating system " & _
                          "(which is " & Environment.OSVersion.ToString() & ")", _
                          "For folder: """ & diStart.FullName & """")
            If m_booReportStatus Then
                m_sb.Text = "Path too long!  Moving on..."
            End If
            Exit Sub
        Catch ex As IOException
            ' An I/O problem is recorded without leaving, so the walk still goes on to the
            ' subfolders listed before it; if the folder itself can't be listed there are none.
            RecordProblem("Unanticipated general I/O problem (specifically: """ & _
                          ex.Message & """)", _
                          "For folder: """ & diStart.FullName & """")
            If m_booReportStatus Then
                m_sb.Text = "IO Problem accessing " & diStart.FullName & _
                            ".  Attempting to move on..."
            End If
        Catch ex As Exception
            ' Any other error is reported, but the walk still goes on to whatever subfolders were
            ' listed.
            frmMain.ErrorBackstop(ex, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

        Dim di As DirectoryInfo
        For Each di In adiSubFolders
            RecurseFolders(di)

        Next di
    End Sub


    ''' <summary>
    ''' Finds or creates the FileTypes row for this extension within the current job folder and adds
    ''' the file to its count and bytes. Example: the first ".pdf" of 100 bytes creates a row
    ''' starting at 0 and leaves it at 1 file and 100 bytes; a second one of 50 bytes finds that row
    ''' and makes it 2 and 150. Errors other than the two caught here pass up to RecurseFolders.
    ''' </summary>
    Private Sub CompileFileType(ByVal fi As FileInfo)
        Try
            Dim strFileType As String
            Dim afoundRows() As DataRow
            Dim thisFileType As JobInfo.FileTypesRow

            strFileType = fi.Extension
            With m_FileTypes
                ' Quotes are doubled to escape them in a DataTable filter. A file with no
                ' extension has Extension "", so all such files of this job folder share one row.
                afoundRows = .Select("Extension  = '" & strFileType.Replace("'", "''") & "'" & _
                                     " AND JobFolderID = " & m_ThisFolder("JobFolderID"))

            End With
            If afoundRows.Length > 0 Then
                thisFileType = afoundRows(0)
            Else
                thisFileType = m_FileTypes.NewFileTypesRow
                With thisFileType
                    .Extension = strFileType
                    .NumFiles = 0
                    .TotalBytes = 0
                    ' The registry is read once per new extension and job folder, not once per
                    ' file.
                    .TypeName = GetFileType(strFileType)
                    .JobFoldersRow = m_ThisFolder
                End With
                m_FileTypes.AddFileTypesRow(thisFileType)
            End If

            With thisFileType
                .NumFiles = .NumFiles + 1
                .TotalBytes = .TotalBytes + fi.Length
            End With

            AddContainedFileRow(fi)

        Catch exFL As FileLoadException
            RecordProblem("Problem loading file.", _
                          "For file: " & fi.FullName)
        Catch Ex As UnauthorizedAccessException
            RecordProblem("File Access permission denied.", _
                          "On file: """ & fi.FullName & """")

        End Try

    End Sub

    ''' <summary>
    ''' SubFolder removes the job folder row's Path from the front of the directory. Example: row
    ''' path "C:\Jobs\A" and a file in "C:\Jobs\A\Docs" give "\Docs", and a file at the root gives
    ''' "". This relies on the directory starting with that path; if the directory name is shorter,
    ''' Remove throws, the error goes to ErrorBackstop and the row is not added.
    ''' </summary>
    Private Sub AddContainedFileRow(ByVal fi As FileInfo)
        Dim newFile As JobInfo.ContainedFilesRow

        Try
            newFile = m_ContainedFiles.NewContainedFilesRow()
            With newFile
                .Name = System.IO.Path.GetFileNameWithoutExtension(fi.Name)
                .Extension = fi.Extension
                .JobFoldersRow = m_ThisFolder
                .Size = fi.Length
                .SubFolder = fi.DirectoryName.Remove(0, m_ThisFolder.Path.Length)

            End With

            m_ContainedFiles.AddContainedFilesRow(newFile)
        Catch ex As Exception
            frmMain.ErrorBackstop(ex, _
                          System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try


    End Sub

    ''' <summary>
    ''' Each problem becomes a row tied to the current job folder; if that fails, the error goes to
    ''' ErrorBackstop and the problem is not kept.
    ''' </summary>
    Private Sub RecordProblem(ByVal Description As String, _
                              ByVal Details As String)
        Dim pr As JobInfo.ProblemsRow
        Try
            pr = m_Problems.NewProblemsRow()
            With pr
                .Description = Description
                .Details = Details
                .JobFoldersRow = m_ThisFolder
            End With
            m_Problems.AddProblemsRow(pr)
        Catch ex As Exception
            frmMain.ErrorBackstop(ex, _
                          System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs)
        Dim fi As New FileInfo("c:\DeleteMe\DotNetFx.exe")
        Dim strMsg As String

        With fi
            strMsg = strMsg & "Attributes    = " & .Attributes & Environment.NewLine
            strMsg = strMsg & "CreationTime  = " & .CreationTime & Environment.NewLine
            strMsg = strMsg & "DirectoryName = " & .DirectoryName & Environment.NewLine
            strMsg = strMsg & "Extension     = " & .Extension & Environment.NewLine
            strMsg = strMsg & "FullName      = " & .FullName & Environment.NewLine
            strMsg = strMsg & "LastAccessTime= " & .LastAccessTime & Environment.NewLine
            strMsg = strMsg & "LastWriteTime = " & .LastWriteTime & Environment.NewLine
            strMsg = strMsg & "Length        = " & .Length & Environment.NewLine
            strMsg = strMsg & "Name          = " & .Name & Environment.NewLine
            strMsg = strMsg & "ToString      = " & .ToString & Environment.NewLine
            strMsg = strMsg & "BaseName      = " & System.IO.Path.GetFileNameWithoutExtension(.FullName)
        End With

        MessageBox.Show(strMsg)

    End Sub
End Class
