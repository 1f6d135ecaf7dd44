Imports System.Reflection
Imports System.Xml
Imports Microsoft.Win32

' The forms share one display, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job through frmMain as the program joins it: the form is shown and its buttons and menus
''' clicked. A folder tree is made for each test: alpha.txt, beta.txt and sub/gamma.gtx.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new JobTests for each test and disposes it afterwards, so each test gets a
    ''' fresh form and job.
    ''' </summary>
    Private m_Form As New frmMain
    ''' <summary>
    ''' A random name under the temp folder keeps each test's tree apart from others and from
    ''' earlier runs.
    ''' </summary>
    Private m_Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ' A message box would wait forever under Xvfb: the timer, which ticks in its loop, closes it,
    ' and Dispose then fails the test with its caption.
    Private WithEvents m_Watch As New Timer With {.Interval = 100, .Enabled = True}
    ''' <summary>
    ''' Captions of the modal windows that the timer closed, each followed by a space; empty means
    ''' none appeared.
    ''' </summary>
    Private m_Boxes As String = String.Empty

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_Root, "sub"))
        ' WriteAllText writes these ASCII strings one byte per character: alpha.txt 3 bytes,
        ' beta.txt 5, gamma.gtx 7, 15 in all, 8 of them in .txt files.
        File.WriteAllText(Path.Combine(m_Root, "alpha.txt"), "abc")
        File.WriteAllText(Path.Combine(m_Root, "beta.txt"), "hello")
        File.WriteAllText(Path.Combine(m_Root, "sub", "gamma.gtx"), "1234567")
        ' PerformClick does nothing on a button that can't be selected, so the form must be shown
        ' for the clicks below to work.
        m_Form.Show()
    End Sub

    ''' <summary>
    ''' The timer goes first so it stops ticking; the assertion comes last so that the form and the
    ''' tree are gone even when it fails.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_Watch.Dispose()
        m_Form.Dispose()
        Directory.Delete(m_Root, True)
        Assert.Equal(String.Empty, m_Boxes)
    End Sub

    Private Sub m_Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Watch.Tick
        ' ToArray copies the list first, since Close takes a form out of OpenForms while the loop
        ' walks it.
        For Each f As Form In Application.OpenForms.OfType(Of Form)().Where(Function(x) x.Modal).ToArray()
            m_Boxes &= f.Text & " "
            f.Close()
        Next
    End Sub

    Private Function CallPrivate(ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        ' GetMethod returns Nothing for a wrong name, and the Invoke then throws; an exception
        ' thrown inside the method arrives wrapped in a TargetInvocationException.
        Return GetType(frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_Form, Args)
    End Function

    ' What the Add button does once a folder is picked (its picker is a modal dialog).
    Private Function AddFolder(ByVal FolderPath As String) As JobInfo.JobFoldersRow
        ' The row starts with zero counts and Scanned False, as an unscanned folder, under the
        ' form's first Job row.
        AddFolder = m_Form.JobInfo1.JobFolders.AddJobFoldersRow(FolderPath, 0, 0, 0, False, m_Form.JobInfo1.Job(0))
        ' Adding the row directly skips the button's handler, so the form's HandleEnabling is
        ' called before the tests read the buttons' Enabled state.
        CallPrivate("HandleEnabling")
    End Function

    Private Function Scan() As JobInfo.JobFoldersRow
        Scan = AddFolder(m_Root)
        m_Form.cmdStart.PerformClick()
    End Function

    <Fact()> Public Sub StartShowsANewJobWithNothingToDoYet()
        Assert.Equal(Environment.UserName, m_Form.JobInfo1.Job(0)("User"))
        ' Or over the four Booleans is False only when every one of them is disabled.
        Assert.False(m_Form.cmdStart.Enabled Or m_Form.cmdRemoveFolder.Enabled Or _
                     m_Form.mnuFileSave.Enabled Or m_Form.mnuFileOutputToBrowser.Enabled)
    End Sub

    <Fact()> Public Sub RemoveTakesTheSelectedFolderAlsoWhenSorted()
        Dim drRoot As JobInfo.JobFoldersRow = AddFolder(m_Root)
        AddFolder(Path.Combine(m_Root, "sub"))
        Assert.True(m_Form.cmdRemoveFolder.Enabled)
        Dim cm As CurrencyManager = m_Form.BindingContext(m_Form.JobInfo1, "JobFolders")
        ' Descending, the longer path with "sub" sorts before the root, so grid row 0 is the sub
        ' folder while JobFolders(0) is still the root; only removing the selected grid row leaves
        ' the root.
        CType(cm.List, DataView).Sort = "Path DESC"
        m_Form.dgJobFolders.CurrentRowIndex = 0
        m_Form.cmdRemoveFolder.PerformClick()
        Assert.Equal(1, m_Form.JobInfo1.JobFolders.Count)
        Assert.Same(drRoot, m_Form.JobInfo1.JobFolders(0))
    End Sub

    <Fact()> Public Sub StartScansEachUnscannedFolderOnce()
        ' A registered type gives its readable name; another extension gets ".ext File".
        Using rk As RegistryKey = Registry.ClassesRoot.CreateSubKey(".gtx")
            rk.SetValue(String.Empty, "GalnoTec.TestFile")
        End Using
        Using rk As RegistryKey = Registry.ClassesRoot.CreateSubKey("GalnoTec.TestFile")
            rk.SetValue(String.Empty, "GalnoTec test file")
        End Using
        Try
            Dim dr As JobInfo.JobFoldersRow = Scan()
            ' The second click finds no unscanned folder, so the counts below must be those of one
            ' scan.
            m_Form.cmdStart.PerformClick()
            Assert.Matches("^Finished\. \(in [\d.]+ minutes\)\.$", m_Form.sb.Text)
            ' 3 + 5 + 7 = 15 bytes in 3 files, and 1 folder, the sub.
            Assert.Equal(New Object() {15L, 3, 1, True}, New Object() {dr.TotalBytes, dr.NumFiles, dr.NumFolders, dr.Scanned})
            Assert.Equal(3, m_Form.JobInfo1.ContainedFiles.Count)
            Dim fr As JobInfo.ContainedFilesRow = m_Form.JobInfo1.ContainedFiles.Select("Name = 'gamma'")(0)
            ' Name has no extension, and SubFolder is the path below the scanned root, here the
            ' separator and "sub".
            Assert.Equal(New Object() {".gtx", 7L, Path.DirectorySeparatorChar & "sub", dr}, _
                         New Object() {fr.Extension, fr.Size, fr.SubFolder, fr.JobFoldersRow})
            ' An empty filter takes all rows and "Extension" sorts them, so ".gtx" comes before
            ' ".txt".
            Dim types = m_Form.JobInfo1.FileTypes.Select(String.Empty, "Extension")
            Assert.Equal(2, types.Length)
            Assert.Equal(New Object() {".gtx", "GalnoTec test file", 1, 7L}, types(0).ItemArray.Take(4).ToArray())
            ' The two .txt files give 2 files and 3 + 5 = 8 bytes.
            Assert.Equal(New Object() {".txt", ".txt File", 2, 8L}, types(1).ItemArray.Take(4).ToArray())
        Finally
            Registry.ClassesRoot.DeleteSubKeyTree(".gtx")
            Registry.ClassesRoot.DeleteSubKeyTree("GalnoTec.TestFile")
        End Try
    End Sub

    <Fact()> Public Sub PlusSignsOpenAFoldersFilesAndTheTooltipFollows()
        Scan()
        Assert.True(m_Form.dgJobFolders.AllowNavigation)
        Assert.StartsWith("Click the plus signs", m_Form.tt.GetToolTip(m_Form.dgJobFolders))
        ' The relation name is the one Relate builds from the two table names.
        m_Form.dgJobFolders.NavigateTo(0, "JobFolders_ContainedFiles")
        ' The grid indexer takes the row, then the column; column 0 of ContainedFiles is Name, and
        ' the two top-level files may come in either order.
        Dim strNames As String = m_Form.dgJobFolders(0, 0) & m_Form.dgJobFolders(1, 0)
        Assert.True(strNames = "alphabeta" Or strNames = "betaalpha", strNames)
        ' Mono's grid never raises its Navigate event, so the handler is called as it would.
        CallPrivate("DGNavigation", m_Form.dgJobFolders, New NavigateEventArgs(True))
        Assert.StartsWith("Click the blue arrow", m_Form.tt.GetToolTip(m_Form.dgJobFolders))
        CallPrivate("DGNavigation", m_Form.dgJobFolders, New NavigateEventArgs(False))
        Assert.StartsWith("Click the plus signs", m_Form.tt.GetToolTip(m_Form.dgJobFolders))
    End Sub

    <Fact()> Public Sub SavedJobOpensWithItsRowsAndTakesNewFolders()
        Scan()
        Dim strFile As String = Path.Combine(m_Root, "job.xml")
        ' The file is written inside the test tree, so Dispose deletes it.
        m_Form.JobInfo1.WriteXml(strFile)
        ' What File > Open does with the file that its dialog gives.
        m_Form.Dispose()
        ' A new form brings a new JobInfo, so the opened job can't share rows with the one that
        ' was written.
        m_Form = New frmMain
        m_Form.Show()
        With m_Form.JobInfo1
            ' The new form's own Job row goes first, so after the read Job holds only the file's
            ' row.
            .Job.RemoveJobRow(.Job(0))
            Dim xrs As New XmlReaderSettings
            ' Prohibit makes the reader throw on a DTD in the file instead of processing it.
            xrs.DtdProcessing = DtdProcessing.Prohibit
            Using xr As XmlReader = XmlReader.Create(strFile, xrs)
                .ReadXml(xr)
            End Using
            ' One job, one folder, the three files and the two types come back.
            Assert.Equal(New Integer() {1, 1, 3, 2}, New Integer() {.Job.Count, .JobFolders.Count, .ContainedFiles.Count, .FileTypes.Count})
            ' The file row finds its folder through the relation rebuilt from the nesting.
            Assert.Equal(m_Root, .ContainedFiles(0).JobFoldersRow.Path)
            Assert.True(.JobFolders(0).Scanned)
            Dim drSub As JobInfo.JobFoldersRow = AddFolder(Path.Combine(m_Root, "sub"))
            m_Form.cmdStart.PerformClick()
            ' 3 + 1: only the new folder is scanned; the opened root, already Scanned, keeps its 3
            ' files.
            Assert.Equal(4, .ContainedFiles.Count)
            Assert.Equal(1, drSub.NumFiles)
            Assert.Equal(3, .JobFolders(0).NumFiles)
            ' The sub folder's .gtx gets its own type row, though the first folder has one too.
            Assert.Equal(1, drSub.GetChildRows("JobFolders_FileTypes").Length)
        End With
    End Sub

    ' JobRoot as cmdStart sets it up: a scan after Reset counts the tree once, and a folder that
    ' is gone when its scan begins is recorded as a problem and the scan finishes.
    <Fact()> Public Sub JobRootRescansAfterResetAndRecordsAFolderThatWentAway()
        Dim dr As JobInfo.JobFoldersRow = AddFolder(m_Root)
        Dim jr As JobRoot = NewJobRoot(dr)
        jr.Scan()
        ' After Reset the second Scan must give one scan's totals, 15/3/1, not 30/6/2.
        jr.Reset()
        jr.Scan()
        Assert.Equal(New Object() {15L, 3, 1}, New Object() {dr.TotalBytes, dr.NumFiles, dr.NumFolders})
        dr = AddFolder(Path.Combine(m_Root, "sub"))
        jr = NewJobRoot(dr)
        ' The folder is deleted after the JobRoot is made, because the constructor throws for a
        ' folder that is already gone.
        Directory.Delete(dr.Path, True)
        Assert.Equal("Finished.", jr.Scan())
        Assert.True(dr.Scanned)
        ' The deleted folder's problem is the job's first Problems row.
        Assert.StartsWith("Unanticipated general I/O problem", m_Form.JobInfo1.Problems(0).Description)
    End Sub

    Private Function NewJobRoot(ByVal dr As JobInfo.JobFoldersRow) As JobRoot
        NewJobRoot = New JobRoot(dr.Path)
        With NewJobRoot
            .JobFolder = dr
            ' The results go into the form's own tables, as the asserts read them there.
            .ContainedFiles = m_Form.JobInfo1.ContainedFiles
            .FileTypes = m_Form.JobInfo1.FileTypes
            .ProblemsTo = m_Form.JobInfo1.Problems
        End With
    End Function

    <Fact()> Public Sub OutputToBrowserRendersTheJobAsHtml()
        Scan()
        ' The method returns the path of the XML file it wrote.
        Dim strXml As String = CallPrivate("OutputToTempXML")
        Dim strHtml As String = Path.ChangeExtension(strXml, "html")
        Dim xslt As New Xsl.XslTransform
        xslt.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JobInfoToHTMLWithFileDetail.xslt"))
        xslt.Transform(strXml, strHtml)
        Dim strPage As String = File.ReadAllText(strHtml)
        ' Both files are deleted before the asserts, so a failing assert leaves none behind.
        File.Delete(strXml)
        File.Delete(strHtml)
        Assert.Contains("<h2>" & m_Root & "</h2>", strPage)
        Assert.Contains("<td>gamma</td>", strPage)
        Assert.Contains("<td>.txt File</td>", strPage)
    End Sub

    ' The mail goes by SMTP to this machine, where a listener on port 25 takes it; the job's XML
    ' and its zip stay in the temp folder.
    <Fact()> Public Sub SendToDojoMailsTheJobsXmlZipped()
        Scan()
        ' The listener binds port 25 on loopback; the test fails if that port is already taken.
        Dim tl As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 25)
        tl.Start()
        Try
            ' The listener answers on another thread while the click runs on this one.
            Dim tMail = Threading.Tasks.Task.Run(Function() ReceiveMail(tl))
            m_Form.mnuFileSendtoDojo.PerformClick()
            ' On a timeout the captions collected so far are the failure message.
            Assert.True(tMail.Wait(5000), m_Boxes)
            Assert.Equal("Thank you! ", m_Boxes)
            ' The expected caption is cleared so that Dispose doesn't fail on it.
            m_Boxes = String.Empty
            Dim strZip As String = Path.Combine(Path.GetTempPath(), _
                Text.RegularExpressions.Regex.Match(tMail.Result, "filename=""(.+?)""").Groups(1).Value)
            Dim strXml As String = Path.ChangeExtension(strZip, "xml")
            Using zf As New ICSharpCode.SharpZipLib.Zip.ZipFile(strZip), ms As New MemoryStream
                Assert.Equal(1L, zf.Count)
                zf.GetInputStream(zf(0)).CopyTo(ms)
                ' The zip's single entry must hold the very bytes of the XML beside it.
                Assert.Equal(File.ReadAllBytes(strXml), ms.ToArray())
            End Using
            File.Delete(strXml)
            File.Delete(strZip)
        Finally
            ' Stop in Finally frees the port for the next run.
            tl.Stop()
        End Try
    End Sub

    ' Answers one SMTP client and returns all that it sent.
    Private Function ReceiveMail(ByVal tl As Net.Sockets.TcpListener) As String
        ' AcceptTcpClient blocks until the form connects; only one client is served.
        Using tc As Net.Sockets.TcpClient = tl.AcceptTcpClient(), _
              sr As New StreamReader(tc.GetStream()), sw As New StreamWriter(tc.GetStream())
            ' AutoFlush sends each reply at once, since the client waits for it before its next
            ' line.
            sw.AutoFlush = True
            ' An SMTP client waits for this 220 greeting before it sends anything.
            sw.Write("220 ready" & vbCrLf)
            Dim strMail As String = String.Empty, strLine As String, booData As Boolean = False
            Do
                strLine = sr.ReadLine()
                ' ReadLine gives Nothing when the client closes the connection, and the text so
                ' far is returned.
                If strLine Is Nothing Then Return strMail
                strMail &= strLine & vbLf
                ' After DATA the body lines get no reply until the lone ".", which gets 250; so
                ' EHLO, MAIL and RCPT get 250, DATA 354, the body nothing, "." 250 and QUIT 221.
                If strLine = "DATA" Then
                    booData = True
                    sw.Write("354 go on" & vbCrLf)
                ElseIf strLine = "QUIT" Then
                    sw.Write("221 bye" & vbCrLf)
                ElseIf Not booData OrElse strLine = "." Then
                    booData = False
                    sw.Write("250 ok" & vbCrLf)
                End If
            Loop
        End Using
    End Function

    <Fact()> Public Sub AboutOpensTheAboutWindow()
        m_Form.mnuHelpAbout.PerformClick()
        ' Single fails unless exactly one About window is open.
        Dim f As frmAbout = Application.OpenForms.OfType(Of frmAbout)().Single()
        f.cmdOK.PerformClick()
        ' cmdOK_Click closes the form, which must leave it disposed.
        Assert.True(f.IsDisposed)
    End Sub

    <Fact()> Public Sub HighlightedMenuItemShowsItsHelp()
        ' PerformSelect raises the item's Select event, as highlighting it with the mouse or keys
        ' does.
        m_Form.mnuFileOpen.PerformSelect()
        Assert.Equal("Open a previously saved job file.", m_Form.sb.Text)
        ' A caption that StatusBarHelp doesn't know would give a message box.
        Assert.Equal("Send to &Dojo", m_Form.mnuFileSendtoDojo.Text)
        m_Form.mnuFileSendtoDojo.PerformSelect()
        Assert.StartsWith("Output the results to a file", m_Form.sb.Text)
    End Sub

    <Fact()> Public Sub ExitClosesTheProgram()
        ' The handler must end with the main form disposed.
        m_Form.mnuFileExit.PerformClick()
        Assert.True(m_Form.IsDisposed)
    End Sub

    <Fact()> Public Sub AFolderThatIsGoneCannotBeScanned()
        ' The JobRoot constructor itself checks the folder, before any Scan.
        Assert.Throws(Of DirectoryNotFoundException)(Function() New JobRoot(Path.Combine(m_Root, "gone")))
    End Sub
End Class
