' Edits one work delivery note through a generic header/lines host, reached via IApCabLin.
' EstableceApCabLin stores the host in apCL and ObtieneContexto creates the entity context in bd.
' The other members read both, so those two calls must come first. ObtieneDataContext loads or
' creates the record that the host keeps as its DataContext, and EstableceOrigenDatosAuxiliares
' fills the combos. Handlers on the host's events block deleting invoiced notes, recompute hours
' and amount after edits, and print with one of two template kinds.
Imports System.Data.Objects
Imports System.Windows.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.ComponentModel
Imports bdGarlaVan
Imports tsl5.Datos
Imports tsWPF

Public Class ucAlbaranTrabajo
    Implements IApCabLin

    ''' <summary>
    ''' Context created in ObtieneContexto and used by every query here; it stays Nothing until that
    ''' call.
    ''' </summary>
    Private bd As calnoriaEntities

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the host's events; its DataContext holds
    ''' the current albaranestrabajo.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' When set, a newly created note starts with this client; when Nothing, idCliente is left
    ''' empty.
    ''' </summary>
    Friend idCliente As Integer?

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Albarán de trabajo"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idAlbaran"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "albaranestrabajo"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ALBARANESTRABAJO", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim fra = CType(apCL.DataContext, albaranestrabajo)
        ' The tab shows the note's key, converted implicitly to String.
        Return fra.idAlbaran
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim fra = CType(apCL.DataContext, albaranestrabajo)

        cbCliente.ItemsSource = Comun.ObtieneListaClientes(bd, fra.idCliente)
        cbProfesor.ItemsSource = Comun.ObtieneListaProfesores(bd, fra.idProfesor)

        Dim lstPlantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.ALBARANES", "GRUPLA.AV-ALBARANES"}, False)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lstPlantillas
        ' Preselects the first template returned; with no templates the editor's value is left
        ' unchanged.
        If lstPlantillas.Count > 0 Then apCL.ContenedorCL.bePlantilla.EditValue = lstPlantillas.First.idPlantilla
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim fra As albaranestrabajo
        If ValorCampoIndice Is Nothing Then
            ' A new note gets its creation time from Comun.AhoraMysql on this context.
            fra = New albaranestrabajo With {.FechaCreacion = Comun.AhoraMysql(bd)}
            If idCliente IsNot Nothing Then
                fra.idCliente = idCliente
            End If
        Else
            ' First throws if no note has this key.
            fra = (From a In bd.albaranestrabajo Where a.idAlbaran = ValorCampoIndice).First
        End If
        Return fra
    End Function

    Private Sub apCL_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        Dim fra = CType(apCL.DataContext, albaranestrabajo)
        ' Any linked invoice detail counts as invoiced; setting Cancelar to True stops the
        ' deletion.
        If fra.detallesfacturas.Any Then
            DXMessageBox.Show("No se puede eliminar un albarán ya facturado", "Atención")
            Cancelar = True
        End If
    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
        Try
            ' Late-bound access: if the sender's parent lacks propiedadests, the exception is
            ' caught below and its message shown.
            Dim propiedades As PropiedadesTS = sender.parent.propiedadests
            Dim albaran = CType(apCL.DataContext, albaranestrabajo)
            Select Case propiedades.NombreCampo.ToLower
                Case "horainicio", "horafin"
                    'Recalcular el importe en función de las nuevas horas
                    If albaran.HoraInicio.HasValue And albaran.HoraFin.HasValue Then
                        'Obtengo el número de horas que son.
                        albaran.NumeroHoras = Math.Round((albaran.HoraFin.Value - albaran.HoraInicio.Value).TotalHours, 2)
                        ' A negative span means the work crossed midnight, e.g. start 22:00 and
                        ' end 01:30 give -20.5 hours, plus 24 gives 3.5.
                        If albaran.NumeroHoras < 0 Then
                            albaran.NumeroHoras += 24
                        End If

                        If albaran.Precio.HasValue Then
                            ' Example: price 20 and 3.5 hours give an amount of 70; hours are
                            ' already rounded to two decimals, so 45 minutes count as 0.75.
                            albaran.Importe = albaran.Precio * albaran.NumeroHoras
                        Else
                            albaran.Importe = Nothing
                        End If
                    Else
                        albaran.NumeroHoras = Nothing
                        albaran.Importe = Nothing
                    End If
                Case "precio"
                    ' The amount needs both price and hours; if either is missing it is cleared
                    ' instead of keeping a stale value.
                    If albaran.Precio.HasValue And albaran.NumeroHoras.HasValue Then
                        albaran.Importe = albaran.Precio * albaran.NumeroHoras
                    Else
                        albaran.Importe = Nothing
                    End If
            End Select
        Catch ex As Exception
            ' Errors are only shown, not rethrown, so the edited field keeps its new value.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim albaranes As New List(Of albaranestrabajo)
        ' OverwriteChanges makes the query refresh the template from the database instead of
        ' reusing the cached copy.
        bd.plantillas.MergeOption = MergeOption.OverwriteChanges
        Dim plantilla = (From x In bd.plantillas Where x.idPlantilla = idPlantilla).First
        ' The template's kind code picks the print path; any other code prints nothing.
        Dim tipo = plantilla.enumeraciones.Codigo
        Dim alb = CType(apCL.DataContext, albaranestrabajo)
        ' Both print routines take a list, so the single current note is wrapped in one.
        albaranes.Add(alb)

        Select Case tipo
            Case "GRUPLA.AV-ALBARANES"
                Informes.ImprimeInforme(plantilla, albaranes)
            Case "GRUPLA.ALBARANES"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plantilla, CombinacionCorrespondencia.Utilidades.ObtieneCCAlbaranes(albaranes), False)
        End Select
    End Sub
End Class
