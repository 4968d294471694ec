Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.math
Namespace DAL_DEPOSITS
''' <summary>
''' Holds the connection string and database type for product charges. The reader and connection
''' fields start unopened.
''' </summary>
Public Class DAL_ProdCharges
    'Dataset for Getting String from Web.config
    '****************************************************************************
    'Description of Private Variables used in this class is as given below:
    'P_strType    - Used to store the connection string type being used
    'P_cnStr      - Used to stored the connection string
    'P_strApp     - Used to store the ApplicationPath when in stand alone mode
    'P_strpath    - Used to stored the custom path where each connection info is stored
    'P_blnlog     - To store the preference of logging errors or not                 
    'cnSQL        - A Sql Connection object
    'cnOLE        - A OleDb Connection object
    'drSqlRead    - A Sql DataReader object 
    'droleRead    - A OleDb DataReader object 
    'drSqlReaddel - A Sql DataReader object 
    'droleReaddel - A OleDb DataReader object 
    '***************************************************************************

    Dim P_strType, P_cnStr, P_strApp, P_strpath As String
    Dim P_blnlog As Boolean
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDbConnection
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDbDataReader
    Dim drSqlReaddel As SqlDataReader
    Dim droleReaddel As OleDbDataReader
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Dim intret As Integer
    Dim DSobj As DataSet
    Private objErr As ErrorHandler
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objxml As New clsXMLMessage
    Dim ObjWELNONO As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    '*****objbr variable is declared in If CREATE or Delete is for savecreate variable
    Private objbr As New WELNONO.BRValidation.ClsBRValidation

    ''' <summary>
    ''' This must run before P_cnStr or P_strType is read, because nothing else in the class sets
    ''' them. It returns no value.
    ''' </summary>
    Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType

        Catch ex As Exception
            ' If GetDBType fails, P_cnStr has already been updated while P_strType keeps its old
            ' value.
            Throw
        Finally
        End Try


    End Function
End Class
End Namespace
