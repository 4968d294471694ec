' Looks up records by a single ID through the stored procedure DEP_sSelReceiptPrID and returns the
' result as XML text. Fn_sSelPrID puts the ID into a parameter collection, runs the procedure
' through the DAComCon instance and passes a non-empty DataSet to StrManip for conversion.
' ScrXmlSchema only stores a schema string for callers.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Diagnostics.EventLog
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
#End Region

Namespace DEPOSITS_DAL
Public Class DAL_CertStatus

#Region "Global Variable Declarations "

    Dim DSObj As DataSet
    Dim dsOM As New DataSet
    Dim strLang As String = "en-US"
    Dim p_Result, intResult As Integer
    Dim colParam, colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim StrErrMsg, XMLSchema As String
    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID, strUsrID, strMnuID, strScrID As String
    Dim strLogDt, strOPRTN, strDatetime As String

#End Region

#Region "Global Object Declarations "

    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objTTDepr As New StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objtll As New StrManip
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation

#End Region

#Region "Schema , Caption , Applicationid's"


    ''' <summary>
    ''' Plain holder for schema text; nothing in this class reads it.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
#End Region
    Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrID As String) As String
        Try
            ' DSObj and colParam are instance fields, so each call replaces whatever the previous
            ' call left in them.
            DSObj = New DataSet
            colParam = New Collection
            colParamName = New Collection
            colParam.Add(strPrID)
            DSObj = objTxn.FuncSPRtnDS(struniqueid, "DEP_sSelReceiptPrID", colParam)

            ' Only a first table with rows is serialised. Zero rows gives an empty string, and a
            ' result with no tables skips both branches, so the function returns Nothing.
            If Not DSObj.Tables.Count = 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    Return objtll.FnDSToXML(DSObj)
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Function

End Class
End Namespace
