' Gives callers one entry point for database work: connections, queries, row counts, existence
' checks, XML and text output, transactions and stored procedures. Each method checks the selected
' data-access type and, when it is SQL, passes its arguments straight to SQLComp and returns the
' result. A caller opens a connection with FuncOpenConnection and hands that connection object to
' the other methods. A transaction object from FuncBeginTrans goes back into FuncCommitTrans or
' FuncRollBackTrans. Several methods clear or close the caller's ByRef object in Finally, so those
' arguments are spent after one call, and inheriting MarshalByRefObject lets remoting clients use
' the object by reference.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Namespace DAL_Deposits
Public Class DataAccess : Inherits MarshalByRefObject
    '// PUBLIC METHODS
    '// Functions:
    '// FuncOpenConnection
    '// FuncRecordExists
    '// FuncReturnDataset
    '// FuncReturnDataTbl


#Region "Declarations"
    ''' <summary>
    ''' Only the reader overloads of FuncGetRecordCount and FuncRecordExists call through this
    ''' instance; every other method calls SQLComp by its type name.
    ''' </summary>
    Private objSqlComp As New SQLComp
    Private strActiveUdtCnnType As String
    '// Type of Data Access
    Private p_UdtDAType As UdtDataAccessType

    Enum UdtDataAccessType
        SQL = 0
        OLE = 1
        ORA = 2
    End Enum

    '// Type of Database Connection
    Enum UdtCnnType
        ''' <summary>
        ''' These values reach SQLComp.FuncExecuteSP unchanged through its strType argument; this
        ''' class never inspects them.
        ''' </summary>
        Seletion = 0
        Insertion = 1
        Updation = 2
        Deletion = 3
    End Enum
    ''' <summary>
    ''' The setter accepts any value. For OLE, ORA or anything but SQL, each method below skips its
    ''' work and returns its type's default: Nothing, False or 0. The backing field starts at 0,
    ''' which is SQL, so a new instance goes to SQLComp without this ever being set.
    ''' </summary>
    Public Property propDBType() As UdtDataAccessType
        Get
            Return p_UdtDAType
        End Get
        Set(ByVal Value As UdtDataAccessType)
            p_UdtDAType = Value
        End Set
    End Property
#End Region

#Region "Public Methods"
#Region "Functions"

    ''' <summary>
    ''' cnObj is ByRef so SQLComp can place the connection it opens in the caller's variable, which
    ''' then serves as the cnObj for the other methods.
    ''' </summary>
    Function FuncOpenConnection(ByVal strConn As String, ByRef cnObj As Object) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncOpenConnection(strConn, cnObj)
            ElseIf p_UdtDAType = UdtDataAccessType.OLE Then
            End If
        Catch
            ' Catches any exception and raises a new error with the caught error number; every
            ' method below fails this same way, and its Finally still runs before the error leaves
            ' the method.
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    Function FuncReturnDataset(ByVal strQry As String, ByRef cnObj As Object) As DataSet
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncReturnDataset(strQry, cnObj)
            ElseIf p_UdtDAType = UdtDataAccessType.OLE Then
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    Function FuncReturnDataTbl(ByVal strQry As String, ByRef cnObj As Object) As DataTable
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncReturnDataTbl(strQry, cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the array of VB Collection objects that SQLComp builds from the query, or Nothing
    ''' for a non-SQL type.
    ''' </summary>
    Function FuncReturnDataColl(ByVal strQry As String, ByRef cnObj As Object) As VB.Collection()
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncReturnDataColl(strQry, cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function
    Function FuncReturnXMLFile(ByVal strqry As String, ByRef cnObj As Object, ByVal strSourceFile As String) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncReturnXMLFile(strqry, cnObj, strSourceFile)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Takes only file paths and no connection, so it can run without FuncOpenConnection; the three
    ''' paths reach SQLComp in the order given.
    ''' </summary>
    Function FuncReturnTXTFile(ByVal strXMLFile As String, ByVal strSourceFile As String, ByVal strXSLFile As String) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncReturnTXTFile(strXMLFile, strSourceFile, strXSLFile)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function
    Function FuncReturnHTMLFile(ByVal strXMLFile As String, ByVal strHTMLFile As String, ByVal strXSLFile As String) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncReturnHTMLFile(strXMLFile, strHTMLFile, strXSLFile)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' A type other than SQL yields 0, the same value a statement that affected no rows would give.
    ''' </summary>
    Function FuncAffectedRowCnt(ByVal strQry As String, ByRef cnObj As Object) As Integer
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncAffectedRowCnt(strQry, cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The Finally sets the caller's dataset variable to Nothing after the count is read, on
    ''' success or error. For example, n = FuncGetRecordCount(ds, "T") leaves ds as Nothing, so a
    ''' caller that still needs the dataset must pass a second variable holding the same reference.
    ''' </summary>
    Function FuncGetRecordCount(ByRef dsObj As DataSet, ByVal strTableName As String) As Integer
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncGetRecordCount(dsObj, strTableName)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dsObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This overload is chosen over the table-name one when the second argument's declared type is
    ''' not String. SQLComp receives the dataset alone, and the caller's variable is cleared
    ''' afterward.
    ''' </summary>
    Function FuncGetRecordCount(ByRef dsObj As DataSet, ByRef cnObj As Object) As Integer
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncGetRecordCount(dsObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dsObj = Nothing
        End Try
    End Function

    Function FuncGetRecordCount(ByRef dtObj As DataTable) As Integer
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncGetRecordCount(dtObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dtObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any first argument whose declared type is not DataSet or String lands here. Option Strict
    ''' Off lets drObj.close() bind late. The Finally closes the reader and clears the caller's
    ''' variable even when counting fails, so one reader serves only one count.
    ''' </summary>
    Function FuncGetRecordCount(ByRef drObj As Object, ByRef cnObj As Object) As Integer
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return objSqlComp.FuncGetRecordCount(drObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            drObj.close()
            drObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the object overloads, nothing is cleared in Finally, so the caller's connection
    ''' variable stays as SQLComp leaves it.
    ''' </summary>
    Function FuncGetRecordCount(ByVal strqry As String, ByRef cnObj As Object) As Integer
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncGetRecordCount(strqry, cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Handles the reader the same way as the reader overload of FuncGetRecordCount: the instance
    ''' member decides, then Finally closes the reader and sets the caller's variable to Nothing.
    ''' </summary>
    Function FuncRecordExists(ByRef drObj As Object, ByRef cnObj As Object) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return objSqlComp.FuncRecordExists(drObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            drObj.close()
            drObj = Nothing
        End Try
    End Function

    Function FuncRecordExists(ByRef dtObj As DataTable) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncRecordExists(dtObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dtObj = Nothing
        End Try
    End Function

    Function FuncRecordExists(ByRef dsObj As DataSet, ByVal strTableName As String) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncRecordExists(dsObj, strTableName)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dsObj = Nothing
        End Try
    End Function

    Function FuncRecordExists(ByRef dsObj As DataSet, ByRef cnObj As Object) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncRecordExists(dsObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dsObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A non-SQL type returns False, the same answer as a query that matched nothing.
    ''' </summary>
    Function FuncRecordExists(ByVal strQry As String, ByRef cnObj As Object) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncRecordExists(strQry, cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Hands the dataset and file name to SQLComp, then clears the caller's dataset variable
    ''' whatever the outcome.
    ''' </summary>
    Function FuncUpdInXMLFile(ByRef dsObj As DataSet, ByVal strFileName As String) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncUpdInXMLFile(dsObj, strFileName)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dsObj = Nothing
        End Try
    End Function

    Function FuncUpdInXMLFile(ByRef dtObj As DataTable, ByVal strSourceFile As String) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncUpdInXMLFile(dtObj, strSourceFile)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            dtObj = Nothing
        End Try
    End Function

    Function FuncUpdXMLInDB(ByVal strSourceFile As String, ByRef cnObj As Object) As Boolean
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncUpdXMLInDB(strSourceFile, cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Declared without a type, so this returns Object: SQLComp's transaction.
    ''' </summary>
    Function FuncBeginTrans(ByRef cnObj As Object)
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncBeginTrans(cnObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The isolation level is only passed on. As in the single-argument form, the untyped result is
    ''' SQLComp's transaction object.
    ''' </summary>
    Function FuncBeginTrans(ByRef cnObj As Object, ByRef strIsolationlevel As IsolationLevel)
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncBeginTrans(cnObj, strIsolationlevel)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' No value is ever assigned, so callers always get Nothing, and success shows only as the
    ''' absence of an error. Finally clears the caller's transaction variable, so that variable
    ''' cannot be committed or rolled back a second time.
    ''' </summary>
    Function FuncCommitTrans(ByRef trObj As Object)
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                SQLComp.FuncCommitTrans(trObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            trObj = Nothing
        End Try
    End Function

    Function FuncRollBackTrans(ByRef trObj As Object)
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                SQLComp.FuncRollBackTrans(trObj)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            trObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The transaction name goes to SQLComp with the transaction object, and the caller's variable
    ''' is cleared as in the other rollback.
    ''' </summary>
    Function FuncRollBackTrans(ByRef trObj As Object, ByVal strTransName As String)
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                SQLComp.FuncRollBackTrans(trObj, strTransName)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
            trObj = Nothing
        End Try
    End Function

    Function FuncFillDataset(ByVal strXMLFile As String) As DataSet
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncFillDataset(strXMLFile)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' The returned Collection is the same type that FuncExecuteSP and FuncSPRtnDS take as
    ''' colParamVal.
    ''' </summary>
    Function FuncGetParameters(ByRef cnObj As Object, ByVal DBProcName As String) As VB.Collection
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncGetParameters(cnObj, DBProcName)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever object SQLComp produces for the given UdtCnnType; the declared type is
    ''' Object, so callers must cast it themselves.
    ''' </summary>
    Function FuncExecuteSP(ByRef cnObj As Object, ByVal DBProc As String, ByRef colParamVal As VB.Collection, ByRef strType As UdtCnnType) As Object
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncExecuteSP(cnObj, DBProc, colParamVal, strType)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    Function FuncExecuteSP(ByRef cnObj As Object, ByVal DBProc As String, ByRef strType As UdtCnnType) As Object
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncExecuteSP(cnObj, DBProc, strType)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function

    Function FuncSPRtnDS(ByRef cnObj As Object, ByVal DBProc As String, ByRef colParamVal As VB.Collection) As DataSet
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncSPRtnDS(cnObj, DBProc, colParamVal)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Works like the overload above, but no parameter collection is passed.
    ''' </summary>
    Function FuncSPRtnDS(ByRef cnObj As Object, ByVal DBProc As String) As DataSet
        Try
            If p_UdtDAType = UdtDataAccessType.SQL Then
                Return SQLComp.FuncSPRtnDS(cnObj, DBProc)
            End If
        Catch
            Call Err.Raise(Err.Number)
        Finally
        End Try
    End Function
#End Region


#End Region

End Class
End Namespace
