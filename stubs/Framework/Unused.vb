' Stands in for framework classes that the DAL creates and never calls.
Namespace WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTSeqCreator
    Public Class clsDAL_SeqCreator
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage
    End Class
End Namespace

Namespace WELNONOFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized
    End Class
End Namespace
