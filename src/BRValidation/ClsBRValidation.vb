Namespace BRValidation
    ''' <summary>
    ''' Empty: an instance carries only what every class inherits from Object.
    ''' </summary>
    Public Class ClsBRValidation
    End Class
End Namespace
