' Queues text messages and produces payment receipts and enrolment invoices against a
' `calnoriaEntities` context. Both `EnviaMensaje` overloads ask the user to confirm, read the
' account and sender from the `enumeraciones` row "VAR.CTAAFILNET", add one `mensajes` row per
' number starting with 6 or 7, and save once at the end. `GenerarReciboPago` adds a receipt for
' the part of an invoice not yet covered by active receipts and prints it with a template chosen
' by centre, course and month. `GenerarFacturaMatricula` builds a one-line invoice for an
' enrolment and returns it without adding it to `bd` or saving it.
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports System.Data.Entity.SqlServer
Imports tsl5.BaseDatos
Imports tsl5.Extensiones
Imports bdGarlaVan
Imports GarlaVan.Constantes
Imports GarlaVan.WebService

Partial Public Class Comun

    ''' <summary>
    ''' The confirmation counts every destination, but only numbers starting with "6" or "7" are
    ''' queued. For example, three numbers with one "912..." ask about 3 and report 2 generated.
    ''' </summary>
    Friend Shared Sub EnviaMensaje(ByVal bd As calnoriaEntities, ByVal Asunto As String, ByVal Destinatarios As List(Of String), Optional ByVal Aplicacion As String = "", Optional ByVal idAplicacion As Integer? = Nothing)
        Try
            If DevExpress.Xpf.Core.DXMessageBox.Show("Se van a enviar " + Destinatarios.Count.ToString + " mensajes. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                ' `First` throws when the code is missing, and the Catch shows that error.
                ' `ValorAlfabetico1` fills `Cuenta` and `ValorAlfabetico2` fills `Remitente` on
                ' every message.
                Dim it As bdGarlaVan.enumeraciones = (From en In bd.enumeraciones Where en.Codigo = "VAR.CTAAFILNET").First
                Dim Numero As String
                Dim CantidadMensajes As Integer
                Dim msj As mensajes
                ' One timestamp is taken before the loop, so every message in the batch shares the
                ' same `FechaCreacion`.
                Dim FechaCreacion As Date = AhoraMysql(bd)

                For Each sNumero As String In Destinatarios
                    Numero = ""
                    ' The test is on the first character only: "612..." is queued and "912..." is
                    ' skipped without notice.
                    If sNumero.StartsWith("6") Or NothingAVacio(sNumero).StartsWith("7") Then
                        Numero = sNumero
                        msj = New mensajes With {.Cuenta = it.ValorAlfabetico1, .Destinatario = Numero, .Mensaje = Asunto, .Remitente = it.ValorAlfabetico2, .FechaCreacion = FechaCreacion, .idAlumno = Nothing, .Aplicacion = Aplicacion, .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(msj)
                        CantidadMensajes += 1
                    End If
                Next

                ' Changes are saved once after the loop. If saving throws, the Catch shows the
                ' error and the success count is never shown.
                bd.SaveChanges()

                DevExpress.Xpf.Core.DXMessageBox.Show(CantidadMensajes.ToString + " Mensaje generados.", "Mensaje", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>
    ''' Sends at most one message per student, preferring `Tlf1`. Students with neither phone
    ''' starting with 6 or 7 are listed in the final notice.
    ''' </summary>
    Friend Shared Sub EnviaMensaje(ByVal bd As calnoriaEntities, ByVal Asunto As String, ByVal Alumnos As List(Of alumnoslistaespera), Optional ByVal Aplicacion As String = "", Optional ByVal idAplicacion As Integer? = Nothing)
        Try
            If DevExpress.Xpf.Core.DXMessageBox.Show("Se van a enviar " + Alumnos.Count.ToString + " mensajes. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                Dim it As bdGarlaVan.enumeraciones = (From en In bd.enumeraciones Where en.Codigo = "VAR.CTAAFILNET").First
                Dim Numero, NumerosNulos As String
                Dim CantidadMensajes As Integer
                Dim msj As mensajes
                NumerosNulos = ""
                Dim FechaCreacion As Date = AhoraMysql(bd)

                For Each alumno As alumnoslistaespera In Alumnos
                    Numero = ""
                    ' `NothingAVacio` lets a missing phone take part in the prefix test without
                    ' further checks.
                    If alumno.Tlf1.NothingAVacio.StartsWith("6") Or alumno.Tlf1.NothingAVacio.StartsWith("7") Then
                        Numero = alumno.Tlf1
                        msj = New mensajes With {.Cuenta = it.ValorAlfabetico1, .Destinatario = Numero, .Mensaje = Asunto, .Remitente = it.ValorAlfabetico2, .FechaCreacion = FechaCreacion, .Aplicacion = Aplicacion, .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(msj)
                        CantidadMensajes += 1
                    End If
                    ' `Numero = ""` means `Tlf2` is used only when `Tlf1` was not queued. For
                    ' example, `Tlf1` "912..." and `Tlf2` "655..." give one message to "655...".
                    If (alumno.Tlf2.NothingAVacio.StartsWith("6") Or alumno.Tlf2.NothingAVacio.StartsWith("7")) And Numero = "" Then
                        Numero = alumno.Tlf2
                        msj = New mensajes With {.Cuenta = it.ValorAlfabetico1, .Destinatario = Numero, .Mensaje = Asunto, .Remitente = it.ValorAlfabetico2, .FechaCreacion = FechaCreacion, .Aplicacion = Aplicacion, .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(msj)
                        CantidadMensajes += 1
                    End If
                    ' Each student without a usable phone adds "Apellidos, Nombre; " and a line
                    ' break to the list.
                    If Numero = "" Then
                        NumerosNulos += alumno.Apellidos + ", " + alumno.Nombre + "; " + vbNewLine
                    End If
                Next

                bd.SaveChanges()

                ' The list of students without a mobile is shown only when it is not empty;
                ' otherwise the plain count is shown.
                If NumerosNulos <> "" Then
                    DevExpress.Xpf.Core.DXMessageBox.Show(CantidadMensajes.ToString + " Mensaje generados." + vbNewLine + "Los alumnos: " + NumerosNulos + vbNewLine + "No tienen teléfono móvil", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    DevExpress.Xpf.Core.DXMessageBox.Show(CantidadMensajes.ToString + " Mensaje generados.", "Mensaje", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Friend Shared Sub GenerarReciboPago(ByVal bd As calnoriaEntities, ByVal Factura As facturas, ByVal idCaja As Integer, ByVal idSerie As Integer?, ByVal FechaFactura As Date, Optional ByVal ImprimirRecibo As Boolean = True)
        ' The difference is the invoice amount minus receipts that have no `FechaDevolucion`.
        ' Returned receipts therefore count as unpaid: an invoice of 100 with receipts of 30 and
        ' 20, where the 20 was returned, gives 70.
        Dim DiffImporte As Double = Factura.Importe - Factura.recibos.Where(Function(x) x.FechaDevolucion Is Nothing).Sum(Function(r) r.Importe)

        Dim rcb As recibos

        ' With no difference, no receipt is created, and the receipt with the highest `idrecibo`
        ' is reused for printing.
        If DiffImporte <> 0 Then
            Dim Ahora As Date = AhoraMysql(bd)

            ' The new receipt is generated and paid at the same instant, in the given cash box,
            ' and credited to `dsc.idUsuario`.
            rcb = New recibos With {.FechaGeneracion = Ahora, .Importe = DiffImporte, .idUsuarioCreador = dsc.idUsuario, .FechaPago = Ahora, .idCaja = idCaja}
            Factura.recibos.Add(rcb)

            ' The receipt covers the whole remainder, so the invoice is marked fully paid at that
            ' moment.
            Factura.ImportePendiente = 0
            Factura.FechaPago = Ahora

            ' A number, date and series are given only when a series is passed and the invoice has
            ' none yet. An invoice that already has a series keeps its number.
            If idSerie.HasValue And Not Factura.idSerieFactura.HasValue Then
                Factura.NumeroFactura = ObtieneNumeroFactura(idSerie.Value, FechaFactura, False)
                Factura.FechaFactura = FechaFactura
                Factura.idSerieFactura = idSerie
            End If

            ' Saving happens only when a receipt was added; the reuse branch changes nothing.
            bd.SaveChanges()
        Else
            rcb = Factura.recibos.OrderBy(Function(r) r.idrecibo).Last
        End If

        If ImprimirRecibo Then
            Dim lstRecibo As New List(Of recibos)
            lstRecibo.Add(rcb)

            ' The code is "RECIBO." plus the invoice's centre id, e.g. centre 4 gives "RECIBO.4".
            Dim TipoPlantilla As String = "RECIBO." & rcb.facturas.idCentroAcademico.ToString
            ' The centre template is used only if the centre is set, a template with that code
            ' exists, and the invoice's own enrolment course description contains "TREE" in any
            ' case.
            If rcb.facturas.idCentroAcademico.HasValue AndAlso bd.plantillas.Any(Function(x) x.Codigo = TipoPlantilla) AndAlso rcb.facturas.matriculas IsNot Nothing AndAlso rcb.facturas.matriculas.cursos IsNot Nothing AndAlso rcb.facturas.matriculas.cursos.Descripcion.ToUpper.Contains("TREE") Then
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBO." & rcb.facturas.idCentroAcademico.Value.ToString, CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibo), False)

            Else
                ' Otherwise the student's most recent enrolment by `Fecha` is checked with the
                ' same "TREE" rule, using the student's centre instead of the invoice's.
                Dim mtr As matriculas = Nothing
                If rcb.facturas.idAlumno IsNot Nothing Then
                    mtr = rcb.facturas.alumnos.matriculas.OrderByDescending(Function(x) x.Fecha).FirstOrDefault
                End If
                If mtr IsNot Nothing AndAlso rcb.facturas.alumnos.idCentroAcademico.HasValue AndAlso mtr.cursos IsNot Nothing AndAlso mtr.cursos.Descripcion.ToUpper.Contains("TREE") Then
                    CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBO." & rcb.facturas.alumnos.idCentroAcademico.Value.ToString, CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibo), False)
                Else
                    ' Invoices with a `Mes` value print with "RECIBOSI"; all others print with
                    ' "RECIBO".
                    If Not Factura.Mes Is Nothing Then
                        CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBOSI", CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibo), False)
                    Else
                        CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada("RECIBO", CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(lstRecibo), False)
                    End If
                End If

            End If

        End If
    End Sub

    Friend Shared Function GenerarFacturaMatricula(ByVal bd As calnoriaEntities, ByVal mt As matriculas) As facturas
        ' `First` throws if either product code is missing.
        Dim prMatricula As productos = (From p In bd.productos Where p.Codigo = "MATRICULACI").First
        Dim prMatriculaSI As productos = (From p In bd.productos Where p.Codigo = "MATRICULASI").First
        Dim alm As alumnos = mt.alumnos
        Dim crs As cursos = mt.cursos

        Dim fc As New facturas
        fc.idUsuarioCreador = dsc.idUsuario
        Dim dt As New detallesfacturas
        dt.Cantidad = 1
        fc.FechaEmision = AhoraMysql(bd)
        fc.idAlumno = alm.idAlumno
        fc.idCentroAcademico = alm.idCentroAcademico
        fc.DocumentoIdentidad = alm.DocumentoIdentidad
        fc.RazonSocial = alm.NombreCompletoMayusculas
        If alm.municipios IsNot Nothing Then fc.Municipio = alm.municipios.Nombre
        If alm.municipios IsNot Nothing Then fc.Provincia = alm.municipios.provincias.Nombre
        fc.CodigoPostal = alm.CodigoPostal
        fc.Direccion = alm.Direccion

        fc.idMatricula = mt.idmatricula
        ' Billing data replaces personal data field by field, only where the billing value is not
        ' empty.
        If alm.RazonSocialFacturacion <> "" Then fc.RazonSocial = alm.RazonSocialFacturacion

        If alm.CodigoMunicipioFacturacion.NothingAVacio <> "" Then fc.Municipio = alm.municipios1.Nombre
        If alm.CodigoMunicipioFacturacion.NothingAVacio <> "" Then fc.Provincia = alm.municipios1.provincias.Nombre
        If alm.CodigoPostalFacturacion.NothingAVacio <> "" Then fc.CodigoPostal = alm.CodigoPostalFacturacion
        If alm.DireccionFacturacion.NothingAVacio <> "" Then fc.Direccion = alm.DireccionFacturacion
        If alm.DocumentoIdentidadFacturacion.NothingAVacio <> "" Then fc.DocumentoIdentidad = alm.DocumentoIdentidadFacturacion

        ' A special enrolment amount wins over the course's `ImporteMatricula`. For example, a
        ' special amount of 150 on a course of 200 bills 150.
        If mt.ImporteMatriculaEspecial Is Nothing Then
            fc.Importe = crs.ImporteMatricula.Value
            fc.BaseImponible = crs.ImporteMatricula.Value
            dt.Precio = crs.ImporteMatricula.Value
            dt.Importe = crs.ImporteMatricula.Value
        Else
            fc.Importe = mt.ImporteMatriculaEspecial.Value
            fc.BaseImponible = mt.ImporteMatriculaEspecial.Value
            dt.Precio = mt.ImporteMatriculaEspecial.Value
            dt.Importe = mt.ImporteMatriculaEspecial.Value
        End If
        ' No VAT is applied to enrolment invoices.
        fc.PorcentajeIVA = 0
        fc.ImporteIVA = 0

        ' The line always uses the MATRICULASI product; MATRICULACI only supplies its description
        ' for the concept.
        dt.idProducto = prMatriculaSI.idProducto
        ' Courses whose payment method is "FORCOB.UNICO" use the bare course description as the
        ' concept.
        If crs.enumeraciones.Codigo = "FORCOB.UNICO" Then
            dt.Concepto = crs.Descripcion
        Else
            dt.Concepto = prMatricula.Descripcion & " Curso: " & crs.Descripcion
        End If

        ' The IRPF percentage comes from the student's `enumeraciones2.ValorNumerico1`, rounded to
        ' cents. For example, a base of 200 at 15 gives an IRPF of 30.
        If alm.idTipoIRPF IsNot Nothing Then
            fc.PorcentajeIRPF = alm.enumeraciones2.ValorNumerico1.Value
            fc.IRPF = Math.Round(fc.BaseImponible * fc.PorcentajeIRPF / 100, 2)
        Else
            fc.PorcentajeIRPF = 0
            fc.IRPF = 0
        End If
        ' The total is recomputed as base plus VAT minus IRPF, e.g. 200 + 0 − 30 = 170, and the
        ' whole total starts as pending.
        fc.Importe = fc.BaseImponible + fc.ImporteIVA - fc.IRPF
        fc.ImportePendiente = fc.Importe

        ' The detail is linked only through the invoice; adding `fc` to the context and saving it
        ' happen outside this method.
        fc.detallesfacturas.Add(dt)

        Return fc
    End Function

End Class
