Namespace My.Resources
    ''' <summary>
    ''' My.Resources, escrito a mano para Resources.resx (el SDK no genera el módulo de VB): cada
    ''' plantilla xlsx se devuelve como Byte().
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("GarlaVan.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ClasesDiarias As Byte()
            Get
                Return CType(ResourceManager.GetObject("ClasesDiarias"), Byte())
            End Get
        End Property

        Friend ReadOnly Property CalificacionesTrimestrales As Byte()
            Get
                Return CType(ResourceManager.GetObject("CalificacionesTrimestrales"), Byte())
            End Get
        End Property

        Friend ReadOnly Property CalificacionesTrimestralesR As Byte()
            Get
                Return CType(ResourceManager.GetObject("CalificacionesTrimestralesR"), Byte())
            End Get
        End Property

        Friend ReadOnly Property CalificacionesTrimestralesRCG As Byte()
            Get
                Return CType(ResourceManager.GetObject("CalificacionesTrimestralesRCG"), Byte())
            End Get
        End Property

        Friend ReadOnly Property Sesion As Byte()
            Get
                Return CType(ResourceManager.GetObject("Sesion"), Byte())
            End Get
        End Property

        Friend ReadOnly Property PreparacionExamen As Byte()
            Get
                Return CType(ResourceManager.GetObject("PreparacionExamen"), Byte())
            End Get
        End Property

        Friend ReadOnly Property GrupoRefuerzo As Byte()
            Get
                Return CType(ResourceManager.GetObject("GrupoRefuerzo"), Byte())
            End Get
        End Property

        Friend ReadOnly Property trinity As Byte()
            Get
                Return CType(ResourceManager.GetObject("trinity"), Byte())
            End Get
        End Property

        Friend ReadOnly Property trinity_stars As Byte()
            Get
                Return CType(ResourceManager.GetObject("trinity_stars"), Byte())
            End Get
        End Property
    End Module
End Namespace
