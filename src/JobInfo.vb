Imports System.Reflection

''' <summary>
''' The job's typed DataSet: one Job row (date, user), its JobFolders rows, and for each folder its
''' ContainedFiles, FileTypes and Problems rows. The rows are nested in the XML that WriteXml writes,
''' and the keys that link them are hidden from it, so ReadXml links the rows by their nesting and
''' numbers them anew: rows added after an Open get keys that don't clash.
''' </summary>
Public Class JobInfo
    Inherits DataSet

    ''' <summary>
    ''' Each table is made once with the DataSet and never reassigned, so the typed properties below
    ''' and the Tables collection always hold the same five objects.
    ''' </summary>
    Private m_Job As New JobDataTable
    Private m_JobFolders As New JobFoldersDataTable
    Private m_ContainedFiles As New ContainedFilesDataTable
    Private m_FileTypes As New FileTypesDataTable
    Private m_Problems As New ProblemsDataTable

    Public Sub New()
        MyBase.New("JobInfo")
        ' The tables join Tables before any Relate call, because Relations.Add needs both the
        ' parent and the child table to belong to this DataSet.
        Tables.AddRange(New DataTable() {m_Job, m_JobFolders, m_ContainedFiles, m_FileTypes, m_Problems})
        ' Relate appends the parent's key column to the end of the child, so JobFolders gains an
        ' Integer JobID after Scanned; AddJobFoldersRow depends on that position.
        Relate(m_Job, m_JobFolders)
        ' ContainedFiles, FileTypes and Problems have no key of their own, so each gets only the
        ' JobFolderID column from its one relation, and FolderItemRow finds that relation as
        ' ParentRelations(0).
        Relate(m_JobFolders, m_ContainedFiles)
        Relate(m_JobFolders, m_FileTypes)
        Relate(m_JobFolders, m_Problems)
    End Sub

    ' The relation is named Parent_Child, e.g. JobFolders_ContainedFiles; deleting a parent deletes
    ' its children.
    Private Sub Relate(ByVal Parent As DataTable, ByVal Child As DataTable)
        ' Only a table built with a Key can be a parent: for a keyless table PrimaryKey is an
        ' empty array and indexing it throws.
        Dim dc As DataColumn = Parent.PrimaryKey(0)
        ' Columns.Add returns the child's new column (same name and type as the parent key), which
        ' becomes the relation's child column; Nested makes WriteXml put each child element inside
        ' its parent's element, which is what ReadXml later links by.
        Relations.Add(Parent.TableName & "_" & Child.TableName, dc, _
                      Child.Columns.Add(dc.ColumnName, dc.DataType)).Nested = True
        ' This runs after the relation exists and targets the column just added, so the link is
        ' written only as the nesting, never as a value of its own.
        Child.Columns(dc.ColumnName).ColumnMapping = MappingType.Hidden
    End Sub

    ''' <summary>
    ''' Each property returns the field itself, so rows added through it are in the DataSet and are
    ''' written by WriteXml.
    ''' </summary>
    Public ReadOnly Property Job() As JobDataTable
        Get
            Return m_Job
        End Get
    End Property

    Public ReadOnly Property JobFolders() As JobFoldersDataTable
        Get
            Return m_JobFolders
        End Get
    End Property

    Public ReadOnly Property ContainedFiles() As ContainedFilesDataTable
        Get
            Return m_ContainedFiles
        End Get
    End Property

    Public ReadOnly Property FileTypes() As FileTypesDataTable
        Get
            Return m_FileTypes
        End Get
    End Property

    Public ReadOnly Property Problems() As ProblemsDataTable
        Get
            Return m_Problems
        End Get
    End Property

    ''' <summary>
    ''' What every table shares: its rows are made as TRow, counted, indexed and walked with For Each.
    ''' A table with a Key name gets that auto-numbered, hidden key column.
    ''' </summary>
    Public MustInherit Class JobInfoTable(Of TRow As DataRow)
        Inherits DataTable
        Implements IEnumerable

        ''' <summary>
        ''' Columns must hold an even count of items, alternating name and Type; an odd count makes
        ''' Columns(i + 1) index past the end and throw.
        ''' </summary>
        Protected Sub New(ByVal TableName As String, ByVal Key As String, ByVal ParamArray Columns() As Object)
            MyBase.New(TableName)
            If Key <> String.Empty Then
                ' The key is added before the other columns, so it is column 0; the Add methods
                ' pass Nothing in that place.
                Dim dc As DataColumn = Me.Columns.Add(Key, GetType(Integer))
                ' With the default seed 0 and step 1, the first row gets 0, the next 1, and so on;
                ' a Nothing given for this column in Rows.Add takes the next number.
                dc.AutoIncrement = True
                dc.ColumnMapping = MappingType.Hidden
                ' Being the primary key makes the column unique and is what Relate reads as
                ' PrimaryKey(0).
                PrimaryKey = New DataColumn() {dc}
            End If
            ' Columns come in pairs: a name and its type.
            For i As Integer = 0 To Columns.Length - 1 Step 2
                Me.Columns.Add(Columns(i), Columns(i + 1))
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Rows(Index) is a plain DataRow; the conversion to TRow holds because GetRowType and
        ''' NewRowFromBuilder make every row of the table a TRow. An Index outside 0 to Count - 1
        ''' throws.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TRow
            Get
                Return Rows(Index)
            End Get
        End Property

        ''' <summary>
        ''' For Each over a table yields its rows as Object, in the order of Rows.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Rows.GetEnumerator()
        End Function

        ''' <summary>
        ''' DataTable asks for this type when it builds rows, so NewRow, Rows.Add(values) and
        ''' ReadXml all create TRow instances.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(TRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
            ' NonPublic is needed because each row class has only a Friend constructor; a TRow
            ' with no constructor taking a DataRowBuilder makes CreateInstance throw.
            Return Activator.CreateInstance(GetType(TRow), BindingFlags.Instance Or BindingFlags.NonPublic, _
                                            Nothing, New Object() {Builder}, Nothing)
        End Function
    End Class

    Public Class JobDataTable
        Inherits JobInfoTable(Of JobRow)

        Public Sub New()
            ' The columns end up as JobID (0), Date (1) and User (2); Job is never a child, so
            ' nothing is appended.
            MyBase.New("Job", "JobID", "Date", GetType(DateTime), "User", GetType(String))
        End Sub

        Public Function AddJobRow(ByVal JobDate As DateTime, ByVal User As String) As JobRow
            ' Nothing takes the next JobID; the returned DataRow is converted to JobRow.
            Return Rows.Add(Nothing, JobDate, User)
        End Function

        Public Sub RemoveJobRow(ByVal Row As JobRow)
            Rows.Remove(Row)
        End Sub
    End Class

    Public Class JobFoldersDataTable
        Inherits JobInfoTable(Of JobFoldersRow)

        Public Sub New()
            ' With the JobID that Relate appends, the columns are JobFolderID (0), Path to Scanned
            ' (1 to 5) and JobID (6).
            MyBase.New("JobFolders", "JobFolderID", "Path", GetType(String), "TotalBytes", GetType(Long), _
                       "NumFiles", GetType(Integer), "NumFolders", GetType(Integer), "Scanned", GetType(Boolean))
        End Sub

        Public Function AddJobFoldersRow(ByVal Path As String, ByVal TotalBytes As Long, ByVal NumFiles As Integer, _
                                         ByVal NumFolders As Integer, ByVal Scanned As Boolean, _
                                         ByVal ParentJobRow As JobRow) As JobFoldersRow
            ' The values follow the column order above, the parent's JobID landing in the appended
            ' last column; a JobID that no Job row has breaks the relation's constraint and
            ' Rows.Add throws.
            Return Rows.Add(Nothing, Path, TotalBytes, NumFiles, NumFolders, Scanned, ParentJobRow("JobID"))
        End Function
    End Class

    Public Class ContainedFilesDataTable
        Inherits JobInfoTable(Of ContainedFilesRow)

        Public Sub New()
            ' With String.Empty as Key there is no key column; the columns are Name, Extension,
            ' Size, SubFolder, then the JobFolderID that Relate appends.
            MyBase.New("ContainedFiles", String.Empty, "Name", GetType(String), "Extension", GetType(String), _
                       "Size", GetType(Long), "SubFolder", GetType(String))
        End Sub

        Public Function NewContainedFilesRow() As ContainedFilesRow
            ' The row is detached: the caller fills its fields and its JobFoldersRow and then
            ' passes it to AddContainedFilesRow.
            Return NewRow()
        End Function

        Public Sub AddContainedFilesRow(ByVal Row As ContainedFilesRow)
            ' Constraints are checked here; a row already in a table, or a JobFolderID that no
            ' folder has, makes Rows.Add throw.
            Rows.Add(Row)
        End Sub
    End Class

    Public Class FileTypesDataTable
        Inherits JobInfoTable(Of FileTypesRow)

        Public Sub New()
            ' The appended JobFolderID lands at index 4, so the first four ItemArray values are
            ' the type's own fields.
            MyBase.New("FileTypes", String.Empty, "Extension", GetType(String), "TypeName", GetType(String), _
                       "NumFiles", GetType(Integer), "TotalBytes", GetType(Long))
        End Sub

        Public Function NewFileTypesRow() As FileTypesRow
            Return NewRow()
        End Function

        Public Sub AddFileTypesRow(ByVal Row As FileTypesRow)
            Rows.Add(Row)
        End Sub
    End Class

    Public Class ProblemsDataTable
        Inherits JobInfoTable(Of ProblemsRow)

        Public Sub New()
            ' Problems has only these two text columns plus the appended JobFolderID.
            MyBase.New("Problems", String.Empty, "Description", GetType(String), "Details", GetType(String))
        End Sub

        Public Function NewProblemsRow() As ProblemsRow
            Return NewRow()
        End Function

        Public Sub AddProblemsRow(ByVal Row As ProblemsRow)
            Rows.Add(Row)
        End Sub
    End Class

    ''' <summary>
    ''' JobRow has no typed properties; its fields are read by name, as Job(0)("User").
    ''' </summary>
    Public Class JobRow
        Inherits DataRow

        ''' <summary>
        ''' Only NewRowFromBuilder reaches this constructor, through reflection.
        ''' </summary>
        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub
    End Class

    Public Class JobFoldersRow
        Inherits DataRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        ''' <summary>
        ''' Each property reads and writes the column by name; Me("Path") is an Object converted on
        ''' return, so reading a field that was never set (DBNull) throws instead of returning
        ''' Nothing.
        ''' </summary>
        Public Property Path() As String
            Get
                Return Me("Path")
            End Get
            Set(ByVal Value As String)
                Me("Path") = Value
            End Set
        End Property

        Public Property TotalBytes() As Long
            Get
                Return Me("TotalBytes")
            End Get
            Set(ByVal Value As Long)
                Me("TotalBytes") = Value
            End Set
        End Property

        Public Property NumFiles() As Integer
            Get
                Return Me("NumFiles")
            End Get
            Set(ByVal Value As Integer)
                Me("NumFiles") = Value
            End Set
        End Property

        Public Property NumFolders() As Integer
            Get
                Return Me("NumFolders")
            End Get
            Set(ByVal Value As Integer)
                Me("NumFolders") = Value
            End Set
        End Property

        Public Property Scanned() As Boolean
            Get
                Return Me("Scanned")
            End Get
            Set(ByVal Value As Boolean)
                Me("Scanned") = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A row that hangs off one JobFolders row: a file, a file type or a problem.
    ''' </summary>
    Public MustInherit Class FolderItemRow
        Inherits DataRow

        Protected Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        ''' <summary>
        ''' Each child table has exactly one parent relation, the one Relate made, so index 0 is it.
        ''' </summary>
        Public Property JobFoldersRow() As JobFoldersRow
            Get
                ' A row whose JobFolderID is empty or matches no folder gives Nothing.
                Return GetParentRow(Table.ParentRelations(0))
            End Get
            Set(ByVal Value As JobFoldersRow)
                ' SetParentRow copies the folder's JobFolderID into the hidden column, so it can
                ' be set on a detached row from NewContainedFilesRow before it is added.
                SetParentRow(Value, Table.ParentRelations(0))
            End Set
        End Property
    End Class

    Public Class ContainedFilesRow
        Inherits FolderItemRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        ''' <summary>
        ''' The properties go by column name, so their order here need not match the column order in
        ''' the constructor.
        ''' </summary>
        Public Property Extension() As String
            Get
                Return Me("Extension")
            End Get
            Set(ByVal Value As String)
                Me("Extension") = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me("Name")
            End Get
            Set(ByVal Value As String)
                Me("Name") = Value
            End Set
        End Property

        ''' <summary>
        ''' Size is Long like TotalBytes, so file sizes beyond the Integer range fit.
        ''' </summary>
        Public Property Size() As Long
            Get
                Return Me("Size")
            End Get
            Set(ByVal Value As Long)
                Me("Size") = Value
            End Set
        End Property

        Public Property SubFolder() As String
            Get
                Return Me("SubFolder")
            End Get
            Set(ByVal Value As String)
                Me("SubFolder") = Value
            End Set
        End Property
    End Class

    Public Class FileTypesRow
        Inherits FolderItemRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        Public Property Extension() As String
            Get
                Return Me("Extension")
            End Get
            Set(ByVal Value As String)
                Me("Extension") = Value
            End Set
        End Property

        Public Property TypeName() As String
            Get
                Return Me("TypeName")
            End Get
            Set(ByVal Value As String)
                Me("TypeName") = Value
            End Set
        End Property

        ''' <summary>
        ''' NumFiles and TotalBytes are plain columns set by whoever fills the row; nothing here
        ''' adds them up.
        ''' </summary>
        Public Property NumFiles() As Integer
            Get
                Return Me("NumFiles")
            End Get
            Set(ByVal Value As Integer)
                Me("NumFiles") = Value
            End Set
        End Property

        Public Property TotalBytes() As Long
            Get
                Return Me("TotalBytes")
            End Get
            Set(ByVal Value As Long)
                Me("TotalBytes") = Value
            End Set
        End Property
    End Class

    Public Class ProblemsRow
        Inherits FolderItemRow

        Friend Sub New(ByVal Builder As DataRowBuilder)
            MyBase.New(Builder)
        End Sub

        ''' <summary>
        ''' Description and Details are free text, and either may be left DBNull, in which case its
        ''' getter throws.
        ''' </summary>
        Public Property Description() As String
            Get
                Return Me("Description")
            End Get
            Set(ByVal Value As String)
                Me("Description") = Value
            End Set
        End Property

        Public Property Details() As String
            Get
                Return Me("Details")
            End Get
            Set(ByVal Value As String)
                Me("Details") = Value
            End Set
        End Property
    End Class
End Class
