' The part's own resources (Resources.resx): the image of the ribbon's compare button.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PrileTix.TextCompare.Controls.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _3E() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("3E"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
