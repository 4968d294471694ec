Imports System.IO
Imports WELNONO.DAL_Deposits

''' <summary>SQLComp and its facade DataAccess, as a caller uses them.</summary>
<TestFixture>
Public Class SqlCompTests
    ''' <summary>
    ''' The facade under test. A new instance is made before each test.
    ''' </summary>
    Private da As DataAccess
    Private cn As SqlConnection
    ''' <summary>The same connection, held as DataAccess takes it.</summary>
    Private cnObj As Object
    ''' <summary>
    ''' A fresh folder under the temp path for each test, removed with its contents in Close.
    ''' </summary>
    Private folder As String

    ''' <summary>
    ''' Runs once for the fixture. IF NOT EXISTS and OR REPLACE let it run again against a database
    ''' that already holds these objects.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub CreateTableAndProcedures()
        Db.Exec("CREATE TABLE IF NOT EXISTS TST_tItem (ItemID INT NOT NULL PRIMARY KEY, ItemName VARCHAR(50) NOT NULL, Amt DECIMAL(18,2) NULL)")
        Db.Exec("CREATE OR REPLACE PROCEDURE TST_sSelItems(IN P_MinID INT) SELECT * FROM TST_tItem WHERE ItemID >= P_MinID ORDER BY ItemID")
        Db.Exec("CREATE OR REPLACE PROCEDURE TST_sAllItems() SELECT * FROM TST_tItem ORDER BY ItemID")
        Db.Exec("CREATE OR REPLACE PROCEDURE TST_iItem(IN P_ItemID INT, IN P_ItemName VARCHAR(50), IN P_Amt DECIMAL(18,2)) INSERT INTO TST_tItem VALUES (P_ItemID, P_ItemName, P_Amt)")
    End Sub

    <SetUp>
    Public Sub ThreeItems()
        ' Before each test the table is reset to exactly items 1 to 3, with Amt i × 10.5, which
        ' gives 10.5, 21 and 31.5.
        Db.Exec("DELETE FROM TST_tItem")
        For i As Integer = 1 To 3
            Db.Exec("INSERT INTO TST_tItem (ItemID, ItemName, Amt) VALUES (@p0, @p1, @p2)", i, "Item " & i, i * 10.5D)
        Next
        da = New DataAccess
        cn = New SqlConnection
        ' Each test starts with cn already open. cnObj then refers to the same connection as an
        ' Object, for the DataAccess overloads that take one.
        Assert.IsTrue(da.FuncOpenConnection(Db.ConString, cn))
        cnObj = cn
        folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
    End Sub

    <TearDown>
    Public Sub Close()
        cn.Close()
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Counts on a separate connection, outside any transaction begun on cn. The tests use it to
    ''' see only what has been committed.
    ''' </summary>
    Private Function Count(ByVal sql As String) As Integer
        Using other As New SqlConnection
            SQLComp.FuncOpenConnection(Db.ConString, other)
            Return SQLComp.FuncGetRecordCount(sql, other)
        End Using
    End Function

    <Test>
    Public Sub AnOpenConnectionIsOpenedAgain()
        Assert.AreEqual(ConnectionState.Open, cn.State)
        ' Opening a connection that is already open still answers True and leaves it Open.
        Assert.IsTrue(da.FuncOpenConnection(Db.ConString, cnObj))
        Assert.AreEqual(ConnectionState.Open, cn.State)
    End Sub

    <Test>
    Public Sub QueriesFillDataSetsTablesAndCollections()
        Assert.AreEqual(3, da.FuncReturnDataset("SELECT * FROM TST_tItem", cnObj).Tables(0).Rows.Count)
        Dim table As DataTable = da.FuncReturnDataTbl("SELECT * FROM TST_tItem ORDER BY ItemID", cnObj)
        ' Row index 1 is ItemID 2, whose Amt is 2 × 10.5 = 21.
        Assert.AreEqual(21D, table.Rows(1)("Amt"))
        ' Each row becomes one Collection, keyed by column name. Collection indices start at 1, so
        ' rows(2)(1) is the first column, ItemID 3.
        Dim rows As Collection() = da.FuncReturnDataColl("SELECT ItemID, ItemName FROM TST_tItem ORDER BY ItemID", cnObj)
        Assert.AreEqual(3, rows.Length)
        Assert.AreEqual("Item 3", rows(2)("ItemName"))
        Assert.AreEqual(3, rows(2)(1))
        ' A query with no rows gives an empty array, not Nothing.
        Assert.AreEqual(0, da.FuncReturnDataColl("SELECT ItemID FROM TST_tItem WHERE ItemID > 9", cnObj).Length)
    End Sub

    <Test>
    Public Sub AStatementAnswersItsAffectedRows()
        ' Items 2 and 3 match ItemID > 1, so two rows are affected.
        Assert.AreEqual(2, da.FuncAffectedRowCnt("UPDATE TST_tItem SET Amt = 0 WHERE ItemID > 1", cnObj))
    End Sub

    <Test>
    Public Sub RowsAreCountedInEveryForm()
        Assert.AreEqual(3, da.FuncGetRecordCount("SELECT * FROM TST_tItem", cnObj))
        Dim ds As DataSet = da.FuncReturnDataset("SELECT * FROM TST_tItem", cnObj)
        Assert.AreEqual(3, da.FuncGetRecordCount(ds, cnObj))
        ds = da.FuncReturnDataset("SELECT * FROM TST_tItem", cnObj)
        ' "Table" is the name a DataAdapter gives the first table it fills.
        Assert.AreEqual(3, da.FuncGetRecordCount(ds, "Table"))
        Assert.AreEqual(3, da.FuncGetRecordCount(da.FuncReturnDataTbl("SELECT * FROM TST_tItem", cnObj)))
        ' TST_sSelItems with a minimum of 2 returns items 2 and 3. The selection member of
        ' DataAccess.UdtCnnType is spelt Seletion, while SQLComp's is Selection.
        Dim reader As SqlDataReader = da.FuncExecuteSP(cnObj, "TST_sSelItems", Db.Values(2), DataAccess.UdtCnnType.Seletion)
        Assert.AreEqual(2, da.FuncGetRecordCount(reader, cnObj))
        ' The local reader is Nothing after counting, so this overload takes the reader ByRef and
        ' clears it.
        Assert.IsNull(reader)
    End Sub

    <Test>
    Public Sub RowsAreFoundInEveryForm()
        Assert.IsTrue(da.FuncRecordExists("SELECT * FROM TST_tItem WHERE ItemID = 2", cnObj))
        Assert.IsFalse(da.FuncRecordExists("SELECT * FROM TST_tItem WHERE ItemID = 9", cnObj))
        Dim ds As DataSet = da.FuncReturnDataset("SELECT * FROM TST_tItem WHERE ItemID = 9", cnObj)
        Assert.IsFalse(da.FuncRecordExists(ds, cnObj))
        ds = da.FuncReturnDataset("SELECT * FROM TST_tItem", cnObj)
        Assert.IsTrue(da.FuncRecordExists(ds, "Table"))
        Assert.IsTrue(da.FuncRecordExists(da.FuncReturnDataTbl("SELECT * FROM TST_tItem", cnObj)))
        ' No item has an ID of 9 or more, so the reader has no rows.
        Dim reader As SqlDataReader = da.FuncExecuteSP(cnObj, "TST_sSelItems", Db.Values(9), DataAccess.UdtCnnType.Seletion)
        Assert.IsFalse(da.FuncRecordExists(reader, cnObj))
        reader = da.FuncExecuteSP(cnObj, "TST_sAllItems", DataAccess.UdtCnnType.Seletion)
        Assert.IsTrue(da.FuncRecordExists(reader, cnObj))
    End Sub

    <Test>
    Public Sub XmlFilesAreWrittenAndReadBack()
        Dim queried As String = Path.Combine(folder, "query.xml")
        ' FuncReturnXMLFile takes the typed SqlConnection here, not cnObj.
        Assert.IsTrue(da.FuncReturnXMLFile("SELECT ItemID, ItemName FROM TST_tItem", cn, queried))
        Assert.AreEqual("Item 1", da.FuncFillDataset(queried).Tables(0).Rows(0)("ItemName"))
        ' A query on an unknown table makes it answer False rather than throw.
        Assert.IsFalse(da.FuncReturnXMLFile("SELECT * FROM TST_tMissing", cn, Path.Combine(folder, "none.xml")))

        Dim ds As DataSet = da.FuncReturnDataset("SELECT * FROM TST_tItem", cnObj)
        ' The DataSetName becomes the root element of the written file.
        ds.DataSetName = "Items"
        Assert.IsTrue(da.FuncUpdInXMLFile(ds, Path.Combine(folder, "ds.xml")))
        Assert.AreEqual(3, da.FuncFillDataset(Path.Combine(folder, "ds.xml")).Tables(0).Rows.Count)

        Dim table As DataTable = da.FuncReturnDataTbl("SELECT * FROM TST_tItem WHERE ItemID = 2", cnObj)
        Assert.IsTrue(da.FuncUpdInXMLFile(table, Path.Combine(folder, "dt.xml")))
        Assert.AreEqual("Item 2", da.FuncFillDataset(Path.Combine(folder, "dt.xml")).Tables(0).Rows(0)("ItemName"))
        ' A table that belongs to no DataSet can be written too, and it is read back under its own
        ' table name, Loose.
        Dim loose As New DataTable("Loose")
        loose.Columns.Add("Name")
        loose.Rows.Add("alone")
        Assert.IsTrue(SQLComp.FuncUpdInXMLFile(loose, Path.Combine(folder, "loose.xml")))
        Assert.AreEqual("alone", da.FuncFillDataset(Path.Combine(folder, "loose.xml")).Tables("Loose").Rows(0)("Name"))
    End Sub

    <Test>
    Public Sub StylesheetsTurnXmlIntoTextAndHtmlEachTime()
        Dim xml As String = Path.Combine(folder, "items.xml")
        Dim xsl As String = Path.Combine(folder, "items.xsl")
        da.FuncReturnXMLFile("SELECT ItemName FROM TST_tItem ORDER BY ItemID", cn, xml)
        ' The stylesheet outputs text: each ItemName followed by a semicolon.
        File.WriteAllText(xsl, "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:output method=""text""/>" &
                          "<xsl:template match=""/""><xsl:for-each select=""//ItemName""><xsl:value-of select="".""/>;</xsl:for-each></xsl:template></xsl:stylesheet>")
        ' The second pass writes over the files from the first. If output were appended, or if an
        ' existing file stopped the write, the equality asserts would fail.
        For i As Integer = 1 To 2
            Assert.IsTrue(da.FuncReturnTXTFile(xml, Path.Combine(folder, "items.txt"), xsl))
            Assert.AreEqual("Item 1;Item 2;Item 3;", File.ReadAllText(Path.Combine(folder, "items.txt")))
            Assert.IsTrue(da.FuncReturnHTMLFile(xml, Path.Combine(folder, "items.html"), xsl))
            ' The HTML file holds the same plain text, because the stylesheet's output method is
            ' text.
            Assert.AreEqual("Item 1;Item 2;Item 3;", File.ReadAllText(Path.Combine(folder, "items.html")))
        Next
        ' A missing stylesheet makes it answer False.
        Assert.IsFalse(da.FuncReturnTXTFile(xml, Path.Combine(folder, "x.txt"), Path.Combine(folder, "missing.xsl")))
    End Sub

    <Test>
    Public Sub AnXmlFileGoesIntoItsTable()
        Dim ds As New DataSet("Load")
        ' The table is named TST_tItem so that FuncUpdXMLInDB loads its rows into the database
        ' table of that name. Item 8 carries a null Amt, which the nullable column accepts.
        Dim table As DataTable = ds.Tables.Add("TST_tItem")
        table.Columns.Add("ItemID", GetType(Integer))
        table.Columns.Add("ItemName")
        table.Columns.Add("Amt", GetType(Decimal))
        table.Rows.Add(7, "Item 7", 70.25D)
        table.Rows.Add(8, "Item 8", DBNull.Value)
        Dim file As String = Path.Combine(folder, "load.xml")
        da.FuncUpdInXMLFile(ds, file)
        Assert.IsTrue(da.FuncUpdXMLInDB(file, cnObj))
        Assert.AreEqual(70.25D, da.FuncReturnDataTbl("SELECT Amt FROM TST_tItem WHERE ItemID = 7", cnObj).Rows(0)("Amt"))
        ' The three items from ThreeItems plus items 7 and 8 make 5.
        Assert.AreEqual(5, Count("SELECT * FROM TST_tItem"))
        ' Loading the same file again repeats keys 7 and 8, so the load is expected to answer
        ' False.
        Assert.IsFalse(da.FuncUpdXMLInDB(file, cnObj), "the same keys again")
    End Sub

    <Test>
    Public Sub ACommittedTransactionKeepsItsWork()
        Dim tr As SqlTransaction = da.FuncBeginTrans(cn)
        ' Every command on cn must carry tr while the transaction is pending, because SqlClient
        ' refuses commands on such a connection without it. Each SQLComp overload below therefore
        ' takes the transaction.
        Assert.AreEqual(1, SQLComp.FuncAffectedRowCnt("INSERT INTO TST_tItem (ItemID, ItemName) VALUES (4, 'Item 4')", cn, tr))
        Assert.AreEqual(4, SQLComp.FuncReturnDataset("SELECT * FROM TST_tItem", cn, tr).Tables(0).Rows.Count)
        Assert.AreEqual(4, SQLComp.FuncReturnDataTbl("SELECT * FROM TST_tItem", cn, tr).Rows.Count)
        Assert.AreEqual("Item 4", SQLComp.FuncReturnDataColl("SELECT ItemName FROM TST_tItem WHERE ItemID = 4", cn, tr)(0)("ItemName"))
        Assert.AreEqual(4, SQLComp.FuncGetRecordCount("SELECT * FROM TST_tItem", cn, tr))
        Assert.IsTrue(SQLComp.FuncRecordExists("SELECT * FROM TST_tItem WHERE ItemID = 4", cn, tr))
        ' The uncommitted insert is visible inside tr but not to Count's separate connection.
        Assert.AreEqual(3, Count("SELECT * FROM TST_tItem"), "not seen outside before the commit")
        da.FuncCommitTrans(tr)
        ' FuncCommitTrans takes tr ByRef and sets it to Nothing after the commit.
        Assert.IsNull(tr)
        Assert.AreEqual(4, Count("SELECT * FROM TST_tItem"))
    End Sub

    <Test>
    Public Sub ARolledBackTransactionLeavesNothing()
        Dim tr As SqlTransaction = SQLComp.FuncBeginTrans(cn, SQLComp.UdtIsolationLevel.ReadsCommittedDataOnly)
        Assert.AreEqual(IsolationLevel.ReadCommitted, tr.IsolationLevel)
        SQLComp.FuncAffectedRowCnt("DELETE FROM TST_tItem", cn, tr)
        SQLComp.FuncRollBackTrans(tr)
        ' After the rollback all three rows are still there, seen from outside.
        Assert.AreEqual(3, Count("SELECT * FROM TST_tItem"))
    End Sub

    <Test>
    Public Sub IsolationLevelsAreTakenFromBothEnumerations()
        Dim tr As SqlTransaction = SQLComp.FuncBeginTrans(cn, SQLComp.UdtIsolationLevel.NeverBothersaboutthechange)
        Assert.AreEqual(IsolationLevel.ReadUncommitted, tr.IsolationLevel)
        tr.Rollback()
        tr = da.FuncBeginTrans(cnObj, IsolationLevel.Serializable)
        Assert.AreEqual(IsolationLevel.Serializable, tr.IsolationLevel)
        tr.Rollback()
    End Sub

    <Test>
    Public Sub ARollbackToASavepointKeepsTheWorkBeforeIt()
        Dim tr As SqlTransaction = da.FuncBeginTrans(cnObj, IsolationLevel.ReadCommitted)
        SQLComp.FuncAffectedRowCnt("INSERT INTO TST_tItem (ItemID, ItemName) VALUES (4, 'Item 4')", cn, tr)
        tr.Save("before5")
        SQLComp.FuncAffectedRowCnt("INSERT INTO TST_tItem (ItemID, ItemName) VALUES (5, 'Item 5')", cn, tr)
        SQLComp.FuncRollBackTrans(tr, "before5")
        SQLComp.FuncCommitTrans(tr)
        Assert.AreEqual(1, Count("SELECT * FROM TST_tItem WHERE ItemID = 4"))
        Assert.AreEqual(0, Count("SELECT * FROM TST_tItem WHERE ItemID = 5"))
    End Sub

    <Test>
    Public Sub ParameterNamesComeWithTheReturnValueFirst()
        Dim names As Collection = da.FuncGetParameters(cnObj, "TST_iItem")
        ' Three parameters plus @RETURN_VALUE make 4. The return value is at index 1, and each
        ' name is also its own key.
        Assert.AreEqual(4, names.Count)
        Assert.AreEqual("@RETURN_VALUE", names(1))
        Assert.AreEqual("@P_Amt", names("@P_Amt"))
    End Sub

    <Test>
    Public Sub ProceduresRunWithValuesNamesOrNone()
        ' Positional values bind in the order the procedure declares its parameters, and the
        ' insert answers 1 affected row.
        Assert.AreEqual(1, da.FuncExecuteSP(cnObj, "TST_iItem", Db.Values(4, "Item 4", 40.5D), DataAccess.UdtCnnType.Insertion))
        ' Here the names are listed in a different order from the declaration, and each value is
        ' matched to the name at the same position, so 50.5 goes to @P_Amt and 5 to @P_ItemID. The
        ' final Nothing means no transaction.
        Dim named As Object = SQLComp.FuncExecuteSP(cn, "TST_iItem", Db.Values("@P_Amt", "@P_ItemName", "@P_ItemID"),
                                                    Db.Values(50.5D, "Item 5", 5), SQLComp.UdtCnnType.Insertion, Nothing)
        Assert.AreEqual(1, named)
        Dim all As SqlDataReader = da.FuncExecuteSP(cnObj, "TST_sAllItems", DataAccess.UdtCnnType.Seletion)
        ' Items 1 to 3 plus 4 and 5 make 5.
        Assert.AreEqual(5, SQLComp.FuncGetRecordCount(all))
        ' The reader must be closed before cn runs another command, because SqlClient allows only
        ' one open reader per connection unless MARS is enabled.
        all.Close()
        Dim tr As SqlTransaction = da.FuncBeginTrans(cn)
        SQLComp.FuncExecuteSP(cn, "TST_iItem", Db.Values(6, "Item 6", 60D), SQLComp.UdtCnnType.Insertion, tr)
        SQLComp.FuncExecuteSP(cn, "TST_iItem", Db.Values("@P_ItemID", "@P_ItemName", "@P_Amt"), Db.Values(7, "Item 7", 70D), SQLComp.UdtCnnType.Insertion, tr)
        Dim reader As SqlDataReader = SQLComp.FuncExecuteSP(cn, "TST_sAllItems", SQLComp.UdtCnnType.Selection, tr)
        ' Inside tr, items 6 and 7 are added, so the count is 5 + 2 = 7.
        Assert.AreEqual(7, SQLComp.FuncGetRecordCount(reader))
        reader.Close()
        da.FuncRollBackTrans(tr)
        ' The rollback removes items 6 and 7 and leaves the 5 committed rows.
        Assert.AreEqual(5, Count("SELECT * FROM TST_tItem"))
    End Sub

    <Test>
    Public Sub ProceduresFillDataSetsWithValuesNamesOrNone()
        ' A minimum of 2 gives items 2 and 3.
        Assert.AreEqual(2, da.FuncSPRtnDS(cnObj, "TST_sSelItems", Db.Values(2)).Tables(0).Rows.Count)
        Assert.AreEqual(3, da.FuncSPRtnDS(cnObj, "TST_sAllItems").Tables(0).Rows.Count)
        Dim tr As SqlTransaction = da.FuncBeginTrans(cn)
        SQLComp.FuncAffectedRowCnt("INSERT INTO TST_tItem (ItemID, ItemName) VALUES (4, 'Item 4')", cn, tr)
        ' With item 4 inserted inside tr, a minimum of 3 gives items 3 and 4. A minimum of 4 on
        ' the next line gives item 4 alone.
        Assert.AreEqual(2, SQLComp.FuncSPRtnDS(cn, "TST_sSelItems", Db.Values(3), tr).Tables(0).Rows.Count)
        Assert.AreEqual(1, SQLComp.FuncSPRtnDS(cn, "TST_sSelItems", Db.Values("@P_MinID"), Db.Values(4), tr).Tables(0).Rows.Count)
        Assert.AreEqual(4, SQLComp.FuncSPRtnDS(cn, "TST_sAllItems", tr).Tables(0).Rows.Count)
        da.FuncRollBackTrans(tr)
    End Sub

    <Test>
    Public Sub AFailingStatementReachesTheCaller()
        Assert.Catch(Of Exception)(Sub() da.FuncReturnDataset("SELECT * FROM TST_tMissing", cnObj))
        ' ItemID 1 already exists, so the insert breaks the primary key.
        Assert.Catch(Of Exception)(Sub() da.FuncAffectedRowCnt("INSERT INTO TST_tItem (ItemID, ItemName) VALUES (1, 'again')", cnObj))
        Assert.Catch(Of Exception)(Sub() da.FuncSPRtnDS(cnObj, "TST_sMissing", Db.Values(1)))
        ' The caught exception must be the server's error, not a NullReferenceException raised
        ' afterwards by code working on a result that was never filled.
        Assert.IsNotInstanceOf(Of NullReferenceException)(Assert.Catch(Sub() SQLComp.FuncGetRecordCount("SELECT * FROM TST_tMissing", cn)))
        Assert.IsNotInstanceOf(Of NullReferenceException)(Assert.Catch(Sub() SQLComp.FuncRecordExists("SELECT * FROM TST_tMissing", cn, Nothing)))
    End Sub

    <Test>
    Public Sub QueriesOnTwoThreadsEachGetTheirOwnAnswer()
        ' A thread-safe bag collects every wrong count or error message from both threads. The
        ' test passes only if it stays empty.
        Dim wrong As New Collections.Concurrent.ConcurrentBag(Of String)
        Dim query = Sub(last As Object)
                        Using own As New SqlConnection
                            SQLComp.FuncOpenConnection(Db.ConString, own)
                            For i As Integer = 1 To 100
                                Try
                                    ' The ID limit comes from the thread's argument. "ItemID <= 2"
                                    ' should give 2 rows and "ItemID <= 3" should give 3, so if
                                    ' answers crossed between the threads the counts would not
                                    ' match.
                                    Dim rows As Integer = SQLComp.FuncReturnDataTbl("SELECT * FROM TST_tItem WHERE ItemID <= " & last, own).Rows.Count
                                    If rows <> last Then wrong.Add(rows & " rows, not " & last)
                                Catch ex As Exception
                                    wrong.Add(ex.Message)
                                End Try
                            Next
                        End Using
                    End Sub
        Dim threads = {New Threading.Thread(query), New Threading.Thread(query)}
        ' The two threads use different limits, so each one can recognise an answer meant for the
        ' other.
        threads(0).Start(2)
        threads(1).Start(3)
        For Each thread As Threading.Thread In threads
            ' All threads are joined before the bag is checked, so every query has finished first.
            thread.Join()
        Next
        Assert.IsEmpty(wrong)
    End Sub
End Class
