' Declares database and framework helper objects as instance fields and exposes no members. Its
' only work is building those objects when an instance is created.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Namespace DEPOSITS_DAL
Public Class DAL_ChgAcctStat


#Region "Global Variable Declarations "

    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam, colparamName As Collection
    ''' <summary>
    ''' A new SqlConnection is made for each instance with no connection string set, so it cannot be
    ''' opened until one is assigned.
    ''' </summary>
    Dim cnSQL As New SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema As String
    Dim strerrmsg As String

#End Region

#Region "Global Object Declarations "

    Dim objBConfg As New CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New StrManip
    Dim objTxn As New DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation

#End Region

End Class
End Namespace
