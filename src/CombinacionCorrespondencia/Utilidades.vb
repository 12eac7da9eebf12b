' Turns lists of database entities (students, enrolments, grades, classes, invoices, receipts and
' work delivery notes) into flat records of display strings for mail merge. It then merges those
' records into an OpenXML template and prints the result or exports it as PDF. Every ObtieneCC
' builder shows a DXSplashScreen, updates it with an "n de total" progress message per item, and
' closes it in its Finally block. Builder failures are rethrown as a new Exception that carries
' the original message and keeps the original as inner exception. FusionaPlantillaConDatos is the
' shared merge step: ImprimePlantillaFusionada and FusionaPlantillaENPDF call it, show the splash
' screen it closed again, rewind its stream and reload the merged document into a RichEditControl.
' The builders do no merging themselves; callers pass their output in as the Datos object.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports tsWPF

Namespace CombinacionCorrespondencia
Public Class Utilidades
    ''' <summary>
    ''' Builds one CombinacionCorrespondenciaAlumnos per student, in input order, so the merge later
    ''' produces one section per student. Class data comes from the student's latest
    ''' non-reinforcement enrolment, inside a Try whose Catch is empty: an exception there leaves
    ''' the class fields not yet assigned unset, but the student fields below are still filled.
    ''' Exceptions outside that inner Try reach the outer Catch and abort the whole list. An empty
    ''' input list returns an empty list.
    ''' </summary>
    Friend Shared Function ObtieneCCAlumnnos(ByVal ListaAlumnos As List(Of bdGarlaVan.alumnos)) As List(Of CombinacionCorrespondenciaAlumnos)
        Try
            ' Show is called here without checking IsActive, unlike ObtieneCCMatriculas; the
            ' Finally at the end closes the active splash screen whether this call returns or
            ' throws.
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciaAlumnos)
            Dim NuevoCC As CombinacionCorrespondenciaAlumnos
            Dim Actual As Integer = 0
            ' Total is read once before the loop and used only in the progress text; for 3
            ' students the messages read "1 de 3", "2 de 3" and "3 de 3".
            Dim Total As Integer = ListaAlumnos.Count
            ' Today's date is formatted once from Comun.AhoraMysql, so every record in this list
            ' carries the same FechaHoy string however long the loop runs.
            Dim FechaHoy As String = tsl5.Utilidades.FechaEnCastellano(Comun.AhoraMysql(Nothing), tsl5.FormatoFechasEnum.DiaDeMesDeAño)

            For Each Alumno In ListaAlumnos
                Actual = Actual + 1
                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                ' A fresh record per student; any field not assigned below keeps whatever default
                ' CombinacionCorrespondenciaAlumnos gives it.
                NuevoCC = New CombinacionCorrespondenciaAlumnos
                With NuevoCC
                    'Información sobre la clase en la obrase en curso.
                    Try
                        'Antes de mostrar la informaciñon antigua me quedo con las clases donde estcñá inscrito.
                        'Aqui me quedo con los alumnos que están matriculados en la ultima clase en la que se inscribió.

                        Dim ultimaAlumnoClase As bdGarlaVan.clases = Alumno.alumnosclases.Where(Function(x) x.ComoRefuerzo = False).OrderByDescending(Function(ac) ac.idalumnoclase).FirstOrDefault.clases

                        ' ultimaAlumnoClase is the class of the enrolment with the highest
                        ' idalumnoclase among those with ComoRefuerzo False, so a later
                        ' reinforcement enrolment does not replace the regular class. If the
                        ' student has no such enrolment, FirstOrDefault yields Nothing, reading
                        ' .clases throws, and the empty Catch leaves every class and timetable
                        ' field unset. The teacher is read only when idProfesor is set.
                        If ultimaAlumnoClase.idProfesor IsNot Nothing Then
                            .ProfesorActual = ultimaAlumnoClase.profesores.Nombre + " " + ultimaAlumnoClase.profesores.Apellidos
                        End If
                        .ClaseActual = ultimaAlumnoClase.Descripcion
                        ' The text book label is copied only when the class has an idLibroTexto;
                        ' otherwise LibroActual stays unset.
                        If ultimaAlumnoClase.idLibroTexto IsNot Nothing Then
                            .LibroActual = ultimaAlumnoClase.LibroTextoAño
                        End If
                        If ultimaAlumnoClase.HoraInicioLunes IsNot Nothing Then
                            ' Each weekday slot is built from the TimeSpan Hours and Minutes, each
                            ' padded to two digits: a start of 9:05 and an end of 10:30 give
                            ' "09:05 - 10:30". Only the start time is tested for Nothing; if the
                            ' end time is missing, .Value throws and the empty Catch skips this
                            ' weekday and every later one.
                            .HorarioLunes = ultimaAlumnoClase.HoraInicioLunes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioLunes.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinLunes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinLunes.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioMartes IsNot Nothing Then
                            .HorarioMartes = ultimaAlumnoClase.HoraInicioMartes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioMartes.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinMartes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinMartes.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioMiercoles IsNot Nothing Then
                            .HorarioMiercoles = ultimaAlumnoClase.HoraInicioMiercoles.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioMiercoles.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinMiercoles.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinMiercoles.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioJueves IsNot Nothing Then
                            .HorarioJueves = ultimaAlumnoClase.HoraInicioJueves.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioJueves.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinJueves.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinJueves.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioViernes IsNot Nothing Then
                            ' Friday is the last step inside the inner Try, so a failure on any
                            ' earlier weekday also leaves HorarioViernes unset.
                            .HorarioViernes = ultimaAlumnoClase.HoraInicioViernes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioViernes.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinViernes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinViernes.Value.Minutes.ToString.PadLeft(2, "0")
                        End If
                    Catch ex As Exception

                    End Try

                    'Información del alumno
                    .NumeroAlumno = Alumno.idAlumno.ToString
                    .Apellidos = Alumno.Apellidos
                    .Nombre = Alumno.Nombre
                    .NombreCompleto = Alumno.NombreCompleto
                    .DocumentoIdentidad = Alumno.DocumentoIdentidad
                    ' centrosacademicos is read with no null check and outside the inner Try, so a
                    ' student with no academic centre makes the outer Catch rethrow and the whole
                    ' list fails, not just this record.
                    .CentroAcademico = Alumno.centrosacademicos.Descripcion
                    .CodigoPostal = Alumno.CodigoPostal
                    ' Poblacion and Provincia are filled only when the student has a municipality;
                    ' the provincias link itself is not checked.
                    If Alumno.municipios IsNot Nothing Then
                        .Poblacion = Alumno.municipios.Nombre
                        .Provincia = Alumno.municipios.provincias.Nombre
                    End If
                    .Direccion = Alumno.Direccion

                    .email1 = Alumno.email1
                    .email2 = Alumno.email2
                    .Telefono1 = Alumno.Tlf1
                    .Telefono2 = Alumno.Tlf2
                    ' Sums ImportePendiente over all invoices linked to the student and formats it
                    ' with N2, two decimals with the current culture's separators: pending amounts
                    ' 12.5 and 30 give "42.50" under an English culture or "42,50" under a Spanish
                    ' one. A student with no invoices sums to 0 and shows "0.00".
                    .ImporteFacturasPendiente = Alumno.facturas.Sum(Function(f) f.ImportePendiente).ToString("N2")
                    ' FormaPago reads Descripcion through the enumeraciones1 link with no null
                    ' check, so a missing value aborts the list through the outer Catch.
                    .FormaPago = Alumno.enumeraciones1.Descripcion
                    .IBAN = Alumno.IBAN
                    ' Each optional date is formatted only when present; FechaMandato, FechaAlta
                    ' and FechaBaja otherwise stay unset rather than showing a placeholder.
                    If Alumno.FechaMandato IsNot Nothing Then
                        .FechaMandato = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaMandato.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    .FechaHoy = FechaHoy
                    If Alumno.FechaAlta IsNot Nothing Then
                        .FechaAlta = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaAlta.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    If Alumno.FechaBaja IsNot Nothing Then
                        .FechaBaja = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaBaja.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    ' The account holder falls back to "Nombre Apellidos" when
                    ' TitularCuentaBancaria is Nothing or has zero length; a holder of only spaces
                    ' counts as filled and is copied.
                    If Alumno.TitularCuentaBancaria IsNot Nothing AndAlso Alumno.TitularCuentaBancaria <> "" Then
                        .TitularCuenta = Alumno.TitularCuentaBancaria
                    Else
                        .TitularCuenta = Alumno.Nombre + " " + Alumno.Apellidos
                    End If
                End With
                ' The record is added only after the whole With block has run; an exception
                ' outside the inner Try adds no partial record and ends the method through the
                ' outer Catch.
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            ' Wraps the failure in a plain Exception with the same message and the original as
            ' InnerException, so a caller catching a specific exception type sees only Exception.
            Throw New Exception(ex.Message, ex)
        Finally
            ' Runs on success and on failure, so the splash screen shown at the start is gone when
            ' control returns to the caller.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try

    End Function
    ''' <summary>
    ''' Applies the student mapping of ObtieneCCAlumnos to each enrolment's student, plus enrolment
    ''' fields (school, school year, course and its dates) and fields the student record lacks:
    ''' student e-mail and phone, birth date and parents' names. The shared student logic is
    ''' duplicated, so a change to one builder's mapping has to be repeated in the other to keep
    ''' both templates consistent.
    ''' </summary>
    Friend Shared Function ObtieneCCMatriculas(ByVal ListaMatriculas As List(Of bdGarlaVan.matriculas)) As List(Of CombinacionCorrespondenciaMatriculas)
        Try
            ' Show is skipped when a splash screen is already active, so a caller that already
            ' shows one keeps it; the Finally still closes it when this method ends.
            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciaMatriculas)
            Dim NuevoCC As CombinacionCorrespondenciaMatriculas
            Dim Actual As Integer = 0
            Dim Total As Integer = ListaMatriculas.Count
            Dim FechaHoy As String = tsl5.Utilidades.FechaEnCastellano(Comun.AhoraMysql(Nothing), tsl5.FormatoFechasEnum.DiaDeMesDeAño)
            For Each Matricula In ListaMatriculas
                Actual = Actual + 1
                'Colegio.
                'Curso escolar
                'Curso Academico
                'Fecha Inicio Clase
                'Fecha Fin Clase

                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                NuevoCC = New CombinacionCorrespondenciaMatriculas
                With NuevoCC
                    'Información de la matrícula
                    .Colegio = If(Matricula.idCentroEstudios IsNot Nothing, Matricula.centrosescolares.Nombre, "")
                    ' VB string + treats Nothing as empty, and Trim drops the separator when there
                    ' is no letter: "3" and "B" give "3 B", while "3" with no letter gives "3".
                    .CursoEscolar = (Matricula.CursoEscolar + " " + Matricula.LetraCursoEscolar).Trim
                    .CursoAcademico = Matricula.cursos.CursoAcademico
                    ' cursos and both course dates are read with .Value and no checks, outside any
                    ' inner Try, so a missing course or date stops the whole list through the
                    ' outer Catch.
                    .FechaInicioCurso = tsl5.Utilidades.FechaEnCastellano(Matricula.cursos.FechaInicio.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    .FechaFinCurso = tsl5.Utilidades.FechaEnCastellano(Matricula.cursos.FechaFin.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)

                    'Información sobre la clase en la obrase en curso.
                    Dim Alumno As bdGarlaVan.alumnos = Matricula.alumnos
                    ' Same class selection and empty Catch as ObtieneCCAlumnos: on failure the
                    ' class, teacher, book and timetable fields stay unset while the student
                    ' fields below are still filled.
                    Try
                        'Antes de mostrar la información antigua me quedo con las clases donde está inscrito.
                        'Aqui me quedo con los alumnos que están matriculados en la ultima clase en la que se inscribió.
                        'En vez de coger la última clase en la que se inscribió el alumno, cojo la última que no sea como refuerzo.
                        Dim ultimaAlumnoClase As bdGarlaVan.clases = Alumno.alumnosclases.Where(Function(x) x.ComoRefuerzo = False).OrderByDescending(Function(ac) ac.idalumnoclase).FirstOrDefault.clases

                        If ultimaAlumnoClase.idProfesor IsNot Nothing Then
                            .ProfesorActual = ultimaAlumnoClase.profesores.Nombre + " " + ultimaAlumnoClase.profesores.Apellidos
                        End If
                        .ClaseActual = ultimaAlumnoClase.Descripcion
                        If ultimaAlumnoClase.idLibroTexto IsNot Nothing Then
                            .LibroActual = ultimaAlumnoClase.LibroTextoAño
                        End If
                        If ultimaAlumnoClase.HoraInicioLunes IsNot Nothing Then
                            ' Same "HH:mm - HH:mm" formatting as the student builder; a missing
                            ' end time throws, and this weekday and the later ones stay blank.
                            .HorarioLunes = ultimaAlumnoClase.HoraInicioLunes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioLunes.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinLunes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinLunes.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioMartes IsNot Nothing Then
                            .HorarioMartes = ultimaAlumnoClase.HoraInicioMartes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioMartes.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinMartes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinMartes.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioMiercoles IsNot Nothing Then
                            .HorarioMiercoles = ultimaAlumnoClase.HoraInicioMiercoles.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioMiercoles.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinMiercoles.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinMiercoles.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioJueves IsNot Nothing Then
                            .HorarioJueves = ultimaAlumnoClase.HoraInicioJueves.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioJueves.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinJueves.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinJueves.Value.Minutes.ToString.PadLeft(2, "0")
                        End If

                        If ultimaAlumnoClase.HoraInicioViernes IsNot Nothing Then
                            .HorarioViernes = ultimaAlumnoClase.HoraInicioViernes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraInicioViernes.Value.Minutes.ToString.PadLeft(2, "0") + " - " + ultimaAlumnoClase.HoraFinViernes.Value.Hours.ToString.PadLeft(2, "0") + ":" + ultimaAlumnoClase.HoraFinViernes.Value.Minutes.ToString.PadLeft(2, "0")
                        End If
                    Catch ex As Exception

                    End Try

                    'Información del alumno
                    .NumeroAlumno = Alumno.idAlumno.ToString
                    .Apellidos = Alumno.Apellidos
                    .Nombre = Alumno.Nombre
                    .NombreCompleto = Alumno.NombreCompleto
                    .DocumentoIdentidad = Alumno.DocumentoIdentidad
                    ' As in the student builder, centrosacademicos, municipios.provincias and
                    ' enumeraciones1 are read without checks and abort the list when missing.
                    .CentroAcademico = Alumno.centrosacademicos.Descripcion
                    .CodigoPostal = Alumno.CodigoPostal
                    If Alumno.municipios IsNot Nothing Then
                        .Poblacion = Alumno.municipios.Nombre
                        .Provincia = Alumno.municipios.provincias.Nombre
                    End If
                    .Direccion = Alumno.Direccion

                    .email1 = Alumno.email1
                    .email2 = Alumno.email2
                    ' emailAlumno and TelefonoAlumno appear only in the enrolment record; the
                    ' phone is taken from Tlf3.
                    .emailAlumno = Alumno.EmailAlumno
                    .Telefono1 = Alumno.Tlf1
                    .Telefono2 = Alumno.Tlf2
                    .TelefonoAlumno = Alumno.Tlf3
                    .ImporteFacturasPendiente = Alumno.facturas.Sum(Function(f) f.ImportePendiente).ToString("N2")
                    .FormaPago = Alumno.enumeraciones1.Descripcion
                    .IBAN = Alumno.IBAN
                    If Alumno.FechaMandato IsNot Nothing Then
                        .FechaMandato = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaMandato.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    .FechaHoy = FechaHoy
                    If Alumno.FechaAlta IsNot Nothing Then
                        .FechaAlta = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaAlta.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    If Alumno.FechaBaja IsNot Nothing Then
                        .FechaBaja = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaBaja.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    ' FechaNacimiento is formatted like the other optional dates and left unset
                    ' when Nothing.
                    If Alumno.FechaNacimiento IsNot Nothing Then
                        .FechaNacimiento = tsl5.Utilidades.FechaEnCastellano(Alumno.FechaNacimiento.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    If Alumno.TitularCuentaBancaria IsNot Nothing AndAlso Alumno.TitularCuentaBancaria <> "" Then
                        .TitularCuenta = Alumno.TitularCuentaBancaria
                    Else
                        .TitularCuenta = Alumno.Nombre + " " + Alumno.Apellidos
                    End If
                    ' Parents' names are copied as stored, Nothing included.
                    .NombreMadre = Alumno.NombreMadre
                    .NombrePadre = Alumno.NombrePadre
                End With
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds one record per grade entry, reaching the class and student through alumnosclases and
    ''' the assessment through evaluaciones. Teacher and assistant marks are copied one to one. Only
    ''' the class block has its own empty Catch, so any other missing link (evaluaciones, the
    ''' student, its academic centre) rethrows and aborts the whole list.
    ''' </summary>
    Friend Shared Function ObtieneCCCalificaciones(ByVal ListaCalificaciones As List(Of bdGarlaVan.calificaciones)) As List(Of CombinacionCorrespondenciaCalificaciones)
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciaCalificaciones)
            Dim NuevoCC As CombinacionCorrespondenciaCalificaciones
            Dim Actual As Integer = 0
            Dim Total As Integer = ListaCalificaciones.Count
            Dim FechaHoy As String = tsl5.Utilidades.FechaEnCastellano(Comun.AhoraMysql(Nothing), tsl5.FormatoFechasEnum.DiaDeMesDeAño)

            For Each Calificacion In ListaCalificaciones
                Actual = Actual + 1
                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                NuevoCC = New CombinacionCorrespondenciaCalificaciones
                With NuevoCC
                    'Información sobre la clase en la obrase en curso.
                    Try
                        Dim Clase As bdGarlaVan.clases
                        ' If the enrolment link or its class is missing, the exception is
                        ' swallowed and ClaseActual, LibroTexto and LibroLectura stay unset;
                        ' LibroLectura is read from libros1 only when idLibroLectura1 is set.
                        Clase = Calificacion.alumnosclases.clases
                        .ClaseActual = Clase.Descripcion
                        If Clase.idLibroTexto IsNot Nothing Then
                            .LibroTexto = Clase.LibroTextoAño
                        End If
                        If Clase.idLibroLectura1 IsNot Nothing Then
                            .LibroLectura = Clase.libros1.Titulo
                        End If

                    Catch ex As Exception

                    End Try
                    ' evaluaciones is read without a check; the teacher and the assistant each
                    ' appear only when their id is set.
                    .Unidad = Calificacion.evaluaciones.UnidadAEvaluar
                    If Calificacion.evaluaciones.idProfesor IsNot Nothing Then
                        .ProfesorClase = Calificacion.evaluaciones.profesores.Nombre + " " + Calificacion.evaluaciones.profesores.Apellidos
                    End If
                    If Calificacion.evaluaciones.idProfesorAsistente IsNot Nothing Then
                        .ProfesorAsistente = Calificacion.evaluaciones.profesores1.Nombre + "  " + Calificacion.evaluaciones.profesores1.Apellidos
                    End If
                    'Información del alumno
                    .Apellidos = Calificacion.alumnosclases.alumnos.Apellidos
                    .Nombre = Calificacion.alumnosclases.alumnos.Nombre
                    .DocumentoIdentidad = Calificacion.alumnosclases.alumnos.DocumentoIdentidad
                    ' centrosacademicos and provincias are read without checks; municipios is
                    ' checked, so a student without a municipality only leaves Poblacion and
                    ' Provincia blank.
                    .CentroAcademico = Calificacion.alumnosclases.alumnos.centrosacademicos.Descripcion
                    .CodigoPostal = Calificacion.alumnosclases.alumnos.CodigoPostal
                    If Calificacion.alumnosclases.alumnos.municipios IsNot Nothing Then
                        .Poblacion = Calificacion.alumnosclases.alumnos.municipios.Nombre
                        .Provincia = Calificacion.alumnosclases.alumnos.municipios.provincias.Nombre
                    End If
                    .Direccion = Calificacion.alumnosclases.alumnos.Direccion

                    .email1 = Calificacion.alumnosclases.alumnos.email1
                    .Telefono1 = Calificacion.alumnosclases.alumnos.Tlf1
                    .Telefono2 = Calificacion.alumnosclases.alumnos.Tlf2

                    .FechaHoy = FechaHoy
                    ' FechaCalificacion is set only when the grade has a date.
                    If Calificacion.Fecha IsNot Nothing Then
                        .FechaCalificacion = tsl5.Utilidades.FechaEnCastellano(Calificacion.Fecha.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                    End If
                    ' Marks are copied as they are, with no formatting, so their text in the
                    ' merged document depends on the property types of the record class.
                    .NotaAttitude = Calificacion.NotaAttitude
                    .NotaGrammar = Calificacion.NotaGrammar
                    .NotaListening = Calificacion.NotaListening
                    .NotaReading = Calificacion.NotaReading
                    .NotaSpeaking = Calificacion.NotaSpeaking
                    .NotaWriting = Calificacion.NotaWriting

                    .NotaLanguageFunctions = Calificacion.NotaLanguageFunctions
                    .NotaVocavulary = Calificacion.NotaVocavulary
                    ' Source and target names differ in spelling here (NotaPronunciation into
                    ' NotaPronuntiation). Template merge fields bind to the record's property
                    ' names, so renaming either side means checking the entity, the record class
                    ' and the templates together.
                    .NotaPronuntiation = Calificacion.NotaPronunciation
                    .NotaConversation = Calificacion.NotaConversation
                    .NotaTopic = Calificacion.NotaTopic
                    .NotaPortfolio = Calificacion.NotaPortfolio
                    .NotaCommands = Calificacion.NotaCommands
                    .NotaSongs = Calificacion.NotaSongs
                    .NotaDrama = Calificacion.NotaDrama
                    .NotaPoems = Calificacion.NotaPoems
                    .NotaInteractiveTasks = Calificacion.NotaInteractiveTasks
                    .ObservacionesProfesorClase = Calificacion.Observaciones

                    ' The Trinity level goes through Calificacion.alumnosclases.clases again,
                    ' outside the Try above, so a missing link here aborts the list even though
                    ' the earlier class block tolerated it.
                    If Calificacion.alumnosclases.clases.idNivelTrinity IsNot Nothing Then
                        .NivelTrinity = Calificacion.alumnosclases.clases.nivelestrinity.Descripcion
                    End If

                    ' Maps the assessment's enumeration code to an English term label:
                    ' "EVALUACIONES.1" gives "First" and "EVALUACIONES.EX" gives "Extraordinary".
                    ' A code that matches no Case leaves Trimestre unset.
                    Select Case Calificacion.evaluaciones.enumeraciones.Codigo
                        Case "EVALUACIONES.1"
                            .Trimestre = "First"
                        Case "EVALUACIONES.2"
                            .Trimestre = "Second"
                        Case "EVALUACIONES.3"
                            .Trimestre = "Third"
                        Case "TNO"
                            .Trimestre = "Unofficail Trinity"
                        Case "EVALUACIONES.EX"
                            .Trimestre = "Extraordinary"
                    End Select
                    'Asistente
                    .NotaAttitudeAsistente = Calificacion.NotaAttitudeAsistente
                    .NotaGrammarAsistente = Calificacion.NotaGrammarAsistente
                    .NotaListeningAsistente = Calificacion.NotaListeningAsistente
                    .NotaReadingAsistente = Calificacion.NotaReadingAsistente
                    .NotaSpeakingAsistente = Calificacion.NotaSpeakingAsistente
                    .NotaWritingAsistente = Calificacion.NotaWritingAsistente

                    .NotaLanguageFunctionsAsistente = Calificacion.NotaLanguageFunctionsAsistente
                    .NotaVocavularyAsistente = Calificacion.NotaVocavularyAsistente
                    .NotaPronuntiationAsistente = Calificacion.NotaPronunciationAsistente
                    .NotaConversationAsistente = Calificacion.NotaConversationAsistente
                    .NotaTopicAsistente = Calificacion.NotaTopicAsistente
                    .NotaPortfolioAsistente = Calificacion.NotaPortfolioAsistente
                    .NotaCommandsAsistente = Calificacion.NotaCommandsAsistente
                    .NotaSongsAsistente = Calificacion.NotaSongsAsistente
                    .NotaDramaAsistente = Calificacion.NotaDramaAsistente
                    .NotaPoemsAsistente = Calificacion.NotaPoemsAsistente
                    .NotaInteractiveTasksAsistente = Calificacion.NotaInteractiveTasksAsistente

                    'TASKS.

                    .ExVocabularyPronunciation = Calificacion.ExVocabularyPronunciation
                    ' The Ex task fields are copied one to one by name; spellings such as
                    ' Vocavulary and Undestanding appear on both sides and are part of the
                    ' property names the templates bind to.
                    .ExVocavularySpelling = Calificacion.ExVocavularySpelling
                    .ExVocavularyMemory = Calificacion.ExVocavularyMemory
                    .ExGrammarRule = Calificacion.ExGrammarRule
                    .ExGrammarUseOfRule = Calificacion.ExGrammarUseOfRule
                    .ExPhonicsSound = Calificacion.ExPhonicsSound

                    .ExSkillsListening = Calificacion.ExSkillsListening
                    .ExSkillsSpeaking = Calificacion.ExSkillsSpeaking
                    .ExSkillsReading = Calificacion.ExSkillsReading
                    .ExSkillsWriting = Calificacion.ExSkillsWriting

                    .ExStoryPronunciation = Calificacion.ExStoryPronunciation
                    .ExStoryNewVocabulary = Calificacion.ExStoryNewVocabulary
                    .ExStoryUseOfStructures = Calificacion.ExStoryUseOfStructures

                    .ExSongPronunciation = Calificacion.ExSongPronunciation
                    .ExSongMemory = Calificacion.ExSongMemory

                    .ExChantPronunciation = Calificacion.ExChantPronunciation
                    .ExChantMemory = Calificacion.ExChantMemory

                    .ExUnderstandingDVDBook = Calificacion.ExUnderstandingDVDBook
                    .ExUseLanguageRealisticSituation = Calificacion.ExUseLanguageRealisticSituation

                    .ExReadingBooks = Calificacion.ExReadingBooks

                    .ExNewVocabulary = Calificacion.ExNewVocabulary
                    .ExPronunciation = Calificacion.ExPronunciation
                    .ExUseOfGrammar = Calificacion.ExUseOfGrammar
                    .ExComprehension = Calificacion.ExComprehension

                    ' Asistente 
                    .ExVocabularyPronunciationAsistente = Calificacion.ExVocabularyPronunciationAsistente
                    .ExVocavularySpellingAsistente = Calificacion.ExVocavularySpellingAsistente
                    .ExVocavularyMemoryAsistente = Calificacion.ExVocavularyMemoryAsistente
                    .ExGrammarRuleAsistente = Calificacion.ExGrammarRuleAsistente
                    .ExGrammarUseOfRuleAsistente = Calificacion.ExGrammarUseOfRuleAsistente
                    .ExPhonicsSoundAsistente = Calificacion.ExPhonicsSoundAsistente

                    .ExSkillsListeningAsistente = Calificacion.ExSkillsListeningAsistente
                    .ExSkillsSpeakingAsistente = Calificacion.ExSkillsSpeakingAsistente
                    .ExSkillsReadingAsistente = Calificacion.ExSkillsReadingAsistente
                    .ExSkillsWritingAsistente = Calificacion.ExSkillsWritingAsistente

                    .ExStoryPronunciationAsistente = Calificacion.ExStoryPronunciationAsistente
                    .ExStoryNewVocabularyAsistente = Calificacion.ExStoryNewVocabularyAsistente
                    .ExStoryUseOfStructuresAsistente = Calificacion.ExStoryUseOfStructuresAsistente

                    .ExSongPronunciationAsistente = Calificacion.ExSongPronunciationAsistente
                    .ExSongMemoryAsistente = Calificacion.ExSongMemoryAsistente

                    .ExChantPronunciationAsistente = Calificacion.ExChantPronunciationAsistente
                    .ExChantMemoryAsistente = Calificacion.ExChantMemoryAsistente

                    .ExUnderstandingDVDBookAsistente = Calificacion.ExUnderstandingDVDBookAsistente
                    .ExUseLanguageRealisticSituationAsistente = Calificacion.ExUseLanguageRealisticSituationAsistente

                    .ExReadingBooksAsistente = Calificacion.ExReadingBooksAsistente

                    .ExNewVocabularyAsistente = Calificacion.ExNewVocabularyAsistente
                    .ExPronunciationAsistente = Calificacion.ExPronunciationAsistente
                    .ExUseOfGrammarAsistente = Calificacion.ExUseOfGrammarAsistente
                    .ExComprehensionAsistente = Calificacion.ExComprehensionAsistente
                    .ExTopicTask = Calificacion.ExTopicTask
                    .ExSubjectTask = Calificacion.ExSubjectTask
                    .ExListening1 = Calificacion.ExListening1
                    .ExListening2 = Calificacion.ExListening2
                    .ExReading1 = Calificacion.ExReading1
                    .ExReading2 = Calificacion.ExReading2
                    .ExReadingIntoWriting = Calificacion.ExReadingIntoWriting
                    .ExExtendedWriting = Calificacion.ExExtendedWriting
                    .ExUseOfVocabulary = Calificacion.ExUseOfVocabulary
                    .ExGrammarUnderstandingOfTheRule = Calificacion.ExGrammarUnderstandingOfTheRule
                    .ExSpeakingPronunciation = Calificacion.ExSpeakingPronunciation
                    .ExSpeakingFluency = Calificacion.ExSpeakingFluency
                    .ExSpeakingGrammar = Calificacion.ExSpeakingGrammar
                    .ExSpeakingUnderstanding = Calificacion.ExSpeakingUnderstanding
                    .ExWritingTaskFulfillment = Calificacion.ExWritingTaskFulfillment
                    .ExWritingOrganisationAndStructure = Calificacion.ExWritingOrganisationAndStructure
                    .ExCollaborativeTask = Calificacion.ExCollaborativeTask

                    .ObservacionesProfesorAsistente = Calificacion.ObservacionesAsistente
                    ' FaltasTrimestrales is converted with CStr, so the record holds its text form
                    ' rather than a number.
                    .FaltasTrimestrales = CStr(Calificacion.FaltasTrimestrales)
                    .ExLanguageFunction = Calificacion.ExLanguageFunction
                    .ExLexi = Calificacion.ExLexi
                    .ExIntonation = Calificacion.ExIntonation
                    .ExUndestanding = Calificacion.ExUndestanding
                    .ExLanguageFunctionAsistente = Calificacion.ExLanguageFunctionAsistente
                    .ExLexiAsistente = Calificacion.ExLexiAsistente
                    .ExIntonationAsistente = Calificacion.ExIntonationAsistente
                    .ExUndestandingAsistente = Calificacion.ExUndestandingAsistente

                End With
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds one record per class; the parameter is named ListaCalificaciones but holds classes.
    ''' No FechaHoy is produced for this record type.
    ''' </summary>
    Friend Shared Function ObtieneCCClases(ByVal ListaCalificaciones As List(Of bdGarlaVan.clases)) As List(Of CombinacionCorrespondenciaClases)
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciaClases)
            Dim NuevoCC As CombinacionCorrespondenciaClases
            Dim Actual As Integer = 0
            Dim Total As Integer = ListaCalificaciones.Count
            For Each Clase In ListaCalificaciones
                Actual = Actual + 1
                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                NuevoCC = New CombinacionCorrespondenciaClases
                With NuevoCC
                    ' aulas, centrosacademicos and cursos are read without null checks. A class
                    ' missing any of them fails the whole list. A missing reading book is left blank.
                    .Aula = Clase.aulas.Identificador
                    .CentroAcademico = Clase.centrosacademicos.Descripcion
                    .Curso = Clase.cursos.Descripcion
                    .Descripcion = Clase.Descripcion
                    .GrupoAlumnos = Clase.Grupo


                    .LibroLectura1 = If(Clase.libros1 Is Nothing, "", Clase.libros1.Titulo)
                    .LibroLectura2 = If(Clase.libros2 Is Nothing, "", Clase.libros2.Titulo)
                    .LibroLectura3 = If(Clase.libros3 Is Nothing, "", Clase.libros3.Titulo)

                    ' The text book is copied only when idLibroTexto is set; unlike the reading
                    ' books, a missing one leaves LibroTexto unset rather than empty.
                    If Clase.idLibroTexto IsNot Nothing Then
                        .LibroTexto = Clase.LibroTextoAño
                    End If

                    ' The Trinity level is an empty string when the class has none.
                    .NivelTrinity = If(Clase.nivelestrinity Is Nothing, "", Clase.nivelestrinity.Descripcion)

                    ' NumeroAlumnos counts only enrolments with no FechaBaja: 5 enrolments of
                    ' which 2 have a leave date give 3.
                    .NumeroAlumnos = Clase.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing).Count
                    ' The teacher is "Nombre Apellidos", or an empty string when the class has no
                    ' teacher.
                    .ProfesorActual = If(Clase.profesores Is Nothing, "", Clase.profesores.Nombre + " " + Clase.profesores.Apellidos)
                End With
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds one record per invoice, with money amounts in N2 and dates as dd/MM/yyyy.
    ''' CentroAcademico and the class and teacher pair each sit in their own empty Catch, so
    ''' invoices with no student or no enrolment still produce a record with those fields blank.
    ''' </summary>
    Friend Shared Function ObtieneCCfacturas(ByVal Listafacturas As List(Of bdGarlaVan.facturas)) As List(Of CombinacionCorrespondenciafacturas)
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciafacturas)
            Dim NuevoCC As CombinacionCorrespondenciafacturas
            Dim Actual As Integer = 0
            Dim Total As Integer = Listafacturas.Count
            For Each factura In Listafacturas
                Actual = Actual + 1
                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                NuevoCC = New CombinacionCorrespondenciafacturas
                With NuevoCC
                    ' A student-linked invoice shows the student's NombreCompleto; otherwise it
                    ' shows the invoice's own RazonSocial.
                    If factura.idAlumno IsNot Nothing Then
                        .RazonSocial = factura.alumnos.NombreCompleto
                    Else
                        .RazonSocial = factura.RazonSocial
                    End If
                    .BaseImponible = factura.BaseImponible.ToString("N2")
                    Try
                        .CentroAcademico = factura.alumnos.centrosacademicos.Descripcion
                    Catch ex As Exception

                    End Try
                    Try
                        Dim Clase As bdGarlaVan.clases
                        ' Last takes the final item of the enrolment's alumnosclases collection in
                        ' its loaded order, with no ordering and no ComoRefuerzo filter, unlike
                        ' ObtieneCCAlumnos. Clase is assigned before Profesor, so a class without
                        ' a teacher still shows its description and leaves Profesor blank; an
                        ' empty collection makes Last throw and leaves both blank.
                        Clase = factura.matriculas.alumnosclases.Last.clases
                        .Clase = Clase.Descripcion
                        .Profesor = Clase.profesores.Nombre + " " + Clase.profesores.Apellidos
                    Catch ex As Exception
                    End Try

                    .CodigoPostal = factura.CodigoPostal
                    .Direccion = factura.Direccion
                    .DocumentoIdentidad = factura.DocumentoIdentidad
                    If factura.FechaEmision IsNot Nothing Then
                        ' In a custom format "/" is replaced by the current culture's date
                        ' separator, so the text can differ between machines.
                        .FechaEmision = factura.FechaEmision.Value.ToString("dd/MM/yyyy")
                    End If
                    If factura.FechaPago IsNot Nothing Then
                        .FechaPago = factura.FechaPago.Value.ToString("dd/MM/yyyy")
                    End If
                    .ImporteIVA = factura.ImporteIVA.ToString("N2")
                    ' Mes holds year*100+month. Mod 100 gives the month passed to MesCastellano,
                    ' and dividing by 100 gives the year: for 4711 the month is 11, and 47.11 is
                    ' rounded by CInt to 47. For months up to 12 the fraction stays below .5, so
                    ' the year is not rounded up. Nothing or zero leaves Mes unset.
                    If factura.Mes IsNot Nothing AndAlso factura.Mes > 0 Then
                        .Mes = tsl5.Utilidades.MesCastellano((factura.Mes Mod 100).Value) + " de " + CInt((factura.Mes / 100).Value).ToString
                    End If

                    .NumeroFactura = factura.NumeroFactura
                    .Observaciones = factura.Observaciones
                    .Poblacion = factura.Municipio
                    ' PorcentajeIVA uses plain ToString, so it has no fixed number of decimals,
                    ' unlike the N2 amounts.
                    .PorcentajeIVA = factura.PorcentajeIVA.ToString
                    .Provincia = factura.Provincia
                    .TotalFactura = factura.Importe.ToString("N2")
                    .ImportePendiente = factura.ImportePendiente.ToString("N2")
                    ' The loop builds ", A, B" and Substring(2) then drops the leading separator.
                    ' For example, "Matrícula" and "Octubre" give "Matrícula, Octubre". An invoice
                    ' with no detail lines leaves Detalle as Nothing.
                    For Each detalle In factura.detallesfacturas
                        .Detalle = .Detalle + ", " + detalle.Concepto
                    Next
                    If .Detalle IsNot Nothing Then .Detalle = .Detalle.Substring(2)
                End With
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds one record per receipt, taking most fields from its invoice. Concepto is chosen three
    ''' ways. A receipt paying the whole total of an invoice with a month names the invoice's first
    ''' detail line. Otherwise, if some enrolment has this invoice as its idFacturaMatricula, the
    ''' enrolment's course is named. Failing that, the receipt number and invoice date are named.
    ''' The last two cases query a new database context per receipt.
    ''' </summary>
    Friend Shared Function ObtieneCCRecibos(ByVal ListaRecibos As List(Of bdGarlaVan.recibos)) As List(Of CombinacionCorrespondenciaRecibos)
        Try
            ' factura is reassigned at the top of each iteration from Recibo.facturas and read
            ' without a null check, so a receipt without an invoice aborts the list.
            Dim factura As bdGarlaVan.facturas
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciaRecibos)
            Dim NuevoCC As CombinacionCorrespondenciaRecibos
            Dim Actual As Integer = 0
            Dim Total As Integer = ListaRecibos.Count
            For Each Recibo In ListaRecibos
                Actual = Actual + 1
                factura = Recibo.facturas
                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                NuevoCC = New CombinacionCorrespondenciaRecibos
                With NuevoCC
                    ' RazonSocial starts as the invoice's own name and is replaced by the
                    ' student's "Nombre Apellidos" when the invoice has a student; the invoice
                    ' builder uses NombreCompleto instead, so the two documents can show different
                    ' text.
                    .RazonSocial = factura.RazonSocial
                    If factura.idAlumno IsNot Nothing Then
                        .RazonSocial = factura.alumnos.Nombre & " " & factura.alumnos.Apellidos
                    End If
                    .BaseImponible = factura.BaseImponible.ToString("N2")
                    Try
                        .CentroAcademico = factura.alumnos.centrosacademicos.Descripcion
                    Catch ex As Exception
                    End Try
                    Try
                        Dim Clase As bdGarlaVan.clases
                        ' Same Last-based class lookup as ObtieneCCfacturas, with the same partial
                        ' results when the teacher or the whole collection is missing.
                        Clase = factura.matriculas.alumnosclases.Last.clases
                        .Clase = Clase.Descripcion
                        .Profesor = Clase.profesores.Nombre & " " & Clase.profesores.Apellidos
                    Catch ex As Exception
                    End Try

                    .CodigoPostal = factura.CodigoPostal
                    .Direccion = factura.Direccion
                    .DocumentoIdentidad = factura.DocumentoIdentidad
                    If factura.FechaEmision IsNot Nothing Then
                        .FechaEmision = factura.FechaEmision.Value.ToString("dd/MM/yyyy")
                    End If

                    ' FechaPago and FechaRecibo below both come from the receipt's payment date;
                    ' the invoice's own FechaPago is not used here.
                    .FechaPago = Recibo.FechaPago.ToString("dd/MM/yyyy")
                    .ImporteIVA = factura.ImporteIVA.ToString("N2")
                    If factura.Mes IsNot Nothing AndAlso factura.Mes > 0 Then
                        ' Int truncates rather than rounds, so for positive values 4709 gives year
                        ' 47, as CInt does in the invoice builder.
                        .Mes = tsl5.Utilidades.MesCastellano((factura.Mes Mod 100).Value) + " de " + Int(factura.Mes / 100).ToString
                    End If
                    .NumeroRecibo = CStr(Recibo.idrecibo)
                    ' Whole-payment branch: the receipt amount equals the invoice total and the
                    ' invoice has a month. With Mes 4709 and an enrolment course whose enumeration
                    ' code is "FORCOB.MENSUALSCA", the text adds "(incluye primera quincena de
                    ' junio de 48)", the year being Int(4709/100)+1. detallesfacturas.First throws
                    ' when the invoice has no lines, aborting the whole list.
                    If factura.Importe = Recibo.Importe AndAlso factura.Mes IsNot Nothing AndAlso factura.Mes > 0 Then
                        'Aquí hay concretar si es facturación mensual en la SCA y si el recibo es del 9 de un mes entonces hay 
                        'que indicar que la primera quincena de junio (mes + 1) está incluida en el recibo.
                        If Int(factura.Mes Mod 100) = 9 AndAlso Recibo.facturas.matriculas IsNot Nothing AndAlso Recibo.facturas.matriculas.cursos.enumeraciones.Codigo = "FORCOB.MENSUALSCA" Then
                            .Concepto = "Pago de " + factura.detallesfacturas.First.Concepto + " (incluye primera quincena de junio de " + (Int(factura.Mes / 100) + 1).ToString + ")"
                        Else
                            .Concepto = "Pago de " + factura.detallesfacturas.First.Concepto
                        End If

                    Else
                        ' Other receipts: a new context from bdGarlaVan.Utilidades.NuevaConexion
                        ' looks up enrolments whose idFacturaMatricula is this invoice. The query
                        ' is deferred, so Count and First each run their own database query.
                        Dim dc As bdGarlaVan.calnoriaEntities = bdGarlaVan.Utilidades.NuevaConexion(bdGarlaVan.Utilidades.bbdd, False, False)
                        Dim ConsultaMAtriculas = From m As bdGarlaVan.matriculas In dc.matriculas Where m.idFacturaMatricula = factura.idFactura
                        If ConsultaMAtriculas.Count = 0 Then
                            ' No enrolment uses this invoice: the text names the receipt and the
                            ' invoice's FechaEmision, read with .Value and no check. A
                            ' pending-amount note is added only for a partial receipt whose
                            ' invoice still has a non-zero ImportePendiente, formatted with the
                            ' current culture's currency format.
                            .Concepto = "Pago de recibo nº " + Recibo.idrecibo.ToString + " de fecha " + tsl5.Utilidades.FechaEnCastellano(factura.FechaEmision.Value, tsl5.FormatoFechasEnum.DiaDeMesDeAño)
                            If factura.Importe <> Recibo.Importe Then
                                Dim ImportePendiente As Double = factura.ImportePendiente
                                If ImportePendiente <> 0 Then
                                    .ObservacionesRecibo = "* Importe pendiente despues del pago de este recibo: " + String.Format("{0:c}", ImportePendiente)
                                End If
                            End If
                        Else
                            ' The invoice is an enrolment invoice, and the course of the first
                            ' matching enrolment is named.
                            .Concepto = "Pago de matrícula correspondiente a: " + ConsultaMAtriculas.First.cursos.Descripcion
                        End If
                    End If
                    ' NumeroFactura and Serie are filled only when the invoice has a number;
                    ' seriesfacturas is then read with no check of its own.
                    If factura.NumeroFactura IsNot Nothing Then
                        .NumeroFactura = factura.NumeroFactura
                    End If
                    .Observaciones = factura.Observaciones
                    .Poblacion = factura.Municipio
                    .PorcentajeIVA = factura.PorcentajeIVA.ToString
                    .Provincia = factura.Provincia
                    If factura.NumeroFactura IsNot Nothing Then
                        .Serie = factura.seriesfacturas.Descripcion
                    End If
                    .TotalFactura = factura.Importe.ToString("N2")
                    If Recibo.FechaCreacion IsNot Nothing Then
                        .FechaCreacion = Recibo.FechaCreacion.Value.ToString("dd/MM/yyyy")
                    End If
                    .FechaRecibo = Recibo.FechaPago.ToString("dd/MM/yyyy")
                    .ImporteRecibo = Recibo.Importe.ToString("N2")
                    ' Must run after the Concepto branch: it puts the receipt's own Observaciones
                    ' before any pending-amount note set there, and Trim drops the joining space
                    ' when either part is empty.
                    .ObservacionesRecibo = (Recibo.Observaciones & " " & .ObservacionesRecibo).Trim
                    If Recibo.FechaDevolucion IsNot Nothing Then
                        .FechaDevolucion = Recibo.FechaDevolucion.Value.ToString("dd/MM/yyyy")
                    End If
                    ' cajas is read without a check, so a receipt without a cash desk aborts the
                    ' list.
                    .Caja = Recibo.cajas.Descripcion
                    If Recibo.facturas.idAlumno IsNot Nothing Then
                        .NombreAlumno = Recibo.facturas.alumnos.Nombre & " " & Recibo.facturas.alumnos.Apellidos
                    End If
                    If Recibo.idMotivoDevolucion IsNot Nothing Then
                        ' The return reason is taken from the receipt's enumeraciones only when
                        ' idMotivoDevolucion is set.
                        .MotivoDevolucion = Recibo.enumeraciones.Descripcion
                    End If
                    .IBAN = Recibo.IBAN
                End With
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Merges a list of records into an OpenXML template held as bytes and returns the merged
    ''' OpenXML document as a stream. Datos becomes the mail-merge data source as it is, so template
    ''' field names must match the record's property names. Both callers rewind the returned stream
    ''' with Seek before loading it. The splash screen is closed in Finally, which is why callers
    ''' show it again afterwards.
    ''' </summary>
    Friend Shared Function FusionaPlantillaConDatos(ByVal Plantilla As Byte(), ByVal Datos As Object) As IO.MemoryStream
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])

            DXSplashScreen.SetState("Fusionando datos ...")
            Dim NuevoDocumento As New DevExpress.XtraRichEdit.RichEditControl()
            ' The type test is exact, so only a List(Of CombinacionCorrespondenciaAlumnos) gets
            ' the ImageStreamProvider; every other list, including the enrolment records, is
            ' merged without it.
            If Datos.GetType Is GetType(List(Of CombinacionCorrespondencia.CombinacionCorrespondenciaAlumnos)) Then
                ' It is first needed to register a specific UriStreamProvider.
                Dim service As DevExpress.Office.Services.IUriStreamService = NuevoDocumento.GetService(Of DevExpress.Office.Services.IUriStreamService)()
                service.RegisterProvider(New ImageStreamProvider())
            End If
            NuevoDocumento.LoadDocument(New IO.MemoryStream(Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)

            Dim MailMergeOptions = NuevoDocumento.CreateMailMergeOptions()
            MailMergeOptions.DataSource = Datos

            ' NewSection puts each record's copy of the template in its own section of a single
            ' output document, so a list of 20 students yields 20 sections.
            MailMergeOptions.MergeMode = DevExpress.XtraRichEdit.API.Native.MergeMode.NewSection
            Dim OutputStream = New IO.MemoryStream()
            NuevoDocumento.MailMerge(MailMergeOptions, OutputStream, DevExpress.XtraRichEdit.DocumentFormat.OpenXml)

            Return OutputStream
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Looks up the template by Codigo in a new context, checks that it has file content and passes
    ''' it to the entity overload. First throws when no template has that code. This overload has no
    ''' Catch, so that error and the empty-template exception reach the caller, while errors inside
    ''' the other overload are shown in a message box.
    ''' </summary>
    Friend Shared Sub ImprimePlantillaFusionada(ByVal Plantilla As String, ByVal Datos As Object, ByVal ImpresoraPredeterminada As Boolean)
        Dim NombrePlantilla = Plantilla
        Dim dc As bdGarlaVan.calnoriaEntities = bdGarlaVan.Utilidades.NuevaConexion(bdGarlaVan.Utilidades.bbdd, False, False)
        ' OverwriteChanges makes the query fill the plantillas entity with the values currently in
        ' the database instead of keeping values the context already tracks.
        dc.plantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        Dim plantillaActiva = (From x As bdGarlaVan.plantillas In dc.plantillas Where x.Codigo = NombrePlantilla).First
        If plantillaActiva.idFichero Is Nothing OrElse plantillaActiva.ficheros.Fichero Is Nothing OrElse plantillaActiva.ficheros.Fichero.Length = 0 Then
            Throw New Exception("Error. La plantilla " + plantillaActiva.Descripcion + " está vacía. Modifíquela e inténtelo de nuevo.")
        End If
        ' The entity overload repeats the emptiness check, so both entry points reject a template
        ' whose file is missing or has zero length.
        ImprimePlantillaFusionada(plantillaActiva, Datos, ImpresoraPredeterminada)
    End Sub
    Friend Shared Sub ImprimePlantillaFusionada(ByVal Plantilla As bdGarlaVan.plantillas, ByVal Datos As Object, ByVal ImpresoraPredeterminada As Boolean)
        Try
            ' A template with no file, no content or zero bytes is rejected before merging; the
            ' exception is caught below and shown to the user instead of being rethrown.
            If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing OrElse Plantilla.ficheros.Fichero.Length = 0 Then
                Throw New Exception("Error. La plantilla " + Plantilla.Descripcion + " está vacía. Modifíquela e inténtelo de nuevo.")
            End If
            Dim MemStream = FusionaPlantillaConDatos(Plantilla.ficheros.Fichero, Datos)
            ' FusionaPlantillaConDatos closes the splash screen in its Finally, so it is shown
            ' again for the printing step.
            If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])

            DXSplashScreen.SetState("Imprimiendo ...")
            ' Rewinds the merged stream so the document is loaded from its first byte.
            MemStream.Seek(0, IO.SeekOrigin.Begin)
            Dim DocumentoPDF As New DevExpress.XtraRichEdit.RichEditControl
            DocumentoPDF.LoadDocument(MemStream, DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
            ' The splash screen is closed before Print or ShowPrintDialog runs, so it is not shown
            ' while printing.
            DXSplashScreen.Close()
            ' True prints directly to the default printer; False lets the user choose through the
            ' print dialog.
            If ImpresoraPredeterminada Then
                DocumentoPDF.Print()
            Else
                DocumentoPDF.ShowPrintDialog()
            End If
        Catch ex As Exception
            ' Errors end in a message box and the method returns normally, so callers cannot tell
            ' whether printing happened.
            DXMessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Merges like the printing path, then reloads the merged OpenXML into a new RichEditControl
    ''' and exports it as PDF bytes. Unlike ImprimePlantillaFusionada it takes raw template bytes,
    ''' does no emptiness check and rethrows errors wrapped in a new Exception.
    ''' </summary>
    Public Overloads Shared Function FusionaPlantillaENPDF(ByVal Plantilla As Byte(), ByVal Datos As Object) As Byte()
        Try
            Dim MemStream As IO.MemoryStream = FusionaPlantillaConDatos(Plantilla, Datos)
            ' The splash screen closed by FusionaPlantillaConDatos is shown again for the PDF step
            ' and closed before export; the Finally also closes it if LoadDocument fails before
            ' the explicit Close.
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            DXSplashScreen.SetState("Generando PDF ...")
            MemStream.Seek(0, IO.SeekOrigin.Begin)
            Dim DocumentoPDF As New DevExpress.XtraRichEdit.RichEditControl
            DocumentoPDF.LoadDocument(MemStream, DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
            DXSplashScreen.Close()
            ' Create a memory stream to contain the output document's bytes
            Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream()

            ' Export the document to the memory stream
            DocumentoPDF.ExportToPdf(stream)

            ' Return the array of bytes
            Return stream.ToArray
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
    ''' <summary>
    ''' Builds one record per work delivery note. The return type is Object, but the value is a
    ''' List(Of CombinacionCorrespondenciaAlbaranes) that can be passed as Datos. clientes, its
    ''' centrosacademicos, profesores and the date and hour values are read without checks, so any
    ''' missing one aborts the whole list.
    ''' </summary>
    Public Shared Function ObtieneCCAlbaranes(ByVal ListaAlbaranes As List(Of bdGarlaVan.albaranestrabajo)) As Object
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.[Default])
            Dim ListaCombinacionCorrespondencia As New List(Of CombinacionCorrespondenciaAlbaranes)
            Dim NuevoCC As CombinacionCorrespondenciaAlbaranes
            Dim Actual As Integer = 0
            Dim Total As Integer = ListaAlbaranes.Count
            For Each Albaran In ListaAlbaranes
                Actual = Actual + 1
                DXSplashScreen.SetState("Preparando informe (" & Actual.ToString & " de " & Total.ToString & " registros)")
                NuevoCC = New CombinacionCorrespondenciaAlbaranes
                With NuevoCC
                    .RazonSocial = Albaran.clientes.RazonSocial
                    ' Hours, amount and price are assigned as they are, without the N2 formatting
                    ' used by the invoice builders.
                    .NumeroHoras = Albaran.NumeroHoras
                    .Importe = Albaran.Importe
                    .Precio = Albaran.Precio
                    .CentroAcademico = Albaran.clientes.centrosacademicos.Descripcion
                    .Profesor = Albaran.profesores.Nombre + " " + Albaran.profesores.Apellidos
                    .CodigoPostal = Albaran.clientes.CodigoPostal
                    .Direccion = Albaran.clientes.Direccion
                    .CIF = Albaran.clientes.CIF
                    ' CStr gives the work date in the current culture's short date form, adding
                    ' the time only when it is not midnight.
                    .FechaTrabajo = CStr(Albaran.FechaTrabajo.Value)
                    ' The hour values are TimeSpans, whose custom formats require the colon to be
                    ' escaped as in "hh\:mm"; 9:05 becomes "09:05".
                    .HoraInicio = Albaran.HoraInicio.Value.ToString("hh\:mm")
                    .HoraFin = Albaran.HoraFin.Value.ToString("hh\:mm")
                    .NumeroAlbaran = CStr(Albaran.idAlbaran)
                    .Descripcion = Albaran.Descripcion
                    .Observaciones = Albaran.Observaciones
                    .ImpartidaEn = Albaran.ImpartidaEn
                End With
                ListaCombinacionCorrespondencia.Add(NuevoCC)
            Next
            Return ListaCombinacionCorrespondencia
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Function
End Class
End Namespace
