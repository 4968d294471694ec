Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Namespace DAL_DEPOSITS
''' <summary>
''' Holds connection fields and a screen schema string for special rates. It runs no queries, and
''' P_CnStr and P_strType are never assigned here.
''' </summary>
Public Class DAL_SplRateDetl
    Dim P_CnStr As String
    Dim P_strType As String
    Private p_Result As Integer
    Private intResult As Integer
    'The whole array should not be passed to BS for security purpose
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private DSObj As DataSet
    Private colParam As Collection
    Private Coln() As Collection
    Private ds As New DataSet
    Private dtreader As SqlDataReader
    Private cnsql As New SqlConnection
    Dim cnole As New OleDbConnection
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private colnEntVar() As Collection
    Private colparamname As Collection
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New clsXMLMessage
    Private objTheDll As New StrManip
    Private objTxn As New DAComCon
    '*****objbr variable is declared in If CREATE or Delete is for savecreate variable
    Private objbr As New WELNONO.BRValidation.ClsBRValidation

    'Get/Set to retrieve BS_ScrData_Input.xml Schema for Backup operation
    Public Property ScrXmlSchema() As String
        Get
            ' Returns whatever the caller last set, or Nothing before any set.
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

End Class
End Namespace
