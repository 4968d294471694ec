' Declares a class whose instances carry language, result, parameter-collection, user-context and
' connection-setting fields, plus framework helper objects created once for each instance. The
' ScrXmlSchema property reads and writes the XMLSchema field directly.
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN
Imports TTDataAccess

Namespace DEP_DAL
Public Class DAL_LienMarking

    Dim DSObj As DataSet, dsOM As New DataSet
    Dim strLang As String
    Dim p_Result, intResult As Integer
    Dim colParam, colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim StrErrMsg As String
    Private XMLSchema As String
    ''' <summary>
    ''' Each of these arrays has three slots, indexes 0 to 2, since the declared number is the upper
    ''' bound.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID, strUsrID, strMnuID, strScrID, strLogDt, strOPRTN As String
    Dim strcshid As String
    Dim P_CnStr As String
    Dim P_strType As String
    Dim objBSyGen As New clsWELNONOGEN
    Dim objTxn As New FRW.TTDataAccess.DAComCon
    Dim objTTDepr As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objbr As New BRValidation.ClsBRValidation


    ''' <summary>
    ''' The value is stored and returned as given, with no check.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property


End Class
End Namespace
