' Runs the stored procedure SAM_sSelPrID for a given strPrID and returns the resulting DataSet
' converted to XML, or an empty string when no row comes back. The class derives from
' MarshalByRefObject and keeps two screen-description strings behind plain properties. It also
' creates its helper objects once per instance, including a DAL_IntRoutines.
Imports WELNONOFRW
Imports TTDataAccess

Namespace DEPOSITS_DAL
Public Class DAL_DepAcctCreation
    Inherits MarshalByRefObject


    Dim DSObj As DataSet, dsOM As New DataSet

    ''' <summary>
    ''' Each new instance starts with its language set to en-US.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim p_Result, intResult As Integer
    Dim colParam, colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim StrErrMsg As String
    Private XMLSchema As String

    Dim StrRet(2), StrLclRet(2) As String
    Dim strUnqID, strUsrID, strMnuID, strScrID, strLogDt, strOPRTN As String
    Dim strDatetime, strBusndate, strAmt As String

    Dim _XMLCaption As String
    Dim dsgroup As DataSet

    Dim strgroupID As String
    Dim strgroup(2) As String

    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objdb As New DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objtll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objbr As New BRValidation.ClsBRValidation
    Dim objIRC As New DAL_IntRoutines


    Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' struniqueid goes to FuncSPRtnDS unchanged, and strPrID is the only parameter the procedure
    ''' receives.
    ''' </summary>
    Public Function Fn_sSelPrID(ByVal struniqueid As String, ByVal strPrID As String) As String
        Try
            DSObj = New DataSet
            colParam = New Collection
            colParamName = New Collection
            ' strPrID is added by position; colParamName stays empty and is not passed on.
            colParam.Add(strPrID)


            DSObj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sSelPrID", colParam)
            If DSObj.Tables.Count <> 0 Then
                ' With one or more rows, the whole DataSet is handed to objtll.FnDSToXML; with
                ' zero rows the caller gets the empty string.
                If DSObj.Tables(0).Rows.Count > 0 Then
                    Return objtll.FnDSToXML(DSObj)
                Else
                    Return ""
                End If
            End If
        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function

    Property ScrXmlCaption() As String
        Get
            Return _XMLCaption
        End Get
        Set(ByVal value As String)
            _XMLCaption = value
        End Set
    End Property
End Class
End Namespace
