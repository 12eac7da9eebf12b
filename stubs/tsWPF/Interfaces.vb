' Stand-in for tsWPF (tsWPF assembly): the interfaces that the screens implement (IApCabLin for a
' record screen, IApLineas for a list screen, their bases ITabla and IVista) and IVentanaProgreso.
Imports System.Data.Objects

Namespace tsWPF

    ''' <summary>What ApCabLin asks of any record screen (also written ITabla.X by one screen).</summary>
    Public Interface ITabla
        Sub EstableceApCabLin(ApCabLin As ApCabLin)
        Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext
        Function ObtienePermisos() As Permisos
        Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object
    End Interface

    ''' <summary>A record screen hosted by ApCabLin.</summary>
    Public Interface IApCabLin
        Inherits ITabla
        ReadOnly Property Titulo As String
        ReadOnly Property CampoIndice As String
        ReadOnly Property NombreTablaBase As String
        Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False)
        Function ObtieneTituloPestaña() As String
    End Interface

    ''' <summary>Loading of a list screen (also written IVista.X by one screen).</summary>
    Public Interface IVista
        Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False)
    End Interface

    ''' <summary>A list screen hosted by ApLineas.</summary>
    Public Interface IApLineas
        Inherits IVista
        ReadOnly Property Titulo As String
        ReadOnly Property NombreTablaBase As String
        Sub EstableceApLin(ApLin As ApLineas)
        Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext
        Function ObtienePermisos() As Permisos
        Sub Nuevo()
        Function ObtieneRejilla() As tsGridControl
        Function ObtieneCampoIndice() As String
    End Interface

    ''' <summary>Work that VentanaProgreso runs on a BackgroundWorker.</summary>
    Public Interface IVentanaProgreso
        ''' <summary>Does the work on the worker thread, reporting TareaProgreso objects.</summary>
        Sub IniciarTareas(Worker As System.ComponentModel.BackgroundWorker)
        ''' <summary>Asked when the user wants to stop: True lets the work be cancelled.</summary>
        Function Cancelar() As Boolean
        ''' <summary>Opens the progress window on the work; True when it ran to the end.</summary>
        Function Iniciar() As Boolean
    End Interface

End Namespace
