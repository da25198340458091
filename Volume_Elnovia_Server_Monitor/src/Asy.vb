''' <summary>
''' Holds one process-wide integer, IdRes, through a shared property, starting at zero.
''' </summary>
Public Class Asy
    Private Shared _IdRes As Integer = 0

    Public Shared Property IdRes() As Integer
        Get
            Return _IdRes
        End Get
        Set(ByVal Value As Integer)
            _IdRes = Value
        End Set
    End Property
End Class
