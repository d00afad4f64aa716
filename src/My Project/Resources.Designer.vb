Namespace My.Resources

    ' Typed access to My Project/Resources.resx.
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Speed_Extraction.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property iitb_logo_gif() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("iitb_logo_gif"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
