' Runs a desktop tool that collects a list of folders, scans each one into a shared JobInfo
' dataset, and then saves, reloads, shows as HTML or e-mails the results. The form creates one Job
' row at load time, and every folder row added later is linked to it as m_ThisJob. Start passes
' each unscanned folder row and the dataset's result tables to a JobRoot, so all scan output lands
' in the same dataset. The export paths all begin by writing that dataset to a temporary XML file
' through OutputToTempXML. HandleEnabling is called after each change to keep the buttons and
' menus in step with what the dataset holds.
Imports System.Configuration
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.IO
Imports System.Math
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Web.Mail
Imports System.Environment
Imports System.Xml.Xsl
Imports ICSharpCode.SharpZipLib.Zip

Public Class frmMain
    ''' <summary>
    ''' The Job row that new folder rows are attached to; it is replaced by the first Job row of a
    ''' file when one is opened.
    ''' </summary>
    Private m_ThisJob As JobInfo.JobRow
    ''' <summary>
    ''' Path of the file last saved or opened; it is reset to empty whenever the folder list changes
    ''' or a scan runs.
    ''' </summary>
    Private m_SavedToFile As String = String.Empty

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    ''' <summary>
    ''' Windows Forms and the shell folder dialog need a single-threaded apartment, so the entry
    ''' point is marked STAThread.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Every session needs a Job row before any folder can be added. If it cannot be created, the
    ''' error is reported and the form closes instead of running without one.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_SavedToFile = String.Empty
            m_ThisJob = JobInfo1.Job.AddJobRow(DateTime.Now, Environment.UserName)
        Catch ex As Exception
            Me.ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            MessageBox.Show("Unable to initiate a new indexing job--I'm gonna have to bail.", "Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the chosen directory as a new folder row only if it still exists on disk. The new row
    ''' starts with zero values and a False flag, and it is linked to m_ThisJob.
    ''' </summary>
    Private Sub cmdAddFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click
        Try
            m_SavedToFile = String.Empty

            Dim bfc As New clsBrowseForFolder
            With bfc
                .StartLocation = clsBrowseForFolder.eStartLocation.MyComputer
                ' Limits the dialog to real file-system folders, so .Filename is a directory path
                ' that Directory.Exists can check.
                .Style = clsBrowseForFolder.eStyle.RestrictToFilesystem

                If .ShowDialog = _
                   System.Windows.Forms.DialogResult.OK Then
                    If Directory.Exists(.Filename) Then
                        JobInfo1.JobFolders.AddJobFoldersRow(.Filename, 0, 0, 0, False, m_ThisJob)
                        Me.HandleEnabling()
                    Else
                        MessageBox.Show("No such directory as """ & .Filename & """.  Please select another.", _
                                        "Nonexistant directory", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End With
        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' If the grid has no current row, the cast or the Delete throws, and ErrorBackstop reports it.
    ''' The Finally block then recomputes the enabled state, which matters when the last folder is
    ''' removed.
    ''' </summary>
    Private Sub cmdRemoveFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveFolder.Click
        Try
            m_SavedToFile = String.Empty

            ' The grid's current row is taken from the grid's own view of the table, so the
            ' selected folder goes also when the list is sorted.
            CType(BindingContext(dgJobFolders.DataSource, dgJobFolders.DataMember).Current, DataRowView).Delete()
        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Finally
            Me.HandleEnabling()
        End Try
    End Sub

    ''' <summary>
    ''' One start time covers the whole run, so the minutes shown after each folder are counted from
    ''' the click, not from that folder's own start. For example, 90 elapsed seconds gives 90 / 60 =
    ''' 1.5, which is shown as "1.50".
    ''' </summary>
    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        Try
            Dim dtStart As DateTime = DateTime.Now

            'Iterate over the contained folders
            Dim dr As JobInfo.JobFoldersRow
            ' Folders whose Scanned flag is already set are skipped, so pressing Start again only
            ' processes folders added since the last run.
            For Each dr In JobInfo1.JobFolders

                ' Have we already scanned this one?
                If Not dr.Scanned Then
                    m_SavedToFile = String.Empty

                    'Nope, let's scan it
                    Dim dirRoot As New JobRoot(dr.Path)
                    With dirRoot
                        .JobFolder = dr
                        ' The JobRoot is given the dataset's own tables, so its results and
                        ' problems are written straight into JobInfo1 and appear in the grid and
                        ' in any export.
                        .ContainedFiles = JobInfo1.ContainedFiles
                        .FileTypes = JobInfo1.FileTypes
                        .ProblemsTo = JobInfo1.Problems
                        .StatusBar = sb
                        ' Scan returns a summary string, and that string becomes the status text
                        ' before the elapsed time is appended to it.
                        sb.Text = .Scan
                        Dim dtCompletion As DateTime = DateTime.Now
                        Dim tsDelta As TimeSpan = dtCompletion.Subtract(dtStart)
                        sb.Text &= " (in " & _
                                            (tsDelta.TotalSeconds / 60).ToString("N2") & _
                                            " minutes)."
                    End With

                End If
            Next
        Catch ex As Exception
            Me.ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Finally
            Me.HandleEnabling()
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the whole dataset, including the job, folders, contained files, file types and
    ''' problems, to the chosen XML file.
    ''' </summary>
    Private Sub mnuFileSave_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click
        Try
            If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                JobInfo1.WriteXml(sfd.FileName)
                m_SavedToFile = sfd.FileName
            End If
        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the session's own Job row before loading, so that after the read the first Job row
    ''' is the one from the file. That row becomes m_ThisJob, and later folder rows attach to it.
    ''' </summary>
    Private Sub mnuFileOpen_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click
        Try
            If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                With Me
                    .JobInfo1.Job.RemoveJobRow(m_ThisJob)
                    Dim xrs As New XmlReaderSettings
                    ' DTD processing is turned off for the job file, so a document that contains a
                    ' DTD is rejected and the error goes to ErrorBackstop.
                    xrs.DtdProcessing = DtdProcessing.Prohibit
                    Using xr As XmlReader = XmlReader.Create(ofd.FileName, xrs)
                        .JobInfo1.ReadXml(xr)
                    End Using
                    m_ThisJob = .JobInfo1.Job(0)
                    .HandleEnabling()
                    m_SavedToFile = ofd.FileName
                End With
            End If
        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub mnuHelpAbout_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Try
            Dim f As New frmAbout
            f.Show()
        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' GetTempFileName creates an empty .tmp file. Only its name is kept, with the extension
    ''' changed, so for example tmpAB12.tmp becomes tmpAB12.xml, and the .tmp file is deleted. On
    ''' any error the report is shown and the function ends without a Return, so callers receive
    ''' Nothing and must check for it.
    ''' </summary>
    Private Function OutputToTempXML() As String
        Try
            Dim strTemp As String = Path.GetTempFileName
            Dim strRet As String = Path.ChangeExtension(strTemp, "xml")
            If File.Exists(strTemp) Then
                File.Delete(strTemp)
            End If
            sb.Text = "Writing temporary XML file..."
            JobInfo1.WriteXml(strRet)
            Return strRet
        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' Turns the dataset into an HTML report and opens it. The XML is written to a temporary file,
    ''' transformed with a stylesheet, the XML is deleted, and the HTML file is kept so that the
    ''' viewer can read it.
    ''' </summary>
    Private Sub mnuFileOutputToBrowser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOutputToBrowser.Click

        Try
            Dim xsltResults As New System.Xml.Xsl.XslTransform
            Dim strTempXML As String = Me.OutputToTempXML
            If strTempXML Is Nothing Then Exit Sub
            Dim strTempHTML As String = Path.ChangeExtension(strTempXML, "html")

            sb.Text = "Locating XSLT File..."
            ' The stylesheet is looked for in the folder that holds the running assembly, so it
            ' has to be shipped next to the executable under this exact name.
            Dim strPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            strPath = Path.GetDirectoryName(strPath)
            strPath &= "\" & "JobInfoToHTMLWithFileDetail.xslt"
            With xsltResults
                sb.Text = "Loading transform file..."
                .Load(strPath)

                ' Transform the .xml file to a .html file
                sb.Text = "Transforming XML file... " & _
                            "Please be patient--it only looks like I'm not responding 8^)"
                .Transform(strTempXML, strTempHTML)
            End With

            'Delete the temp XML file
            sb.Text = "Deleting " & strTempXML
            File.Delete(strTempXML)

            sb.Text = "Starting your browser..."
            ' Handing a file URI to Process.Start opens the report in the default program for
            ' .html files.
            Process.Start("file:\\" & strTempHTML)
        Catch ex As Exception
            Me.ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the dataset to temporary XML, zips it, and tries direct SMTP first. Only when
    ''' TrySMTPMail returns False does it open a mailto: link, with the recipient taken from the
    ''' MailJobFilesTo app setting.
    ''' </summary>
    Private Sub mnuFileSendtoDojo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSendtoDojo.Click
        Try
            ' output the results to a temp file, zip it and try to e-mail it to Dojo.  
            Dim strTempXML As String = Me.OutputToTempXML
            If strTempXML Is Nothing Then Exit Sub
            Dim strTempZip As String = Me.ZipTempFile(strTempXML)

            ' fall back to mailto: if the SMTP thing didn't work
            If Not Me.TrySMTPMail(strTempZip) Then
                sb.Text = "SMTP didn't work out--trying MailTo:"
                ' The body repeats the zip path so the user can attach the file by hand if the
                ' mail client ignores the Attach parameter.
                Dim s As String = "mailto:" & _
                            ConfigurationSettings.AppSettings("MailJobFilesTo") & _
                            "?Subject=File Indexer Job Output " & _
                            "&cc=indexer.support@mail.example&" & _
                            "Attach=" & strTempZip & _
                            "&body=Please don't forget to attach the file: " & strTempZip
                Process.Start(s)
            End If


        Catch ex As Exception
            ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only after Send completes. Any exception, including one from building the
    ''' attachment, is caught without a report and turned into False, so the caller can fall back to
    ''' mailto:.
    ''' </summary>
    Private Function TrySMTPMail(ByVal strAttachment As String) As Boolean
        Try
            Dim msg As New MailMessage
            Dim fa As New MailAttachment(strAttachment)

            msg.To = ConfigurationSettings.AppSettings("MailJobFilesTo")
            msg.From = "File Indexer program (via the local SMTP service on " & _
                                        Environment.MachineName & ") <" & _
                                        Environment.UserName & "@" & Environment.MachineName & ">"
            msg.Body = "This message was automatically sent from " & _
                       Environment.UserDomainName & "\" & _
                       Environment.UserName & "." & _
                       Environment.NewLine & _
                       "The attached file is a zip archive containing an XML file " & _
                       "that can be opened with the File Indexer."
            msg.Attachments.Add(fa)

            sb.Text = "Attempting to e-mail the zip file via the local SMTP server " & _
                            "(if there is one)..."

            ' SmtpServer is not set in this method, so Send uses the server already held in the
            ' shared SmtpMail settings, which by default is the local SMTP service.
            SmtpMail.Send(msg)
            MessageBox.Show("Your data has been sent to Dojo", "Thank you!", _
                            MessageBoxButtons.OK, MessageBoxIcon.None)
            sb.Text = "Message sent."
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Packs a single file into a zip archive placed beside it with a .zip extension, and returns
    ''' the archive's path. A missing input file raises FileNotFoundException, which the caller's
    ''' handler reports.
    ''' </summary>
    Private Function ZipTempFile(ByVal strTemp As String) As String
        Dim strZip As String = Path.ChangeExtension(strTemp, "zip")

        ' Opens/creates the zip file.
        If File.Exists(strTemp) Then
            sb.Text = "Opening XML file..."
            Dim fis As New FileStream(strTemp, FileMode.Open)
            ' The whole file is read into one buffer sized to its length, so its size has to fit
            ' in an Integer.
            Dim intBufferSize As Integer = CType(fis.Length, Integer)
            Dim code(intBufferSize - 1) As Byte
            Dim zOS As New ZipOutputStream(File.Create(strZip))
            ' The entry is named with the full temporary path that was passed in.
            Dim ze As New ZipEntry(strTemp)
            sb.Text = "Zipping the file..."

            ' Set the compression level.
            With zOS
                ' Uses compression level 5 on SharpZipLib's scale of 0 to 9, a middle setting
                ' between speed and size.
                .SetLevel(5)

                ' Read into the uncompressed stream. 
                fis.Read(code, 0, code.Length)
                fis.Close()

                ' Define the entry as the file being compressed.
                .PutNextEntry(ze)

                ' Write the uncompressed stream to 
                ' the compressed stream.
                .Write(code, 0, code.Length)

                ' Tidy up.
                .Finish()
                .Close()

            End With
        Else
            Throw New FileNotFoundException("Can't find file """ & strTemp & _
                                            """")
        End If
        Return strZip
    End Function

    ''' <summary>
    ''' Shows a hint in the status bar for the item being hovered or clicked. Menu items are matched
    ''' by their exact Text, including the &amp; accelerator marks, so renaming a menu item without
    ''' updating this list sends it to the Case Else message box. The Finally block always writes
    ''' Stat, so the text "Ready." appears after an error or after a menu closes.
    ''' </summary>
    Private Sub StatusBarHelp(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles mnuFile.Select, mnuFileOpen.Select, _
                            mnuFileSave.Select, mnuFileOutputToBrowser.Select, mnuFileSendtoDojo.Select, _
                            mnuFileExit.Select, mnuHelp.Select, mnuHelpAbout.Select, _
                            dgJobFolders.Click, MyBase.Click, MyBase.MenuComplete
        Dim mi As MenuItem
        Dim Stat As String = "Ready."

        Try
            Dim strType As String = sender.GetType.ToString
            Select Case strType
                Case "System.Windows.Forms.MenuItem"
                    mi = DirectCast(sender, MenuItem)

                    Select Case mi.Text
                        Case "&File"
                            Stat = "Open/Close job files; Exit the program."
                        Case "&Open"
                            Stat = "Open a previously saved job file."
                        Case "&Save"
                            Stat = "Save this Folder information to a file."
                        Case "Output to &Browser"
                            Stat = "View this Folder information in your web browser"
                        Case "E&xit"
                            Stat = "Exit this program"
                        Case "&Help", "&About"
                            Stat = "View information about this program."
                        Case "Send to &Dojo"
                            Stat = "Output the results to a file, " & _
                                    "and send the file via e-mail to Dojo."
                        Case Else
                            MessageBox.Show("Text was " & mi.Text)
                    End Select
                Case "System.Windows.Forms.DataGrid"
                    Stat = "Click on the column names to sort the data."
                Case Else
                    Stat = "Ready."
            End Select

        Catch ex As Exception
            Me.ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Finally
            sb.Text = Stat
        End Try

    End Sub

    ''' <summary>
    ''' Re-derives the enabled state from the dataset alone. Start, Remove, Save and Output need at
    ''' least one folder. Grid navigation into child rows, and the matching tooltip, need at least
    ''' one contained-file or file-type row.
    ''' </summary>
    Private Sub HandleEnabling()
        Const strDefault As String = "Use the Add and Remove buttons above to manage this list"
        Dim blnHasSomeFolders As Boolean
        Dim blnHasSomeHits As Boolean

        Dim strTip As String = strDefault

        Try
            With Me.JobInfo1
                blnHasSomeFolders = (.JobFolders.Count > 0)
                blnHasSomeHits = (.ContainedFiles.Count() + _
                                  .FileTypes.Count()) > 0

            End With
            With Me
                .cmdStart.Enabled = blnHasSomeFolders
                .cmdRemoveFolder.Enabled = blnHasSomeFolders
                .mnuFileOutputToBrowser.Enabled = blnHasSomeFolders
                .mnuFileSave.Enabled = blnHasSomeFolders
                .dgJobFolders.AllowNavigation = blnHasSomeHits
            End With
            If blnHasSomeHits Then
                strTip = "Click the plus signs at the left of each row to view details."
            End If
            tt.SetToolTip(Me.dgJobFolders, strTip)


        Catch ex As Exception
            Me.ErrorBackstop(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so other forms can use the same reporting. The message names the failing method and
    ''' the address from the MailErrorsTo app setting.
    ''' </summary>
    Friend Shared Sub ErrorBackstop(ByVal e As Exception, ByVal FuncName As String)
        Dim strWhat As String = "Frightfully sorry--" & _
                                "you've run into an unanticipated runtime error. " & _
                                Environment.NewLine & _
                                "The error is: """ & e.Message & """" & _
                                Environment.NewLine & _
                                "It occurred in function " & FuncName & "." & _
                                Environment.NewLine & _
                                Environment.NewLine & _
                                "Please send an e-mail to " & _
                                ConfigurationSettings.AppSettings("MailErrorsTo") & _
                                " to inform Dojo of the error so that we can correct it."
        MessageBox.Show(strWhat, "Unanticipated Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MessageBox.Show(Environment.OSVersion.ToString)
    End Sub

    ''' <summary>
    ''' Moving forward into child rows tells the user how to go back, and moving back restores the
    ''' hint about expanding rows.
    ''' </summary>
    Private Sub DGNavigation(ByVal sender As System.Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles dgJobFolders.Navigate
        Dim strTip As String = "Click the blue arrow icon" & _
                               " in the upper right corner to navigate back to the folder list."
        If Not ne.Forward Then
            strTip = "Click the plus signs at the left of each row to view details."
        End If
        tt.SetToolTip(Me.dgJobFolders, strTip)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim msg As New MailMessage
        Dim fa As New MailAttachment("c:\boot.ini")
        With msg
            .Attachments.Add(fa)
            .To = "indexer.support@mail.example"
            .From = "File Indexer"
            .Body = "Nobody should ever see this..."
        End With
        SmtpMail.SmtpServer = "smtp.charter.net"
        SmtpMail.Send(msg)
    End Sub

    ''' <summary>
    ''' Opens the site with the shell's default handler for the address.
    ''' </summary>
    Private Sub pbDojoLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbDojoLogo.Click
        Process.Start("http:\\www.galnotec.com")
    End Sub
End Class
