' Stands in for the framework's WELNONOFRW.FRW.CBS_Config.CBS_Config: the application's settings.
Imports System.Configuration

Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config
        Public Function GetCnStr() As String
            Return ConfigurationManager.AppSettings("ConString")
        End Function

        Public Function GetDBType() As String
            Return ConfigurationManager.AppSettings("PROPDBTYPE")
        End Function
    End Class
End Namespace
