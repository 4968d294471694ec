' Declares a data-access class that derives from MarshalByRefObject, so its instances can be used
' across application-domain boundaries by reference rather than being copied. It keeps two
' screen-description strings behind plain properties. It also creates a set of framework helper
' objects once for each instance.
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN
Imports TTDataAccess


Namespace BRS_DAL
Public Class DAL_IssuePaymentChqDetls
    Inherits MarshalByRefObject

    Dim DSObj As DataSet, dsOM As New DataSet
    Dim strLang As String
    Dim p_Result, intResult As Integer
    Dim colParam, colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim StrErrMsg As String
    Private XMLSchema As String
    Private ScrCaptnSchema As String
    ''' <summary>
    ''' StrRet(2) gives a three-element array, indexes 0 to 2, because a Visual Basic array bound is
    ''' the upper index, not the length.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID, strUsrID, strMnuID, strScrID, strLogDt, strOPRTN As String
    Dim P_CnStr As String
    Dim P_strType As String
    Dim strLogDtTime As String
    ''' <summary>
    ''' Each field declared As New is built when the instance is constructed and belongs to that
    ''' instance alone.
    ''' </summary>
    Dim objBSyGen As New clsWELNONOGEN
    Dim objdb As New DataAccess
    Dim objTxn As New FRW.TTDataAccess.DAComCon
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objbr As New BRValidation.ClsBRValidation

    ''' <summary>
    ''' The getter and setter pass the value straight through to XMLSchema without checking it.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property
End Class
End Namespace
