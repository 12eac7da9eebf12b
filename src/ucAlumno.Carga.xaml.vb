' Loads one student, or prepares a blank one, and spreads that student's related records across
' the control's grids and editors, returning the student as the data context. An existing student
' is first checked against the current teacher's filtering mode, and a denied check throws before
' any grid is filled. Grades are read once and split in memory into official, class and assistant
' lists. Expedients go into the shared blexp list, with confidential ones kept out unless the user
' holds the CONFIDENCIALIDAD consult permission.
Imports tsWPF
Imports bdGarlaVan
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Controls
Imports DevExpress.Utils
Imports tsZIP
Imports DevExpress.Export
Imports System.ComponentModel
Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin
    ''' <summary>
    ''' A Nothing index means a new student, and idAlumno then stays 0, so the grade and absence
    ''' queries below filter on idAlumno = 0.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Try
            Dim alu As alumnos
            Dim idAlumno As Integer
            Dim lstSeries As List(Of seriesfacturas)
            ' In this branch the preevaluation grid is not assigned and no access check runs.
            If (ValorCampoIndice Is Nothing) Then
                alu = New alumnos()
                lstSeries = (From s As seriesfacturas In bd.seriesfacturas
                             Select s
                             Where s.FechaBaja = Nothing).ToList
            Else
                ' First throws if no student has this id, and the Catch passes that exception on
                ' to the caller.
                idAlumno = ValorCampoIndice
                alu = (From a As alumnos In bd.alumnos
                       Select a Where a.idAlumno = idAlumno).First
                Select Case Comun.TipoFiltrado
                    Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                        ' A student is refused only if the student has no centre or a centre
                        ' outside Comun.idCentros, a teacher id is set, and none of the student's
                        ' classes belongs to that teacher. For example, a student in centre 5 with
                        ' teacher centres {2, 3} is still shown when one of the student's classes
                        ' has this teacher.
                        If (Not alu.idCentroAcademico.HasValue OrElse Not Comun.idCentros.Contains(alu.idCentroAcademico.Value)) AndAlso Comun.idProfesor > 0 Then
                            If Not alu.alumnosclases.Any(Function(x) x.clases.idProfesor = Comun.idProfesor) Then
                                Throw New Exception("El alumno no pertenece actualmente a sus centros académicos autorizados. Permiso Denegado")
                            End If
                        End If
                    Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                        ' This mode has no idProfesor > 0 guard, so the student must be in at
                        ' least one class of Comun.idProfesor.
                        If alu.alumnosclases.Where(Function(x) x.clases.idProfesor = Comun.idProfesor).Count = 0 Then
                            Throw New Exception("El alumno no pertenece a ninguna de sus clases. Permiso Denegado")
                        End If
                End Select
                ' Besides active series, the student's specific series is included even if
                ' withdrawn, so the combo can still show the current value.
                lstSeries = (From s As seriesfacturas In bd.seriesfacturas
                             Select s
                             Where s.FechaBaja = Nothing Or s.idSerieFactura = alu.idSerieFacturaEspecifica).ToList
                'Preevaluaciones
                Me.gcPreevaluaciones.ItemsSource = (From x As precalificaciones In bd.precalificaciones
                                                     Where x.alumnosclases.idAlumno = alu.idAlumno).OrderBy(Function(x) x.Fecha).ToList
            End If
            ' A student without a photo gets a new unsaved file record whose type comes from the
            ' TIPFIC.FOTO enumeration; First throws if that code is absent. Foto's data context is
            ' set only in this branch.
            If Not alu.idFicheroFoto.HasValue Then
                Dim idFoto As Integer = (From x As bdGarlaVan.enumeraciones In bd.enumeraciones Select x Where x.Codigo = "TIPFIC.FOTO").First.idEnumeracion
                Dim fic As New ficheros With {.Descripcion = "Foto", .idTipo = idFoto}
                alu.ficheros = fic
                Me.Foto.DataContext = alu
            End If
            Me.cbSerieFactura.ItemsSource = lstSeries
            ' The grades are materialized once and filtered three times in memory: codes
            ' EVALUACIONES.1 to 3 are official, all others are class exams, and the assistant grid
            ' takes the class exams whose evaluation has an assistant teacher, so it is a subset
            ' of the class grid.
            Dim lstCalificaciones As List(Of calificaciones) = (From cal As calificaciones In bd.calificaciones
                                                                 Where cal.alumnosclases.idAlumno = idAlumno).ToList
            'Exámenes Oficiales
            Me.gcCalificacionesOficiales.ItemsSource = lstCalificaciones _
                                                        .Where(Function(x) x.evaluaciones.enumeraciones.Codigo = "EVALUACIONES.1" _
                                                               Or x.evaluaciones.enumeraciones.Codigo = "EVALUACIONES.2" _
                                                               Or x.evaluaciones.enumeraciones.Codigo = "EVALUACIONES.3")
            'Exámenes de Clase
            Me.gcCalificaciones.ItemsSource = lstCalificaciones _
                                                        .Where(Function(x) x.evaluaciones.enumeraciones.Codigo <> "EVALUACIONES.1" _
                                                               And x.evaluaciones.enumeraciones.Codigo <> "EVALUACIONES.2" _
                                                               And x.evaluaciones.enumeraciones.Codigo <> "EVALUACIONES.3")
            'Exámenes en Asistencia
            Me.gcCalificacionesAsistente.ItemsSource = lstCalificaciones _
                                                        .Where(Function(x) x.evaluaciones.idProfesorAsistente.HasValue _
                                                                And x.evaluaciones.enumeraciones.Codigo <> "EVALUACIONES.1" _
                                                               And x.evaluaciones.enumeraciones.Codigo <> "EVALUACIONES.2" _
                                                               And x.evaluaciones.enumeraciones.Codigo <> "EVALUACIONES.3")


            Me.gcClases.ItemsSource = alu.alumnosclases
            Me.gcfacturas.ItemsSource = alu.facturas
            ' The absences query is bound as an unmaterialized query, unlike the grade list above.
            Me.gcFaltasAsistencia.ItemsSource = (From f As faltasasistencias In bd.faltasasistencias
                                                 Where f.alumnosclases.idAlumno = idAlumno
                                                 Select f)
            'Si tiene el permiso de consultar Expedientes Confidenciales
            If Comun.ObtienePermisos(bd, "CONFIDENCIALIDAD", apCL.dsc.idUsuario).Consultar Then
                ' blexp is a class-level list, so other code using it sees only the expedients
                ' admitted here.
                blexp = New BindingList(Of expedientes)(alu.expedientes.ToList)
            Else
                blexp = New BindingList(Of expedientes)(alu.expedientes.Where(Function(x) x.Confidencial = False).ToList)
            End If
            Me.gcExpediente.ItemsSource = blexp
            ' Mails and messages are shown newest first by creation date.
            Me.gcCorreos.ItemsSource = alu.correos.OrderByDescending(Function(c) c.FechaCreacion)
            Me.gcMensaje.ItemsSource = alu.mensajes.OrderByDescending(Function(s) s.FechaCreacion)
            Me.gcInformes.ItemsSource = alu.informesacademicos
            Me.gcMatriculas.ItemsSource = alu.matriculas
            ' Objectives from all of the student's reinforcement enrolments are flattened into one
            ' list.
            Dim lstObjetivos As List(Of objetivosporalumnoclaserefuerzo) = alu.alumnosrefuerzos _
                                                                            .SelectMany(Function(x) x.objetivosporalumnoclaserefuerzo).ToList
            Me.gcObjetivosPorAlumno.ItemsSource = lstObjetivos

            ' Further bindings show reinforcement classes by date descending, matrículas with a
            ' written or oral exam by id descending, and as current class the active
            ' non-reinforcement enrolment with the latest inscription date, or Nothing if there is
            ' none.
            Me.gcPreparacionesExámenes.ItemsSource = (From x As alumnospreparacionesexamenes In alu.alumnospreparacionesexamenes
                                                      Select x.preparacionesexamenes).ToList
            'Clases de Refuerzo
            Me.gcClasesRefuerzos.ItemsSource = (From x As alumnosrefuerzos In alu.alumnosrefuerzos.ToList
                                                Select x Order By x.clasesrefuerzo.Fecha Descending).ToList
            'Exámenes TRINITY
            Me.gcExamenesTrinity.ItemsSource = (From m As matriculas In alu.matriculas
                                                Select m Where m.RealizaExamenEscrito Or m.RealizaExamenOral Order By m.idmatricula Descending)
            'Clase Actual (la primera en campo de búsqueda
            Me.teClaseActual.DataContext = (From x As alumnosclases In alu.alumnosclases
                                            Select x
                                            Where x.FechaBaja Is Nothing And x.ComoRefuerzo = False
                                            Order By x.FechaInscripcion).LastOrDefault

            'Grupos de Refuerzo
            Me.gcGruposRefuerzos.ItemsSource = alu.alumnosgruporefuerzo.ToList
            Return alu
        Catch ex As Exception
            ' The permission-denied messages from above reach the caller through this rethrow.
            Throw ex
        End Try
    End Function

End Class
