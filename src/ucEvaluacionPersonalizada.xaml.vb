' A WPF editing control for one personalised evaluation record: its class, the concepts being
' evaluated and each student's marks, shown in two grids. It plugs into an ApCabLin object, which
' sets apCL, has ObtieneContexto create the shared context and takes the current record from
' ObtieneDataContext through its DataContext. The field bd is only set in ObtieneContexto, so
' every member that queries or saves needs that call to have run first. Before a save, marks are
' checked against each concept's number of tests. After a save, the per-concept rows are rebuilt
' from the grid's PruebasAcertadas1 to PruebasAcertadas20 columns. Selected students can also be
' printed, emailed or messaged.
Option Strict On
Option Explicit On

Imports System.Data.Objects.DataClasses
Imports System.Windows
Imports System.Windows.Controls
Imports bdGarlaVan
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports tsl5
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core.Serialization

Partial Public Class ucEvaluacionPersonalizada
    Implements IApCabLin
    ''' <summary>
    ''' Entity context shared by every query, delete and SaveChanges in this control; it stays
    ''' Nothing until ObtieneContexto runs.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities


#Region "Miembros de IApCabLin"
    ''' <summary>
    ''' Set by EstableceApCabLin; its DataContext holds the evaluacionespersonalizadas being edited,
    ''' and its events are handled below.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Evaluación Personalizada"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idEvaluacion"

        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "evaluacionespersonalizadas"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub


    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        ' Only the first database of the connection is used, and the same context is kept in bd
        ' for the other members.
        Me.bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return Me.bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        ' Permissions for this screen are looked up under the key "AP.EVALUACIONES" for the
        ' current user.
        Return Comun.ObtienePermisos(bd, "AP.EVALUACIONES", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim ra As evaluacionespersonalizadas
        ra = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
        ' Needs the class loaded and Fecha set; Fecha gets a value in ObtieneDataContext for
        ' stored records and in EstadoCambiado when adding.
        Return ra.clases.Descripcion & " " & ra.Fecha.Value.ToShortDateString()
    End Function

    ''' <summary>
    ''' Runs before saving: any mark larger than its concept's NumeroPruebas sets Cancelar and
    ''' records one error. The key is built from the student-class id and the concept index, so each
    ''' wrong cell gets its own entry.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim ra As evaluacionespersonalizadas
        Dim lcal As List(Of CalificacionPorAlumno)
        ra = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
        ' The cell being typed must reach its row before the values are read.
        tvCalificaciones.CommitEditing()
        'aquí tiene que haber una validación respecto a si no se
        'indican más de las pruebas realizadas.
        lcal = DirectCast(gcCalificaciones.ItemsSource, List(Of bdGarlaVan.CalificacionPorAlumno))
        For Each al As CalificacionPorAlumno In lcal
            For i = 0 To Math.Min(ra.conceptosaevaluar.Count, 20) - 1
                Dim d As Double?
                ' Concept i (zero-based) maps to the property PruebasAcertadas(i+1), so the first
                ' concept is read from PruebasAcertadas1. Only 20 such columns exist, so concepts
                ' past the 20th are not checked.
                d = DirectCast(al.GetType.GetProperty("PruebasAcertadas" & (i + 1).ToString).GetValue(al), Double?)
                If d IsNot Nothing Then
                    ' Empty marks are skipped. For example, with NumeroPruebas 50, a mark of 52
                    ' raises an error and a mark of 50 passes.
                    If d > ra.conceptosaevaluar.ElementAtOrDefault(i).NumeroPruebas Then
                        Dim ev As New ErrorValidacion("almacenar-pruebasincorrectas-" & al.idAlumnoClase.ToString & "-" & i.ToString, gcCalificaciones, "Pruebas acertadas incorrectas alumno: " & al.Alumno.NombreCompleto & " " & ra.conceptosaevaluar.ElementAtOrDefault(i).Concepto, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                        Cancelar = True
                        apCL.ErroresValidacion.AgregaError(ev, Nothing)
                    End If
                End If
            Next
        Next

    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado

    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The messaging and email tabs are hidden unless the user's permission for each carries
        ' Otros.
        If Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros = False Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If

        If Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros = False Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If


    End Sub

    ''' <summary>
    ''' Only the student-name column reacts. It opens that student's ucAlumno screen in the main
    ''' window's document group, so the control must sit inside a dxwInicio window or the cast
    ''' fails.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim columnName As String
        Dim idAlumno As Integer
        columnName = Celda.Column.FieldName.ToLower
        Select Case columnName
            Case "alumno.nombrecompletomayusculas"
                ' The student opened is the one in the clicked row.
                idAlumno = DirectCast(Celda.RowData.Row, bdGarlaVan.CalificacionPorAlumno).Alumno.idAlumno

                Dim uc As New ucAlumno
                Dim f As dxwInicio = DirectCast(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(uc, f.grupodoc, Nothing, apCL.dcfg, apCL.dcn, Nothing, apCL.dsc, apCL.OtrosParametros, idAlumno, True)

            Case Else

        End Select
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As tsWPF.EstadosCablin, EstadoNuevo As tsWPF.EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            ' A new record takes its date from the server clock through bd, not from the local
            ' machine.
            Case EstadosCablin.Añadiendo
                Dim ra As evaluacionespersonalizadas
                ra = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
                ra.Fecha = Comun.AhoraMysql(bd)
            Case EstadosCablin.Editando
                Dim ra As evaluacionespersonalizadas
                ra = DirectCast(apCL.DataContext, evaluacionespersonalizadas)

        End Select

    End Sub

    ''' <summary>
    ''' Prints the chosen template for the selected grid rows. With no selection it shows a message
    ''' and stops; a True result from Guardar also stops it before printing.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim lcalumnos As List(Of CalificacionPorAlumno)
        Dim idAlumcla As List(Of Integer)
        Dim pl As plantillas
        Dim codigoPlantilla As String
        Dim cl As bdGarlaVan.evaluacionespersonalizadas
        Dim lalumnosimprimir As List(Of CalificacionPorAlumno)
        lcalumnos = gcCalificaciones.ElementosSeleccionados.Cast(Of CalificacionPorAlumno).ToList
        If lcalumnos.Count = 0 Then
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione al menos un alumno")
            Exit Sub
        End If
        ' Only the ids are kept. After the save, the rows to print are found again in the record's
        ' CalificacionesPorAlumnos by these ids.
        idAlumcla = (From x As CalificacionPorAlumno In lcalumnos
                     Select x.idAlumnoClase).ToList

        If apCL.Guardar(Nothing, Nothing, False, False) = True Then
            Exit Sub
        End If
        ' OverwriteChanges makes the template query replace any cached copy with the values stored
        ' in the database.
        bd.plantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        Dim qry = From x As plantillas In bd.plantillas
                  Where x.idPlantilla = idPlantilla
        pl = qry.First
        codigoPlantilla = pl.enumeraciones.Codigo

        cl = DirectCast(apCL.DataContext, evaluacionespersonalizadas)

        lalumnosimprimir = cl.CalificacionesPorAlumnos.Where(Function(x) idAlumcla.Contains(x.idAlumnoClase)).ToList
        ' Only templates whose enumeration code is "GRUPLA.AV-CALIFICACIONESPER" print; any other
        ' code does nothing.
        Select Case codigoPlantilla
            Case "GRUPLA.AV-CALIFICACIONESPER"
                ImprimeInforme(pl, lalumnosimprimir)
        End Select
    End Sub

    ''' <summary>
    ''' Saves first and stops if Guardar returns True, then emails the selected students. With no
    ''' rows selected, the student and evaluation lists are both empty.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Dim ra As evaluacionespersonalizadas
        Dim lcalumnos As List(Of CalificacionPorAlumno)
        Dim idAlumcla As List(Of Integer)
        Dim lalumnos As List(Of alumnos)
        If apCL.Guardar(Nothing, Nothing, False, False) Then
            Exit Sub
        End If

        ra = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
        lcalumnos = gcCalificaciones.ElementosSeleccionados.Cast(Of CalificacionPorAlumno).ToList
        idAlumcla = (From x As CalificacionPorAlumno In lcalumnos
                     Select x.idAlumnoClase).ToList

        ' One evaluation id per selected student, all the same. For example, 3 selected rows give
        ' a list of three copies of ra.idEvaluacion.
        Dim lEvaluaciones As New List(Of Integer)
        For i = 1 To idAlumcla.Count
            lEvaluaciones.Add(ra.idEvaluacion)
        Next

        ' Students are loaded from alumnosclases by the selected student-class ids, so the list
        ' order follows the query, not the grid.
        lalumnos = (From a In bd.alumnosclases
                    Where idAlumcla.Contains(a.idalumnoclase)
                    Select a.alumnos).ToList


        EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, DirectCast(cbPlantilla.EditValue, Integer?), RutaDocumentoAdjunto.Text.NothingAVacio, lalumnos, apCL.dsc.idUsuario, lEvaluaciones, "EVALUACION_PERSONALIZADA", ra.idEvaluacion, True)

    End Sub

    ''' <summary>
    ''' Unlike the email button, this sends the message without saving first.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim ra As evaluacionespersonalizadas
        Dim lcalumnos As List(Of CalificacionPorAlumno)
        Dim idAlumcla As List(Of Integer)
        Dim lalumnos As List(Of alumnos)
        ra = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
        lcalumnos = gcCalificaciones.ElementosSeleccionados.Cast(Of CalificacionPorAlumno).ToList
        idAlumcla = (From x As CalificacionPorAlumno In lcalumnos
                     Select x.idAlumnoClase).ToList
        lalumnos = (From a In bd.alumnosclases
                    Where idAlumcla.Contains(a.idalumnoclase)
                    Select a.alumnos).ToList

        EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, lalumnos, "EVALUACION_PERSONALIZADA", ra.idEvaluacion, True)
    End Sub

    ''' <summary>
    ''' The email template combo gets the live query of matching templates. The print combo gets the
    ''' list from ObtienePlantillas and defaults to its first entry, so at least one such template
    ''' must exist.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
        Dim lplantillas As List(Of Plantilla)
        Dim qry = From p As plantillas In bd.plantillas
                  Where p.enumeraciones.Codigo = "GRUPLA.AV-CALIFICACIONESPER"
                  Select p
        Me.cbPlantilla.ItemsSource = qry
        lplantillas = ObtienePlantillas(bd, {"GRUPLA.AV-CALIFICACIONESPER"}, True)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lplantillas
        apCL.ContenedorCL.bePlantilla.EditValue = lplantillas.First.idPlantilla

    End Sub


    ''' <summary>
    ''' A Nothing key gives a new, unsaved record. Otherwise the record is loaded by id, which
    ''' throws if no record has that id, and an empty Fecha is filled with the local clock. Both
    ''' grids are then bound to the record's collections.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim lclases As List(Of clases)
        Dim rma As evaluacionespersonalizadas
        Dim id As Integer
        If ValorCampoIndice Is Nothing Then
            rma = New bdGarlaVan.evaluacionespersonalizadas
        Else
            id = CInt(ValorCampoIndice)
            rma = (From e As bdGarlaVan.evaluacionespersonalizadas In bd.evaluacionespersonalizadas
                       Where e.idEvaluacion = id).First()
            If rma.Fecha Is Nothing Then rma.Fecha = Now
            MuestraOcultaPruebas(rma)
        End If

        lclases = Comun.ObtieneListaClases(bd, True, rma.idClase)

        gcCalificaciones.ItemsSource = rma.CalificacionesPorAlumnos
        gcConceptos.ItemsSource = rma.conceptosaevaluar


        Return rma
    End Function

    Private Sub tvConceptos_RowUpdated(sender As Object, e As RowEventArgs)
        ' Renaming a concept or changing its count is reflected in the mark column headers.
        MuestraOcultaPruebas(DirectCast(apCL.DataContext, evaluacionespersonalizadas))

    End Sub

    ''' <summary>
    ''' The marks grid has fixed columns PruebasAcertadas1 to PruebasAcertadas20. With 3 concepts,
    ''' columns 1 to 3 are shown with those concepts' names and columns 4 to 20 are hidden; concepts
    ''' past the 20th get no column.
    ''' </summary>
    Private Sub MuestraOcultaPruebas(ra As evaluacionespersonalizadas)
        For i = 1 To 20
            If i <= ra.conceptosaevaluar.Count Then
                gcCalificaciones.Columns("PruebasAcertadas" & i.ToString).Header = ra.conceptosaevaluar.ElementAtOrDefault(i - 1).Concepto
                gcCalificaciones.Columns("PruebasAcertadas" & i.ToString).Visible = True
            Else
                gcCalificaciones.Columns("PruebasAcertadas" & i.ToString).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' After the main save, every stored per-concept mark and observation of this evaluation is
    ''' deleted and rebuilt from the grid, then written with a second SaveChanges.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar

        Dim cl As bdGarlaVan.evaluacionespersonalizadas
        Dim lcal As List(Of CalificacionPorAlumno)
        cl = DirectCast(apCL.DataContext, evaluacionespersonalizadas)

        ' Counting down keeps the remaining indexes valid as each DeleteObject shrinks the
        ' collection.
        For i = cl.calificacionesporalumnoyconcepto.Count - 1 To 0 Step -1
            bd.calificacionesporalumnoyconcepto.DeleteObject(cl.calificacionesporalumnoyconcepto(i))
        Next

        For i = cl.observacionesevaluacionespersonalizadas.Count - 1 To 0 Step -1
            bd.observacionesevaluacionespersonalizadas.DeleteObject(cl.observacionesevaluacionespersonalizadas(i))
        Next

        lcal = DirectCast(gcCalificaciones.ItemsSource, List(Of bdGarlaVan.CalificacionPorAlumno))
        For Each cal As CalificacionPorAlumno In lcal
            Dim lnc As New List(Of calificacionesporalumnoyconcepto)
            ' One row per concept and student, capped at 20 like the grid columns; empty marks are
            ' still stored as rows.
            For i = 0 To Math.Min(cl.conceptosaevaluar.Count, 20) - 1
                Dim nc As calificacionesporalumnoyconcepto
                nc = New bdGarlaVan.calificacionesporalumnoyconcepto
                nc.idAlumnoClase = cal.idAlumnoClase
                nc.idConceptoAEvaluar = cl.conceptosaevaluar(i).idConceptoAEvaluar
                nc.conceptosaevaluar = cl.conceptosaevaluar(i)

                nc.idEvaluacion = cl.idEvaluacion
                nc.PruebasCorrectas = DirectCast(cal.GetType.GetProperty("PruebasAcertadas" & (i + 1).ToString).GetValue(cal), Double?)
                bd.calificacionesporalumnoyconcepto.AddObject(nc)
                lnc.Add(nc)

            Next
            ' Compares the text with "" and then with False, so an observation row is only created
            ' when the text is not empty.
            If cal.Observaciones.NothingAVacio = "" = False Then
                Dim ro As New observacionesevaluacionespersonalizadas
                ro.idAlumnoClase = cal.idAlumnoClase
                ro.idEvaluacion = cl.idEvaluacion
                ro.Observaciones = cal.Observaciones
                bd.observacionesevaluacionespersonalizadas.AddObject(ro)
            End If

            ' The student's marks are the rows built above for this evaluation. They are set
            ' before the SaveChanges below.
            cal.Calificaciones = lnc
        Next

        ' The deletions and the new rows go to the database together in this one call.
        bd.SaveChanges()


    End Sub

    Private Sub tvConceptos_InitNewRow(sender As Object, e As InitNewRowEventArgs)
        ' A newly added concept starts with 50 tests.
        gcConceptos.SetCellValue(e.RowHandle, "NumeroPruebas", 50)

    End Sub

    Private Sub gcConceptos_DespuesEliminar(gc As tsGridControl) Handles gcConceptos.DespuesEliminar
        ' After a concept is removed, the mark columns are re-labelled and hidden to match the
        ' remaining concepts.
        MuestraOcultaPruebas(DirectCast(apCL.DataContext, evaluacionespersonalizadas))
    End Sub

    ''' <summary>
    ''' Before a concept is deleted, each student's marks are shifted one column left from the
    ''' deleted position. Concepts are matched by their Concepto text. pruebaBorrada is i+1 plus the
    ''' matches seen so far, so a copy happens once a match has passed. The upper bound stops reads
    ''' past the last concept. Example: concepts A,B,C and B is deleted; at i=1 pruebaBorrada
    ''' becomes 3, so PruebasAcertadas3 is copied into PruebasAcertadas2. At i=2 it becomes 4, which
    ''' exceeds 3, so nothing more is copied.
    ''' </summary>
    Private Sub gcConceptos_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcConceptos.AntesEliminar
        Dim cl As evaluacionespersonalizadas
        Dim cae As conceptosaevaluar
        Dim lcal As List(Of CalificacionPorAlumno)
        cl = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
        cae = DirectCast(gcConceptos.CurrentItem, conceptosaevaluar)
        lcal = DirectCast(gcCalificaciones.ItemsSource, List(Of bdGarlaVan.CalificacionPorAlumno))
        Dim pruebaBorrada As Integer = 0
        For i = 0 To cl.conceptosaevaluar.Count - 1
            If cl.conceptosaevaluar.ElementAtOrDefault(i).Concepto = cae.Concepto Then
                pruebaBorrada = pruebaBorrada + 1
            End If
            pruebaBorrada = pruebaBorrada + 1

            If pruebaBorrada > i + 1 And pruebaBorrada <= cl.conceptosaevaluar.Count Then
                For ii = 0 To lcal.Count - 1
                    Dim v As Double?
                    v = DirectCast(lcal(ii).GetType.GetProperty("PruebasAcertadas" & (i + 2).ToString).GetValue(lcal(ii)), Double?)
                    lcal(ii).GetType.GetProperty("PruebasAcertadas" & (i + 1).ToString).SetValue(lcal(ii), v)
                Next
            End If
        Next
        ' Rebinding and refreshing makes the grid show the shifted values.
        gcCalificaciones.ItemsSource = lcal
        gcCalificaciones.RefreshData()
    End Sub

    ''' <summary>
    ''' On confirming a new class, the record takes that class and its teacher, and any existing
    ''' marks and observations are marked for deletion; they only leave the database on the next
    ''' SaveChanges.
    ''' </summary>
    Private Sub ebClase_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim cl As evaluacionespersonalizadas
        cl = DirectCast(apCL.DataContext, evaluacionespersonalizadas)
        Dim dxw As New dxwSeleccionarClase(bd)
        If dxw.ShowDialog Then
            cl.clases = dxw.cl
            cl.idClase = cl.clases.idClase
            ebClase.EditValue = dxw.cl.DescripcionDetalladaCurso
            Dim lac As List(Of alumnosclases)

            If cl.calificacionesporalumnoyconcepto.Count > 0 Then
                'Si vamos a cambiar la clase, se deberán cambiar hay que borrar todas las marcas.
                'ya que no tendría ningún sentido que se hubiera valorado a un alumno que ya no
                'asiste a la clase.
                For i = cl.calificacionesporalumnoyconcepto.Count - 1 To 0 Step -1
                    bd.calificacionesporalumnoyconcepto.DeleteObject(cl.calificacionesporalumnoyconcepto(i))
                Next
                For i = cl.observacionesevaluacionespersonalizadas.Count - 1 To 0 Step -1
                    bd.observacionesevaluacionespersonalizadas.DeleteObject(cl.observacionesevaluacionespersonalizadas(i))
                Next

            End If

            'Cargaremos la lista de los alumnos.
            lac = (From ac As alumnosclases In bd.alumnosclases
                   Where ac.idClase = cl.idClase And ac.FechaBaja Is Nothing).ToList


            teCentroAcademico.EditValue = cl.clases.centrosacademicos.Descripcion
            teCurso.EditValue = cl.clases.cursos.Descripcion
            cl.idProfesor = cl.clases.idProfesor

            teProfesor.EditValue = cl.clases.profesores.Nombre & " " & cl.clases.profesores.Apellidos

            ' The marks grid is rebound so it reads CalificacionesPorAlumnos again after the class
            ' change.
            gcCalificaciones.ItemsSource = cl.CalificacionesPorAlumnos

        End If

    End Sub

#End Region


End Class
