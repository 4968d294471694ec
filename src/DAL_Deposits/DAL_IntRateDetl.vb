' Declares a class with per-instance fields for connection settings, a SqlClient and an OleDb
' connection, readers for both providers, and framework helper objects.
Imports TTDataAccess
Imports WELNONOFRW

Namespace DAL_DEPOSITS
Public Class DAL_IntRateDetl
    Dim P_strType As String
    Dim P_cnStr As String
    Dim P_strApp As String
    Dim P_strpath As String
    Dim P_blnlog As Boolean
    ''' <summary>
    ''' These connection objects start unopened and carry no connection string until one is
    ''' assigned.
    ''' </summary>
    Dim cnSQL As New SqlClient.SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim drSqlRead As SqlClient.SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim drSqlReaddel As SqlClient.SqlDataReader
    Dim droleReaddel As OleDb.OleDbDataReader
    Dim StrRet(2), StrLclRet(2) As String

    Dim intret As Integer
    Dim DSobj As DataSet
    Dim objErr As FRW.TTErrorHandler.ErrorHandler
    Dim objTxn As New FRW.TTDataAccess.DAComCon
    Dim objTheDll As New FRW.TTDeveloper.StrManip
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Dim ObjWELNONO As New FRW.CBS_Config.CBS_Config
    Dim objbr As New BRValidation.ClsBRValidation

End Class
End Namespace
