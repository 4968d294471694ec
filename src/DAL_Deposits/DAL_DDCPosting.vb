Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.VisualBasic

Namespace DAL_Deposits
''' <summary>
''' Holds working fields only and declares no methods.
''' </summary>
Public Class DAL_DDCPosting
    ''' <summary>
    ''' Each field initialized with New gets its own instance whenever a DAL_DDCPosting is
    ''' constructed, so no two instances share these objects.
    ''' </summary>
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' DSobj and ds are two separate DataSets, both created empty at construction.
    ''' </summary>
    Dim DSobj As New DataSet
    ''' <summary>
    ''' An upper bound of 2 gives three slots, indexes 0 to 2.
    ''' </summary>
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' Declared without New, so this stays Nothing until something assigns it; colparamname below
    ''' is the same.
    ''' </summary>
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim StrRetValue As String
    ''' <summary>
    ''' No bounds are given, so the array is Nothing until it is sized or assigned.
    ''' </summary>
    Dim colnEntVar() As Collection
    ''' <summary>
    ''' Integer fields such as this start at 0, and String fields start at Nothing.
    ''' </summary>
    Dim Result As Integer
    Dim strerrmsg As String
    Dim intResult As Integer
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim ds As New DataSet
    Dim strlang As String
    ''' <summary>
    ''' This array is separate from StrLclRet, though it has the same three slots.
    ''' </summary>
    Dim StrRet(2) As String
    Dim mode As String
    Dim strCrtdDtTime As String
    Dim XMLSchema As String
    Dim StrMode As String
End Class
End Namespace
