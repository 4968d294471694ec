Namespace DAL_WELNONO
    ''' <summary>
    ''' Empty: an instance has only the members inherited from Object.
    ''' </summary>
    Public Class clsWELNONO
    End Class
End Namespace
