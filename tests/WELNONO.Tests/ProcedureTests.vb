Imports WELNONO
Imports WELNONO.DAL_Deposits
Imports WELNONO.DEPOSITS_DAL

''' <summary>Stored procedures through the framework's DAComCon and DAL_DataLayer.</summary>
<TestFixture>
Public Class ProcedureTests
    ''' <summary>
    ''' Runs once before every test in the fixture. It first deletes any rows whose key starts with
    ''' PT and then inserts the rows the tests look up, so a rerun starts from the same data and
    ''' rows with other keys are left alone.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub AddRows()
        For Each table As String In {"SAM_tBranchMst WHERE BrID", "SAM_tProductMst WHERE PrID", "SAM_tPrdParams WHERE PrID",
                                     "SAM_tProductMstHis WHERE PrID", "SAM_tPrdParamsHis WHERE PrID", "DEP_tAcctType WHERE AcctType",
                                     "SAM_tCustomerMst WHERE CustID", "Dep_tDDCUpLoad WHERE BrID"}
            Db.Exec("DELETE FROM " & table & " LIKE @p0", "PT%")
        Next
        Db.Exec("INSERT INTO SAM_tBranchMst (BrID, BrName) VALUES (@p0, @p1)", "PT1", "Anna Nagar")
        Dim product As String = "INSERT INTO SAM_tProductMst (PrID, PrName, TopLvl, IsReceipt, IsRenewable, MinAmt, CrtdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)"
        ' PTSB and PTFD share the top level PTTOP, while PTCD sits under PTOTHER.
        ' TopLevelListsTheProductsUnderIt relies on this split.
        Db.Exec(product, "PTSB", "Savings", "PTTOP", "N", "N", 500D, New DateTime(2024, 4, 1))
        Db.Exec(product, "PTFD", "Fixed deposit", "PTTOP", "Y", "Y", 1000.5D, New DateTime(2024, 4, 2))
        ' PTCD is a receipt product but not renewable, PTFD is both and PTSB is neither. These
        ' three cases let the receipt and renewal lookups be told apart.
        Db.Exec(product, "PTCD", "Cash certificate", "PTOTHER", "Y", "N", 100D, DBNull.Value)
        Db.Exec("INSERT INTO SAM_tPrdParams (PrID, ParamName, ParamValue) VALUES (@p0, @p1, @p2)", "PTFD", "Tenure", "12")
        ' The history rows differ from the current ones (900 against 1000.5, Tenure 6 against 12),
        ' so the history test can prove which table it read.
        Db.Exec("INSERT INTO SAM_tProductMstHis (PrID, PrName, MinAmt, ModDt) VALUES (@p0, @p1, @p2, @p3)", "PTFD", "Fixed deposit old", 900D, New DateTime(2023, 1, 5))
        Db.Exec("INSERT INTO SAM_tPrdParamsHis (PrID, ParamName, ParamValue, ModDt) VALUES (@p0, @p1, @p2, @p3)", "PTFD", "Tenure", "6", New DateTime(2023, 1, 5))
        Db.Exec("INSERT INTO DEP_tAcctType (AcctType, AcctTypeDesc, IsJnHldrReq) VALUES (@p0, @p1, @p2)", "PTJ", "Joint", "Y")
        Db.Exec("INSERT INTO DEP_tAcctType (AcctType, AcctTypeDesc, IsJnHldrReq) VALUES (@p0, @p1, @p2)", "PTS", "Single", "N")
        ' The birth date is a leap day, which checks that the date survives the trip through the
        ' data layer unchanged.
        Db.Exec("INSERT INTO SAM_tCustomerMst (CustID, CustName, Address, DOB) VALUES (@p0, @p1, @p2, @p3)", "PTC1", "Lakshmi", "Chennai", New DateTime(1980, 2, 29))
        Db.Exec("INSERT INTO Dep_tDDCUpLoad (BrID, DDCID, SlNo, BusnsDt, AcctID, Amt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", "PT1", "DDC7", 3, New DateTime(2024, 5, 6), "A100", 250.75D)
        ' Both TST_ procedures serve only the DAL_DataLayer tests. The tests insert through
        ' TST_iBranch twice with the same BrID and expect the second call to report False.
        Db.Exec("CREATE OR REPLACE PROCEDURE TST_sSelBranches() SELECT BrID, BrName FROM SAM_tBranchMst WHERE BrID LIKE 'PT%' ORDER BY BrID")
        Db.Exec("CREATE OR REPLACE PROCEDURE TST_iBranch(IN P_BrID VARCHAR(10), IN P_BrName VARCHAR(100)) INSERT INTO SAM_tBranchMst (BrID, BrName) VALUES (P_BrID, P_BrName)")
    End Sub

    <Test>
    Public Sub ProductByIDIsFoundThroughAllThreeClasses()
        StringAssert.Contains("<PrName>Savings</PrName>", New DAL_DepAcctCreation().Fn_sSelPrID("U1", "PTSB"))
        ' A product that is not found gives an empty string, not Nothing and not an empty XML
        ' document.
        Assert.AreEqual("", New DAL_DepAcctCreation().Fn_sSelPrID("U1", "PTNONE"))
        StringAssert.Contains("<PrName>Savings</PrName>", New DAL_ChangeDDCID().Fn_sSelPrID("U1", "PTSB"))
        Assert.AreEqual("", New DAL_ChangeDDCID().Fn_sSelPrID("U1", "PTNONE"))
        Dim joint As New DAL_Jointdetails
        ' DAL_Jointdetails answers an array instead. Element 0 is "-1" when a row was found and
        ' "0" when none was, and element 1 holds the XML, where MinAmt 500 appears as 500.00.
        Dim found As String() = joint.Fn_sSelPrID("U1", "PTSB")
        Assert.AreEqual("-1", found(0))
        StringAssert.Contains("<MinAmt>500.00</MinAmt>", found(1))
        Assert.AreEqual("0", joint.Fn_sSelPrID("U1", "PTNONE")(0))
    End Sub

    <Test>
    Public Sub ReceiptProductsOnlyAreFound()
        StringAssert.Contains("<PrName>Cash certificate</PrName>", New DAL_CertStatus().Fn_sSelPrID("U1", "PTCD"))
        ' PTSB has IsReceipt N, so the receipt-only lookup gives an empty string even though the
        ' product exists.
        Assert.AreEqual("", New DAL_CertStatus().Fn_sSelPrID("U1", "PTSB"))
        ' MinAmt 1000.5 is written with two decimals as 1000.50.
        StringAssert.Contains("<MinAmt>1000.50</MinAmt>", New DAL_PREmeturetitycalculation().Fn_sSelPrID("U1", "PTFD"))
        Assert.AreEqual("", New DAL_PREmeturetitycalculation().Fn_sSelPrID("U1", "PTSB"))
    End Sub

    <Test>
    Public Sub RenewableReceiptProductsOnlyAreFound()
        StringAssert.Contains("<PrID>PTFD</PrID>", New DAL_RenewalDetails().Fn_sSelPrID("U1", "PTFD"))
        ' PTCD is a receipt product but not renewable, so the renewal lookup leaves it out.
        Assert.AreEqual("", New DAL_RenewalDetails().Fn_sSelPrID("U1", "PTCD"))
    End Sub

    <Test>
    Public Sub BranchNamesAreFoundThroughBothProcedures()
        Dim joint As String() = New DAL_Jointdetails().Fn_sSelBrName("U1", "PT1")
        Assert.AreEqual("-1", joint(0))
        StringAssert.Contains("<BrName>Anna Nagar</BrName>", joint(1))
        Dim fileGen As String() = New DAL_DDCTxtFleGen().Fn_sSelBrName("U1", "PT1")
        Assert.AreEqual("-1", fileGen(0))
        StringAssert.Contains("<BrName>Anna Nagar</BrName>", fileGen(1))
        ' PT9 was never inserted, so element 0 is "0".
        Assert.AreEqual("0", New DAL_DDCTxtFleGen().Fn_sSelBrName("U1", "PT9")(0))
    End Sub

    <Test>
    Public Sub AccountTypeTellsWhetherJointHoldersAreNeeded()
        Dim joint As New DAL_Jointdetails
        Dim needed As String() = joint.FnChkAccttype("U1", "PTJ")
        Assert.AreEqual("-1", needed(0))
        StringAssert.Contains("<IsJnHldrReq>Y</IsJnHldrReq>", needed(1))
        ' PTS exists but has IsJnHldrReq N, and it still answers "0". Here "0" means no joint
        ' holders are needed, not that the account type is missing.
        Assert.AreEqual("0", joint.FnChkAccttype("U1", "PTS")(0))
    End Sub

    <Test>
    Public Sub CustomerDetailsComeAsJointHolderRows()
        ' The customer ID goes in as a Collection built by Db.Values. The rows come back in a
        ' table named DEP_tDepJointHldrDetl even though they hold customer master data.
        Dim ds As DataSet = New DAL_Jointdetails().FuncSelJointHolderrecords("U1", Db.Values("PTC1"))
        Dim row As DataRow = ds.Tables("DEP_tDepJointHldrDetl").Rows(0)
        Assert.AreEqual("Lakshmi", row("CustName"))
        Assert.AreEqual(New DateTime(1980, 2, 29), row("DOB"))
    End Sub

    <Test>
    Public Sub ProductMasterComesWithItsParameters()
        Dim product As New DAL_ProductEntity
        Dim found As String() = product.FuncSelProductMst("U1", Db.Values("PTFD"))
        Assert.AreEqual("-1", found(0))
        ' The product row and its parameter rows come together under one DETAIL root, with the
        ' parameters as SAM_tPrdParams elements.
        StringAssert.StartsWith("<DETAIL>", found(1))
        StringAssert.Contains("<SAM_tPrdParams>", found(1))
        StringAssert.Contains("<ParamValue>12</ParamValue>", found(1))
        Assert.AreEqual("0", product.FuncSelProductMst("U1", Db.Values("PTNONE"))(0))
    End Sub

    <Test>
    Public Sub ProductHistoryComesWithItsParametersHistory()
        Dim ds As DataSet = New DAL_ProductEntity().FuncGetHisProductMst("U1", Db.Values("PTFD"))
        ' The history rows come back under the current table names SAM_tProductMst and
        ' SAM_tPrdParams, carrying the older values.
        Assert.AreEqual("Fixed deposit old", ds.Tables("SAM_tProductMst").Rows(0)("PrName"))
        Assert.AreEqual(900D, ds.Tables("SAM_tProductMst").Rows(0)("MinAmt"))
        Assert.AreEqual("6", ds.Tables("SAM_tPrdParams").Rows(0)("ParamValue"))
    End Sub

    <Test>
    Public Sub TopLevelListsTheProductsUnderIt()
        Dim product As New DAL_ProductEntity
        Dim xml As String = product.FnChkToplvl("U1", "PTTOP")
        StringAssert.Contains("<PrID>PTSB</PrID>", xml)
        StringAssert.Contains("<PrID>PTFD</PrID>", xml)
        ' PTCD is under PTOTHER, so no part of the XML may name it.
        StringAssert.DoesNotContain("PTCD", xml)
        Assert.AreEqual("", product.FnChkToplvl("U1", "PTNONE"))
    End Sub

    <Test>
    Public Sub DDCUploadDetailsAreMatchedOnAllFourKeys()
        Dim upload As New DAL_DDCUpLoad
        ' The four keys are branch, DDC ID, serial number as text and business date as yyyy-MM-dd
        ' text.
        Dim xml As String = upload.Fn_DEP_sSelDDCUpLoadDetl("U1", "PT1", "DDC7", "3", "2024-05-06")
        StringAssert.Contains("<Dep_tDDCUpLoad>", xml)
        StringAssert.Contains("<Amt>250.75</Amt>", xml)
        ' Changing only the serial number from 3 to 4 must leave out the row element, so every key
        ' takes part in the match.
        StringAssert.DoesNotContain("Dep_tDDCUpLoad", upload.Fn_DEP_sSelDDCUpLoadDetl("U1", "PT1", "DDC7", "4", "2024-05-06"))
    End Sub

    ''' <summary>The database session behind the connection that the pool hands out next.</summary>
    Private Function PooledSession() As Object
        ' Opens a connection, asks the server for its CONNECTION_ID and gives the connection back
        ' to the ADO.NET pool when the Using block ends. Because the pool hands the same physical
        ' connection out again, comparing IDs before and after a call shows whether that call
        ' returned its own connection to the pool.
        Using cn As New SqlConnection
            SQLComp.FuncOpenConnection(Db.ConString, cn)
            Return SQLComp.FuncReturnDataTbl("SELECT CONNECTION_ID()", cn).Rows(0)(0)
        End Using
    End Function

    <Test>
    Public Sub DataLayerFillsDataSetsFromProcedures()
        Dim layer As New DAL_DataLayer
        Assert.AreEqual("Anna Nagar", layer.fnspRtnDs("sSelBrName", Db.Values("PT1")).Tables(0).Rows(0)("BrName"))
        Dim byParameter As DataSet = layer.fnspRtnDs("DEP_schkjointAcctType", New SqlParameter() {New SqlParameter("@P_AcctType", "PTS")})
        Assert.AreEqual("N", byParameter.Tables(0).Rows(0)("IsJnHldrReq"))
        Assert.AreEqual("PT1", layer.fnspRtnDs("TST_sSelBranches").Tables(0).Rows(0)("BrID"))
    End Sub

    <Test>
    Public Sub DataLayerReportsWhetherAProcedureChangedData()
        Dim layer As New DAL_DataLayer
        Dim session As Object = PooledSession()
        Assert.IsTrue(layer.fnexecuteSp("TST_iBranch", Db.Values("PT2", "Adyar")))
        Assert.AreEqual("Adyar", layer.fnspRtnDs("sSelBrName", Db.Values("PT2")).Tables(0).Rows(0)("BrName"))
        ' PT2 was inserted just before, so the second insert with the same key is expected to
        ' report False instead of throwing.
        Assert.IsFalse(layer.fnexecuteSp("TST_iBranch", Db.Values("PT2", "Adyar again")))
        Assert.AreEqual(session, PooledSession(), "the connection went back to the pool")
    End Sub

    <Test>
    Public Sub InboundFormsReachTheSameDatabase()
        Dim layer As New DAL_DataLayer
        Dim session As Object = PooledSession()
        ' The InDB variants go through the same checks: True for a new key, False for a repeated
        ' one, and the connection returned to the pool.
        Assert.IsTrue(layer.fnexecuteSpInDB("TST_iBranch", Db.Values("PT3", "Tambaram")))
        Assert.IsFalse(layer.fnexecuteSpInDB("TST_iBranch", Db.Values("PT3", "Tambaram")))
        Assert.AreEqual(session, PooledSession(), "the connection went back to the pool")
        Assert.AreEqual("Tambaram", layer.fnspRtnDsInDB("sSelBrName", Db.Values("PT3")).Tables(0).Rows(0)("BrName"))
        ' Other PT rows may be present, so the test counts only the PT3 row, and there must be
        ' exactly one.
        Assert.AreEqual(1, layer.fnspRtnDsInDB("TST_sSelBranches").Tables(0).Select("BrID = 'PT3'").Length)
    End Sub
End Class
