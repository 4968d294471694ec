' Declares a class that derives from MarshalByRefObject, so callers in another application domain
' can use it by reference. It keeps private state for connections, logging and parameters, plus
' helper objects. Its only public members are two string properties, and each one stores the value
' it is given and returns it unchanged, with no validation.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTUnAuthorized
Namespace BRS_DAL
Public Class DAL_StopPaymentChqDetls
    Inherits System.MarshalByRefObject
    '****CREATED THE OBJECT OF DATASET

    Private DSObj As DataSet
    'For Log Description
    Private dsOM As New DataSet

    'For Log Description language wise
    Private strLang As String

    Private p_Result As Integer
    Private intResult As Integer
    '[19-Jan-2008] changed
    Private colParam As Collection
    '[4-Feb-2010] Changed  for Audit changes
    Private colParamName As Collection
    ''' <summary>
    ''' Declared without bounds, so the array stays Nothing until code gives it a size.
    ''' </summary>
    Private ColnEntVar() As Collection
    '[4-Feb-2010] Changed  for Audit changes
    Private strTName As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private ScrCaptnSchema As String
    '[19-Jan-2008] changed
    Private StrRet(2) As String
    ''' <summary>
    ''' Like StrRet, this array has upper bound 2, so it holds three elements at indices 0 through
    ''' 2.
    ''' </summary>
    Private StrLclRet(2) As String
    Private strUnqID As String
    Private strUsrID As String
    Private strMnuID As String
    Private strScrID As String
    Private strLogDt As String
    Private strOPRTN As String


    '''''''''''''''''''''' Connection Variables '''''''''''''''''''
    Dim P_CnStr As String
    Dim P_strType As String
    Private strLogDtTime As String
    ''' <summary>
    ''' Field initializers build these helper objects, so each new instance of the class creates its
    ''' own set.
    ''' </summary>
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objdb As New DataAccess
    Private objTxn As New DAComCon
    Private objTTDepr As New StrManip
    '[19-Jan-2008] changed
    Private objXMLMsg As New clsXMLMessage
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objbr As New WELNONO.BRValidation.ClsBRValidation

    'Get/Set to retrieve BS_ScrData_Input.xml Schema for Backup operation
    Public Property ScrXmlSchema() As String
        Get
            ' Returns Nothing until the setter has been called.
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property

End Class
End Namespace
