Namespace My.Resources
    ''' <summary>
    ''' The pictures of Resources.resx (the SDK writes no code for it), each read once.
    ''' </summary>
    Friend Module Resources
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                ' Built on first use and then reused; the base name "WELRIVIO.Resources" must
                ' match the embedded resource's name in this assembly, or each lookup fails.
                If _resourceManager Is Nothing Then _resourceManager = New Global.System.Resources.ResourceManager("WELRIVIO.Resources", GetType(Resources).Assembly)
                Return _resourceManager
            End Get
        End Property

        ''' <summary>
        ''' Each picture is read once, when the module is first touched, in declaration order, so
        ''' the first of these creates the manager.
        ''' </summary>
        Friend ReadOnly Property imgparabloquessinimage As Global.System.Drawing.Bitmap = Imagen("imgparabloquessinimage")
        Friend ReadOnly Property find As Global.System.Drawing.Bitmap = Imagen("find")
        Friend ReadOnly Property OctogonalRoja32 As Global.System.Drawing.Bitmap = Imagen("OctogonalRoja32")
        Friend ReadOnly Property TriangularRoja32 As Global.System.Drawing.Bitmap = Imagen("TriangularRoja32")
        Friend ReadOnly Property RedondaRoja32 As Global.System.Drawing.Bitmap = Imagen("RedondaRoja32")
        Friend ReadOnly Property CudradaAzul32 As Global.System.Drawing.Bitmap = Imagen("CudradaAzul32")
        Friend ReadOnly Property CarpetaCerrada As Global.System.Drawing.Bitmap = Imagen("CarpetaCerrada")
        Friend ReadOnly Property Dwg As Global.System.Drawing.Bitmap = Imagen("Dwg")

        ''' <summary>
        ''' A name missing from the resources gives Nothing, while an entry that is not a bitmap
        ''' makes the CType throw.
        ''' </summary>
        Private Function Imagen(nombre As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(nombre), Global.System.Drawing.Bitmap)
        End Function
    End Module
End Namespace
