' Runs the same ID-to-XML lookup as the receipt class, but against the stored procedure
' SAM_sSelPrID, and stores schema and caption strings for the screen. Fn_sSelPrID uses the
' DAComCon instance to run the procedure and StrManip to turn the returned DataSet into XML. The
' class derives from MarshalByRefObject, so a remoting client works with an instance through a
' proxy rather than a serialised copy.
#Region "Import Section"
Option Explicit On
Option Strict On
Imports System
Imports System.String
Imports System.Data.SqlClient
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW
Imports System.Diagnostics.EventLog

#End Region

Namespace DEPOSITS_DAL
Public Class DAL_ChangeDDCID
    Inherits System.MarshalByRefObject

#Region "Global Variable Declarations"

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
    Dim strBusndate, strBusndt As String
    Dim strAmt As String
#End Region

#Region "Group Caption Declaration"

    Dim dsgroup As DataSet
    Dim strgroupID As String
    Dim strgroup(2) As String

#End Region

#Region "Global Object Declarations"

    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objTTDepr As New StrManip
    Dim objXMLMsg As New clsXMLMessage
    Dim objBConfg As New CBS_Config
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objtll As New StrManip
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    Dim objIRC As New DAL_IntRoutines
#End Region

#Region "Caption and Schema Control"

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
    Function Fn_sSelPrID(ByVal strunqId As String, ByVal strPrID As String) As String
        Try
            DSObj = New DataSet
            colParam = New Collection
            colParamName = New Collection
            colParam.Add(strPrID)
            DSObj = objTxn.FuncSPRtnDS(strunqId, "SAM_sSelPrID", colParam)
            ' With rows present the call returns XML, and an empty first table gives "". A DataSet
            ' with no tables reaches the end of the function without a Return, so the result is
            ' Nothing.
            If Not DSObj.Tables.Count = 0 Then
                If DSObj.Tables(0).Rows.Count > 0 Then
                    Return objtll.FnDSToXML(DSObj)
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
            ' Rethrows the exception unchanged, so callers see the original exception and stack
            ' trace.
            Throw
        End Try
    End Function
    Private _XMLCaption As String
    ''' <summary>
    ''' Stores the caption text exactly as given; no code in this class reads or checks it.
    ''' </summary>
    Property ScrXmlCaption() As String
        Get
            Return _XMLCaption
        End Get
        Set(ByVal value As String)
            _XMLCaption = value
        End Set

    End Property

#End Region

End Class

End Namespace
