Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to My Project/Resources.resx (embedded as
    ''' Volume_Elnovia_Server.Resources.resources).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Volume_Elnovia_Server.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>Revision number of the monitor, a whole number (the same as the service's).</summary>
        Friend ReadOnly Property Revision() As String
            Get
                Return ResourceManager.GetString("Revision", resourceCulture)
            End Get
        End Property

        ''' <summary>Logo of the product, shown in the about box.</summary>
        Friend ReadOnly Property vasm64() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("vasm64", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
