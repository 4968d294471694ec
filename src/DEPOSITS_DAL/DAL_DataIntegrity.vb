' Keeps a schema string behind ScrXmlSchema and builds a set of framework helper objects with each
' instance. Because it derives from MarshalByRefObject, remote callers reach an instance through a
' proxy instead of receiving a serialised copy.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
#End Region

Namespace DEPOSITS_DAL
Public Class DAL_DataIntegrity
    Inherits System.MarshalByRefObject

#Region "Global Variable Declarations "

    Dim DSObj As DataSet
    Dim dsOM As New DataSet
    ''' <summary>
    ''' Unlike the sibling classes, strLang gets no initial value here, so it stays Nothing.
    ''' </summary>
    Dim strLang As String
    Dim p_Result, intResult As Integer
    Dim colParam, colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim StrErrMsg, XMLSchema As String
    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID, strMnuID, strScrID As String
    Dim strOPRTN As String

#End Region

#Region "Global Object Declarations "

    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
    Dim objTTDepr As New StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized

#End Region

#Region "Schema"

    ''' <summary>
    ''' Get returns Nothing until a caller sets a value.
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

End Class
End Namespace
