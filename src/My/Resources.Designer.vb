Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DorteNex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property vnesi_sredno() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("vnesi_sredno"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Izlezi_sredno() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Izlezi_sredno"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
