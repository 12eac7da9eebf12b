' Generates an invoice for each enrolment that has no invoice yet, inside a modal progress window,
' and keeps a summary row for each invoice. Iniciar opens the window with this object as its
' IVentana. IniciarTareas takes a BackgroundWorker and runs the generation loop, which reports
' progress per enrolment. A cancellation request is thrown as an exception with a fixed message,
' and IniciarTareas swallows it. Any other error is reported to the window and kept in ex, while
' facturasGeneradas holds the rows produced before the stop.
Imports tsWPF
Imports System.ComponentModel
Imports bdGarlaVan

Public Class GeneracionfacturasMatricula
    Implements IVentanaProgreso

    Private Property bbdd As tsl5.Datos.BBDD

    ''' <summary>
    ''' Nothing means no lower limit on the enrolment date.
    ''' </summary>
    Private _FechaMatriculaInicial As Date?
    Private _Año As Integer
    Private _FechaFactura As Date


    Private Property VentanaProgreso As tsWPF.VentanaProgreso
    ''' <summary>
    ''' Filled in student surname-then-name order, one entry per invoice; it is never cleared, so a
    ''' second run appends to it.
    ''' </summary>
    Public facturasGeneradas As New List(Of facturasSeleccionable)

    ''' <summary>
    ''' Stays Nothing after success or cancellation; otherwise holds the wrapped error from the run.
    ''' </summary>
    Friend Property ex As Exception

    Public Function Cancelar() As Boolean Implements tsWPF.IVentanaProgreso.Cancelar
        Return True
    End Function

    Public Sub New(ByVal bd As tsl5.Datos.BBDD, FechaMatriculaInicial As Date?, FechaFactura As Date)
        bbdd = bd
        _FechaMatriculaInicial = FechaMatriculaInicial
        _FechaFactura = FechaFactura


    End Sub
    Public Sub IniciarTareas(Worker As BackgroundWorker) Implements IVentanaProgreso.IniciarTareas
        Try
            GenerarfacturasMatriculas(Worker, _FechaMatriculaInicial, _FechaFactura)
        Catch ex As Exception
            ' Cancellation is recognised only by this exact text, so it must match the message
            ' thrown in the loop.
            If Not ex.Message = "PROCESO_CANCELADO.COMPRIMIENTO_DOCUMENTO" Then
                Me.ex = ex
            End If
        End Try
    End Sub

   

    Private Sub GenerarfacturasMatriculas(Worker As BackgroundWorker, FechaMatriculaInicial As Date?, FechaFactura As Date)

        Dim beAux As TareaProgreso
        Dim bd As calnoriaEntities
        Dim lstMatriculas As List(Of matriculas)
        Dim factura As facturas
        Dim pMatricula As productos
        Dim pMensualidad As productos
        Dim aux As facturasSeleccionable

        Try
            bd = Utilidades.NuevaConexion(bbdd, False, False)
            ' Both queries keep only enrolments with no invoice whose enrolment and student have
            ' no withdrawal date; the second also requires Fecha on or after the given date.
            If Not FechaMatriculaInicial.HasValue Then
                lstMatriculas = (From m In bd.matriculas Where m.idFacturaMatricula Is Nothing And m.FechaBaja Is Nothing And m.alumnos.FechaBaja Is Nothing
                                 Order By m.alumnos.Apellidos, m.alumnos.Nombre Select m).ToList
            Else
                lstMatriculas = (From m In bd.matriculas Where m.idFacturaMatricula Is Nothing And m.Fecha >= FechaMatriculaInicial And m.FechaBaja Is Nothing And m.alumnos.FechaBaja Is Nothing
                                 Order By m.alumnos.Apellidos, m.alumnos.Nombre Select m).ToList
            End If

            ' First throws if either product code is missing, so the run fails before any invoice
            ' is made.
            pMatricula = (From p In bd.productos Select p Where p.Codigo = "CURMENCI").First
            pMensualidad = (From p In bd.productos Select p Where p.Codigo = "CURMENSI").First
            Dim Icontador As Integer
            Dim totalPendientes As Integer
            totalPendientes = lstMatriculas.Count
            ' Server time is read once, so every task reports the same start time.
            Dim Now As Date = Comun.AhoraMysql(bd)

            For Each Matricula In lstMatriculas

                ' Checked before each enrolment, so invoices already generated remain when the run
                ' is cancelled.
                If Worker.CancellationPending Then
                    Throw New Exception("PROCESO_CANCELADO.COMPRIMIENTO_DOCUMENTO")
                End If

                Icontador += 1
                beAux = New TareaProgreso With {
                    .id = Icontador,
                    .Progreso = 0,
                    .Tipo = TiposTareaProgresoEnum.tarea,
                    .Descripcion = "Generando Factura de  " & Matricula.alumnos.NombreCompletoMayusculas,
                    .FechaInicio = Now
                }
                ' Share of enrolments reached, e.g. 3 of 8 gives 37.5, rounded to 38; each task is
                ' reported at 0 here and again at 100 below.
                Worker.ReportProgress(Math.Round((Icontador * 100) / totalPendientes), beAux)

                aux = New facturasSeleccionable
                factura = Comun.GenerarFacturaMatricula(bd, Matricula)

                aux.Factura = factura
                aux.Alumno = Matricula.alumnos

                ' The class text comes from the first class assignment, with the teacher's name
                ' added when one is set.
                Dim ac = (From ac1 In bd.alumnosclases Where ac1.idMatricula = Matricula.idmatricula)
                If ac.Count > 0 Then
                    If ac.First.clases.profesores Is Nothing Then
                        aux.DescripcionClase = ac.First.clases.Descripcion

                    Else
                        aux.DescripcionClase = ac.First.clases.Descripcion & " (" & ac.First.clases.profesores.Nombre & " " & ac.First.clases.profesores.Apellidos & ")"
                    End If
                Else
                    aux.DescripcionClase = "Aún no asignada"
                End If
                aux.CentroAcademico = Matricula.alumnos.centrosacademicos.Descripcion

                facturasGeneradas.Add(aux)

                beAux.Progreso = 100
                Worker.ReportProgress(Math.Round((Icontador * 100) / totalPendientes), beAux)
            Next

        Catch ex As Exception
            If Not ex.Message = "PROCESO_CANCELADO.COMPRIMIENTO_DOCUMENTO" Then
                Dim btareaError As New tsWPF.TareaProgreso
                btareaError.Tipo = tsWPF.TiposTareaProgresoEnum.error
                btareaError.Descripcion = ex.Message
                Worker.ReportProgress(0, btareaError)
            End If

            ' Rethrown with the same message so IniciarTareas can still tell a cancellation from a
            ' real error, which has already been reported.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


    Public Function Iniciar() As Boolean Implements tsWPF.IVentanaProgreso.Iniciar

        VentanaProgreso = New VentanaProgreso
        VentanaProgreso.IVentana = Me
        VentanaProgreso.Title = "Generando Facturas."

        VentanaProgreso.ShowDialog()
        ' True unless the window's Cancelar is set.
        Return Not VentanaProgreso.Cancelar

    End Function
End Class
