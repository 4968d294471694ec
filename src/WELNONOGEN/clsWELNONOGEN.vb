Namespace WELNONOGEN
    ''' <summary>
    ''' Empty: no members beyond those every class inherits from Object.
    ''' </summary>
    Public Class clsWELNONOGEN
    End Class
End Namespace
