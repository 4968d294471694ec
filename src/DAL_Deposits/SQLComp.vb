' Wraps ADO.NET calls against SQL Server so callers pass a SQL string or stored procedure name
' plus an open SqlConnection, and optionally a SqlTransaction, and get back a DataSet, DataTable,
' Collection array, row count, existence flag or data reader. A caller opens the connection with
' FuncOpenConnection, optionally starts a transaction with FuncBeginTrans, passes that transaction
' to the matching overloads, then commits or rolls back. Every method is Shared and works through
' the ThreadStatic fields, clearing them in Finally. Query and transaction methods pass failures
' on through Err.Raise with the caught error's number. The file methods report failure only as a
' False result.
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Xml.Xsl

Namespace DAL_Deposits
    Public Class SQLComp
        Inherits MarshalByRefObject
        ''' <summary>
        ''' All working objects are Shared and ThreadStatic, so concurrent calls on other threads
        ''' keep fields of their own. Methods set them back to Nothing in Finally, and this does not
        ''' change a value that has already been returned.
        ''' </summary>
        <ThreadStatic> Private Shared objDS As DataSet
        <ThreadStatic> Private Shared objDT As DataTable
        <ThreadStatic> Private Shared cmdSQL As SqlCommand
        <ThreadStatic> Private Shared drSQL As SqlDataReader
        ''' <summary>
        ''' A ThreadStatic initializer runs only on the thread that first touches the class, so on
        ''' other threads this starts as Nothing; each method that uses it assigns a new instance
        ''' first and does not rely on the initializer.
        ''' </summary>
        <ThreadStatic> Private Shared daSQL As New SqlDataAdapter
        <ThreadStatic> Private Shared cbSQL As SqlCommandBuilder
        <ThreadStatic> Private Shared xsltObj As New XslTransform
        <ThreadStatic> Private Shared ParamSQL As SqlParameter
        ''' <summary>
        ''' Only FuncBeginTrans reads this. Its values 0 and 1 are not valid
        ''' System.Data.IsolationLevel numbers, so they are mapped to ReadUncommitted and
        ''' ReadCommitted by hand.
        ''' </summary>
        Public Enum UdtIsolationLevel
            NeverBothersaboutthechange
            ReadsCommittedDataOnly
        End Enum
        ''' <summary>
        ''' FuncExecuteSP tests only for Selection, which runs ExecuteReader. Insertion, Updation
        ''' and Deletion all take the ExecuteNonQuery branch, so they act the same.
        ''' </summary>
        Public Enum UdtCnnType
            Selection = 0
            Insertion = 1
            Updation = 2
            Deletion = 3
        End Enum
        ''' <summary>
        ''' Points cnObj at strCnn and leaves it open, returning True. cnObj must already be a
        ''' SqlConnection object, because its State is read first. On failure the error is raised
        ''' again, so the caller never receives False.
        ''' </summary>
        Public Shared Function FuncOpenConnection(ByVal strCnn As String, ByRef cnObj As SqlConnection) As Boolean
            Try
                ' ConnectionString can be changed only on a closed connection, so an open one is
                ' closed before the new string is assigned and it is reopened.
                If cnObj.State = ConnectionState.Open Then
                    cnObj.Close()
                    cnObj.ConnectionString = strCnn
                    cnObj.Open()
                Else
                    cnObj.ConnectionString = strCnn
                    cnObj.Open()
                End If
                FuncOpenConnection = True
            Catch objex As Exception
                Err.Raise(Err.Number)
                FuncOpenConnection = False
            End Try
        End Function
        ''' <summary>
        ''' Runs strQry as a SQL batch and fills a new DataSet. Each result set becomes its own
        ''' table, named Table, Table1 and so on. Fill opens and closes cnObj itself if it is
        ''' closed, and leaves it open if it was already open.
        ''' </summary>
        Public Shared Function FuncReturnDataset(ByVal strQry As String, ByRef cnObj As SqlConnection) As DataSet
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(strQry, cnObj)
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                daSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Same as the overload above, but the command is enlisted in objTrans. SqlClient refuses
        ''' to run a command on a connection with a pending local transaction unless the command
        ''' carries that transaction.
        ''' </summary>
        Public Shared Function FuncReturnDataset(ByVal strQry As String, ByRef cnObj As SqlConnection, ByRef objTrans As SqlTransaction) As DataSet
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(strQry, cnObj, objTrans)
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                daSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Fills a DataSet and returns only its first table. Any further result sets from the batch
        ''' are dropped. A query that returns no result set fails at Tables(0), and the error is
        ''' raised.
        ''' </summary>
        Public Shared Function FuncReturnDataTbl(ByVal strQry As String, ByRef cnObj As SqlConnection) As DataTable
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(strQry, cnObj)
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                ' The table still belongs to the DataSet after objDS is cleared in Finally, so
                ' objDT.DataSet is not Nothing for the caller.
                objDT = objDS.Tables(0)
                Return objDT
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                objDT = Nothing
                cmdSQL = Nothing
                daSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Same as the overload above, with the transaction set as a property rather than in the
        ''' constructor. The effect is the same.
        ''' </summary>
        Public Shared Function FuncReturnDataTbl(ByVal strQry As String, ByRef cnObj As SqlConnection, ByRef objTrans As SqlTransaction) As DataTable
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(strQry, cnObj)
                cmdSQL.Transaction = objTrans
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                objDT = objDS.Tables(0)
                Return objDT
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                objDT = Nothing
                cmdSQL = Nothing
                daSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Turns the first result table into one Collection per row, keyed by column name, so a
        ''' caller can read a value either as coll(i)("Amount") or by its 1-based position
        ''' coll(i)(1).
        ''' </summary>
        Public Shared Function FuncReturnDataColl(ByVal strQry As String, ByRef cnObj As SqlConnection) As Collection()
            Try
                Dim coll1() As Collection
                Dim intcolcnt As Integer
                Dim introwcnt As Integer
                Dim count As Integer
                Dim intrptcnt As Integer
                objDS = New DataSet
                cmdSQL = New SqlCommand(strQry, cnObj)
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                intrptcnt = objDS.Tables(0).Rows.Count
                ' With zero rows this becomes an empty array (0 To -1), the loops below do not
                ' run, and an empty array is returned rather than Nothing.
                ReDim coll1(0 To intrptcnt - 1)
                intcolcnt = objDS.Tables(0).Columns.Count
                For introwcnt = 0 To intrptcnt - 1
                    coll1(introwcnt) = New Collection
                    For count = 0 To intcolcnt - 1
                        ' The row's value goes in as the item and the column name as the key.
                        ' Collection keys must be unique and compare without case, so two column
                        ' names that differ only by case make Add fail.
                        coll1(introwcnt).Add(objDS.Tables(0).Rows(introwcnt).Item(count), objDS.Tables(0).Columns.Item(count).ColumnName)
                    Next
                Next
                Return coll1
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                daSQL = Nothing
                cmdSQL = Nothing
                objDS = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Same row-to-Collection conversion as the overload above, with the query running inside
        ''' objTrans.
        ''' </summary>
        Public Shared Function FuncReturnDataColl(ByVal strQry As String, ByRef cnObj As SqlConnection, ByRef objTrans As SqlTransaction) As Collection()
            Try
                Dim coll1() As Collection
                Dim intcolcnt As Integer
                Dim introwcnt As Integer
                Dim count As Integer
                Dim intrptcnt As Integer
                objDS = New DataSet
                cmdSQL = New SqlCommand(strQry, cnObj)
                cmdSQL.Transaction = objTrans
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                intrptcnt = objDS.Tables(0).Rows.Count
                ReDim coll1(0 To intrptcnt - 1)
                intcolcnt = objDS.Tables(0).Columns.Count
                For introwcnt = 0 To intrptcnt - 1
                    coll1(introwcnt) = New Collection
                    For count = 0 To intcolcnt - 1
                        coll1(introwcnt).Add(objDS.Tables(0).Rows(introwcnt).Item(count), objDS.Tables(0).Columns.Item(count).ColumnName)
                    Next
                Next
                Return coll1
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                daSQL = Nothing
                cmdSQL = Nothing
                objDS = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs strqry and writes the whole DataSet as XML to strSourceFile. The root element is
        ''' NewDataSet and there is one element per row, named after its table. Unlike the query
        ''' methods, it swallows any failure and returns False.
        ''' </summary>
        Public Shared Function FuncReturnXMLFile(ByVal strqry As String, ByRef cnObj As SqlConnection, ByVal strSourceFile As String) As Boolean
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(strqry, cnObj)
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                objDS.WriteXml(strSourceFile)
                FuncReturnXMLFile = True
            Catch objex As Exception
                FuncReturnXMLFile = False
            Finally
                cmdSQL = Nothing
                daSQL = Nothing
                objDS = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Loads the stylesheet strXSLFile and applies it to the XML file strXMLFile, writing the
        ''' output to strSourceFile. Returns False on any failure instead of raising.
        ''' </summary>
        Public Shared Function FuncReturnTXTFile(ByVal strXMLFile As String, ByVal strSourceFile As String, ByVal strXSLFile As String) As Boolean
            Try
                xsltObj = New XslTransform
                xsltObj.Load(strXSLFile)
                xsltObj.Transform(strXMLFile, strSourceFile)
                FuncReturnTXTFile = True
            Catch objex As Exception
                FuncReturnTXTFile = False
            Finally
                xsltObj = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Does the same as FuncReturnTXTFile. Only the intended output differs, and that comes
        ''' from the stylesheet.
        ''' </summary>
        Public Shared Function FuncReturnHTMLFile(ByVal strXMLFile As String, ByVal strHTMLFile As String, ByVal strXSLFile As String) As Boolean
            Try
                xsltObj = New XslTransform
                xsltObj.Load(strXSLFile)
                xsltObj.Transform(strXMLFile, strHTMLFile)
                FuncReturnHTMLFile = True
            Catch objex As Exception
                FuncReturnHTMLFile = False
            Finally
                xsltObj = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs strQry with ExecuteNonQuery and returns the number of rows affected. When the batch
        ''' sets NOCOUNT on, or contains no insert, update or delete, this is -1. The connection
        ''' must already be open, because nothing here opens it.
        ''' </summary>
        Public Shared Function FuncAffectedRowCnt(ByVal strQry As String, ByRef cnObj As SqlConnection) As Integer
            Try
                cmdSQL = New SqlCommand(strQry, cnObj)
                Return cmdSQL.ExecuteNonQuery
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of FuncAffectedRowCnt. Every write then commits or rolls back with
        ''' objTrans.
        ''' </summary>
        Public Shared Function FuncAffectedRowCnt(ByVal strQry As String, ByRef cnObj As SqlConnection, ByRef objTrans As SqlTransaction) As Integer
            Try
                cmdSQL = New SqlCommand(strQry, cnObj)
                cmdSQL.Transaction = objTrans
                Return cmdSQL.ExecuteNonQuery
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Returns the row count of the first table. An empty DataSet fails at Tables(0), and the
        ''' error is raised.
        ''' </summary>
        Public Shared Function FuncGetRecordCount(ByRef objDS As DataSet) As Integer
            Try
                Return objDS.Tables(0).Rows.Count
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Looks the table up by name. An unknown name gives Nothing from Tables, so Rows fails and
        ''' the error is raised.
        ''' </summary>
        Public Shared Function FuncGetRecordCount(ByRef objDS As DataSet, ByVal strTableName As String) As Integer
            Try
                Return objDS.Tables(strTableName).Rows.Count
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        Public Shared Function FuncGetRecordCount(ByRef objDT As DataTable) As Integer
            Try
                Return objDT.Rows.Count
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Counts by reading the reader to its end, so the reader has no rows left to return
        ''' afterwards. It is left open for the caller to close.
        ''' </summary>
        Public Shared Function FuncGetRecordCount(ByRef drSQL As SqlDataReader) As Integer
            Try
                Dim intCnt As Integer
                While drSQL.Read = True
                    intCnt = intCnt + 1
                End While
                Return intCnt
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Counts rows by streaming them through a reader rather than filling a DataSet. Only the
        ''' first result set is counted. For example, a query that returns 3 rows reads True three
        ''' times and returns 3.
        ''' </summary>
        Public Shared Function FuncGetRecordCount(ByVal strqry As String, ByRef cnObj As SqlConnection) As Integer
            Try
                Dim intCnt As Integer
                cmdSQL = New SqlCommand(strqry, cnObj)
                drSQL = cmdSQL.ExecuteReader
                While drSQL.Read = True
                    intCnt = intCnt + 1
                End While
                Return intCnt
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
                ' The reader is closed whether or not counting succeeded, because an open reader
                ' blocks any other command on the same connection.
                If drSQL IsNot Nothing Then drSQL.Close()
                drSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of the counting query above. The reader is closed in Finally for the
        ''' same reason.
        ''' </summary>
        Public Shared Function FuncGetRecordCount(ByVal strqry As String, ByRef cnObj As SqlConnection, ByRef objTrans As SqlTransaction) As Integer
            Try
                Dim intCnt As Integer
                cmdSQL = New SqlCommand(strqry, cnObj)
                cmdSQL.Transaction = objTrans
                drSQL = cmdSQL.ExecuteReader
                While drSQL.Read = True
                    intCnt = intCnt + 1
                End While
                Return intCnt
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
                If drSQL IsNot Nothing Then drSQL.Close()
                drSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Reads one row to test for data, so when it returns True the caller's reader is already
        ''' on the first row, and that row has been consumed.
        ''' </summary>
        Public Shared Function FuncRecordExists(ByRef drSQL As SqlDataReader) As Boolean
            Try
                If drSQL.Read = True Then
                    FuncRecordExists = True
                Else
                    FuncRecordExists = False
                End If
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        Public Shared Function FuncRecordExists(ByRef objDT As DataTable) As Boolean
            Try
                If objDT.Rows.Count > 0 Then
                    FuncRecordExists = True
                Else
                    FuncRecordExists = False
                End If
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Tests only the first table of the DataSet. Any further tables are ignored.
        ''' </summary>
        Public Shared Function FuncRecordExists(ByRef ObjDS As DataSet) As Boolean
            Try
                If ObjDS.Tables(0).Rows.Count > 0 Then
                    FuncRecordExists = True
                Else
                    FuncRecordExists = False
                End If
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Tests the table with the given name. An unknown name fails and the error is raised
        ''' rather than returning False.
        ''' </summary>
        Public Shared Function FuncRecordExists(ByRef ObjDS As DataSet, ByVal strTableName As String) As Boolean
            Try
                If ObjDS.Tables(strTableName).Rows.Count > 0 Then
                    FuncRecordExists = True
                Else
                    FuncRecordExists = False
                End If
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Returns True as soon as the query yields one row, without reading the rest. The reader
        ''' is then closed in Finally, so the connection is free for the next command.
        ''' </summary>
        Public Shared Function FuncRecordExists(ByVal strqry As String, ByRef cnObj As SqlConnection) As Boolean
            Try
                cmdSQL = New SqlCommand(strqry, cnObj)
                drSQL = cmdSQL.ExecuteReader
                If drSQL.Read = True Then
                    FuncRecordExists = True
                Else
                    FuncRecordExists = False
                End If
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
                If drSQL IsNot Nothing Then drSQL.Close()
                drSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of the existence check above, with the same cleanup.
        ''' </summary>
        Public Shared Function FuncRecordExists(ByVal strqry As String, ByRef cnObj As SqlConnection, ByRef objTrans As SqlTransaction) As Boolean
            Try
                cmdSQL = New SqlCommand(strqry, cnObj)
                cmdSQL.Transaction = objTrans
                drSQL = cmdSQL.ExecuteReader
                If drSQL.Read = True Then
                    FuncRecordExists = True
                Else
                    FuncRecordExists = False
                End If
            Catch objex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
                If drSQL IsNot Nothing Then drSQL.Close()
                drSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Writes the caller's DataSet to strSourceFile as XML with no schema and no row states.
        ''' The current values of deleted rows are not written.
        ''' </summary>
        Public Shared Function FuncUpdInXMLFile(ByRef objds As DataSet, ByVal strSourceFile As String) As Boolean
            Try
                objds.WriteXml(strSourceFile)
                FuncUpdInXMLFile = True
            Catch objex As Exception
                FuncUpdInXMLFile = False
            End Try
        End Function
        ''' <summary>
        ''' Writes the DataSet the table belongs to, so any other tables in that DataSet go into the
        ''' file as well.
        ''' </summary>
        Public Shared Function FuncUpdInXMLFile(ByRef objDT As DataTable, ByVal strSourceFile As String) As Boolean
            Try
                objDS = New DataSet
                ' A table with no DataSet is first attached to a new one, so the next line always
                ' finds a DataSet. The table stays attached after this returns.
                If objDT.DataSet Is Nothing Then objDS.Tables.Add(objDT)
                objDS = objDT.DataSet
                objDS.WriteXml(strSourceFile)
                FuncUpdInXMLFile = True
            Catch objex As Exception
                FuncUpdInXMLFile = False
            Finally
                objDS = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Reads an XML file such as one written by FuncReturnXMLFile and sends its first table to
        ''' the database table of the same name. ReadXml without a DiffGram loads rows as Added, so
        ''' Update issues INSERT statements for them. Any failure gives False.
        ''' </summary>
        Public Shared Function FuncUpdXMLInDB(ByVal strSourceFile As String, ByRef cnObj As SqlConnection) As Boolean
            Try
                objDS = New DataSet
                objDS.ReadXml(strSourceFile)
                ' The file's rows go into the table that its table is named after.
                daSQL = New SqlDataAdapter("SELECT * FROM [" & objDS.Tables(0).TableName.Replace("]", "]]") & "]", cnObj)
                ' Building the command builder on the adapter gives it its INSERT, UPDATE and
                ' DELETE commands, generated from the SELECT above. This needs the table's schema,
                ' and update and delete also need its key.
                cbSQL = New SqlCommandBuilder(daSQL)
                ' Only rows of the first table are sent. Other tables in the file are ignored.
                daSQL.Update(objDS, objDS.Tables(0).TableName)
                FuncUpdXMLInDB = True
            Catch objex As Exception
                FuncUpdXMLInDB = False
            Finally
                objDS = Nothing
                daSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Starts a local transaction at the server's default isolation level, normally
        ''' ReadCommitted. cnObj must be open. The returned object is what the transactional
        ''' overloads here take.
        ''' </summary>
        Public Shared Function FuncBeginTrans(ByRef cnObj As SqlConnection) As SqlTransaction
            Try
                Return cnObj.BeginTransaction
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' The parameter is typed as UdtIsolationLevel, but callers may pass a cast
        ''' System.Data.IsolationLevel number as well.
        ''' </summary>
        Public Shared Function FuncBeginTrans(ByRef cnObj As SqlConnection, ByVal strIsoLevel As UdtIsolationLevel) As SqlTransaction
            Try
                ' Any other value is a System.Data.IsolationLevel handed on by DataAccess, used as it is.
                Select Case strIsoLevel
                    Case UdtIsolationLevel.NeverBothersaboutthechange : Return cnObj.BeginTransaction(IsolationLevel.ReadUncommitted)
                    Case UdtIsolationLevel.ReadsCommittedDataOnly : Return cnObj.BeginTransaction(IsolationLevel.ReadCommitted)
                    Case Else : Return cnObj.BeginTransaction(CType(strIsoLevel, IsolationLevel))
                End Select
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Commits the transaction. After that it cannot be used again, and further commands on the
        ''' connection run outside it.
        ''' </summary>
        Public Shared Function FuncCommitTrans(ByRef objTrans As SqlTransaction)
            Try
                objTrans.Commit()
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        Public Shared Function FuncRollBackTrans(ByRef objTrans As SqlTransaction)
            Try
                objTrans.Rollback()
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Rolls back to the savepoint or transaction named strTransName. The transaction stays
        ''' open when the name is a savepoint.
        ''' </summary>
        Public Shared Function FuncRollBackTrans(ByRef objTrans As SqlTransaction, ByVal strTransName As String)
            Try
                objTrans.Rollback(strTransName)
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        ''' <summary>
        ''' Loads an XML file into a new DataSet. Its schema is inferred when the file carries none,
        ''' so every column comes back as a string.
        ''' </summary>
        Public Shared Function FuncFillDataset(ByVal strXMLFile As String) As DataSet
            Try
                objDS = New DataSet
                objDS.ReadXml(strXMLFile)
                Return objDS
            Catch objex As Exception
                Err.Raise(Err.Number)
            End Try
        End Function
        Public Shared Function FuncGetParameters(ByRef cnObj As SqlConnection, ByVal SPName As String) As Collection
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.CommandType = CommandType.StoredProcedure
                SqlCommandBuilder.DeriveParameters(cmdSQL)
                cnt = cmdSQL.Parameters.Count - 1
                FuncGetParameters = New Collection
                For llngCnt = 0 To cnt
                    ' Derived parameters start with @RETURN_VALUE at index 0, so the collection
                    ' includes it. For a procedure taking @a and @b it holds three names.
                    FuncGetParameters.Add(cmdSQL.Parameters.Item(llngCnt).ParameterName, cmdSQL.Parameters.Item(llngCnt).ParameterName)
                Next
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs a stored procedure with values given by position. Selection returns an open
        ''' SqlDataReader that the caller must close. Other types return the ExecuteNonQuery count.
        ''' </summary>
        Public Shared Function FuncExecuteSP(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef ParamValCol As Collection, ByRef strType As UdtCnnType)
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.CommandType = CommandType.StoredProcedure
                SqlCommandBuilder.DeriveParameters(cmdSQL)
                cnt = cmdSQL.Parameters.Count - 1
                ' Starting at 1 skips the derived @RETURN_VALUE. For a procedure taking @a and @b,
                ' Parameters has 3 entries, cnt is 2, @a gets ParamValCol(1) and @b gets
                ' ParamValCol(2). A collection with fewer items than the procedure has parameters
                ' fails at Item.
                For llngCnt = 1 To cnt
                    cmdSQL.Parameters.Item(llngCnt).Value = ParamValCol.Item(llngCnt)
                Next
                ' Until the caller closes a returned reader, no other command can run on cnObj.
                If strType = UdtCnnType.Selection Then
                    FuncExecuteSP = cmdSQL.ExecuteReader
                Else
                    FuncExecuteSP = cmdSQL.ExecuteNonQuery
                End If
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of the positional overload above. DeriveParameters also runs inside
        ''' objTrans, because the command carries it before parameters are derived.
        ''' </summary>
        Public Shared Function FuncExecuteSP(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef ParamValCol As Collection, ByRef strType As UdtCnnType, ByRef objTrans As SqlTransaction)
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                cmdSQL = New SqlCommand
                cmdSQL.CommandType = CommandType.StoredProcedure
                cmdSQL.CommandText = SPName
                cmdSQL.Connection = cnObj
                cmdSQL.Transaction = objTrans
                SqlCommandBuilder.DeriveParameters(cmdSQL)
                cnt = cmdSQL.Parameters.Count - 1
                For llngCnt = 1 To cnt
                    cmdSQL.Parameters.Item(llngCnt).Value = ParamValCol.Item(llngCnt)
                Next
                If strType = UdtCnnType.Selection Then
                    FuncExecuteSP = cmdSQL.ExecuteReader
                Else
                    FuncExecuteSP = cmdSQL.ExecuteNonQuery
                End If
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL.Dispose()
                If cbSQL IsNot Nothing Then
                    cbSQL.Dispose()
                End If
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Builds the parameters from names and values paired by position instead of asking the
        ''' server, so there is no extra round trip and no return-value parameter. Parameters the
        ''' procedure has but the names leave out take their defaults.
        ''' </summary>
        Public Shared Function FuncExecuteSP(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef ParamNameCol As Collection, _
                                             ByRef ParamValCol As Collection, ByRef strType As UdtCnnType, ByRef objTrans As SqlTransaction)
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                cmdSQL = New SqlCommand
                cmdSQL.CommandType = CommandType.StoredProcedure
                cmdSQL.CommandText = SPName
                cmdSQL.Connection = cnObj
                cmdSQL.Transaction = objTrans
                ' The loop length comes from ParamNameCol alone, so ParamValCol needs at least as
                ' many items. Each SqlParameter infers its SQL type from the value's .NET type.
                cnt = ParamNameCol.Count
                For llngCnt = 1 To cnt
                    ParamSQL = New SqlParameter(Convert.ToString(ParamNameCol.Item(llngCnt)), ParamValCol.Item(llngCnt))
                    cmdSQL.Parameters.Add(ParamSQL)
                Next
                If strType = UdtCnnType.Selection Then
                    FuncExecuteSP = cmdSQL.ExecuteReader
                Else
                    FuncExecuteSP = cmdSQL.ExecuteNonQuery
                End If
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                ParamSQL = Nothing
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs a stored procedure that takes no arguments. It returns a reader for Selection and
        ''' an affected-row count otherwise.
        ''' </summary>
        Public Shared Function FuncExecuteSP(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef strType As UdtCnnType)
            Try
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.CommandType = CommandType.StoredProcedure
                If strType = UdtCnnType.Selection Then
                    FuncExecuteSP = cmdSQL.ExecuteReader
                Else
                    FuncExecuteSP = cmdSQL.ExecuteNonQuery
                End If
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of the no-argument stored procedure call. The command is disposed in
        ''' Finally.
        ''' </summary>
        Public Shared Function FuncExecuteSP(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef strType As UdtCnnType, ByRef objTrans As SqlTransaction)
            Try
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.Transaction = objTrans
                cmdSQL.CommandType = CommandType.StoredProcedure
                If strType = UdtCnnType.Selection Then
                    FuncExecuteSP = cmdSQL.ExecuteReader
                Else
                    FuncExecuteSP = cmdSQL.ExecuteNonQuery
                End If
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                cmdSQL.Dispose()
                cmdSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs a stored procedure with positional values, as in FuncExecuteSP, and returns all its
        ''' result sets in a new DataSet rather than a reader. Fill manages cnObj being open or
        ''' closed.
        ''' </summary>
        Public Shared Function FuncSPRtnDS(ByRef cnObj As SqlConnection, ByVal SPName As String, ByVal ParamValCol As Collection) As DataSet
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                objDS = New DataSet
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.CommandType = CommandType.StoredProcedure
                SqlCommandBuilder.DeriveParameters(cmdSQL)
                cnt = cmdSQL.Parameters.Count - 1
                ' Starting at 1 skips @RETURN_VALUE, so ParamValCol(1) feeds the procedure's first
                ' declared parameter.
                For llngCnt = 1 To cnt
                    cmdSQL.Parameters.Item(llngCnt).Value = ParamValCol.Item(llngCnt)
                Next
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of the positional DataSet call above.
        ''' </summary>
        Public Shared Function FuncSPRtnDS(ByRef cnObj As SqlConnection, ByVal SPName As String, ByVal ParamValCol As Collection, ByRef objTrans As SqlTransaction) As DataSet
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                objDS = New DataSet
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.Transaction = objTrans
                cmdSQL.CommandType = CommandType.StoredProcedure
                SqlCommandBuilder.DeriveParameters(cmdSQL)
                cnt = cmdSQL.Parameters.Count - 1
                For llngCnt = 1 To cnt
                    cmdSQL.Parameters.Item(llngCnt).Value = ParamValCol.Item(llngCnt)
                Next
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Fills a DataSet from a stored procedure using paired name and value collections. No
        ''' parameter discovery is done, and the types are inferred from the values.
        ''' </summary>
        Public Shared Function FuncSPRtnDS(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef ParamNameCol As Collection, _
                                           ByVal ParamValCol As Collection, ByRef objTrans As SqlTransaction) As DataSet
            Try
                Dim cnt As Integer
                Dim llngCnt As Integer
                Dim objParam As SqlParameter
                objDS = New DataSet
                cmdSQL = New SqlCommand
                cmdSQL.CommandType = CommandType.StoredProcedure
                cmdSQL.CommandText = SPName
                cmdSQL.Connection = cnObj
                cmdSQL.Transaction = objTrans
                cnt = ParamNameCol.Count
                For llngCnt = 1 To cnt
                    objParam = New SqlParameter(Convert.ToString(ParamNameCol.Item(llngCnt)), ParamValCol.Item(llngCnt))
                    cmdSQL.Parameters.Add(objParam)
                Next
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Fills a DataSet from a stored procedure that takes no arguments.
        ''' </summary>
        Public Shared Function FuncSPRtnDS(ByRef cnObj As SqlConnection, ByVal SPName As String) As DataSet
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.CommandType = CommandType.StoredProcedure
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Transactional form of the no-argument DataSet call. objTrans must belong to cnObj.
        ''' </summary>
        Public Shared Function FuncSPRtnDS(ByRef cnObj As SqlConnection, ByVal SPName As String, ByRef objTrans As SqlTransaction) As DataSet
            Try
                objDS = New DataSet
                cmdSQL = New SqlCommand(SPName, cnObj)
                cmdSQL.Transaction = objTrans
                cmdSQL.CommandType = CommandType.StoredProcedure
                daSQL = New SqlDataAdapter(cmdSQL)
                daSQL.Fill(objDS)
                Return objDS
            Catch ex As Exception
                Err.Raise(Err.Number)
            Finally
                objDS = Nothing
                cmdSQL = Nothing
                cbSQL = Nothing
            End Try
        End Function
    End Class
End Namespace
