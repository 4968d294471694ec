' Declares a deposits data-access class derived from MarshalByRefObject, so callers in another
' application domain reach one instance through a proxy instead of a copy. Apart from field setup,
' its only behaviour is ScrXmlSchema, a plain get and set over the XMLSchema field.
Imports WELNONO.DAL_Deposits
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports System.Data
Imports System.Data.OleDb
Imports WELNONO.WELNONOGEN

Namespace DEPOSITS_DAL
Public Class DAL_DDCEnty
    Inherits MarshalByRefObject
    Dim DSObj As DataSet
    Dim dsOM As DataSet = New DataSet()
    Dim strLang As String

    Dim p_Result As Integer
    Dim intResult As Integer
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim StrErrMsg, XMLSchema As String
    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID As String
    Dim strMnuID As String
    Dim strScrID As String 'Added on 30-09-2010
    Dim strOPRTN As String 'Added on 30-09-2010

    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Dim objdb As New DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized

    ''' <summary>
    ''' The value is neither checked nor transformed, and it stays with this instance until set
    ''' again.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

End Class
End Namespace
