Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
''' <summary>
''' Declares connection, reader and helper fields for interest slabs but no methods. Every field
''' keeps its default: the strings stay Nothing and both connections are created unopened.
''' </summary>
Public Class DAL_SlabInfo

    '*****Creating object for connection strings and DB tool type strings and Log writing tool string
    Dim P_CnStr As String
    ''' <summary>
    ''' P_CnStr and P_strType are never assigned within this class.
    ''' </summary>
    Dim P_strType As String
    '****return variables and Dataset and Collection variable.These variables are used for getting values from DATATABLE and passing parameters using COLLECTION
    Private p_Result As Integer
    '*****The whole array should not be passed to BS for security purpose
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String

    Private DSObj As DataSet
    Private colParam As Collection
    Private Coln() As Collection
    Private ds As New DataSet
    Private dtreader As SqlDataReader
    Private cnsql As New SqlConnection
    Dim cnole As New OleDbConnection
    '******This variable is used in NUnit testing script
    '******Errorawy Validation values are retrieved from DB having column name values
    '****** This strErrMsg variable is used in store those values and passing in collection from DB if Nunit testing 
    Private strErrMsg As String
    '******This String variable used for retrieving Language wise values using XML
    Private strLang As String
    Private _ScrXmlSchema As String
    Private colnEntVar() As Collection
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objTTDepr As New StrManip
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New clsXMLMessage
    Private objdb As New DataAccess
    Private objTxn As New DAComCon


   

End Class
