''' <summary>
''' Holds one integer in a shared field that every caller reads and writes through IdRes.
''' </summary>
Public Class Asy
    Private Shared _IdRes As Integer = 0

    Shared Property IdRes() As Integer
        Get
            Return _IdRes
        End Get
        Set(ByVal value As Integer)
            _IdRes = value
        End Set
    End Property


End Class
