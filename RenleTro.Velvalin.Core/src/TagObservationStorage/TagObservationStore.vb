Imports RenleTro.Velvalin.Core
Imports System.Threading
Imports System.IO
Imports System.Text
Imports System.Data.SqlServerCe

Imports System.Data.SqlClient

Imports RenleTro.Data
Imports RenleTro.Logger


Namespace Global.TagObservationStorage



''' <summary>
''' Keeps a cached row count in step with the table, and signals a wait handle while that count is
''' above zero.
''' </summary>
Friend Class TagObservationStore


    ''' <summary>
    ''' Written to the version file only when a new database file is created.
    ''' </summary>
    Private Const DBVERSION As String = "1.0"
    ''' <summary>
    ''' The name under which the current database version shall be identified
    ''' in the internal properties table
    ''' </summary>
    Private Const VERSIONPROP As String = "DBVersion"

    ''' <summary>
    ''' File name addendum of the compact SQL DB file
    ''' </summary>
    Private Const COMPACTDB As String = "TagObservationStore.sdf"

    ''' <summary>
    ''' The SQL statement to build an observation table in the SDF database file
    ''' </summary>
    Private Const TABLEBUILD As String = "CREATE TABLE TagObservationLog " +
           "( Timestamp datetime NOT NULL, " +
           "TagEPC nvarchar(60) NOT NULL, " +
           "TagTID nvarchar(60) NULL,  " +
           "Portal nvarchar(18) NULL,  " +
           "StationName nvarchar(20) NOT NULL, " +
           "Antenna int NOT NULL, " +
           "ObsType nvarchar(5) NOT NULL, " +
           "UserId nvarchar(10) NULL,  " +
           "ErrorCode int NULL, " +
           "Code1 nvarchar(30) NULL, " +
           "IdentKey int IDENTITY(1,1) PRIMARY KEY )"


    ''' <summary>
    ''' SQL command to create a new sqlce table.
    ''' </summary>
    Private Shared SQLCreate As SortedList(Of String, String)

    ''' <summary>
    ''' The SQL database engine managed connection. This connection can only be used from the thread acting as host
    ''' for connection.
    ''' </summary>
    Private Class ObservationDatabase
        Inherits SqlCeConnectionManager

        Public Function DatabaseExists(ByVal DbFilePathFull As String) As Boolean
            Return IO.File.Exists(DbFilePathFull)
        End Function


        ''' <summary>
        ''' Obtain current database table content
        ''' </summary>
        ''' <param name="TableList">Returned list of tables</param>
        ''' <returns>True on success</returns>
        Public Function TryLoadExistingKeys(ByRef TableList As List(Of String)) As Boolean
            ' If the query fails after the list is created, the caller gets an empty or partly
            ' filled list. Only the return value says whether it is complete.
            TableList = Nothing
            Try
                TableList = New List(Of String)
                Using rd As IDataReader = ExecuteQuery(SQL_LIST_TABLES)
                    While rd.Read()
                        TableList.Add(SqlCeConnectionManager.GetStringValue(rd(SQLTABLEFIELDTABLENAME), "", True))
                    End While
                End Using
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while listing tables. Exception {0}", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Obtain the entries the database lists for the given table name.
        ''' </summary>
        ''' <param name="TableName">Name of table to check</param>
        ''' <param name="Entries">Returned list of entries</param>
        ''' <returns>True on successful evaluation (Entries is valid)</returns>
        Public Function TryLoadKeysFor(ByVal TableName As String, ByRef Entries As List(Of String)) As Boolean
            Entries = Nothing
            Try
                Entries = New List(Of String)
                Using rd As IDataReader = ExecuteQuery(String.Format(SQL_INFO_TABLES, AsValueString(TableName, 128, False)))
                    While rd.Read()
                        Entries.Add(SqlCeConnectionManager.GetStringValue(rd(SQLTABLEFIELDTABLENAME), "", True))
                    End While
                End Using
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while listing tables. Exception {0}", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Ensure the current DB contains assigned tables.
        ''' </summary>
        ''' <returns>True on success</returns>
        ''' <remarks>Assures specific tables are created, but does not delete old ones. 
        '''          Database content checked is assumed to be consistent (no need to review column layout etc)</remarks>
        Public Function ApplySetupScripts() As Boolean
            ' Nothing is checked or created unless the managed connection is open.
            If (Not IsOpen) Then Return False
            Dim bSuccess As Boolean = False


            Dim CurrentTables As List(Of String) = Nothing
            ' If the table listing fails, no table is created and False is returned.
            If TryLoadExistingKeys(CurrentTables) Then
                bSuccess = True
                ' Existing tables are not checked for their columns. A failed create is logged and
                ' sets the result to False, but the remaining tables are still tried.
                For Each KVP As KeyValuePair(Of String, String) In TagObservationStore.SQLCreate
                    ' The key must equal the table name in the create statement, or this table is
                    ' never found and is re-created on every setup.
                    If Not CurrentTables.Contains(KVP.Key) Then
                        AppLogger.LogMsg(LogLevel.INFO_PROGRESS_DETAIL, "SetConsistentDatabase: Re-Adding missing table {0}", KVP.Key)
                        Try
                            ExecuteNonQuery(KVP.Value)
                            AppLogger.LogMsg(LogLevel.INFO_PROGRESS_DETAIL, "SetConsistentDatabase: Re-Added missing table {0}", KVP.Key)
                        Catch ex As Exception
                            AppLogger.LogMsg(LogLevel.ERR_CRIT, "SetConsistentDatabase: Error while adding table. Exception {0}", ex)
                            bSuccess = False
                        End Try
                    End If
                Next
            End If
            Return bSuccess
        End Function

        ''' <summary>
        ''' Build a new database file.
        ''' </summary>
        ''' <param name="DbFilePathFull">File to write into</param>
        ''' <param name="ConnectString">Connection string</param>
        ''' <returns>True on success.</returns>
        Public Function TryCreateDatabase(ByVal DbFilePathFull As String, ByVal ConnectString As String) As Boolean
            Try
                Dim dir As String = IO.Path.GetDirectoryName(DbFilePathFull)
                If (Not IO.Directory.Exists(dir)) Then
                    IO.Directory.CreateDirectory(dir)
                End If

                Dim engine As SqlCeEngine = New SqlCeEngine(ConnectString)
                engine.CreateDatabase()
                engine.Dispose()

                ' Create the tables...
                Dim conn As SqlCeConnection = New SqlCeConnection(ConnectString)
                conn.Open()
                CreateTables(conn)
                conn.Close()
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while creating database. Exception {0}", ex)
            End Try
            Return False
        End Function

        Private Function CreateTables(ByVal oConn As SqlCeConnection) As Boolean
            Try
                ' Each statement is tried on its own, and the method still returns True when one
                ' fails. ApplySetupScripts later re-adds any table that is still missing.
                For Each SQLCreateLine As String In TagObservationStore.SQLCreate.Values
                    Try
                        Dim cmd As SqlCeCommand = oConn.CreateCommand()
                        cmd.CommandText = SQLCreateLine
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.ERR, "Error while creating sdf file. Exception {0}", ex)
                    End Try
                Next
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while creating sdf file. Exception {0}", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Query to determine total data set cardinality
        ''' </summary>
        ''' <returns>Cardinality of dataset</returns>
        Public Function GetObservationCount() As Integer
            Return ExecuteSingleIntegerQuery(SQL_SELECT_CT_ALL)
        End Function

        ''' <summary>
        ''' Add a new observation to the local data store
        ''' </summary>
        ''' <param name="ObsToLog">Observation to store</param>
        ''' <returns>True if exactly one row was written</returns>
        Public Function InsertObservation(ByVal ObsToLog As Observation) As Boolean


            Try
                ' The argument order must match the placeholders in SQL_INSERT_OBS. The widths 60,
                ' 18, 20, 5, 10 and 30 are the column sizes in TABLEBUILD.
                Dim SQLCmd As String = String.Format(SQL_INSERT_OBS,
                                    AsValueString(ObsToLog.ObservationTime, SQL_DATETIME_FORMAT, False),
                                    AsValueString(ObsToLog.SerializedTID, 60, True),
                                    AsValueString(ObsToLog.Portal, 18, False),
                                        AsValueString(ObsToLog.StationName, 20, False),
                                        AsValueString(ObsToLog.Antenna),
                                        AsValueString(ObsToLog.ObsTypeAsString, 5, False),
                                        AsValueString(ObsToLog.UserId, 10, True),
                                        AsValueString(ObsToLog.ErrorCode),
                                        AsValueString(ObsToLog.Code1, 30, True)
                                    )

                Dim iRowsAffected As Integer = ExecuteNonQuery(SQLCmd)
                ' Any count other than one is reported as failure, so the caller re-reads the real
                ' row count.
                Return (iRowsAffected = 1)

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while storing new observation. Exception {0}", ex.Message)

            End Try
            Return False
        End Function

        ''' <summary>
        ''' Read the next available observation, return true if one was read
        ''' </summary>
        ''' <param name="IdentKey">Key of the observation read</param>
        ''' <param name="nxtObs">Observation read</param>
        ''' <returns>True if an observation was read</returns>
        Public Function TryFetchObservation(ByRef IdentKey As Integer, ByRef nxtObs As Observation) As Boolean
            Dim bSuccess As Boolean = False
            Try
                ' Reading does not remove the row. It stays in the table until DeleteObservation
                ' is called with the IdentKey returned here.
                Dim SqlRetrieve As SqlCeDataReader = ExecuteQuery(SQL_SELECT_NEXT_OBS)
                If (SqlRetrieve IsNot Nothing) Then
                    Try
                        If (SqlRetrieve.Read()) Then

                            ' The identity key is the only handle the caller gets for deleting
                            ' this row.
                            IdentKey = CInt(SqlRetrieve("IdentKey"))
                            ' The ByRef arguments are assigned only when a row is read. On an
                            ' empty table both keep the caller's values and False is returned.
                            nxtObs = New Observation

                            ' NULL columns fall back to defaults: DateTime.MinValue, empty
                            ' strings, antenna -1 and error code 0.
                            nxtObs.ObservationTime = SqlCeConnectionManager.GetDateValue(SqlRetrieve("Timestamp"), DateTime.MinValue)
                            nxtObs.SerializedTID = SqlCeConnectionManager.GetStringValue(SqlRetrieve(SQLTABLEFIELDTAGEPC), "")
                            nxtObs.Portal = SqlCeConnectionManager.GetStringValue(SqlRetrieve(SQLTABLEFIELDPORTAL), "")
                            nxtObs.StationName = SqlCeConnectionManager.GetStringValue(SqlRetrieve(SQLTABLEFIELDSTATIONNAME), "")

                            nxtObs.Antenna = SqlCeConnectionManager.GetIntegerValue(SqlRetrieve(SQLTABLEFIELDANTENNA), -1)
                            ' CChar keeps only the first character of the stored value. For "AB",
                            ' SetObsType receives "A".
                            nxtObs.SetObsType(CStr(CChar(SqlRetrieve(SQLTABLEFIELDOBSTYPE))))

                            nxtObs.UserId = SqlCeConnectionManager.GetStringValue(SqlRetrieve(SQLTABLEFIELDUSERID), "")

                            nxtObs.ErrorCode = SqlCeConnectionManager.GetIntegerValue(SqlRetrieve(SQLTABLEFIELDERRORCODE), 0)

                            nxtObs.Code1 = SqlCeConnectionManager.GetStringValue(SqlRetrieve(SQLTABLEFIELDCODE1), "")
                            ' If any read above throws, nxtObs may already hold a partly filled
                            ' observation while False is returned.
                            bSuccess = True


                        End If
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.ERR, "Error while retrieving observation from local database.  Exception: {0}", ex)
                        bSuccess = False
                    Finally
                        ' The reader is closed on every path so the connection is free for the
                        ' next command.
                        SqlRetrieve.Close()
                    End Try
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while retrieving observation from local database.  Exception: {0}", ex)
            End Try
            Return bSuccess
        End Function

        ''' <summary>
        ''' Test for the existence of an observation with the specified EPC
        ''' </summary>
        ''' <returns>Boolean</returns>
        Public Function TagExists(ByVal EpcS As String) As Boolean
            ' Starts as True, so a failed query reports the tag as already present.
            Dim exists As Boolean = True
            Try
                Dim SqlCountQuery As String = String.Format(SQL_SELECT_CT_EPC, AsValueString(EpcS, 60, False))
                If ExecuteCountQuery(SqlCountQuery) = 0 Then
                    exists = False
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while confirming observation existence. Exception {0}", ex.Message)

            End Try
            Return exists

        End Function


        ''' <summary>
        ''' Remove the identified obs
        ''' </summary>
        ''' <param name="identKey">Key of the observation</param>
        ''' <returns>True if exactly one row was removed</returns>
        Public Function DeleteObservation(ByVal identKey As Integer) As Boolean
            Try

                ' Returns False when no row has this key, for example when it was already deleted.
                Dim SqlCommand As String = String.Format(SQL_DELETE_IDENT, AsValueString(identKey))

                Dim iAffectedCt As Integer = ExecuteNonQuery(SqlCommand)

                Return (iAffectedCt = 1)

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "Error while Removing observation. Exception {0}", ex)
            End Try

            Return False

        End Function

    End Class

    Private uiLocalDatabaseFile As String
    Private uiLocalDatabaseVersionFile As String
    Private uiLocalDatabaseFileFull As String

    ''' <summary>
    ''' Set once the setup scripts succeed, and cleared by Close so the next Initialize runs them
    ''' again.
    ''' </summary>
    Private bHasDatabase As Boolean = False
    Private moDbMgr As ObservationDatabase = New ObservationDatabase
    ''' <summary>
    ''' Starts unsignalled. Only the Cardinality setter sets or resets it.
    ''' </summary>
    Private moOpenSignal As ManualResetEvent = New ManualResetEvent(False)

    ''' <summary>
    ''' Cached row count behind Cardinality. It is not re-read from the file on every access.
    ''' </summary>
    Private iObsCt As Integer = 0

    ''' <summary>
    ''' Construct an instance of the local tag observation store. 
    ''' </summary>
    ''' <param name="storeFolderPath">Folder to write to</param>
    Sub New(ByVal storeFolderPath As String)
        ' Observer file
        SQLCreate = New SortedList(Of String, String)
        SQLCreate.Add(SQLTABLENAMEOBBSLOG, TABLEBUILD)

        uiLocalDatabaseFile = IO.Path.Combine(storeFolderPath, COMPACTDB)
        ' The version file is the database file name plus "comp", e.g.
        ' "TagObservationStore.sdfcomp" in the same folder.
        uiLocalDatabaseVersionFile = IO.Path.Combine(storeFolderPath, COMPACTDB + "comp")

        ' For folder "C:\Store" this gives "Data Source=C:\Store\TagObservationStore.sdf".
        uiLocalDatabaseFileFull = "Data Source=" + uiLocalDatabaseFile + ""
    End Sub

    ''' <summary>
    ''' Get the number of items in store
    ''' </summary>
    ReadOnly Property PendingCount As Integer
        Get
            ' Returns the cached count without querying the database.
            Return Cardinality
        End Get
    End Property

    ''' <summary>
    ''' True if the store holds no items
    ''' </summary>
    ReadOnly Property IsEmpty As Boolean
        Get
            Return Cardinality = 0
        End Get
    End Property

    ''' <summary>
    ''' Signal that the store holds observations
    ''' </summary>
    ReadOnly Property GetOpenSignal As WaitHandle
        Get
            ' Manual-reset handle. It stays signalled while the count is above zero, so waiters
            ' wake as long as observations remain.
            Return moOpenSignal
        End Get
    End Property


    ''' <summary>
    ''' Signal a new store start. If possible will perform the setup of the DB service. 
    ''' </summary>
    ''' <remarks>Always leaves the db file in 'open' mode, flagging the open tag true.</remarks>
    Public Sub Initialize()

        ' The version file is written whether or not TryCreateDatabase succeeded.
        If (Not moDbMgr.DatabaseExists(uiLocalDatabaseFile)) Then
            ' Build a fresh and empty database
            moDbMgr.TryCreateDatabase(uiLocalDatabaseFile, uiLocalDatabaseFileFull)
            SetDBVersionInfo(DBVERSION)
        End If

        ' Opened after creation because TryCreateDatabase closes its own connection.
        moDbMgr.OpenDatabase(uiLocalDatabaseFileFull)

        If (moDbMgr.IsOpen) Then
            LoadDBVersionInfo()

            ' Also restores tables missing from a database file that already existed.
            If Not bHasDatabase Then
                bHasDatabase = moDbMgr.ApplySetupScripts()
            End If

            ' Loads the count from the file, so rows left from an earlier run signal the wait
            ' handle at once.
            Cardinality = moDbMgr.GetObservationCount()
            Return
        End If

        ' Count and flags are set by cardinality set
        Cardinality = 0

    End Sub

    ''' <summary>
    ''' Overwrites any existing version file rather than appending.
    ''' </summary>
    Private Sub SetDBVersionInfo(ByVal vInfo As String)
        Using ufStream As StreamWriter = New StreamWriter(uiLocalDatabaseVersionFile, False, Encoding.UTF8)
            ufStream.WriteLine(vInfo)
        End Using


    End Sub

    ''' <summary>
    ''' Load DB version information.
    ''' </summary>
    ''' <remarks>Not yet implemented.</remarks>
    Private Sub LoadDBVersionInfo()

        If (IO.File.Exists(uiLocalDatabaseVersionFile)) Then
            Using ufStream As StreamReader = New StreamReader(uiLocalDatabaseVersionFile)
                Dim VersionInfo As String = ufStream.ReadLine()

            End Using
        End If


    End Sub

    ''' <summary>
    ''' Terminate usage of the local db file.
    ''' </summary>
    Public Sub Close()
        moDbMgr.CloseDatabase()
        ' Forces the setup scripts to run again on the next Initialize.
        bHasDatabase = False

    End Sub

    ''' <summary>
    ''' Add this observation to the store.
    ''' </summary>
    ''' <param name="inObs">Observation to add</param>
    Public Sub AddObservation(ByVal inObs As Observation)
        ' On success the cached count is incremented without a query. On failure it is re-read
        ' from the file to resynchronise.
        If (moDbMgr.InsertObservation(inObs)) Then
            AppLogger.LogMsg(LogLevel.INFO_PROGRESS_DETAIL, "AddObservation: New Observation added to obs db.")
            ' Update the database cardinality

            Cardinality = Cardinality + 1
            Return
        End If

        AppLogger.LogMsg(LogLevel.ERR, "AddObservation: Failed to add observation: {0}", inObs)
        Cardinality = moDbMgr.GetObservationCount()

    End Sub


    ''' <summary>
    '''Check if data store has the given EPC marked as read.
    ''' </summary>
    ''' <param name="tagEpc">Tag code</param>
    ''' <returns>True if previously read (and yet unobserved).</returns>
    ''' <remarks>Ensures an EPC is seen only once in a set.</remarks>
    Public Function ContainsTag(ByVal tagEpc As String) As Boolean
        ' Returns True when the lookup fails, so a tag is treated as seen rather than recorded
        ' twice.
        Return moDbMgr.TagExists(tagEpc)

    End Function


    ''' <summary>
    ''' Retrieve the next item currently in store (unless store empty)
    ''' </summary>
    ''' <param name="IdentKey">Key of the observation retrieved</param>
    ''' <param name="nxtObs">Observation retrieved</param>
    ''' <returns>True if an observation was retrieved</returns>
    Public Function TryGetObservation(ByRef IdentKey As Integer, ByRef nxtObs As Observation) As Boolean

        ' Does not change the count. Only RemoveObservation lowers it.
        Return moDbMgr.TryFetchObservation(IdentKey, nxtObs)

    End Function

    ''' <summary>
    ''' Remove the identified observation/entry if present
    ''' </summary>
    ''' <param name="IdentKey">Key of the observation</param>
    Public Sub RemoveObservation(ByVal IdentKey As Integer)

        ' The count is decremented only when exactly one row was deleted.
        If (moDbMgr.DeleteObservation(IdentKey)) Then
            Cardinality = Cardinality - 1
            Return
        End If

        AppLogger.LogMsg(LogLevel.ERR, "Error while Removing observation ID {0}", IdentKey)
        ' Since we are in an error recover mode we re-read the actual content count.
        Cardinality = moDbMgr.GetObservationCount()

    End Sub

    ''' <summary>
    ''' The count (cardinality) of the data store
    ''' </summary>
    ''' <remarks>There is an established feedback between store state and this value: The number of records in store.</remarks>
    Private Property Cardinality As Integer
        Get
            Return iObsCt
        End Get
        Set(ByVal CardInEffect As Integer)
            ' Every assignment updates the handle. For example, a count going from 1 to 0 resets
            ' it, and adding one row sets it again.
            iObsCt = CardInEffect
            If iObsCt > 0 Then
                moOpenSignal.Set()
                Return
            End If
            moOpenSignal.Reset()
        End Set
    End Property


End Class

End Namespace
