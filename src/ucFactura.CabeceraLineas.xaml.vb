' Backs an invoice editing screen with header fields and two grids, one for detail lines and one
' for receipts, and plugs it into the generic header/lines editor through IApCabLin. The editor
' calls EstableceApCabLin to set apCL and ObtieneContexto to set bd, and the handlers rely on
' both: most of them read the current invoice from apCL.DataContext and query through bd. Editing
' a detail line recomputes that line's Importe, and committing a line recomputes the invoice
' totals. Printing a receipt or generating a payment receipt first saves through apCL.Guardar and
' goes on only when it reports no error.
Imports bdGarlaVan
Imports tsWPF
Imports devExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Data.Objects
Imports System.Data.Entity


Partial Public Class ucFactura
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


#Region "Propiedades CABLIN"

    ''' <summary>
    ''' Only a click on the idrecibo column does anything: it commits the receipt grid, saves the
    ''' invoice, then merges the clicked receipt into a printable template.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Try

            If Not Celda.RowData.Row Is Nothing Then
                Select Case Celda.Column.FieldName.ToLower
                    Case "idrecibo"
                        Dim r As recibos = Celda.RowData.Row
                        'Si la fila actual estuviese editada la grabamos para poder emitirla
                        tvRecibos.CommitEditing()
                        'Guarda para poder recoger el identificador
                        Dim errores = apCL.Guardar(Nothing, Nothing, False, False)
                        ' Guardar's result is treated as an error flag, so nothing is printed when
                        ' it returns True.
                        If Not errores Then
                            'Recupera el recibo con la información del cliente y campos calculados
                            Dim rs = New List(Of recibos)
                            ' An unset FechaPago equals CDate(Nothing), the minimum Date, so the
                            ' receipt entity is given the current server time as its payment date
                            ' before printing.
                            If r.FechaPago = CDate(Nothing) Then
                                r.FechaPago = AhoraMysql(bd)
                            End If
                            rs.Add(r)
                            'Imprime la plantilla en pdf o word
                            Dim codigo As String = "RECIBO." & r.facturas.idCentroAcademico.ToString
                            ' First choice: the template RECIBO.<invoice centre id>. It is used
                            ' only if that template row exists and the invoice's enrolment course
                            ' description contains TREE, compared in upper case.
                            If (r.facturas.idCentroAcademico.HasValue AndAlso bd.plantillas.Any(Function(x) x.Codigo = codigo)) AndAlso Not r.facturas.matriculas Is Nothing AndAlso Not r.facturas.matriculas.cursos Is Nothing AndAlso r.facturas.matriculas.cursos.Descripcion.ToUpper.Contains("TREE") Then
                                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBO." & r.facturas.idCentroAcademico.Value.ToString, CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(rs), False)
                            Else
                                ' Second choice: the student's most recent enrolment by Fecha. If
                                ' its course contains TREE and a template exists for the student's
                                ' own centre, that template is used.
                                Dim mTre = CType(Nothing, matriculas)
                                If r.facturas.idAlumno.HasValue Then mTre = r.facturas.alumnos.matriculas.OrderByDescending(Function(x) x.Fecha).FirstOrDefault()
                                Dim codigoAlumno As String = Nothing
                                If Not mTre Is Nothing AndAlso r.facturas.alumnos.idCentroAcademico.HasValue Then codigoAlumno = "RECIBO." & r.facturas.alumnos.idCentroAcademico.Value.ToString
                                If Not codigoAlumno Is Nothing AndAlso Not mTre.cursos Is Nothing AndAlso mTre.cursos.Descripcion.ToUpper.Contains("TREE") AndAlso bd.plantillas.Any(Function(x) x.Codigo = codigoAlumno) Then
                                    CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBO." & r.facturas.alumnos.idCentroAcademico.Value.ToString, CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(rs), False)
                                Else
                                    ' Otherwise a generic template is used: RECIBO when the
                                    ' invoice has no Mes, and RECIBOSI when it does, for example
                                    ' when Mes is 3.
                                    If Not r.facturas.Mes.HasValue Then
                                        CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBO", CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(rs), False)
                                    Else
                                        CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBOSI", CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(rs), False)
                                    End If
                                End If
                            End If
                        End If

                End Select
            End If

        Catch ex As Exception
            ' Any failure while saving, looking things up or printing is shown to the user and is
            ' not propagated.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Unlocks the series and date fields when adding an invoice. When viewing, it locks them, and
    ''' it may also lock the line grid and the tax boxes.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Dim f As facturas = DirectCast(apCL.DataContext, facturas)

        Select Case EstadoNuevo
            Case EstadosCablin.Añadiendo
                ' A new invoice is stamped with the server time as FechaEmision.
                f.FechaEmision = AhoraMysql(bd)
                cbSerieFactura.IsReadOnly = False
                deFechaFactura.IsReadOnly = False
                ' idMatricula is cleared only when adding starts from viewing, so a value set
                ' before a fresh add is kept.
                If EstadoAnterior = EstadosCablin.Visualizando Then
                    If idMatricula.HasValue Then idMatricula = Nothing
                End If


            Case EstadosCablin.Visualizando
                'Si la factura ha sido cerrada
                If f.FechaFactura.HasValue Then
                    cbSerieFactura.IsReadOnly = True
                    deFechaFactura.IsReadOnly = True
                End If

                ' Lines and tax rates become read-only only when the invoice has FechaPago and no
                ' receipt lacks idMovimientoCierre. An invoice with no receipts meets the second
                ' test.
                If f.FechaPago.HasValue AndAlso Not f.recibos.Any(Function(x) Not x.idMovimientoCierre.HasValue) Then
                    tvDetalle.AllowEditing = False
                    cbIRPF.IsReadOnly = True
                    cbIVA.IsReadOnly = True
                End If

        End Select

    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Factura"
        End Get
    End Property

    ''' <summary>
    ''' The editor uses these to identify the key column and base table of the record.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idFactura"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "facturas"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Replaces bd on every call, using the first database in the connection data. All later
        ' queries in this class go through this context.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), True, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under the fixed key AP.FACTURAS for the logged-in user.
        Return Comun.ObtienePermisos(bd, "AP.FACTURAS", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' For the documentoidentidad field, a string value goes through CalculoLetraCif. Only when the
    ''' result differs from the upper-cased input are the invoice field and ValorOriginalCambiado
    ''' replaced, so the editor shows the corrected value.
    ''' </summary>
    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' sender is accessed late-bound through parent.propiedadests, so this member chain is
        ' resolved only at run time.
        Dim pts = CType(sender.parent.propiedadests, PropiedadesTS)
        If Not pts Is Nothing Then
            Select Case pts.NombreCampo.ToLower
                Case "documentoidentidad"
                    Dim f As facturas = apCL.DataContext
                    If Not e.Value Is Nothing AndAlso e.Value.GetType Is GetType(String) Then
                        Dim persona = tsl5.Utilidades.CalculoLetraCif(e.Value)
                        If persona <> e.Value.ToString.ToUpper Then
                            f.DocumentoIdentidad = persona
                            ValorOriginalCambiado = persona
                        End If
                    End If

            End Select
        End If
    End Sub

    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim f As facturas = apCL.DataContext

        ' The numeric idFactura is converted implicitly to the tab title.
        Return f.idFactura
    End Function

#End Region

#Region "Factura"

    ''' <summary>
    ''' Acts only on a normal close. A string edit value is written as typed; otherwise the selected
    ''' item's DocumentoIdentidad is taken. Failures go only to debug output.
    ''' </summary>
    Private Sub leNIF_PopupClosed(sender As Object, e As ClosePopupEventArgs)
        If e.CloseMode = PopupCloseMode.Normal Then
            Try
                If e.EditValue.GetType Is GetType(String) Then
                    e.Source.EditValue = e.EditValue
                Else
                    e.Source.EditValue = e.EditValue.DocumentoIdentidad
                End If
            Catch ex As Exception
                Debug.Write(ex.Message)
            End Try
        End If
    End Sub

    Private Sub GenerarReciboPago(FechaFactura As Date, idCaja As Integer, Optional ImprimirRecibo As Boolean = True)
        Try
            ' Saves before anything else, so the invoice exists in the database when the receipt
            ' is generated.
            Dim ef = apCL.Guardar(Nothing, Nothing, False, False)
            If Not ef Then
                Dim f As facturas = apCL.DataContext
                Dim continuar = True
                Dim serieFactura As Integer?

                If Not f.alumnos Is Nothing Then
                    ' First throws if idCaja matches no till, and the Catch below rethrows it to
                    ' the caller.
                    Dim caja As cajas = bd.cajas.First(Function(x) x.idCaja = idCaja)
                    'Hay que comprobar que el centro académico pertenezca a la caja
                    If caja.idCentroAcademico.HasValue Then
                        ' The warning is asked only when the till has a centre and the student's
                        ' centre is missing or not linked to that till. It is skipped when the
                        ' student's centre matches one of the listed names and the till's centre
                        ' matches the other fixed name. Answering No stops generation.
                        If (f.alumnos.centrosacademicos Is Nothing OrElse Not f.alumnos.centrosacademicos.cajas.Any(Function(x) x.idCaja = idCaja)) AndAlso
                            Not (Not f.alumnos.centrosacademicos Is Nothing AndAlso
                                 (f.alumnos.centrosacademicos.Descripcion.Contains("MARIBAÑEZ") OrElse
                                  f.alumnos.centrosacademicos.Descripcion.Contains("LA NANA") OrElse
                                  f.alumnos.centrosacademicos.Descripcion.Contains("MARISMILLAS") OrElse
                                  f.alumnos.centrosacademicos.Descripcion.Contains("TORREALBA") OrElse
                                  f.alumnos.centrosacademicos.Descripcion.Contains("TROBAL") OrElse
                                  f.alumnos.centrosacademicos.Descripcion.Contains("ISIDRO")) AndAlso
                                 bd.cajas.First(Function(x) x.idCaja = idCaja).centrosacademicos.Descripcion.Contains("PALACIOS")) Then
                            If DXMessageBox.Show("Atención, existen facturas de alumnos que pertenecen a otro centro académico. ¿Desea continuar de todos modos?", "Atención", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.No Then
                                continuar = False
                            End If
                        End If
                    End If
                    If continuar Then
                        ' Series precedence: the student's specific series first, then the till's
                        ' series.
                        If f.alumnos.idSerieFacturaEspecifica.HasValue Then
                            serieFactura = f.alumnos.idSerieFacturaEspecifica
                        Else
                            'Busca la serie del centro académico
                            serieFactura = bd.cajas.Where(Function(c) c.idCaja = idCaja).First.idSerieFactura
                        End If
                    End If

                Else
                    ' An invoice without a student always takes the till's series.
                    serieFactura = bd.cajas.Where(Function(c) c.idCaja = idCaja).First.idSerieFactura
                End If
                If continuar Then Comun.GenerarReciboPago(bd, f, idCaja, serieFactura, FechaFactura, ImprimirRecibo)


            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Sub tvDetalle_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvDetalle.CellValueChanged
        Dim d As detallesfacturas = e.Row
        Select Case e.Column.FieldName.ToLower
            Case "idproducto"
                ' Picking a product copies its Precio into the line and recomputes Importe; First
                ' throws if the product id is not found. For example, Cantidad 2 and Precio 1.25
                ' give Importe 2.50.
                d.Precio = bd.productos.Where(Function(x) x.idProducto = CInt(e.Value)).First.Precio
                d.Importe = Math.Round(d.Cantidad * d.Precio, 2)

            Case "cantidad", "precio"
                d.Importe = Math.Round(d.Cantidad * d.Precio, 2)
        End Select

    End Sub

    Private Sub tvDetalle_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDetalle.InitNewRow
        ' New lines start with an empty concept and a quantity of 1, so Importe equals Precio once
        ' a product is picked.
        gcDetalle.SetCellValue(e.RowHandle, "Concepto", "")
        gcDetalle.SetCellValue(e.RowHandle, "Cantidad", 1)
    End Sub

    Private Sub tvDetalle_RowUpdated(sender As Object, e As RowEventArgs) Handles tvDetalle.RowUpdated
        ' Totals are recomputed only when a line is committed, not on every cell change.
        CalculaTotales()
    End Sub

    Public Sub CalculaTotales()
        Dim f As facturas = apCL.DataContext

        ' Example: line importes summing to 100, IVA 21% and IRPF 15% give ImporteIVA 21, IRPF 15
        ' and Importe 106. With a 50 receipt and a returned 30 receipt, ImportePendiente is 56,
        ' because returned receipts (those with FechaDevolucion) are not subtracted.
        f.BaseImponible = Math.Round(f.detallesfacturas.Sum(Function(x) x.Importe), 2)
        f.ImporteIVA = Math.Round(f.BaseImponible * f.PorcentajeIVA / 100, 2)
        f.IRPF = Math.Round(f.BaseImponible * f.PorcentajeIRPF / 100, 2)

        f.Importe = f.BaseImponible + f.ImporteIVA - f.IRPF
        f.ImportePendiente = f.Importe - Math.Round(f.recibos.Where(Function(r) Not r.FechaDevolucion.HasValue).Sum(Function(x) x.Importe), 2)

    End Sub
    ''' <summary>
    ''' The chosen value is written back only on a normal close; a cancelled popup leaves the field
    ''' unchanged.
    ''' </summary>
    Private Sub cbIva_PopupClosed(sender As Object, e As ClosePopupEventArgs) Handles cbIVA.PopupClosed
        If e.CloseMode = PopupCloseMode.Normal Then
            e.Source.EditValue = e.EditValue
        End If
    End Sub

    Private Sub cbIRPF_PopupClosed(sender As Object, e As ClosePopupEventArgs) Handles cbIRPF.PopupClosed
        If e.CloseMode = PopupCloseMode.Normal Then
            e.Source.EditValue = e.EditValue
        End If
    End Sub

#End Region

#Region "Recibos"

    Private Sub tvRecibos_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvRecibos.CellValueChanged
        ' Any change to a receipt row records the current user as modifier, and the value is
        ' written only when it differs from the stored one.
        If gcRecibos.GetCellValue(e.RowHandle, "idUsuarioModificador") Is Nothing OrElse gcRecibos.GetCellValue(e.RowHandle, "idUsuarioModificador") <> apCL.dsc.idUsuario Then
            gcRecibos.SetCellValue(e.RowHandle, "idUsuarioModificador", apCL.dsc.idUsuario)
        End If
    End Sub
    Private Sub tvRecibos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvRecibos.InitNewRow
        ' A single server timestamp fills both the generation and payment dates, so the two match
        ' on a new receipt.
        Dim a As Date = AhoraMysql(bd)
        gcRecibos.SetCellValue(e.RowHandle, "FechaGeneracion", a)
        gcRecibos.SetCellValue(e.RowHandle, "FechaPago", a)
        gcRecibos.SetCellValue(e.RowHandle, "idUsuarioCreador", apCL.dsc.idUsuario)
    End Sub

#End Region

End Class
