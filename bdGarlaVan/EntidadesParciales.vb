' Miembros de las entidades que no son columnas: valores calculados a partir de las navegaciones
' (con carga diferida) y rutinas compartidas que usan las pantallas.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class alumnos
    ''' <summary>
    ''' Cache for ClaseActual, filled on its first read. The getter never clears it, so later
    ''' changes to alumnosclases go unseen until the setter assigns a new value. When no enrollment
    ''' matches, it stays Nothing and the query runs again on every read.
    ''' </summary>
    Private _ClaseActual As clases
    ''' <summary>
    ''' Cache for MatriculaActual, with the same rules as _ClaseActual: it is filled on first read
    ''' and reset only through the setter.
    ''' </summary>
    Private _MatriculaActual As matriculas

    <NotMapped> Public ReadOnly Property NombreCompleto As String
        Get
            ' Trimming commas and spaces removes the separator when one part is empty. Apellidos
            ' empty and Nombre "Ana" gives ", Ana", which becomes "Ana". Both empty gives "".
            Return (Apellidos & ", " & Nombre).Trim(","c, " "c)
        End Get
    End Property

    <NotMapped> Public ReadOnly Property NombreCompletoMayusculas As String
        Get
            Return NombreCompleto.ToUpper
        End Get
    End Property

    ''' <summary>Clase de la inscripción en vigor más reciente (sin baja y no de refuerzo).</summary>
    <NotMapped> Public Property ClaseActual As clases
        Get
            If _ClaseActual Is Nothing Then
                ' Refuerzo enrollments and enrollments with a FechaBaja are ignored.
                ' OrderByDescending is stable, so among equal FechaInscripcion values the first
                ' one in collection order wins.
                Dim ac = alumnosclases.Where(Function(x) x.FechaBaja Is Nothing AndAlso Not x.ComoRefuerzo).OrderByDescending(Function(x) x.FechaInscripcion).FirstOrDefault
                If ac IsNot Nothing Then _ClaseActual = ac.clases
            End If
            Return _ClaseActual
        End Get
        Set(value As clases)
            ' Callers can preload or override the value here. Assigning Nothing makes the next
            ' read query alumnosclases again.
            _ClaseActual = value
        End Set
    End Property

    <NotMapped> Public ReadOnly Property idClaseActual As Integer?
        Get
            ' ClaseActual is read twice here, but the second read is served from the cache.
            Return If(ClaseActual Is Nothing, CType(Nothing, Integer?), ClaseActual.idClase)
        End Get
    End Property

    ''' <summary>Matrícula sin baja más reciente.</summary>
    <NotMapped> Public Property MatriculaActual As matriculas
        Get
            If _MatriculaActual Is Nothing Then
                _MatriculaActual = matriculas.Where(Function(x) x.FechaBaja Is Nothing).OrderByDescending(Function(x) x.Fecha).FirstOrDefault
            End If
            Return _MatriculaActual
        End Get
        Set(value As matriculas)
            _MatriculaActual = value
        End Set
    End Property

    <NotMapped> Public ReadOnly Property ImportePendiente As Decimal?
        Get
            ' Adds up every invoice of the student, not only the invoices of MatriculaActual.
            Return facturas.Sum(Function(x) x.ImportePendiente)
        End Get
    End Property

    <NotMapped> Public ReadOnly Property Edad As Integer
        Get
            ' A missing birth date gives 0, which cannot be told apart from a child under one year
            ' old.
            If Not FechaNacimiento.HasValue Then Return 0
            Dim hoy = Date.Today
            Dim e = hoy.Year - FechaNacimiento.Value.Year
            ' The count drops by one if this year's birthday has not come yet. Born 2010-06-15
            ' with today 2024-03-01: e is 14, hoy.AddYears(-14) is 2010-03-01, and the birth date
            ' is later than that, so the result is 13.
            If FechaNacimiento.Value.Date > hoy.AddYears(-e) Then e -= 1
            Return e
        End Get
    End Property

    ''' <summary>Calcula de una vez la clase y la matrícula actuales de la lista (mientras el
    ''' contexto sigue abierto), para que las rejillas las lean sin consultar.</summary>
    Public Shared Sub RellenaPropiedadesSL(lista As List(Of alumnos))
        ' The values are read only to fill the two caches. The locals c and m are discarded.
        For Each a In lista.Where(Function(x) x IsNot Nothing)
            Dim c = a.ClaseActual
            Dim m = a.MatriculaActual
        Next
        ' Runs after the loop, so each ClaseActual comes from the cache. A class shared by several
        ' students is passed several times; after the first pass its descriptions are already
        ' cached.
        Global.bdGarlaVan.clases.RellenaPropiedadesSL(lista.Where(Function(x) x IsNot Nothing AndAlso x.ClaseActual IsNot Nothing).Select(Function(x) x.ClaseActual).ToList)
    End Sub
End Class

Partial Public Class alumnosclases
    ''' <summary>Clase del alumno en el curso académico anterior al de esta clase (cada año del
    ''' curso menos uno, como ucClase titula las columnas: "2023-2024" da "2022-2023"); la
    ''' inscripción sin baja más reciente, o la más reciente si todas la tienen.</summary>
    <NotMapped> Public ReadOnly Property ClaseAnterior As clases
        Get
            ' Without the class, its course or the student there is nothing to compare, so the
            ' result is Nothing instead of an exception.
            If clases Is Nothing OrElse clases.cursos Is Nothing OrElse alumnos Is Nothing Then Return Nothing
            ' CursoAcademico is expected in the form "YYYY-YYYY". A Nothing value becomes "",
            ' which splits into a single part and returns Nothing on the next line.
            Dim partes = If(clases.cursos.CursoAcademico, "").Split("-"c)
            Dim a1, a2 As Integer
            ' Any text that does not split into two leading integers gives Nothing. Parts after
            ' the second are ignored, so "2023-2024-B" still uses 2023 and 2024.
            If partes.Length < 2 OrElse Not Integer.TryParse(partes(0), a1) OrElse Not Integer.TryParse(partes(1), a2) Then Return Nothing
            ' The result is rebuilt without padding or spaces, and the later match is an exact
            ' string comparison. A stored value such as "2022 - 2023" would therefore not match.
            Dim anterior = (a1 - 1).ToString & "-" & (a2 - 1).ToString
            ' False sorts before True, so enrollments without FechaBaja come first. Within each
            ' group the newest inscription wins, and refuerzo enrollments are excluded.
            Dim ac = alumnos.alumnosclases.Where(Function(x) Not x.ComoRefuerzo AndAlso x.clases IsNot Nothing AndAlso x.clases.cursos IsNot Nothing AndAlso x.clases.cursos.CursoAcademico = anterior).OrderBy(Function(x) x.FechaBaja.HasValue).ThenByDescending(Function(x) x.FechaInscripcion).FirstOrDefault
            Return If(ac Is Nothing, Nothing, ac.clases)
        End Get
    End Property

    ''' <summary>Libro de texto de ClaseAnterior.</summary>
    <NotMapped> Public ReadOnly Property LibroAnterior As libros
        Get
            ' Not cached: each read runs the whole ClaseAnterior search again.
            Dim c = ClaseAnterior
            Return If(c Is Nothing, Nothing, c.libros)
        End Get
    End Property
End Class

Partial Public Class alumnosrefuerzos
    ''' <summary>Marca en memoria de las filas que se van a quitar (ucGrupoRefuerzo).</summary>
    <NotMapped> Public Property AEliminar As Boolean
End Class

Partial Public Class clases
    ''' <summary>
    ''' Caches for Profesor, LibroTextoAño and DescripcionDetallada. Each is filled once and never
    ''' cleared, so changing the teacher or book after a read is not reflected.
    ''' </summary>
    Private _Profesor As String
    Private _LibroTextoAño As String
    Private _DescripcionDetallada As String

    <NotMapped> Public ReadOnly Property Profesor As String
        Get
            ' If profesores is not loaded, the cache stays Nothing and later reads try again.
            If _Profesor Is Nothing AndAlso profesores IsNot Nothing Then _Profesor = profesores.NombreCompleto
            Return _Profesor
        End Get
    End Property

    ''' <summary>Título del libro de texto y años que la clase lleva con él.</summary>
    <NotMapped> Public ReadOnly Property LibroTextoAño As String
        Get
            If _LibroTextoAño Is Nothing AndAlso libros IsNot Nothing Then
                ' AnnosConMismoLibro counts the years already taught with this book, so the
                ' current year is one more. A value of 0 gives just the title; a value of 2 gives
                ' the title followed by " (3º año)".
                _LibroTextoAño = libros.Titulo & If(AnnosConMismoLibro > 0, " (" & (AnnosConMismoLibro + 1).ToString & "º año)", "")
            End If
            Return _LibroTextoAño
        End Get
    End Property

    ''' <summary>Identificador del aula de la clase (columnas Aula de ucAsignacionClases).</summary>
    <NotMapped> Public ReadOnly Property Aula As String
        Get
            Return If(aulas Is Nothing, Nothing, aulas.Identificador)
        End Get
    End Property

    ''' <summary>Descripción, horario corto y profesor.</summary>
    <NotMapped> Public ReadOnly Property DescripcionDetallada As String
        Get
            If _DescripcionDetallada Is Nothing Then
                ' Cached even if Profesor was Nothing at that moment, so a teacher assigned later
                ' does not appear. Two days produce text such as "B1 L 17:00-18:00, X 17:00-18:00
                ' - " followed by the teacher's name.
                _DescripcionDetallada = Descripcion & " " & DescripcionHorariaCorta & If(Profesor Is Nothing, "", " - " & Profesor)
            End If
            Return _DescripcionDetallada
        End Get
    End Property

    <NotMapped> Public ReadOnly Property DescripcionDetalladaCurso As String
        Get
            ' Not cached itself, but it reuses the cached DescripcionDetallada. The prefix is
            ' empty when there is no course.
            Return If(cursos Is Nothing, "", cursos.CursoAcademico & " ") & DescripcionDetallada
        End Get
    End Property

    <NotMapped> Public ReadOnly Property DescripcionHorariaCorta As String
        Get
            ' Horario pairs labels with days by position, so each label array must list exactly
            ' five entries in Monday to Friday order.
            Return Horario({"L", "M", "X", "J", "V"})
        End Get
    End Property

    <NotMapped> Public ReadOnly Property DescripcionHorariaCortaIngles As String
        Get
            Return Horario({"Mon", "Tue", "Wed", "Thu", "Fri"})
        End Get
    End Property

    ''' <summary>Días con clase y sus horas, p. ej. "L-X 17:00-18:00".</summary>
    Private Function Horario(dias As String()) As String
        ' Index 0 to 4 is Monday to Friday in ini, fin and dias alike.
        Dim ini = {HoraInicioLunes, HoraInicioMartes, HoraInicioMiercoles, HoraInicioJueves, HoraInicioViernes}
        Dim fin = {HoraFinLunes, HoraFinMartes, HoraFinMiercoles, HoraFinJueves, HoraFinViernes}
        Dim partes As New List(Of String)
        For i = 0 To 4
            ' A day with only an end time is skipped. A day with a start but no end shows only the
            ' start, for example "M 17:00".
            If ini(i).HasValue Then
                Dim horas = ini(i).Value.ToString("hh\:mm") & If(fin(i).HasValue, "-" & fin(i).Value.ToString("hh\:mm"), "")
                partes.Add(dias(i) & " " & horas)
            End If
        Next
        ' Days are separated by ", ". A class with no start times yields "".
        Return String.Join(", ", partes)
    End Function

    ''' <summary>Nombres de los alumnos de alta en la clase, uno por línea.</summary>
    Public Shared Function ObtieneListaAlumnosActuales(clase As clases) As String
        ' Requires a non-null clase with alumnos loaded on each enrollment. A student enrolled
        ' twice without a leaving date appears twice.
        Return String.Join(vbCrLf, clase.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing).Select(Function(x) x.alumnos.NombreCompleto).OrderBy(Function(x) x))
    End Function

    Public Shared Sub RellenaPropiedadesSL(lista As List(Of clases))
        For Each c In lista.Where(Function(x) x IsNot Nothing)
            ' Reading these properties fills the DescripcionDetallada cache (and through it
            ' Profesor) and the LibroTextoAño cache. It also touches cursos for
            ' DescripcionDetalladaCurso. The concatenated string is discarded.
            Dim d = c.DescripcionDetallada & c.LibroTextoAño & c.DescripcionDetalladaCurso
        Next
    End Sub
End Class

Partial Public Class clasesrefuerzo
    <NotMapped> Public ReadOnly Property FechaHoraInicio As Date?
        Get
            ' Any time part of Fecha is dropped before HoraInicio is added. The result is Nothing
            ' if either value is missing.
            Return If(Fecha.HasValue AndAlso HoraInicio.HasValue, Fecha.Value.Date.Add(HoraInicio.Value), CType(Nothing, Date?))
        End Get
    End Property

    <NotMapped> Public ReadOnly Property FechaHoraFin As Date?
        Get
            Return If(Fecha.HasValue AndAlso HoraFin.HasValue, Fecha.Value.Date.Add(HoraFin.Value), CType(Nothing, Date?))
        End Get
    End Property

    ''' <summary>Alumnos de la clase de refuerzo sin baja (solo los de idAlumnos si se da).</summary>
    Public Shared Function ObtieneListaAlumnos(clase As clasesrefuerzo, idAlumnos As List(Of Integer)) As String
        ' idAlumnos Nothing means every student; an empty list matches nobody and gives "". Names
        ' are sorted and joined one per line.
        Return String.Join(vbCrLf, clase.alumnosrefuerzos.Where(Function(x) x.FechaBaja Is Nothing AndAlso (idAlumnos Is Nothing OrElse idAlumnos.Contains(x.idAlumno))).Select(Function(x) x.alumnos.NombreCompleto).OrderBy(Function(x) x))
    End Function
End Class

Partial Public Class convocatoriastrinity
    <NotMapped> Public ReadOnly Property Descripcion As String
        Get
            ' If Tipo holds a value not defined in TipoConvocatoriaEnum, ToString prints the
            ' number instead of a name.
            Return tsl5.Utilidades.MesCastellano(Mes) & " " & Anno.ToString & " " & CType(Tipo, TipoConvocatoriaEnum).ToString
        End Get
    End Property

    ''' <summary>Estadística de la convocatoria por nivel: matriculados y exámenes escritos y orales.</summary>
    Public Function Resultados(ctx As m3academiaEntities) As IEnumerable
        ' Enrollments without a Trinity level are grouped under "", which sorts first. Alumnos
        ' counts every enrollment in the group, whether or not it takes an exam.
        Return (From m In matriculas
                Group By Nivel = If(m.nivelestrinity Is Nothing, "", m.nivelestrinity.Descripcion) Into g = Group
                Order By Nivel
                Select New With {.Nivel = Nivel, .Alumnos = g.Count, .ExamenEscrito = g.Count(Function(x) x.RealizaExamenEscrito), .ExamenOral = g.Count(Function(x) x.RealizaExamenOral)}).ToList
    End Function
End Class

Partial Public Class evaluacionespersonalizadas
    ''' <summary>Una fila por alumno de alta en la clase con sus pruebas acertadas por concepto
    ''' (en el orden de conceptosaevaluar) y sus observaciones.</summary>
    <NotMapped> Public ReadOnly Property CalificacionesPorAlumnos As List(Of CalificacionPorAlumno)
        Get
            Dim lista As New List(Of CalificacionPorAlumno)
            ' Without a class the result is an empty list, not Nothing.
            If clases Is Nothing Then Return lista
            Dim conceptos = conceptosaevaluar.ToList
            For Each ac In clases.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing).OrderBy(Function(x) x.alumnos.NombreCompleto)
                Dim cpa As New CalificacionPorAlumno With {.idAlumnoClase = ac.idalumnoclase, .Alumno = ac.alumnos, .calificacionesobjetivo = ac}
                cpa.Calificaciones = calificacionesporalumnoyconcepto.Where(Function(x) x.idAlumnoClase = ac.idalumnoclase).ToList
                ' At most 20 concepts are mapped. The concept at zero-based position i goes to the
                ' property named PruebasAcertadas(i+1), so the third concept fills
                ' PruebasAcertadas3. Properties with no grade keep their default value. The lookup
                ' by name depends on CalificacionPorAlumno having those properties.
                For i = 0 To Math.Min(conceptos.Count, 20) - 1
                    Dim idc = conceptos(i).idConceptoAEvaluar
                    ' If a concept has more than one grade for the student, the first one wins.
                    Dim c = cpa.Calificaciones.FirstOrDefault(Function(x) x.idConceptoAEvaluar = idc)
                    If c IsNot Nothing Then GetType(CalificacionPorAlumno).GetProperty("PruebasAcertadas" & (i + 1).ToString).SetValue(cpa, c.PruebasCorrectas)
                Next
                ' Only the first observation of the enrollment is used.
                Dim o = observacionesevaluacionespersonalizadas.FirstOrDefault(Function(x) x.idAlumnoClase = ac.idalumnoclase)
                If o IsNot Nothing Then cpa.Observaciones = o.Observaciones
                lista.Add(cpa)
            Next
            Return lista
        End Get
    End Property
End Class

Partial Public Class gruporefuerzo
    ''' <summary>Los próximos días lectivos (de lunes a viernes) desde hoy, índice 1 en adelante.</summary>
    Public Shared Property DiasRefuerzo As New Dictionary(Of Integer, Date)
    ''' <summary>
    ''' Matches the five ClaseRefuerzoDiaN properties and the keys 1 to 5 filled into DiasRefuerzo.
    ''' </summary>
    Public Const NumeroDiasRefuerzo As Integer = 5

    ''' <summary>
    ''' Must run before the ClaseRefuerzoDiaN properties return anything, and it affects every
    ''' instance through the shared dictionary. Today counts if it is a weekday. Run on a Wednesday
    ''' it gives Wed, Thu, Fri, Mon, Tue; run on a Saturday it gives next Monday to Friday. Only
    ''' weekends are skipped.
    ''' </summary>
    Public Shared Sub RellenaDiasRefuerzo()
        ' Clearing first means a call on a later day replaces the old dates instead of mixing
        ' them.
        DiasRefuerzo.Clear()
        Dim d = Date.Today
        Dim n = 1
        While n <= NumeroDiasRefuerzo
            If d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday Then
                DiasRefuerzo(n) = d
                n += 1
            End If
            d = d.AddDays(1)
        End While
    End Sub

    ''' <summary>Horas de las clases de refuerzo del grupo el día n de DiasRefuerzo.</summary>
    Private Function ClaseRefuerzoDia(n As Integer) As String
        ' Before RellenaDiasRefuerzo has run, every day gives "".
        If Not DiasRefuerzo.ContainsKey(n) Then Return ""
        Dim dia = DiasRefuerzo(n)
        ' DiasRefuerzo holds dates at midnight, so the comparison uses the date part of Fecha.
        ' Only start times are listed, sorted and joined with ", ".
        Return String.Join(", ", clasesrefuerzo.Where(Function(x) x.Fecha.HasValue AndAlso x.Fecha.Value.Date = dia AndAlso x.HoraInicio.HasValue).OrderBy(Function(x) x.HoraInicio).Select(Function(x) x.HoraInicio.Value.ToString("hh\:mm")))
    End Function

    <NotMapped> Public ReadOnly Property ClaseRefuerzoDia1 As String
        Get
            Return ClaseRefuerzoDia(1)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property ClaseRefuerzoDia2 As String
        Get
            Return ClaseRefuerzoDia(2)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property ClaseRefuerzoDia3 As String
        Get
            Return ClaseRefuerzoDia(3)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property ClaseRefuerzoDia4 As String
        Get
            Return ClaseRefuerzoDia(4)
        End Get
    End Property
    <NotMapped> Public ReadOnly Property ClaseRefuerzoDia5 As String
        Get
            Return ClaseRefuerzoDia(5)
        End Get
    End Property
End Class

Partial Public Class gruposalumnos
    <NotMapped> Public ReadOnly Property AlumnosDelViaje As IEnumerable(Of alumnosdegrupos)
        Get
            ' A deferred query: it is evaluated again on each enumeration, and students who left
            ' are excluded.
            Return alumnosdegrupos.Where(Function(x) Not x.EsMonitor AndAlso x.FechaBaja Is Nothing)
        End Get
    End Property

    <NotMapped> Public ReadOnly Property Monitores As IEnumerable(Of alumnosdegrupos)
        Get
            ' Same filter as AlumnosDelViaje but keeps only monitors, so together the two split
            ' the active members.
            Return alumnosdegrupos.Where(Function(x) x.EsMonitor AndAlso x.FechaBaja Is Nothing)
        End Get
    End Property
End Class

Partial Public Class matriculas
    <NotMapped> Public ReadOnly Property ImporteFacturado As Decimal
        Get
            ' An enrollment with no invoices gives 0.
            Return facturas.Sum(Function(x) x.Importe)
        End Get
    End Property

    <NotMapped> Public ReadOnly Property ImportePendiente As Decimal
        Get
            Return facturas.Sum(Function(x) x.ImportePendiente)
        End Get
    End Property

    ''' <summary>Clase de la inscripción más reciente de la matrícula.</summary>
    <NotMapped> Public ReadOnly Property UltimaClase As clases
        Get
            ' Unlike alumnos.ClaseActual, this includes leavers and refuerzo enrollments.
            Dim ac = alumnosclases.OrderByDescending(Function(x) x.FechaInscripcion).FirstOrDefault
            Return If(ac Is Nothing, Nothing, ac.clases)
        End Get
    End Property
End Class

Partial Public Class preparacionesexamenes
    <NotMapped> Public ReadOnly Property FechaHoraInicio As Date?
        Get
            Return If(Fecha.HasValue AndAlso HoraInicio.HasValue, Fecha.Value.Date.Add(HoraInicio.Value), CType(Nothing, Date?))
        End Get
    End Property

    <NotMapped> Public ReadOnly Property FechaHoraFin As Date?
        Get
            Return If(Fecha.HasValue AndAlso HoraFin.HasValue, Fecha.Value.Date.Add(HoraFin.Value), CType(Nothing, Date?))
        End Get
    End Property

    ''' <summary>Alumnos de la preparación (solo los de idAlumnos si se da), uno por línea.</summary>
    Public Shared Function ObtieneListaAlumnos(preparacion As preparacionesexamenes, idAlumnos As List(Of Integer)) As String
        ' Unlike clasesrefuerzo.ObtieneListaAlumnos, this does not filter on a leaving date.
        ' idAlumnos Nothing means everyone.
        Return String.Join(vbCrLf, preparacion.alumnospreparacionesexamenes.Where(Function(x) idAlumnos Is Nothing OrElse idAlumnos.Contains(x.idAlumno)).Select(Function(x) x.alumnos.NombreCompleto).OrderBy(Function(x) x))
    End Function
End Class

Partial Public Class productos
    ''' <summary>Recalcula el stock de cada centro (entradas menos unidades facturadas) y el total,
    ''' y lo guarda.</summary>
    Public Sub ActualizaProducto(ctx As m3academiaEntities)
        ' Copying to a local lets the queries compare against a plain value instead of the
        ' entity's property.
        Dim id = idProducto
        ' Movements, invoice lines and existing stock rows are each loaded once, and the
        ' per-centre totals are then computed in memory.
        Dim movs = ctx.movimientosproductos.Where(Function(x) x.idProducto = id).ToList
        Dim lineas = (From x In ctx.detallesfacturas Where x.idProducto = id Select x.facturas.idCentroAcademico, x.Cantidad).ToList
        Dim existentes = ctx.stocks.Where(Function(x) x.idProducto = id).ToList
        For Each ca In ctx.centrosacademicos.ToList
            Dim idc = ca.idCentroAcademico
            ' The invoice line's centre comes from its invoice. For example, entries of 10 and 5
            ' in a centre with 3 units invoiced give 12.
            Dim real = movs.Where(Function(x) x.idCentroAcademico = idc).Sum(Function(x) x.Cantidad) - lineas.Where(Function(x) x.idCentroAcademico = idc).Sum(Function(x) x.Cantidad)
            Dim st = existentes.FirstOrDefault(Function(x) x.idCentroAcademico = idc)
            ' A stock row is created only for a non-zero balance. Existing rows are updated even
            ' to 0, never deleted.
            If st Is Nothing AndAlso real <> 0 Then
                st = New stocks With {.idProducto = id, .idCentroAcademico = idc}
                ctx.stocks.AddObject(st)
            End If
            If st IsNot Nothing Then st.Unidades = real
        Next
        ' The total covers every movement and line, including centres that are not in
        ' centrosacademicos. It can therefore differ from the sum of the per-centre rows.
        TotalStocks = movs.Sum(Function(x) x.Cantidad) - lineas.Sum(Function(x) x.Cantidad)
        ' SaveChanges writes every pending change in ctx, not just the stock rows.
        ctx.SaveChanges()
    End Sub
End Class

Partial Public Class profesores
    <NotMapped> Public ReadOnly Property NombreCompleto As String
        Get
            ' Trim drops the space when either part is empty.
            Return (Nombre & " " & Apellidos).Trim
        End Get
    End Property

    ''' <summary>Material seleccionado para imprimir el justificante de entrega (no se guarda).</summary>
    <NotMapped> Public Property ProductosEntregadosAImprimir As List(Of movimientosproductos)

    ''' <summary>Deja en la cola de correos (tabla correos) un mensaje al profesor con sus clases
    ''' online (las dadas o, si no se dan, las suyas sin baja que lo sean) y sus alumnos online.</summary>
    Public Sub GeneraCorreoClaseOnline(ctx As m3academiaEntities, lista As List(Of clases))
        ' Without a context, one is created here and used for both the reads and the save.
        If ctx Is Nothing Then ctx = Utilidades.NuevaConexion()
        Dim id = idProfesor
        ' Reloading the teacher through ctx ties its clases navigation to this context. First
        ' throws if the id is not found.
        Dim prf = ctx.profesores.First(Function(x) x.idProfesor = id)
        If String.IsNullOrEmpty(prf.email1) Then Throw New Exception("El profesor no tiene correo electrónico")
        If lista Is Nothing Then
            ' A class qualifies if its Descripcion contains "ONLINE" (in capitals, case-sensitive)
            ' or if it has an active online enrollment.
            lista = prf.clases.Where(Function(c) c.FechaBaja Is Nothing AndAlso (If(c.Descripcion, "").Contains("ONLINE") OrElse c.alumnosclases.Any(Function(x) x.Online AndAlso x.FechaBaja Is Nothing))).ToList
        End If
        ' This is also thrown when the caller passes an empty list.
        If lista.Count = 0 Then Throw New Exception("El profesor no tiene clases online")
        Dim cuerpo As New Text.StringBuilder
        For Each c In lista
            cuerpo.AppendLine(c.Descripcion & " " & c.DescripcionHorariaCorta)
            ' Only active online students are listed under a class. A class without any still gets
            ' its header line.
            For Each ac In c.alumnosclases.Where(Function(x) x.Online AndAlso x.FechaBaja Is Nothing)
                cuerpo.AppendLine("    " & ac.alumnos.NombreCompleto & " " & If(ac.alumnos.email1, ""))
            Next
        Next
        ' First throws if no account has the code INFO.
        Dim cuenta = ctx.cuentascorreo.First(Function(x) x.Codigo = "INFO")
        ' The message is only queued in correos. idAplicacion carries the teacher's id.
        ctx.correos.AddObject(New correos With {.idcuenta = cuenta.idCuenta, .Remitente = cuenta.Remitente, .Destinatario = prf.email1, .Asunto = "Clases online",
                              .Cuerpo = cuerpo.ToString, .FechaCreacion = Now, .Aplicacion = "PROFESORES", .idAplicacion = id})
        ctx.SaveChanges()
    End Sub
End Class

Partial Public Class unidades
    <NotMapped> Public ReadOnly Property LibroONivel As String
        Get
            ' The book takes precedence: a unit with both shows the book title.
            If libros IsNot Nothing Then Return libros.Titulo
            If nivelestrinity IsNot Nothing Then Return nivelestrinity.Descripcion
            Return ""
        End Get
    End Property
End Class
