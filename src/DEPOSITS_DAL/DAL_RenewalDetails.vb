Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.math

Namespace DEPOSITS_DAL
''' <summary>
''' Checks product IDs for deposit renewals. DSObj and colParam are class fields, so each call
''' replaces the data of the call before.
''' </summary>
Public Class DAL_RenewalDetails
 
    '*****This Dataset is used for getting Tool db strings
    '*****Get /Set methods are used for Query Strings
    '*****This Dataset is used for Getting values from Connection string
    Private DSObj As DataSet
    'For Log Description
    Private dsOM As New DataSet

    'For Log Description language wise
    Private strLang As String = "en-US"
    '*****For error description
    Private p_Result As Integer
    Private intResult As Integer
    '******Variables are initialized 
    '*****On 4.02.10 for Audit changes
    Private colParam As Collection
    'On 4.02.10 for Audit Changes
    Private colParamName As Collection
    Private ColnEntVar() As Collection
    'On 4.02.10 for Audit changes
    Private strTName As String
    Private StrErrMsg As String
    Private XMLSchema As String
    'On 4.02.10 for Audit Changes
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private strUnqID As String
    Private strUsrID As String
    Private strMnuID As String
    Private strScrID As String
    Private strLogDt As String
    Private strOPRTN As String
    Private strDatetime As String

    Private strBusndate As String
    Private strAmt As String
    '*****objBSyGen variable is declared in If CREATE or Delete is for savecreate variable
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    '*****objdb variable is declared in If CREATE or Delete is for savecreate variable
    Private objdb As New DataAccess
    Private objTxn As New DAComCon
    Private objTTDepr As New StrManip
    '*****objXMLMsg variable is declared in If CREATE or Delete is for savecreate variable
    Private objXMLMsg As New clsXMLMessage
    '*****objBConfg variable is declared in If CREATE or Delete is for savecreate variable
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    '*****objUnAuth variable is declared in If CREATE or Delete is for savecreate variable
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    '*****objtll variable is declared in If CREATE or Delete is for savecreate variable
    Private objtll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    '*****objbr variable is declared in If CREATE or Delete is for savecreate variable
    Private objbr As New WELNONO.BRValidation.ClsBRValidation
    Private objIRC As New DAL_IntRoutines
    Public Sub New()

    End Sub
    'Get/Set to retrieve BS_ScrData_Input.xml Schema for Backup operation
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns XML when DEP_sChkRenewPrdID returns rows, an empty string when the first table is
    ''' empty, and Nothing when no table comes back.
    ''' </summary>
    Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrID As String) As String

        Try
            DSObj = New DataSet
            colParam = New Collection
            colParamName = New Collection
            ' The procedure takes the product ID as its only positional parameter.
            colParam.Add(strPrID)
            DSObj = objTxn.FuncSPRtnDS(struniqueid, "DEP_sChkRenewPrdID", colParam)
           
            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    Return objtll.FnDSToXML(DSObj)
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace for the caller.
            Throw
        End Try

    End Function

End Class
End Namespace
