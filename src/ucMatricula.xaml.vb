' Edits one student enrolment (a matriculas row) inside a tsWPF.ApCabLin host, which calls the
' IApCabLin members and raises the events handled here. ObtieneContexto creates the bd context
' first. ObtieneDataContext then loads or creates the enrolment, and
' EstableceOrigenDatosAuxiliares fills the lookup combos from bd. Field edits pass through
' ValidarControl and CampoActualizado, which switch the Trinity exam fields on or off and
' recompute the exam price. AntesGuardar validates before the host saves. DespuesGuardar then uses
' a second context to update the student's current school data, offer a place in a class copied
' from last year, and create enrolment, monthly and Trinity fee invoices.
Imports DevExpress.Xpf.Bars
Imports System.Data.Entity
Imports System.Data.Objects
Imports tsl5.Datos
Imports bdGarlaVan
Imports System.Windows
Imports System.Windows.Documents

Public Class ucMatricula
    Implements tsWPF.IApCabLin
    ''' <summary>
    ''' Student for a new enrolment: ObtieneDataContext looks it up with First when no index value
    ''' is given, so a student with this id must exist. EstadoCambiado copies the loaded record's
    ''' student back into it in Normal state.
    ''' </summary>
    Friend idAlumno As Integer

    ''' <summary>
    ''' Context built in ObtieneContexto and used by every lookup, validation query and record load
    ''' in this control; the enrolment returned by ObtieneDataContext comes from it.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities

    ''' <summary>
    ''' Host assigned in EstableceOrigenDatosAuxiliares' sibling EstableceApCabLin; WithEvents is
    ''' what lets the Handles clauses below receive its events.
    ''' </summary>
    Private WithEvents apCL As tsWPF.ApCabLin

    ''' <summary>
    ''' Refuses deletion by filling the ByRef MensajesError and setting Cancelar, which the host
    ''' reads after the event. Invoice links are tested first, so an enrolment with both an invoice
    ''' and class rows reports only the invoice message.
    ''' </summary>
    Private Sub apCL_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        Dim ms As New Hashtable
        Dim mt = CType(apCL.DataContext, matriculas)
        ' Or does not short-circuit, so all four tests run, loading the facturas collection and
        ' the facturas1 reference even when an invoice id is already present.
        If mt.idFacturaMatricula.HasValue Or mt.idFacturaTasasTrinity.HasValue Or mt.facturas.Count > 0 Or mt.facturas1 IsNot Nothing Then
            ms.Add("Almacenar-facturaexistente", "No se pueden eliminar la matrícula si ya se generó una factura de ella.")
        ElseIf mt.alumnosclases.Count > 0 Then
            ms.Add("Almacenar-acexistente", "No se pueden eliminar la matrícula si ya pertenece a una clase. Elimine antes el alumno de la clase.")
            DevExpress.Xpf.Core.DXMessageBox.Show("No se pueden eliminar la matrícula si ya pertenece a una clase. Elimine antes el alumno de la clase.", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End If
        ' MensajesError is replaced only when a rule failed; otherwise the host's value is left as
        ' it was.
        If ms.Count > 0 Then
            MensajesError = ms
            Cancelar = True
        End If
    End Sub

    ''' <summary>
    ''' Every check runs, even after an earlier one fails, so the user sees all errors at once. Each
    ''' check creates MensajesError if needed and adds under its own key. Date warnings only inform
    ''' the user. The class-level mismatch blocks the save only if the user answers No. The audit
    ''' fields and the drop-date propagation run only when nothing set Cancelar.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim boi = CType(apCL.DataContext, matriculas)
        If boi.RealizaExamenOral Or boi.RealizaExamenEscrito Then
            If boi.idConvocatoriaTrinity Is Nothing Then
                ' This is the first check that can add an error, so a new table is created here
                ' without testing for an existing one.
                MensajesError = New Hashtable
                MensajesError.Add("Almacenar-Convocatoria", "La convocatoria es obligatoria si realiza el examen Trinity")
                Cancelar = True
            Else
                ' Takes the earlier of the session's two exam dates. If the written exam is 10
                ' days after the oral one, the oral date is used. If only one date is set, that
                ' one is used.
                Dim fechaOralEscrito As Date?
                If boi.convocatoriastrinity.FechaExamenEscrito IsNot Nothing Then
                    fechaOralEscrito = boi.convocatoriastrinity.FechaExamenEscrito
                End If
                If boi.convocatoriastrinity.FechaExamenOral IsNot Nothing AndAlso (fechaOralEscrito Is Nothing OrElse fechaOralEscrito > boi.convocatoriastrinity.FechaExamenOral) Then
                    fechaOralEscrito = boi.convocatoriastrinity.FechaExamenOral
                End If
                If fechaOralEscrito IsNot Nothing Then
                    ' If the exam falls 50 days after the course's FechaFin, this shows the
                    ' warning (50 > 45). At exactly 45 days it does not. The before-start check
                    ' runs only when the 45-day warning did not fire. Both are warnings only.
                    If CType(fechaOralEscrito, Date).Subtract(boi.cursos.FechaFin).TotalDays > 45 Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("Atención, la convocatoria elegida parece incorrecta ya que supera en 45 días a la fecha de fin del curso.", "Atención")
                    Else
                        If CType(boi.cursos.FechaInicio, Date) > fechaOralEscrito Then
                            DevExpress.Xpf.Core.DXMessageBox.Show("Atención, la convocatoria elegida parece incorrecta ya que es antes del inicio curso.", "Atención")
                        End If
                    End If

                End If
                ' Session type and level must agree. A STARS session needs a level whose
                ' description starts with "STAR", in any case. A GESE_ISE session needs one that
                ' does not. For example, a level described "Stars 2" on a GESE_ISE session is
                ' rejected. The AndAlso guard keeps a missing level from reaching Descripcion.
                If boi.nivelestrinity IsNot Nothing AndAlso ((boi.convocatoriastrinity.Tipo = TipoConvocatoriaEnum.STARS And (Not boi.nivelestrinity.Descripcion.ToUpper().StartsWith("STAR"))) Or (boi.convocatoriastrinity.Tipo = TipoConvocatoriaEnum.GESE_ISE And boi.nivelestrinity.Descripcion.ToUpper().StartsWith("STAR"))) Then
                    If MensajesError Is Nothing Then MensajesError = New Hashtable
                    MensajesError.Add("Almacenar-NivelConvocatoria", "El nivel Trinity no coincide con el nivel de la convocatoria")
                    Cancelar = True
                End If
            End If

        End If
        ' This can add an error alongside the missing-session error above. The key
        ' "Almacenar-Nivel" is also used below, but the two conditions exclude each other (level
        ' null versus not null), so Hashtable.Add never sees it twice.
        If (boi.RealizaExamenOral Or boi.RealizaExamenEscrito) And boi.idNivelTrinity Is Nothing Then
            If MensajesError Is Nothing Then MensajesError = New Hashtable
            MensajesError.Add("Almacenar-Nivel", "El nivel Trinity es obligatorio si realiza el examen")
            Cancelar = True
        End If
        If (boi.RealizaExamenOral Or boi.RealizaExamenEscrito) And boi.idNivelTrinity IsNot Nothing Then
            ' The class level comes from the active (no FechaBaja), non-reinforcement class row
            ' with the latest FechaInscripcion. If the student has no such row, there is nothing
            ' to compare.
            If boi.alumnosclases.Where(Function(x) Not x.FechaBaja.HasValue And Not x.ComoRefuerzo).Any Then
                Dim nivelClase = boi.alumnosclases.Where(Function(x) Not x.FechaBaja.HasValue And Not x.ComoRefuerzo).OrderByDescending(Function(x) x.FechaInscripcion).First.clases.idNivelTrinity
                If nivelClase IsNot Nothing And boi.idNivelTrinity <> nivelClase Then
                    If DevExpress.Xpf.Core.DXMessageBox.Show("Atención el nivel de la clase actual del alumno no coincide con el nivel del trinity al que se presenta. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        If MensajesError Is Nothing Then MensajesError = New Hashtable
                        MensajesError.Add("Almacenar-Nivel", "El nivel Trinity no coincide con el nivel de su clase actual")
                        Cancelar = True
                    End If
                End If
            End If
        End If

        ' New records reject any existing enrolment of the same student in the same course. Edits
        ' exclude their own idmatricula. The two branches share the key "Almacenar-Curso" but
        ' never both run.
        If apCL.Estado = tsWPF.EstadosCablin.Alta Then
            If bd.matriculas.Any(Function(x) x.idAlumno = boi.idAlumno And x.idCurso = boi.idCurso) Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-Curso", "El alumno ya está matriculado en este curso")
                Cancelar = True
            End If
        Else
            If bd.matriculas.Any(Function(x) x.idAlumno = boi.idAlumno And x.idCurso = boi.idCurso And x.idmatricula <> boi.idmatricula) Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-Curso", "El alumno ya está matriculado en este curso")
                Cancelar = True
            End If
        End If
        ' Stamps the current user as creator on a new record or as modifier on an edit. When the
        ' enrolment has a drop date, it copies that date onto every class row still open. Class
        ' rows that already have their own FechaBaja keep it.
        If Not Cancelar Then
            If apCL.Estado = tsWPF.EstadosCablin.Alta Then
                boi.idUsuarioCreador = apCL.dsc.idUsuario
            Else
                boi.idUsuarioModificador = apCL.dsc.idUsuario
            End If
            If boi.FechaBaja IsNot Nothing Then
                For Each ac As alumnosclases In boi.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing)
                    ac.FechaBaja = boi.FechaBaja
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The sender is late-bound: its parent's propiedadests names the bound field in NombreCampo.
    ''' If that is missing, nothing happens. The price block after the Select runs on every field
    ''' update, not only on the Trinity fields.
    ''' </summary>
    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado
        Dim p As tsWPF.PropiedadesTS = sender.parent.propiedadests
        If p IsNot Nothing Then
            Dim m = CType(apCL.DataContext, matriculas)
            Select Case p.NombreCampo.ToLower()
                Case "idniveltrinity", "realizaexamenescrito", "realizaexamenoral", "idcurso"
                    ' Choosing a course that includes the Trinity exam turns both exam flags on.
                    ' If the student's academic centre has any sessions, it also preselects the
                    ' one with the smallest idConvocatoria. The Any test keeps First from throwing
                    ' when there are none.
                    If p.NombreCampo.ToLower = "idcurso" Then
                        If m.idCurso IsNot Nothing Then
                            If bd.cursos.First(Function(x) x.idCurso = m.idCurso).IncluyeExamenTrinity Then
                                m.RealizaExamenOral = True
                                m.RealizaExamenEscrito = True
                                If bd.convocatoriastrinity.Any(Function(x) x.idCentroAcademico = m.alumnos.idCentroAcademico) Then
                                    m.idConvocatoriaTrinity = bd.convocatoriastrinity.Where(Function(c) c.idCentroAcademico = m.alumnos.idCentroAcademico Or False).OrderBy(Function(c) c.idConvocatoria).First.idConvocatoria
                                End If

                            End If

                        End If

                    End If

                    ' Runs after the flags may have changed. When both are off, it clears the
                    ' level, the session, the grades and the price.
                    HabilitaCamposTrinity()
                ' Clears the pending fechabaja validation error. An emptied drop date also empties
                ' the drop cause, so no cause remains without a date.
                Case "fechabaja"
                    apCL.ErroresValidacion.EliminaError("fechabaja")
                    If m.FechaBaja Is Nothing Then
                        m.idCausaBaja = Nothing
                    End If
            End Select
            ' The price is recomputed only for courses that do not include the exam; for those
            ' that do, the stored price is left unchanged. Both parts selected gives
            ' PrecioVentaConjunto. One part gives its own price: written only with
            ' PrecioVentaReading 40 gives 40. Neither part leaves 0, although turning a flag off
            ' through the case above has already cleared the level, so this block is skipped then.
            If m.idNivelTrinity IsNot Nothing AndAlso m.idCurso IsNot Nothing AndAlso m.idCurso > 0 Then
                Dim tr = bd.nivelestrinity.First(Function(x) x.idNivel = m.idNivelTrinity)
                Dim curso = bd.cursos.First(Function(x) x.idCurso = m.idCurso)
                If Not m.cursos.IncluyeExamenTrinity Then
                    m.PrecioTrinity = 0
                    If m.RealizaExamenEscrito And m.RealizaExamenOral Then
                        m.PrecioTrinity = tr.PrecioVentaConjunto
                    Else
                        If m.RealizaExamenEscrito Then m.PrecioTrinity += tr.PrecioVentaReading
                        If m.RealizaExamenOral Then m.PrecioTrinity += tr.PrecioVentaSpeaking
                    End If
                End If
            End If
        Else

        End If
    End Sub
    ''' <summary>
    ''' Printing first calls apCL.Guardar and goes on only when it returns False. The template's
    ''' group code picks the output: a report through Informes, a mail merge with student data, or a
    ''' mail merge with enrolment data, each with a one-item list. Any other code prints nothing.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        If Not apCL.Guardar(Nothing, Nothing, True, True) Then
            Dim p = bd.plantillas.First(Function(pl) pl.idPlantilla = idPlantilla)
            Dim clplantilatsl5 = p.enumeraciones.Codigo
            Dim matr = CType(apCL.DataContext, matriculas)
            Dim al = matr.alumnos
            Dim lsClAlumnos As New List(Of alumnos)
            lsClAlumnos.Add(al)
            Select Case clplantilatsl5
                Case "GRUPLA.AV-ALUMNOS"
                    Informes.MuestraImpresos(bd, idPlantilla, lsClAlumnos, apCL.GrupoDocumentos, tsWPF.Comun.dm.DockController)
                Case "GRUPLA.ALUMNOS"
                    CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(lsClAlumnos), False)
                Case "GRUPLA.MATRICULAS"
                    Dim lsM As New List(Of matriculas)
                    lsM.Add(matr)
                    CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, CombinacionCorrespondencia.Utilidades.ObtieneCCMatriculas(lsM), False)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' In Alta, HabilitaCamposTrinity runs before the exam flags are reset to False, so it reads
    ''' whatever flags the new object had at that moment. The enrolment date comes from
    ''' Comun.AhoraMysql(bd) rather than the local clock.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As tsWPF.EstadosCablin, EstadoNuevo As tsWPF.EstadosCablin) Handles apCL.EstadoCambiado
        Dim matr = CType(apCL.DataContext, bdGarlaVan.matriculas)
        Select Case EstadoNuevo
            Case tsWPF.EstadosCablin.Alta
                HabilitaCamposTrinity()
                matr.Fecha = Comun.AhoraMysql(bd)
                matr.RealizaExamenOral = False
                matr.RealizaExamenEscrito = False
            Case tsWPF.EstadosCablin.Normal
                HabilitaCamposTrinity()
                idAlumno = matr.idAlumno
        End Select
        ' Hides the Trinity fee invoice link when there is none. Only DespuesGuardar makes it
        ' visible again, after creating that invoice.
        If matr.idFacturaTasasTrinity Is Nothing Then

            tbFacturasTasas.Visibility = Visibility.Hidden
        End If
    End Sub
    Public ReadOnly Property Titulo() As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Matricula"
        End Get
    End Property

    ''' <summary>
    ''' Key property of matriculas; ObtieneDataContext converts the incoming index value with CInt
    ''' and matches it against idmatricula.
    ''' </summary>
    Public ReadOnly Property CampoIndice() As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idmatricula"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase() As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "matriculas"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Replaces bd with a fresh context on the first database in the connection data. Entities
    ''' loaded earlier through the old context stay attached to it.
    ''' </summary>
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' Permissions are read under the key AP.ALUMNOS for the session user. This needs both bd and
    ''' apCL to be set already.
    ''' </summary>
    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Enforces two rules on the drop date. Once a drop date is stored, it cannot be changed to
    ''' another value. A new drop date must equal today's date as given by Comun.AhoraMysql(bd).
    ''' Clearing the field (e.Value Nothing) passes both rules.
    ''' </summary>
    Private Sub ucMatricula_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim p As tsWPF.PropiedadesTS = sender.parent.propiedadests
        If p IsNot Nothing Then
            Dim m = CType(apCL.DataContext, matriculas)
            Select Case p.NombreCampo.ToLower
                Case "fechabaja"
                    apCL.ErroresValidacion.EliminaError("fechabaja")

                    ' And and AndAlso share precedence and group left to right, so the DateTime
                    ' cast runs only after both null tests have succeeded.
                    If m.FechaBaja IsNot Nothing And e.Value IsNot Nothing AndAlso m.FechaBaja <> CType(e.Value, DateTime) Then
                        e.IsValid = False
                        ev = New tsWPF.ErrorValidacion("fechabaja", sender, "No se puede modificar la fecha de baja.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                    ElseIf m.FechaBaja Is Nothing And e.Value IsNot Nothing AndAlso Comun.AhoraMysql(bd).Date <> CType(e.Value, DateTime).Date Then
                        e.IsValid = False
                        ev = New tsWPF.ErrorValidacion("fechabaja", sender, "Si se pone fecha de baja tiene que ser la del día.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                    End If
            End Select
        Else

        End If

    End Sub

    ''' <summary>
    ''' The tab title is the enrolment id followed by the student's uppercase full name. A new
    ''' record shows the unsaved default id.
    ''' </summary>
    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim m = CType(apCL.DataContext, matriculas)
        Return m.idmatricula.ToString & " " & m.alumnos.NombreCompletoMayusculas
    End Function
    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
        ' Drop causes exclude entries whose ValorNumerico1 is 1. All four exam result combos below
        ' share one list instance.
        cbCausaBaja.ItemsSource = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "CAUBAJ" And Not e.ValorNumerico1 = 1).ToList
        cbSexo.ItemsSource = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "SEXO").ToList
        cbLugar.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "PARADAS").OrderBy(Function(X) X.Descripcion).ToList
        Dim lsRestri = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "RESTRI").ToList
        cbResultadoWriting.ItemsSource = lsRestri
        cbResultadoReading.ItemsSource = lsRestri
        cbResultadoSpeaking.ItemsSource = lsRestri
        cbResultadoListening.ItemsSource = lsRestri
        cbNivel.ItemsSource = bd.nivelestrinity.OrderBy(Function(n) n.Descripcion).ToList
        Dim matr = CType(apCL.DataContext, matriculas)
        Dim al = matr.alumnos

        ' Students with an academic centre whose description contains neither substring see that
        ' centre's schools. Otherwise, including students with no centre, the list falls back to
        ' the centre named "LOS PALACIOS", and First throws if that centre is missing.
        If al.idCentroAcademico IsNot Nothing AndAlso Not al.centrosacademicos.Descripcion.ToLower.Contains("nana") AndAlso Not al.centrosacademicos.Descripcion.ToLower.Contains("isidro") Then
            cbCentroEstudios.ItemsSource = bd.centrosescolares.Where(Function(c) c.idCentroAcademico = al.idCentroAcademico Or False).OrderBy(Function(x) x.Nombre).ToList
        Else
            Dim idcenPalac = bd.centrosacademicos.First(Function(x) x.Descripcion = "LOS PALACIOS").idCentroAcademico
            cbCentroEstudios.ItemsSource = bd.centrosescolares.Where(Function(c) c.idCentroAcademico = idcenPalac).OrderBy(Function(x) x.Nombre).ToList
        End If
        Dim AnnoMesActual = Now.Year * 100 + Now.Month
        ' Because Or binds looser than AndAlso, this keeps the session already on the record plus
        ' active sessions whose year*100+month is not before the current one. A session in month 5
        ' of this year passes while the current month is 5 or earlier. Keeping the record's own
        ' session lets a past choice still display. The loop below rechecks the same rule with
        ' Date.Today and builds display items, newest first.
        Dim lsConv = bd.convocatoriastrinity.Where(Function(c) c.idConvocatoria = matr.idConvocatoriaTrinity Or c.FechaBaja Is Nothing AndAlso (c.Anno * 100 + c.Mes) >= AnnoMesActual).OrderByDescending(Function(c) c.Anno).ThenByDescending(Function(c) c.Mes).ToList()
        Dim lsmuestra = New List(Of Convocatoria)
        For Each c In lsConv
            If matr.idConvocatoriaTrinity = c.idConvocatoria OrElse (c.Anno * 100 + c.Mes) >= (Date.Today.Year * 100 + Date.Today.Month) Then
                Dim cMuest = New Convocatoria
                cMuest.idConvocatoria = c.idConvocatoria
                cMuest.Descripcion = c.centrosacademicos.Descripcion & " " & c.Anno.ToString & " " & tsl5.Utilidades.MesCastellano(c.Mes)
                lsmuestra.Add(cMuest)
            End If
        Next
        cbConvocatoria.ItemsSource = lsmuestra
        ' Offers templates from the three groups that ImprimirPlantilla handles and preselects the
        ' first when any exist. Action id 1 is the one EjecutarAccion handles.
        Dim idsPlantillas As String() = New String() {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS", "GRUPLA.MATRICULAS"}
        Dim lsPlantillas = Comun.ObtienePlantillas(bd, idsPlantillas, False)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lsPlantillas
        If lsPlantillas.Count > 0 Then
            apCL.ContenedorCL.bePlantilla.EditValue = lsPlantillas.First.idPlantilla
        End If

        Dim ls = New List(Of tsWPF.Accion)
        ls.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERAR FACTURA DEL ALUMNO Y MATRICULA"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = ls
        apCL.ContenedorCL.beAcciones.EditValue = ls.First.idAccion


    End Sub

    ''' <summary>
    ''' A Nothing index starts a new enrolment for idAlumno and lists the current courses. Otherwise
    ''' the enrolment is loaded by id, and First throws if it is absent. If the record already has
    ''' invoices or class rows, the course list is limited to the same academic year as its current
    ''' course; otherwise it lists the current courses.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim idMatricula As Integer
        Dim mt As New bdGarlaVan.matriculas
        If ValorCampoIndice Is Nothing Then
            mt.alumnos = bd.alumnos.First(Function(x) x.idAlumno = idAlumno)
            mt.idAlumno = idAlumno
            cbCurso.ItemsSource = Comun.ObtieneCursosActuales(bd)
        Else
            idMatricula = CInt(ValorCampoIndice)
            mt = (From m In bd.matriculas Where m.idmatricula = idMatricula).First
            If mt.idCurso Is Nothing Then
                cbCurso.ItemsSource = Comun.ObtieneCursosActuales(bd)
            Else
                If mt.facturas.Count > 0 Or mt.idFacturaMatricula IsNot Nothing Or mt.alumnosclases.Count > 0 Then
                    cbCurso.ItemsSource = (From x In bd.cursos Where x.CursoAcademico = mt.cursos.CursoAcademico).ToList
                Else
                    cbCurso.ItemsSource = Comun.ObtieneCursosActuales(bd)
                End If
            End If
        End If
        ' Lists active school books plus the book already on the record, so a retired book still
        ' displays.
        cbLibro.ItemsSource = (From x In bd.libros Where (x.enumeraciones.Codigo = "TIPLIB.ESCOLAR" And x.FechaBaja Is Nothing) Or x.idLibro = mt.idLibroEscolar)
        CType(gbDatosIdentificativos, FrameworkElement).DataContext = mt.alumnos
        CType(lgFoto, FrameworkElement).DataContext = mt.alumnos
        CType(gcfacturas, tsWPF.tsGridControl).ItemsSource = mt.facturas
        Return mt
    End Function
    ''' <summary>
    ''' The invoice id comes from the hyperlink's Tag through late binding. The invoice screen opens
    ''' in the document group of the hosting dxwInicio window, and the cast fails under any other
    ''' window type.
    ''' </summary>
    Private Sub hlFacturaMatricula_Click(sender As Object, e As RoutedEventArgs)
        Dim h = CType(sender, Hyperlink)
        Dim idFactura As Integer = sender.tag
        Dim ucTemp As New ucFactura
        Dim w = CType(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idFactura, True)
    End Sub

    ''' <summary>
    ''' The written flag enables the writing and reading results, the oral flag enables speaking and
    ''' listening, and either flag enables session, level, reference and price. With both flags off,
    ''' every Trinity field, grade and price is set to Nothing, so none survives into the save.
    ''' </summary>
    Private Sub HabilitaCamposTrinity()
        Dim matr = CType(apCL.DataContext, matriculas)
        cbConvocatoria.IsEnabled = matr.RealizaExamenOral Or matr.RealizaExamenEscrito
        cbResultadoWriting.IsEnabled = matr.RealizaExamenEscrito
        cbResultadoReading.IsEnabled = matr.RealizaExamenEscrito
        cbResultadoSpeaking.IsEnabled = matr.RealizaExamenOral
        cbResultadoListening.IsEnabled = matr.RealizaExamenOral
        cbNivel.IsEnabled = matr.RealizaExamenOral Or matr.RealizaExamenEscrito
        teReferenciaTrinity.IsEnabled = matr.RealizaExamenOral Or matr.RealizaExamenEscrito
        tePrecioTrinity.IsEnabled = matr.RealizaExamenOral Or matr.RealizaExamenEscrito
        If Not (matr.RealizaExamenOral Or matr.RealizaExamenEscrito) Then
            matr.idConvocatoriaTrinity = Nothing
            matr.idNivelTrinity = Nothing
            matr.idNotaWritingAndReading = Nothing
            matr.idNotaListeningAndSpeaking = Nothing
            matr.idNotaListening = Nothing
            matr.idNotaSpeaking = Nothing
            matr.idNotaWriting = Nothing
            matr.idNotaReading = Nothing
            matr.PrecioTrinity = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The grid is identified by its lowercase Name. A cell in the id or number column of the
    ''' invoices grid opens that invoice on its own screen.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim gc As String = CType(Celda.View.DataControl, FrameworkElement).Name.ToLower
        Select Case gc
            Case "gcfacturas"
                Dim cn As String = Celda.Column.FieldName.ToLower
                Select Case cn
                    Case "idfactura", "numerofactura"
                        Dim f = CType(Celda.RowData.Row, facturas)
                        Dim ucTemp As New ucFactura
                        Dim w = CType(Window.GetWindow(Me), dxwInicio)
                        Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Works through a second context, bdtemp, so its SaveChanges calls commit separately from bd.
    ''' The steps run in order: update the student's current school data, offer a place in a copied
    ''' class, then the enrolment fee invoice, the monthly invoices and the Trinity fee invoice.
    ''' Each of the middle invoice steps has its own Try, so a failure shows its message and the
    ''' next step still runs.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Try
            Dim bdtemp = bdGarlaVan.Utilidades.NuevaConexion(apCL.dcn.BasesDatos(0), False, False)
            Dim idMatr = CType(apCL.DataContext, matriculas).idmatricula
            Dim matri = bdtemp.matriculas.First(Function(x) x.idmatricula = idMatr)
            ' The latest enrolment is the one whose course has the greatest FechaFin. Only when
            ' the saved record is that one are the student's current school, class letter and
            ' school year overwritten, so saving an older enrolment leaves them alone.
            Dim ult = bdtemp.matriculas.Where(Function(x) x.idAlumno = matri.idAlumno Or False).OrderByDescending(Function(m) m.cursos.FechaFin).First
            If ult.idmatricula = matri.idmatricula Then
                matri.alumnos.idCentroEstudiosActual = matri.idCentroEstudios
                matri.alumnos.LetraCursoActual = matri.LetraCursoEscolar
                matri.alumnos.CursoActual = matri.CursoEscolar
                bdtemp.SaveChanges()
            End If
            'Curso académico actual
            Dim cl As String
            ' The academic year turns over in July. In month 3 of year Y, the current year is
            ' "(Y-1)-Y" and the previous one "(Y-2)-(Y-1)". In month 9 they are "Y-(Y+1)" and
            ' "(Y-1)-Y".
            Dim annoactual = Now.Year
            If Now.Month < 7 Then
                cl = (annoactual - 1).ToString & "-" & annoactual.ToString
            Else
                cl = annoactual.ToString & "-" & (annoactual + 1).ToString
            End If
            Dim clantcurso As String
            If Now.Month < 7 Then 'el curso anterior es (annoactual - 2) - (annoactual - 1)
                clantcurso = (annoactual - 2).ToString & "-" & (annoactual - 1).ToString
            Else ' El curso anterior es (annoactual - 1) - annoactual
                clantcurso = (annoactual - 1).ToString & "-" & annoactual.ToString
            End If
            ' This applies only to a current-year enrolment with no active non-reinforcement
            ' class. It takes the student's active previous-year enrolment with the highest id and
            ' that enrolment's active class. If a current class names that class in
            ' idClaseCursoAnterior, it offers to enrol the student there.
            If matri.cursos.CursoAcademico = cl Then 'Estamos en el curso actual

                If Not matri.alumnosclases.Any(Function(x) x.FechaBaja Is Nothing And Not x.ComoRefuerzo) Then
                    'El alumno no está en clases del curso actual
                    If bdtemp.matriculas.Any(Function(x) x.cursos.CursoAcademico = clantcurso And x.idAlumno = matri.idAlumno And x.FechaBaja Is Nothing) Then
                        'Tiene una matrícula del curso anterior
                        Dim matanterior = bdtemp.matriculas.Where(Function(x) x.cursos.CursoAcademico = clantcurso And x.idAlumno = matri.idAlumno And x.FechaBaja Is Nothing).OrderByDescending(Function(x) x.idmatricula).First
                        If bdtemp.alumnosclases.Any(Function(x) x.FechaBaja Is Nothing And Not x.ComoRefuerzo And x.idMatricula = matanterior.idmatricula) Then
                            Dim claseant = bdtemp.alumnosclases.First(Function(x) x.FechaBaja Is Nothing And Not x.ComoRefuerzo And x.idMatricula = matanterior.idmatricula).clases
                            If bdtemp.clases.Any(Function(x) x.idClaseCursoAnterior = claseant.idClase) Then 'Hay una clase del curso actual copiada de la clase del curso anterior
                                Dim claseCopiada = bdtemp.clases.First(Function(x) x.idClaseCursoAnterior = claseant.idClase)
                                If DevExpress.Xpf.Core.DXMessageBox.Show("El alumno matriculado pertenecía a una clase que ha sido copiada del curso anterior. ¿Desea incluirlo en esta clase copiada?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                                    Dim nac As New alumnosclases
                                    nac.idAlumno = matri.idAlumno
                                    nac.FechaInscripcion = Now
                                    nac.idMatricula = matri.idmatricula
                                    claseCopiada.alumnosclases.Add(nac)
                                    bdtemp.SaveChanges()
                                    ' After the new class row is saved through bdtemp, the bound
                                    ' record is replaced with the same enrolment fetched through
                                    ' bd.
                                    apCL.DataContext = bd.matriculas.First(Function(x) x.idmatricula = matri.idmatricula)
                                End If
                            End If
                        End If

                    End If
                End If
            End If
            Try
                ' The enrolment fee invoice is created only when the course fee is non-zero, no
                ' special fee of exactly 0 is set, no fee invoice is linked, and bd holds no paid
                ' invoice for this enrolment. The first SaveChanges gives f its stored idFactura,
                ' which the second save then links to the enrolment.
                Dim curs = bdtemp.cursos.First(Function(c) c.idCurso = matri.idCurso Or False)
                If Not curs.ImporteMatricula = 0 Then
                    If Not (matri.ImporteMatriculaEspecial IsNot Nothing AndAlso matri.ImporteMatriculaEspecial = 0) Then
                        If matri.idFacturaMatricula Is Nothing And Not bd.facturas.Any(Function(x) x.idMatricula = matri.idmatricula And x.FechaPago.HasValue) Then
                            Dim f = Comun.GenerarFacturaMatricula(bdtemp, matri)
                            bdtemp.facturas.AddObject(f)
                            bdtemp.SaveChanges()
                            matri.idFacturaMatricula = f.idFactura
                            bdtemp.SaveChanges()
                            Dim ucTemp As New ucFactura
                            Dim w = CType(Window.GetWindow(Me), dxwInicio)
                            Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                            ' Each invoice step that opens an invoice screen sets Refrescar to
                            ' False on the host.
                            apCL.Refrescar = False
                        End If
                    End If
                End If
            Catch ex As Exception
                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

            Try
                Dim cursp = bdtemp.cursos.First(Function(x) x.idCurso = matri.idCurso)
                If cursp.enumeraciones.Codigo = "FORCOB.MENSUALSCA" Then
                    Dim fac As Date = Comun.AhoraMysql(bdtemp)
                    ' For FORCOB.MENSUALSCA courses the invoice covers September of the start year
                    ' to June of the end year. annoMesActual is startYear*100+9 and is the Mes
                    ' code stored and checked. annomesInicial, endYear*100+6, is used only in the
                    ' prompt text.
                    Dim annomesInicial As Integer = CDate(cursp.FechaFin).Year * 100 + 6
                    Dim annoMesActual As Integer = CDate(cursp.FechaInicio).Year * 100 + 9
                    ' Offered only when the current time is within the course dates, the special
                    ' price is not zero, and this student has no invoice with that September code.
                    ' The check is per student, not per enrolment.
                    If (matri.PrecioCursoEspecial Is Nothing OrElse CDbl(matri.PrecioCursoEspecial) > 0) AndAlso fac >= matri.cursos.FechaInicio AndAlso fac <= matri.cursos.FechaFin Then
                        If (matri.PrecioCursoEspecial Is Nothing OrElse CDbl(matri.PrecioCursoEspecial) > 0) AndAlso Not bdtemp.facturas.Any(Function(x) x.idAlumno = matri.idAlumno And x.Mes = annoMesActual) Then

                            Dim impPendiente As Double = cursp.Precio
                            If matri.PrecioCursoEspecial IsNot Nothing Then impPendiente = CDbl(matri.PrecioCursoEspecial)
                            Dim v As New dxwGenerarFacturaMensual
                            v.tbPregunta.Text = "¿Desea generar la factura del mes de septiembre " & Fix(annoMesActual / 100).ToString & " - Junio " & Fix(annomesInicial / 100).ToString & " por el importe abajo indicado?"

                            ' The proposed amount is the full price in September and half
                            ' otherwise: Precio 300 saved in October proposes 150. The user can
                            ' edit it; a value of 0 or less throws, and the Catch below shows the
                            ' message.
                            If fac.Month = 9 Then
                                v.teImporte.EditValue = impPendiente
                            Else
                                v.teImporte.EditValue = impPendiente / 2
                            End If
                            If v.ShowDialog Then
                                If v.teImporte.EditValue <= 0 Then
                                    Throw New Exception("El importe tiene que ser mayor que 0")
                                End If
                                Dim f = Comun.GenerarFacturaMensual(bdtemp, matri, annoMesActual, CDbl(v.teImporte.EditValue))
                                bdtemp.AddTofacturas(f)
                                bdtemp.SaveChanges()
                                Dim ucTemp As New ucFactura
                                Dim w = CType(Window.GetWindow(Me), dxwInicio)
                                Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                                apCL.Refrescar = False
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Try

                Dim fac As Date = Comun.AhoraMysql(bdtemp)
                Dim annoMesActual As Integer = 0
                annoMesActual = fac.Year * 100 + fac.Month
                Dim mes = tsl5.Utilidades.MesCastellano(fac.Month)


                Dim cur = bdtemp.cursos.First(Function(x) x.idCurso = matri.idCurso)
                ' This is the general monthly invoice for the current month's code, for MENSUAL
                ' and MENSUALSCA courses. It skips September on MENSUALSCA, which the block above
                ' covers. A MENSUALSCA enrolment saved in October can therefore be offered both
                ' the September-code invoice above and an October-code one here.
                If Not (fac.Month = 9 AndAlso cur.enumeraciones.Codigo = "FORCOB.MENSUALSCA") Then
                    If (matri.PrecioCursoEspecial Is Nothing OrElse CDbl(matri.PrecioCursoEspecial) > 0) AndAlso fac >= matri.cursos.FechaInicio AndAlso fac <= matri.cursos.FechaFin AndAlso (cur.enumeraciones.Codigo = "FORCOB.MENSUALSCA" Or cur.enumeraciones.Codigo = "FORCOB.MENSUAL") Then
                        If (matri.PrecioCursoEspecial Is Nothing OrElse CDbl(matri.PrecioCursoEspecial) > 0) AndAlso Not bdtemp.facturas.Any(Function(x) x.idAlumno = matri.idAlumno And x.Mes = annoMesActual) Then

                            Dim impPendiente As Double = cur.Precio
                            ' A special price replaces the course price as the proposed amount.
                            If matri.PrecioCursoEspecial IsNot Nothing Then impPendiente = matri.PrecioCursoEspecial


                            Dim v As New dxwGenerarFacturaMensual
                            v.tbPregunta.Text = "¿Desea generar la factura del mes de " & mes & " de " & fac.Year.ToString & " por el importe abajo indicado?"
                            v.teImporte.EditValue = impPendiente
                            If v.ShowDialog Then
                                If v.teImporte.EditValue <= 0 Then
                                    Throw New Exception("El importe tiene que ser mayor que 0")
                                End If
                                Dim f = Comun.GenerarFacturaMensual(bdtemp, matri, annoMesActual, CDbl(v.teImporte.EditValue))
                                bdtemp.AddTofacturas(f)
                                bdtemp.SaveChanges()
                                Dim ucTemp As New ucFactura
                                Dim w = CType(Window.GetWindow(Me), dxwInicio)
                                Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                                apCL.Refrescar = False
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            ' The Trinity fee invoice is offered only when the price is positive, the course does
            ' not include the exam, no fee invoice is linked yet, and an exam flag is set. This
            ' step has no Try of its own, so its errors reach the outer Catch, which rethrows
            ' them.
            If (matri.PrecioTrinity IsNot Nothing AndAlso CDbl(matri.PrecioTrinity) > 0) AndAlso Not matri.cursos.IncluyeExamenTrinity AndAlso
            matri.idFacturaTasasTrinity Is Nothing AndAlso (matri.RealizaExamenOral Or matri.RealizaExamenEscrito) Then
                If DevExpress.Xpf.Core.DXMessageBox.Show("Desea generar la factura de las tasas de Trinity", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    Dim f = Comun.GenerarFacturaTasasTrinity(bdtemp, matri)
                    bdtemp.facturas.AddObject(f)
                    bdtemp.SaveChanges()
                    ' Links the saved invoice, shows the fee invoice link that EstadoCambiado
                    ' hides, and saves the link.
                    matri.idFacturaTasasTrinity = f.idFactura
                    tbFacturasTasas.Visibility = Visibility.Visible
                    bdtemp.SaveChanges()
                    Dim ucTemp As New ucFactura
                    Dim w = CType(Window.GetWindow(Me), dxwInicio)
                    Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                    apCL.Refrescar = False
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Action 1 opens the invoice screen with no invoice id and the current enrolment's id preset
    ''' in idMatricula.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Dim matr = CType(apCL.DataContext, bdGarlaVan.matriculas)
        Select Case idAccion
            Case 1
                Dim ucTemp As New ucFactura
                ucTemp.idMatricula = matr.idmatricula
                Dim w = CType(Window.GetWindow(Me), dxwInicio)
                Comun.AbrirUcCL(ucTemp, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
        End Select
    End Sub
End Class
