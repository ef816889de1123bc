'------------------------------------------------------------------------------
' My.Resources of Config: the entries of My/Resources.resx.
'------------------------------------------------------------------------------

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private _rmnResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If _rmnResourceManager Is Nothing Then
                    _rmnResourceManager = New Global.System.Resources.ResourceManager("Config.Resources", GetType(Resources).Assembly)
                End If
                Return _rmnResourceManager
            End Get
        End Property

        Friend ReadOnly Property HDD_Restore_48() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HDD_Restore_48"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
