' Builds and runs a DTS package that copies data from a SQL Server database into a Jet database.
' BuildPackage turns the two connection-string fields into key/value tables. It creates two SQL
' Server source connections and two Jet destination connections, and adds four steps whose names
' include SiteName. It then passes the package to the task-adding methods, executes it and reports
' failures through ShowFailedSteps. The Configure*Transform methods each attach a column-copy
' transformation to a data pump task, declaring paired source and destination columns through
' AddSourceColumn and AddDestinationColumn. The three public fields must be set before
' BuildPackage is called.
Partial Public Class PackageBuilder
    ''' <summary>
    ''' Semicolon-separated key=value pairs. BuildPackage reads data source, initial catalog, and
    ''' either user id with password or integrated security. Keys are matched after trimming and
    ''' lowercasing.
    ''' </summary>
    Public ServerConnectionString As String
    ''' <summary>
    ''' Inserted into the bracketed table name of each step's name, description and task name.
    ''' </summary>
    Public SiteName As String
    ''' <summary>
    ''' Only the "Data Source" entry is read, and its key must be written exactly that way, with the
    ''' same case and no surrounding spaces.
    ''' </summary>
    Public ClientConnectionString As String

    ''' <summary>
    ''' Reads ExecutionResult, so it only reports something useful after the package has been
    ''' executed.
    ''' </summary>
    Public Sub ShowFailedSteps(ByVal pkg As DTS.Package2)
        Dim startIndex As Integer = 1

        ' DTS collections are 1-based, so the loop runs from 1 through Count inclusive.
        For i As Integer = startIndex To pkg.Steps.Count
            If pkg.Steps.Item(i).ExecutionResult = DTS.DTSStepExecResult.DTSStepExecResult_Failure Then
                Dim errorCode, helpContext As Integer
                Dim errorSource, errorDescription, helpFile, interfaceId As String
                ' Fills the six locals by reference. Only the source and description are shown;
                ' the error code, help file, help context and interface id are discarded.
                pkg.Steps.Item(i).GetExecutionErrorInfo(errorCode, errorSource, errorDescription, helpFile, helpContext, interfaceId)
                ' Shows one modal box per failed step, so several failures mean several boxes in a
                ' row.
                MessageBox.Show(pkg.Steps.Item(i).Name & " failed" & vbCrLf & errorSource & vbCrLf & errorDescription)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Order matters: connections and steps are added before the task methods run, Execute comes
    ''' before ShowFailedSteps, and UnInitialize always runs last.
    ''' </summary>
    Public Sub BuildPackage()

        'Create an instance of the DTS package.
        Dim p As New DTS.Package2
        ' The Try has no Catch. Any exception, such as a duplicate key or a missing connection
        ' entry, runs the Finally block and then propagates to the caller.
        Try
        p.Name = "SQLserver2Access"
        p.WriteCompletionStatusToNTEventLog = False

        ' With FailOnError off, a failed step does not stop the package, so ShowFailedSteps can
        ' report every failed step rather than only the first.
        p.FailOnError = False
        p.PackagePriorityClass = DTS.DTSPackagePriorityClass.DTSPriorityClass_Normal
        ' Allows up to four steps at once, the same number of steps added below.
        p.MaxConcurrentSteps = 4
        p.LineageOptions = DTS.DTSLineageOptions.DTSLineage_None
        p.UseTransaction = True
        p.TransactionIsolationLevel = DTS.DTSIsolationLevel.DTSIsoLevel_ReadCommitted
        p.AutoCommitTransaction = True
        p.RepositoryMetadataOptions = DTS.DTSRepositoryMetadataOptions.DTSReposMetadata_Default
        p.UseOLEDBServiceComponents = True
        p.LogToSQLServer = False
        p.LogServerFlags = DTS.DTSSQLServerStorageFlags.DTSSQLStgFlag_Default
        p.FailPackageOnLogFailure = False
        p.ExplicitGlobalVariables = False
        p.PackageType = DTS.DTSPackageType.DTSPkgType_Default

        Dim cSource() As String
        Dim vSplit() As String

        Dim hsConn As New Hashtable
        Dim hsConnO As New Hashtable

        ' Example: "Data Source=srv; Initial Catalog=db" splits into "Data Source=srv" and "
        ' Initial Catalog=db", giving keys "data source" and "initial catalog" with values "srv"
        ' and "db". A repeated key makes Hashtable.Add throw.
        cSource = ServerConnectionString.Split(";"c)
        For i As Integer = 0 To cSource.Length - 1
            vSplit = Split(cSource(i), "=")
            ' Segments without "=", such as the empty piece after a trailing ";", are skipped.
            If vSplit.Length > 1 Then
                ' Keys are stored trimmed and in lowercase, to match the lookups below, which
                ' use lowercase names such as "user id" and "data source".
                hsConn.Add(vSplit(0).Trim().ToLower(), vSplit(1))
            End If
        Next


        cSource = ClientConnectionString.Split(";"c)
        For i As Integer = 0 To cSource.Length - 1
            vSplit = Split(cSource(i), "=")
            If vSplit.Length > 1 Then
                ' Keys are stored untrimmed and with their original case, unlike hsConn. A pair
                ' written as "data source=x", or with a space after the ";", will not be found by
                ' the "Data Source" lookups, and the Hashtable then returns Nothing.
                hsConnO.Add(vSplit(0), vSplit(1))
            End If
        Next

        '----- Add a OleDBConnection object to package  -----
        '*Create a new OleDBConnection object.
        Dim conn As DTS.Connection2

        '*Set the properties for the OleDBConnection.

        conn = CType(p.Connections.New("SQLOLEDB"), DTS.Connection2)
        conn.ConnectionProperties.Item("Persist Security Info").Value = True
        ' The presence of a user id selects SQL authentication; without one, the connection is
        ' marked trusted and the integrated security value is passed through.
        If hsConn.ContainsKey("user id") Then
            conn.ConnectionProperties.Item("User ID").Value = hsConn("user id")
            conn.UseTrustedConnection = False
            conn.UserID = hsConn("user id").ToString
            ' Requires a password entry whenever user id is present, because ToString on the
            ' Nothing returned for a missing key throws.
            conn.Password = hsConn("password").ToString
        Else
            conn.ConnectionProperties.Item("Integrated Security").Value = hsConn("integrated security")
            conn.UseTrustedConnection = True
        End If
        conn.ConnectionProperties.Item("Initial Catalog").Value = hsConn("initial catalog")
        conn.ConnectionProperties.Item("Data Source").Value = hsConn("data source")
        conn.ConnectionProperties.Item("Application Name").Value = "DTS Designer"
        conn.Name = "Source1"
        ' Connection IDs 1 to 4 are distinct within the package; each of the four connections gets
        ' its own.
        conn.ID = 1
        conn.Reusable = True
        ' Not connecting immediately defers opening the connection until the package uses it.
        conn.ConnectImmediate = False
        conn.ConnectionTimeout = 20
        conn.UseDSL = False

        ' Needs both data source and initial catalog in the string. The property assignments above
        ' would store Nothing, but ToString here throws when either is missing.
        conn.DataSource = hsConn("data source").ToString
        conn.Catalog = hsConn("initial catalog").ToString

        '*Add the OleDBConnection to the package's Connections collection.
        p.Connections.Add(conn)

        ' The package's collection now holds the connection, so the local reference is released
        ' and the variable is reused for the next connection.
        conn.ReleaseConnection()
        conn = Nothing

        '----- Add a OleDBConnection object to package  -----
        '*Create a new OleDBConnection object.

        conn = CType(p.Connections.New("Microsoft.Jet.OLEDB.4.0"), DTS.Connection2)

        '*Set the properties for the OleDBConnection.

        conn.ConnectionProperties.Item("Data Source").Value = hsConnO("Data Source")
        conn.ConnectionProperties.Item("Mode").Value = 3
        conn.Name = "Destination1"
        conn.ID = 2

        conn.Reusable = True
        conn.ConnectImmediate = False
        conn.ConnectionTimeout = 20
        conn.UseTrustedConnection = False
        conn.UseDSL = False

        p.Connections.Add(conn)

        conn.ReleaseConnection()
        conn = Nothing


        '----- Add a OleDBConnection object to package  -----
        '*Create a new OleDBConnection object.

        conn = CType(p.Connections.New("SQLOLEDB"), DTS.Connection2)

        '*Set the properties for the OleDBConnection.

        conn.ConnectionProperties.Item("Persist Security Info").Value = True
        If hsConn.ContainsKey("user id") Then
            conn.ConnectionProperties.Item("User ID").Value = hsConn("user id")
            conn.UseTrustedConnection = False
            conn.UserID = hsConn("user id").ToString
            conn.Password = hsConn("password").ToString
        Else
            conn.ConnectionProperties.Item("Integrated Security").Value = hsConn("integrated security")
            conn.UseTrustedConnection = True
        End If
        conn.ConnectionProperties.Item("Initial Catalog").Value = hsConn("initial catalog")
        conn.ConnectionProperties.Item("Data Source").Value = hsConn("data source")
        conn.ConnectionProperties.Item("Application Name").Value = "DTS Designer"
        conn.Name = "Source2"
        conn.ID = 3
        conn.Reusable = True
        conn.ConnectImmediate = False
        conn.ConnectionTimeout = 20
        conn.UseDSL = False

        conn.DataSource = hsConn("data source").ToString
        conn.Catalog = hsConn("initial catalog").ToString

        '*Add the OleDBConnection to the package's Connections collection.
        p.Connections.Add(conn)

        conn.ReleaseConnection()
        conn = Nothing

        '----- Add a OleDBConnection object to package  -----
        '*Create a new OleDBConnection object.

        conn = CType(p.Connections.New("Microsoft.Jet.OLEDB.4.0"), DTS.Connection2)

        '*Set the properties for the OleDBConnection.

        conn.ConnectionProperties.Item("Data Source").Value = hsConnO("Data Source")
        conn.ConnectionProperties.Item("Mode").Value = 3
        conn.Name = "Destination2"
        conn.ID = 4
        conn.Reusable = True
        conn.ConnectImmediate = False
        conn.ConnectionTimeout = 20
        conn.UseTrustedConnection = False
        conn.UseDSL = False

        p.Connections.Add(conn)

        conn.ReleaseConnection()
        conn = Nothing

        Dim step1 As DTS.Step

        step1 = p.Steps.New
        ' Example: SiteName "A" gives "Copy Data from [ItemsA] to CodeItems Step".
        step1.Name = "Copy Data from [Items" & SiteName & "] to CodeItems Step"
        step1.Description = "Copy Data from [Items" & SiteName & "] to CodeItems Step"
        step1.ExecutionStatus = DTS.DTSStepExecStatus.DTSStepExecStat_Waiting
        ' A step runs the task whose name equals TaskName, so this string must match exactly the
        ' name under which the corresponding task is added to the package.
        step1.TaskName = "Copy Data from [Items" & SiteName & "] to CodeItems Task"
        step1.CommitSuccess = False
        step1.RollbackFailure = False
        step1.ScriptLanguage = "VBScript"
        step1.AddGlobalVariables = True
        step1.RelativePriority = DTS.DTSStepRelativePriority.DTSStepRelativePriority_Normal
        step1.CloseConnection = False
        step1.ExecuteInMainThread = True
        step1.IsPackageDSORowset = False
        step1.JoinTransactionIfPresent = False
        step1.DisableStep = False

        ' No precedence constraints are added here, so this code imposes no order among the four
        ' steps.
        p.Steps.Add(step1)
        step1 = Nothing

        step1 = p.Steps.New
        step1.Name = "Copy Data from [Files" & SiteName & "] to CodeFiles Step"
        step1.Description = "Copy Data from [Files" & SiteName & "] to CodeFiles Step"
        step1.ExecutionStatus = DTS.DTSStepExecStatus.DTSStepExecStat_Waiting
        step1.TaskName = "Copy Data from [Files" & SiteName & "] to CodeFiles Task"
        step1.CommitSuccess = False
        step1.RollbackFailure = False
        step1.ScriptLanguage = "VBScript"
        step1.AddGlobalVariables = True
        step1.RelativePriority = DTS.DTSStepRelativePriority.DTSStepRelativePriority_Normal
        step1.CloseConnection = False
        step1.ExecuteInMainThread = True
        step1.IsPackageDSORowset = False
        step1.JoinTransactionIfPresent = False
        step1.DisableStep = False

        p.Steps.Add(step1)
        step1 = Nothing


        step1 = p.Steps.New
        step1.Name = "Copy Data from [Pics" & SiteName & "] to CodePics Step"
        step1.Description = "Copy Data from [Pics" & SiteName & "] to CodePics Step"
        step1.ExecutionStatus = DTS.DTSStepExecStatus.DTSStepExecStat_Waiting
        step1.TaskName = "Copy Data from [Pics" & SiteName & "] to CodePics Task"
        step1.CommitSuccess = False
        step1.RollbackFailure = False
        step1.ScriptLanguage = "VBScript"
        step1.AddGlobalVariables = True
        step1.RelativePriority = DTS.DTSStepRelativePriority.DTSStepRelativePriority_Normal
        step1.CloseConnection = False
        step1.ExecuteInMainThread = True
        step1.IsPackageDSORowset = False
        step1.JoinTransactionIfPresent = False
        step1.DisableStep = False

        p.Steps.Add(step1)
        step1 = Nothing


        step1 = p.Steps.New
        step1.Name = "Copy Data from [Web" & SiteName & "] to CodeWeb Step"
        step1.Description = "Copy Data from [Web" & SiteName & "] to CodeWeb Step"
        step1.ExecutionStatus = DTS.DTSStepExecStatus.DTSStepExecStat_Waiting
        step1.TaskName = "Copy Data from [Web" & SiteName & "] to CodeWeb Task"
        step1.CommitSuccess = False
        step1.RollbackFailure = False
        step1.ScriptLanguage = "VBScript"
        step1.AddGlobalVariables = True
        step1.RelativePriority = DTS.DTSStepRelativePriority.DTSStepRelativePriority_Normal
        step1.CloseConnection = False
        step1.ExecuteInMainThread = True
        step1.IsPackageDSORowset = False
        step1.JoinTransactionIfPresent = False
        step1.DisableStep = False

        p.Steps.Add(step1)
        step1 = Nothing

        ' These calls receive the package after its connections and steps exist and before
        ' Execute, so whatever they add runs as part of this execution.
        AddFileTask(p)
        AddCodeFileTask(p)
        AddPageTask(p)

        AddTextTask(p)

        ' Execute returns once the run ends, after which each step's ExecutionResult can be read.
        p.Execute()

        Me.ShowFailedSteps(p)

        ' Reached only when no exception occurred; on failure, the tables are simply dropped with
        ' the method's locals.
        hsConn.Clear()
        hsConn = Nothing
        hsConnO.Clear()
        hsConnO = Nothing
        Finally
            ' Runs on success and on exception, releasing the package's resources before the
            ' reference is dropped.
            p.UnInitialize()
            p = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds a direct-copy transformation with seven column pairs: ID, CodeID, Description, File,
    ''' two date columns and Size. The caller supplies the data pump task that receives it.
    ''' </summary>
    Public Sub ConfigureFileTransform(ByVal task As DTS.DataPumpTask2)
        Dim trans As DTS.Transformation = task.Transformations.New("DTS.DataPumpTransformCopy")
        '*Set the properties for the transformation.
        trans.Name = "DirectCopyXform"
        ' All four transformations use this same flag value.
        trans.TransformFlags = 63
        trans.ForceSourceBlobsBuffered = DTS.DTSForceMode.DTSForceMode_Default
        trans.ForceBlobsInMemory = False
        ' 1048576 bytes is 1 MiB, the same in-memory blob size in every transformation here.
        trans.InMemoryBlobSize = 1048576

        ' Source and destination columns are declared with matching ordinals 1 to 7, in the same
        ' order. Adding or removing a column means changing both lists together.
        AddSourceColumn(trans, "ID", 1, 16, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "CodeID", 2, 24, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "Description", 3, 104, 255, 130, 0, 0, True)
        AddSourceColumn(trans, "File", 4, 232, 0, 128, 0, 0, True)
        AddSourceColumn(trans, "OrigDateTime", 5, 120, 0, 135, 0, 0, True)
        AddSourceColumn(trans, "DateAdded", 6, 120, 0, 135, 0, 0, True)
        AddSourceColumn(trans, "Size", 7, 120, 0, 3, 0, 0, True)

        ' Flags and nullability can differ between the two sides; CodeID, for example, is
        ' non-nullable in the source but nullable in the destination.
        AddDestinationColumn(trans, "ID", 1, 90, 0, 3, 0, 0, False)
        AddDestinationColumn(trans, "CodeID", 2, 118, 0, 3, 0, 0, True)
        AddDestinationColumn(trans, "Description", 3, 102, 255, 130, 0, 0, True)
        AddDestinationColumn(trans, "File", 4, 230, 0, 128, 0, 0, True)
        ' The date columns use type code 135 on the source side and 7 on the destination, so the
        ' copy transformation converts between the two types.
        AddDestinationColumn(trans, "OrigDateTime", 5, 118, 0, 7, 0, 0, True)
        AddDestinationColumn(trans, "DateAdded", 6, 118, 0, 7, 0, 0, True)
        AddDestinationColumn(trans, "Size", 7, 118, 0, 3, 0, 0, True)
        Dim prProps As DTS.Properties
        prProps = trans.TransformServerProperties
        prProps = Nothing
        '*Add and release the transformation object.
        task.Transformations.Add(trans)
        trans = Nothing
    End Sub

    ''' <summary>
    ''' Same pattern as ConfigureFileTransform, with eleven column pairs from ID through Syntax.
    ''' </summary>
    Public Sub ConfigurePageTransform(ByVal task As DTS.DataPumpTask2)
        ' --- Create a column mapping.
        Dim trans As DTS.Transformation = task.Transformations.New("DTS.DataPumpTransformCopy")
        '*Set the properties for the transformation.
        trans.Name = "DirectCopyXform"
        trans.TransformFlags = 63
        ' Forces source blobs to be buffered in every case, as the text transformation also does;
        ' the two file transformations leave this at the default.
        trans.ForceSourceBlobsBuffered = DTS.DTSForceMode.DTSForceMode_Always
        trans.ForceBlobsInMemory = False
        trans.InMemoryBlobSize = 1048576

        AddSourceColumn(trans, "ID", 1, 16, 0, 3, 0, 0, False)
        ' Description is non-nullable on both sides here, unlike in the file transformations.
        AddSourceColumn(trans, "Description", 2, 8, 255, 130, 0, 0, False)
        AddSourceColumn(trans, "Code", 3, 232, 0, 130, 0, 0, True)
        AddSourceColumn(trans, "bChild", 4, 24, 0, 11, 0, 0, False)
        AddSourceColumn(trans, "iSort", 5, 24, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "ParentID", 6, 24, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "Notes", 7, 232, 0, 130, 0, 0, True)
        AddSourceColumn(trans, "NotesText", 8, 232, 0, 130, 0, 0, True)
        AddSourceColumn(trans, "Bookmark", 9, 24, 0, 11, 0, 0, False)
        AddSourceColumn(trans, "DateAdded", 10, 120, 0, 135, 0, 0, True)
        AddSourceColumn(trans, "Syntax", 11, 24, 0, 3, 0, 0, False)

        AddDestinationColumn(trans, "ID", 1, 90, 0, 3, 0, 0, False)
        AddDestinationColumn(trans, "Description", 2, 70, 255, 130, 0, 0, False)
        AddDestinationColumn(trans, "Code", 3, 230, 0, 130, 0, 0, True)
        AddDestinationColumn(trans, "bChild", 4, 86, 0, 11, 0, 0, False)
        ' iSort, ParentID and Syntax are non-nullable in the source but nullable in the
        ' destination.
        AddDestinationColumn(trans, "iSort", 5, 118, 0, 3, 0, 0, True)
        AddDestinationColumn(trans, "ParentID", 6, 118, 0, 3, 0, 0, True)
        AddDestinationColumn(trans, "Notes", 7, 230, 0, 130, 0, 0, True)
        AddDestinationColumn(trans, "NotesText", 8, 230, 0, 130, 0, 0, True)
        AddDestinationColumn(trans, "Bookmark", 9, 86, 0, 11, 0, 0, False)
        AddDestinationColumn(trans, "DateAdded", 10, 118, 0, 7, 0, 0, True)
        AddDestinationColumn(trans, "Syntax", 11, 118, 0, 3, 0, 0, True)
        Dim prProps As DTS.Properties
        prProps = trans.TransformServerProperties
        prProps = Nothing
        '*Add and release the transformation object.
        task.Transformations.Add(trans)
        trans = Nothing
    End Sub

    ''' <summary>
    ''' Same first four column pairs as ConfigureFileTransform, without the date and Size columns.
    ''' </summary>
    Public Sub ConfigureCodeFileTransform(ByVal task As DTS.DataPumpTask2)
        Dim trans As DTS.Transformation = task.Transformations.New("DTS.DataPumpTransformCopy")
        '*Set the properties for the transformation.
        trans.Name = "DirectCopyXform"
        trans.TransformFlags = 63
        trans.ForceSourceBlobsBuffered = DTS.DTSForceMode.DTSForceMode_Default
        trans.ForceBlobsInMemory = False
        trans.InMemoryBlobSize = 1048576

        AddSourceColumn(trans, "ID", 1, 16, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "CodeID", 2, 24, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "Description", 3, 104, 255, 130, 0, 0, True)
        AddSourceColumn(trans, "File", 4, 232, 0, 128, 0, 0, True)

        AddDestinationColumn(trans, "ID", 1, 90, 0, 3, 0, 0, False)
        AddDestinationColumn(trans, "CodeID", 2, 118, 0, 3, 0, 0, True)
        AddDestinationColumn(trans, "Description", 3, 102, 255, 130, 0, 0, True)
        AddDestinationColumn(trans, "File", 4, 230, 0, 128, 0, 0, True)
        Dim prProps As DTS.Properties
        prProps = trans.TransformServerProperties
        prProps = Nothing
        '*Add and release the transformation object.
        task.Transformations.Add(trans)
        trans = Nothing
    End Sub

    ''' <summary>
    ''' Maps four columns starting at CodeID; there is no ID column, so CodeID takes ordinal 1.
    ''' </summary>
    Public Sub ConfigureTextTransform(ByVal task As DTS.DataPumpTask2)
        ' --- Create a column mapping.
        Dim trans As DTS.Transformation = task.Transformations.New("DTS.DataPumpTransformCopy")

        '*Set the properties for the transformation.
        trans.Name = "DirectCopyXform"
        trans.TransformFlags = 63
        trans.ForceSourceBlobsBuffered = DTS.DTSForceMode.DTSForceMode_Always
        trans.ForceBlobsInMemory = False
        trans.InMemoryBlobSize = 1048576

        AddSourceColumn(trans, "CodeID", 1, 24, 0, 3, 0, 0, False)
        AddSourceColumn(trans, "Description", 2, 104, 255, 130, 0, 0, True)
        ' File is non-nullable on both sides here and carries flag values different from those in
        ' the other transformations.
        AddSourceColumn(trans, "File", 3, 136, 0, 128, 0, 0, False)
        AddSourceColumn(trans, "TextBody", 4, 232, 0, 130, 0, 0, True)

        AddDestinationColumn(trans, "CodeID", 1, 86, 0, 3, 0, 0, False)
        AddDestinationColumn(trans, "Description", 2, 102, 255, 130, 0, 0, True)
        AddDestinationColumn(trans, "File", 3, 198, 0, 128, 0, 0, False)
        AddDestinationColumn(trans, "TextBody", 4, 230, 0, 130, 0, 0, True)
        Dim prProps As DTS.Properties
        prProps = trans.TransformServerProperties
        prProps = Nothing
        '*Add and release the transformation object.
        task.Transformations.Add(trans)
        trans = Nothing
    End Sub

    ''' <summary>
    ''' Creates the column through SourceColumns.New, then sets all eight of its values from the
    ''' arguments, repeating the name and ordinal already given to New. Only the column collection
    ''' of the passed transformation is changed.
    ''' </summary>
    Private Sub AddSourceColumn(ByRef trans As DTS.Transformation, ByVal columnName As String, ByVal ordinal As Integer, ByVal flags As Integer, ByVal size As Integer, ByVal dataType As Integer, ByVal precision As Integer, ByVal numericScale As Integer, ByVal nullable As Boolean)
        ' Create a source column.
        Dim column As DTS.Column = trans.SourceColumns.New(columnName, ordinal)

        column.Name = columnName
        column.Ordinal = ordinal
        column.Flags = flags
        column.Size = size
        column.DataType = dataType
        column.Precision = precision
        column.NumericScale = numericScale
        column.Nullable = nullable

        ' The column counts as part of the transformation only after this Add; clearing the local
        ' afterwards releases just this method's reference.
        trans.SourceColumns.Add(column)
        column = Nothing
    End Sub

    ''' <summary>
    ''' Mirrors AddSourceColumn for the destination side with the same argument layout, so every
    ''' call to one can be written as a parallel call to the other.
    ''' </summary>
    Private Sub AddDestinationColumn(ByRef trans As DTS.Transformation, ByVal columnName As String, ByVal ordinal As Integer, ByVal flags As Integer, ByVal size As Integer, ByVal dataType As Integer, ByVal precision As Integer, ByVal numericScale As Integer, ByVal nullable As Boolean)
        ' Create a destination column.
        Dim column As DTS.Column = trans.DestinationColumns.New(columnName, ordinal)

        column.Name = columnName
        column.Ordinal = ordinal
        column.Flags = flags
        column.Size = size
        column.DataType = dataType
        column.Precision = precision
        column.NumericScale = numericScale
        column.Nullable = nullable

        ' Adds the column to DestinationColumns; as on the source side, it takes effect only
        ' through this Add.
        trans.DestinationColumns.Add(column)
        column = Nothing
    End Sub

End Class
