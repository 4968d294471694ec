Imports System
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTCache
Imports TTDataAccess.FRW.TTDataAccess


Namespace DAL_Deposits
''' <summary>
''' Holds helper objects only and exposes no members to callers.
''' </summary>
Public Class DAL_ChangeROI

    ''' <summary>
    ''' Starts at zero, since Integer fields default to 0 until assigned.
    ''' </summary>
    Private p_Result As Integer
    ''' <summary>
    ''' A bound of 2 gives three elements, indexes 0 through 2, and each is Nothing until set.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' These field initializers run during construction, so each DAL_ChangeROI instance gets its
    ''' own new helper objects.
    ''' </summary>
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation


End Class
End Namespace
