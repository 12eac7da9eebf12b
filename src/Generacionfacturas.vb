Imports tsl5.Extensiones
Imports tsWPF
Imports System.ComponentModel

Public Class Generacionfacturas
    Implements tsWPF.IVentanaProgreso


    ''' <summary>
    ''' _Mes, _Año, _FechaFactura and _idCentroAcademico are set only by the constructor and read by
    ''' IniciarTareas and Generarfacturas, so they fix which month, invoice date and centre a run
    ''' covers.
    ''' </summary>
    Private _Mes As Integer
    Private _Año As Integer
    Private _FechaFactura As Date
    Private _idCentroAcademico As Integer
    Private Property bbdd As tsl5.Datos.BBDD
    Private Property VentanaProgreso As VentanaProgreso

    ''' <summary>
    ''' Collects the invoice candidates built by a run. It is public, so results are read from it
    ''' after Iniciar returns. Nothing in this class saves them to the database.
    ''' </summary>
    Public facturasGeneradas As New List(Of facturasSeleccionable)

    ''' <summary>
    ''' Holds a failure from IniciarTareas other than a cancellation, so the caller can check it
    ''' after the dialog closes. It stays Nothing on success and on cancellation.
    ''' </summary>
    Friend Property ex As Exception
    ''' <summary>
    ''' Always returns True, whatever the state of the run.
    ''' </summary>
    Public Function Cancelar() As Boolean Implements IVentanaProgreso.Cancelar
        'Este proceso no es cancelable
        Return True

    End Function

    ''' <summary>
    ''' Only stores its arguments. An idCentroAcademico of 0 means all centres (see
    ''' Generarfacturas).
    ''' </summary>
    Public Sub New(ByVal bd As tsl5.Datos.BBDD, Año As Integer, Mes As Integer, FechaFactura As Date, idCentroAcademico As Integer)
        bbdd = bd
        _Año = Año
        _Mes = Mes
        _FechaFactura = FechaFactura
        _idCentroAcademico = idCentroAcademico
    End Sub

    ''' <summary>
    ''' Cancellation is signalled by an exception with the message "PROCESO_CANCELADO". It is
    ''' swallowed here, while any other failure is kept in ex instead of being rethrown.
    ''' </summary>
    Public Sub IniciarTareas(Worker As BackgroundWorker) Implements IVentanaProgreso.IniciarTareas
        Try
            Generarfacturas(Worker, _Mes, _Año, _FechaFactura)
        Catch ex As Exception
            If ex.Message <> "PROCESO_CANCELADO" Then
                Me.ex = ex
            End If
        End Try
    End Sub


    Private Sub Generarfacturas(Worker As BackgroundWorker, Mes As Integer, Año As Integer, FechaFactura As Date)
        Try
            ' Every query and every new invoice entity in this run uses this one context.
            Dim m3e = bdGarlaVan.Utilidades.NuevaConexion(bbdd, False, False)

            ' Encodes the period as YYYYMM, e.g. 2024 and 3 give 202403. This is the value
            ' compared with facturas.Mes and stored on new invoices.
            Dim Num As Integer = Año * 100 + Mes


            Dim MesAnterior As Integer
            Dim AñoMesFacturacionAnterior As Integer = 0

            ' Only for June is a second period checked, the previous September, e.g. 202406 gives
            ' (2024 - 1) * 100 + 9 = 202309. Otherwise the value stays 0 and only the current
            ' month is checked.
            If Num Mod 100 = 6 Then
                'Cuando el mes actual sea junio, el mes anterior será septiembre del año anterior
                MesAnterior = 9
                AñoMesFacturacionAnterior = (Num \ 100 - 1) * 100 + MesAnterior
            End If

            Dim FIni As New Date(Año, Mes, 1)
            ' Last day of the month, e.g. February 2024 gives 2024-02-29.
            Dim FFin As New Date(FIni.Year, FIni.Month, DateTime.DaysInMonth(FIni.Year, FIni.Month))

            Dim Matriculas As List(Of bdGarlaVan.matriculas)

            If _idCentroAcademico = 0 Then
                ' With no centre filter, an enrolment qualifies if its course overlaps the month
                ' or it was enrolled before the month's last day. Neither the enrolment nor the
                ' student may be withdrawn by that day. The Include calls load the course,
                ' student, invoice and address data used in the loop. Results are ordered by
                ' surname, then name.
                Matriculas = (From m In m3e.matriculas.Include("cursos.enumeraciones").Include("alumnos.facturas").Include("alumnos.municipios.provincias").Include("alumnos.centrosacademicos")
                              Where
                                  (
                          (
                            (
                             m.cursos.FechaInicio <= FFin _
                             And
                             m.cursos.FechaFin >= FIni
                            ) _
                            Or
                            m.Fecha < FFin
                           ) _
                          And (
                             m.FechaBaja Is Nothing _
                             Or m.FechaBaja > FFin
                             )) And (
                                m.alumnos.FechaBaja Is Nothing _
                                Or m.alumnos.FechaBaja > FFin
                               )
                              Select m
                              Order By m.alumnos.Apellidos, m.alumnos.Nombre).ToList
            Else
                ' Same conditions as the branch above, restricted to students of the chosen
                ' centre.
                Matriculas = (From m In m3e.matriculas.Include("cursos.enumeraciones").Include("alumnos.facturas").Include("alumnos.municipios.provincias").Include("alumnos.centrosacademicos")
                              Where
                                  m.alumnos.idCentroAcademico = _idCentroAcademico AndAlso
                              (
                                (
                                  (m.cursos.FechaInicio <= FFin _
                             And
                             m.cursos.FechaFin >= FIni
                            ) _
                            Or
                            m.Fecha < FFin
                           ) _
                          And (
                             m.FechaBaja Is Nothing _
                             Or m.FechaBaja > FFin
                             )) And (
                                m.alumnos.FechaBaja Is Nothing _
                                Or m.alumnos.FechaBaja > FFin
                               )
                              Select m
                              Order By m.alumnos.Apellidos, m.alumnos.Nombre).ToList
            End If

            Dim Productos = From p In m3e.productos
            ' First throws if no product has this code. The outer Catch then reports the error and
            ' the run fails before any enrolment is processed.
            Dim Producto = (From p In Productos Where p.Codigo = "CURMENSI").First
            Dim ProductoTreePanel = (From p In m3e.productos Where p.Codigo = "CURTREE").First


            ' The loop only runs when cant is above 0, so the progress division never sees a zero
            ' count.
            Dim cant As Integer = Matriculas.Count
            Dim tareaId As Integer = 0

            For Each matricula In Matriculas
                ' Checked once per enrolment, so a cancel stops the run between invoices, never
                ' halfway through building one.
                If Worker.CancellationPending = True Then
                    Throw New Exception("PROCESO_CANCELADO")
                End If
                tareaId += 1
                Dim tarea As New TareaProgreso With {.id = tareaId, .Progreso = 0, .Tipo = TiposTareaProgresoEnum.Informacion, .Descripcion = "Generando Factura de  " & matricula.alumnos.Nombre & " " & matricula.alumnos.Apellidos, .FechaInicio = Now}
                ' Percent of enrolments reached, e.g. the 3rd of 12 gives 25.
                Worker.ReportProgress((tareaId * 100) / cant, tarea)


                ' The enrolment's special price, when set, replaces the course price.
                Dim precio As Double = matricula.cursos.Precio
                If matricula.PrecioCursoEspecial.HasValue Then
                    precio = matricula.PrecioCursoEspecial
                End If

                Dim GestionSuspenso = False

                ' Only these two billing codes get invoices, because the price > 0 check below
                ' also requires one of them.
                Dim MensualCobro As Boolean = matricula.cursos.enumeraciones.Codigo = "FORCOB.MENSUAL"
                Dim Mensual As Boolean = matricula.cursos.enumeraciones.Codigo = "FORCOB.MENSUALSCA"

                ' Case-insensitive match, so a course named "Tree Panel" is billed with the
                ' CURTREE product.
                Dim Tree As Boolean = matricula.cursos.Descripcion.ToUpper.Contains("TREE")
                Dim Prod As bdGarlaVan.productos

                If Tree Then
                    Prod = ProductoTreePanel
                Else
                    Prod = Producto
                End If

                ' For these enrolments in these periods the price is forced to 0, so the price > 0
                ' check below skips them.
                If Num = 201712 _
                    And (matricula.idmatricula = 15669 Or matricula.idmatricula = 15668) Or
                    Num = 201801 _
                    And matricula.idmatricula = 15669 Then
                    precio = 0
                End If

                If precio > 0 And (MensualCobro Or Mensual) Then


                    If MensualCobro Or Mensual Then
                        If Num > 0 Then
                            ' An invoice is created only when none exists for this enrolment in
                            ' the period. For FORCOB.MENSUALSCA in June, an invoice from the
                            ' previous September also blocks it.
                            If AñoMesFacturacionAnterior > 0 And Mensual Then
                                GestionSuspenso = (From f In m3e.facturas
                                                    Where f.idMatricula = matricula.idmatricula AndAlso (f.Mes = AñoMesFacturacionAnterior Or f.Mes = Num)
                                                    Select f.idFactura).Count = 0
                            Else
                                GestionSuspenso = (From f In m3e.facturas
                                                  Where f.idMatricula = matricula.idmatricula AndAlso f.Mes = Num
                                                  Select f.idFactura).Count = 0
                            End If
                        Else
                            GestionSuspenso = False
                        End If

                    Else
                        'Si no es mensual se tiene un registro por curso
                        GestionSuspenso = (From f In m3e.facturas
                                          Where f.idMatricula = matricula.idmatricula
                                          Select f.idFactura).Count = 0
                    End If
                    If GestionSuspenso Then


                        Dim f As New facturasSeleccionable

                        Dim fc As New bdGarlaVan.facturas
                        Dim dfc As New bdGarlaVan.detallesfacturas
                        dfc.Cantidad = 1

                        ' The student's personal data is copied first, and the billing-specific
                        ' fields below then override it, so these two blocks must stay in this
                        ' order.
                        fc.FechaEmision = FechaFactura
                        fc.idMatricula = matricula.idmatricula
                        fc.idAlumno = matricula.idAlumno
                        fc.DocumentoIdentidad = matricula.alumnos.DocumentoIdentidad
                        fc.idCentroAcademico = matricula.alumnos.idCentroAcademico
                        fc.RazonSocial = matricula.alumnos.NombreCompletoMayusculas


                        If matricula.alumnos.municipios IsNot Nothing Then
                            fc.Municipio = matricula.alumnos.municipios.Nombre
                        End If
                        If matricula.alumnos.municipios IsNot Nothing Then
                            fc.Provincia = matricula.alumnos.municipios.provincias.Nombre
                        End If

                        fc.CodigoPostal = matricula.alumnos.CodigoPostal
                        fc.Direccion = matricula.alumnos.Direccion

                        ' Each billing field replaces the value above only when it is not empty. A
                        ' billing municipality code makes the municipality and province come from
                        ' municipios1 instead of municipios.
                        If matricula.alumnos.DocumentoIdentidadFacturacion.NothingAVacio <> "" Then
                            fc.DocumentoIdentidad = matricula.alumnos.DocumentoIdentidadFacturacion
                        End If
                        If matricula.alumnos.RazonSocialFacturacion.NothingAVacio <> "" Then
                            fc.RazonSocial = matricula.alumnos.RazonSocialFacturacion
                        End If
                        If matricula.alumnos.CodigoMunicipioFacturacion.NothingAVacio <> "" Then
                            fc.Municipio = matricula.alumnos.municipios1.Nombre
                        End If
                        If matricula.alumnos.CodigoMunicipioFacturacion.NothingAVacio <> "" Then
                            fc.Provincia = matricula.alumnos.municipios1.provincias.Nombre
                        End If
                        If matricula.alumnos.CodigoPostalFacturacion.NothingAVacio <> "" Then
                            fc.CodigoPostal = matricula.alumnos.CodigoPostalFacturacion
                        End If
                        If matricula.alumnos.DireccionFacturacion.NothingAVacio <> "" Then
                            fc.Direccion = matricula.alumnos.DireccionFacturacion
                        End If

                        If MensualCobro Or Mensual Then
                            fc.Mes = Num
                        End If

                        Dim pm As Double = 1

                        ' In June only half of the monthly fee is billed, e.g. a price of 80 gives
                        ' 40.
                        If (matricula.cursos.enumeraciones.Codigo = "FORCOB.MENSUAL" Or matricula.cursos.enumeraciones.Codigo = "FORCOB.MENSUALSCA") And (Num Mod 100) = 6 Then
                            'Media mensualidad
                            pm = 0.5
                        End If

                        fc.Importe = precio * pm

                        ' No VAT is charged, so the base and the total start equal.
                        fc.PorcentajeIVA = 0
                        fc.BaseImponible = precio * pm
                        fc.ImporteIVA = 0

                        dfc.idProducto = Prod.idProducto
                        'Si es tree panel meter  el producto tree panel


                        dfc.Precio = precio * pm
                        dfc.Importe = precio * pm
                        ' For example, the product description followed by " Mensualidad ", the
                        ' Spanish month name and the year.
                        dfc.Concepto = Prod.Descripcion & " Mensualidad " & tsl5.Utilidades.MesCastellano(Mes) & " " & String.Format("{0}", Año)

                        If matricula.alumnos.idTipoIRPF IsNot Nothing Then
                            fc.PorcentajeIRPF = matricula.alumnos.enumeraciones2.ValorNumerico1
                            ' Withholding is rounded to cents, e.g. a base of 40 at 15 percent
                            ' gives 6.00.
                            fc.IRPF = Math.Round(fc.BaseImponible * fc.PorcentajeIRPF / 100, 2)
                        Else
                            fc.PorcentajeIRPF = 0
                            fc.IRPF = 0
                        End If


                        ' This replaces the amount set earlier with base + VAT - withholding, e.g.
                        ' 40 + 0 - 6 = 34. The whole of it starts as pending.
                        fc.Importe = fc.BaseImponible + fc.ImporteIVA - fc.IRPF
                        fc.ImportePendiente = fc.Importe

                        fc.detallesfacturas.Add(dfc)
                        f.Factura = fc
                        f.Alumno = matricula.alumnos
                        ' Count and First each run their own query against the class assignments.
                        Dim Alumnosclases = (From ac In m3e.alumnosclases Where ac.idMatricula = matricula.idmatricula)

                        If Alumnosclases.Count > 0 Then
                            Try
                                ' Uses the first assigned class. If reading the teacher's name
                                ' fails, the description falls back to the class name alone.
                                f.DescripcionClase = Alumnosclases.First.clases.Descripcion & " (" & Alumnosclases.First.clases.profesores.Nombre & " " & Alumnosclases.First.clases.profesores.Apellidos & ")"
                            Catch ex As Exception
                                f.DescripcionClase = Alumnosclases.First.clases.Descripcion
                            End Try
                        Else
                            f.DescripcionClase = "Aún no asignada"
                        End If

                        f.CentroAcademico = matricula.alumnos.centrosacademicos.Descripcion
                        f.AñoMes = Num


                        facturasGeneradas.Add(f)

                        ' Only enrolments that produce an invoice report a finished task. Skipped
                        ' ones leave their task at progress 0.
                        tarea.Progreso = 100
                        Worker.ReportProgress((tareaId * 100) / cant, tarea)
                    End If

                End If

            Next
        Catch ex As Exception
            If ex.Message <> "PROCESO_CANCELADO" Then
                ' Errors are reported as a task with progress 0. Cancellation is not reported,
                ' since it is not an error.
                Dim tarea As New TareaProgreso With {.Tipo = TiposTareaProgresoEnum.Error_, .Descripcion = ex.Message}
                Worker.ReportProgress(0, tarea)
            End If

            ' The new exception keeps the original message, so IniciarTareas can still recognise
            ' "PROCESO_CANCELADO".
            Throw New Exception(ex.Message, ex)
        End Try


    End Sub

    ''' <summary>
    ''' Opens the progress window as a modal dialog with this object as its IVentana. IniciarTareas
    ''' is the interface entry that receives the worker. Returns False only when the window reports
    ''' Cancelar as True.
    ''' </summary>
    Public Function Iniciar() As Boolean Implements IVentanaProgreso.Iniciar

        VentanaProgreso = New VentanaProgreso
        VentanaProgreso.IVentana = Me
        VentanaProgreso.Title = "Generando Facturas."

        VentanaProgreso.ShowDialog()

        If VentanaProgreso.Cancelar = True Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
