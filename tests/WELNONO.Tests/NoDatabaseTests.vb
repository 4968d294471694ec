Imports System.Reflection
Imports WELNONO
Imports WELNONO.DAL_Deposits
Imports WELNONO.DEPOSITS_DAL

<TestFixture>
Public Class NoDatabaseTests
    <Test>
    Public Sub DateValidationReadsTheDayFirst()
        Dim layer As New DAL_DataLayer
        ' "13/01/2003" is a valid date only when the day is read first, because there is no month
        ' 13. The reversed "01/13/2003" must then fail, so the two asserts together fix the order
        ' of day and month.
        Assert.IsTrue(layer.FnDateVal("13/01/2003"))
        Assert.IsFalse(layer.FnDateVal("01/13/2003"))
    End Sub

    <Test>
    Public Sub AmountsAreGroupedInPairsAfterTheThousands()
        Dim layer As New DAL_DataLayer
        ' 1234567 splits into 567 as the last three digits, and the digits before it go in pairs
        ' as 12 and 34, giving 12,34,567. The missing fraction is padded to .00.
        Assert.AreEqual("12,34,567.00", layer.FnFormatCurr("1234567"))
        ' .567 rounds to two places as .57. Below a hundred thousand only the thousands comma
        ' appears.
        Assert.AreEqual("1,234.57", layer.FnFormatCurr("1234.567"))
        Assert.AreEqual("12.50", layer.FnFormatCurr("12.5"))
        ' The sign stays in front of the grouped digits, and .891 rounds to .89.
        Assert.AreEqual("-12,34,567.89", layer.FnFormatCurr("-1234567.891"))
        ' The minus sign is kept even though the whole part is zero.
        Assert.AreEqual("-0.50", layer.FnFormatCurr("-0.5"))
    End Sub

    <Test>
    Public Sub AmountsWithoutCommasKeepTheirDigits()
        Dim layer As New DAL_DataLayer
        Assert.AreEqual("1234567.00", layer.FnFormatCurrWCma("1234567"))
        Assert.AreEqual("1234.57", layer.FnFormatCurrWCma("1234.567"))
        Assert.AreEqual("12.50", layer.FnFormatCurrWCma("12.5"))
        Assert.AreEqual("-1234567.89", layer.FnFormatCurrWCma("-1234567.891"))
        Assert.AreEqual("-0.50", layer.FnFormatCurrWCma("-0.5"))
    End Sub

    <Test>
    Public Sub NextNumberIsNotTakenUntilItIsSet()
        Dim product As New DAL_ProductEntity
        ' Asking twice gives the same number, so FnGenID only reads the next number and does not
        ' claim it.
        Assert.AreEqual("1", product.FnGenID("U1", "GENID", "001"))
        Assert.AreEqual("1", product.FnGenID("U1", "GENID", "001"))
        ' Only after FnSetID claims 1 does the next FnGenID move on to 2.
        Assert.AreEqual("1", product.FnSetID("U1", "1", "GENID", "001"))
        Assert.AreEqual("2", product.FnGenID("U1", "GENID", "001"))
        ' The third argument keeps a separate series, so "002" still starts at 1.
        Assert.AreEqual("1", product.FnGenID("U1", "GENID", "002"))
    End Sub

    <Test>
    Public Sub ATakenNumberIsReplacedByTheNextFreeOne()
        Dim product As New DAL_ProductEntity
        Dim joint As New DAL_Jointdetails
        Assert.AreEqual("105", product.FnSetID("U1", "105", "SETID", "001"))
        Assert.AreEqual("106", product.FnSetID("U1", "105", "SETID", "001"))
        Assert.AreEqual("107", joint.FnSetID("U1", "105", "SETID", "001"))
        ' 3 is still free, so it is claimed as asked, even though it is below the numbers already
        ' taken.
        Assert.AreEqual("3", joint.FnSetID("U1", "3", "SETID", "001"))
    End Sub

    <Test>
    Public Sub AutoNumbersAreClaimedOneAfterAnother()
        Dim joint As New DAL_Jointdetails
        ' FnSetAutoNum claims and answers in one call, so each call moves the series on by one.
        Assert.AreEqual("1", joint.FnSetAutoNum("U1", "AUTONUM", "001"))
        Assert.AreEqual("2", joint.FnSetAutoNum("U1", "AUTONUM", "001"))
    End Sub

    ''' <summary>
    ''' GetField answers Nothing for an unknown name, so a misspelt or renamed field shows up as a
    ''' NullReferenceException rather than as a failed assert. The name must match case exactly:
    ''' this class spells it P_CnStr, and DAL_ProdCharges spells it P_cnStr.
    ''' </summary>
    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
    End Function

    <Test>
    Public Sub ConnectionSettingsComeFromConfiguration()
        Dim screen As New DAL_PDC_IssueScreen
        ' The fields are read only after FnInitComp, which the test expects to fill them from the
        ' ConString setting.
        screen.FnInitComp()
        Assert.AreEqual(Db.ConString, Field(screen, "P_CnStr"))
        Assert.AreEqual(DataAccess.UdtDataAccessType.SQL, CType(Field(screen, "objdb"), DataAccess).propDBType)
        Dim charges As New DAL_DEPOSITS.DAL_ProdCharges
        charges.FuncInitComp()
        Assert.AreEqual(Db.ConString, Field(charges, "P_cnStr"))
        Assert.AreEqual("0", Field(charges, "P_strType"))
    End Sub

    <Test>
    Public Sub ClassesThatOnlyHoldFieldsConstruct()
        ' Each constructor runs while the array is built, so one that throws fails the test there.
        ' IsNotNull can never fail for a New expression.
        For Each made As Object In {New DAL_SpecialInfo, New DAL_IntRoutines, New DAL_SlabInfo, New DAL_ChgAcctStat, New DAL_DDCEnty,
                                    New DAL_DataIntegrity, New DAL_DepInstLdgr, New DAL_FRWIntRateDetl, New DAL_IntRateDetl,
                                    New DAL_ChangeROI, New DAL_DDCPosting, New DAL_SplRateDetl, New BRS_DAL.DAL_IssuePaymentChqDetls,
                                    New BRS_DAL.DAL_StopPaymentChqDetls, New DEP_DAL.DAL_LienMarking}
            Assert.IsNotNull(made)
        Next
    End Sub
End Class
