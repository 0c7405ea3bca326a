'------------------------------------------------------------------------------
' The project's resources (Resources.resx beside this file), as the forms read them.
'------------------------------------------------------------------------------

Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("VerificaNormativa.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property OK() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OK"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Bi_CK_verifica_normativa() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Bi_CK_verifica_normativa"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
