' A WPF control that edits one record of the "unidades" table inside an ApCabLin header/line host,
' which reaches it through IApCabLin. The host must call ObtieneContexto first, because the
' context it creates is kept in bd and queried by the later data methods. ObtieneDataContext loads
' the unit or creates one tied to the book or Trinity level given at construction, then binds the
' objectives grid to it. EstableceOrigenDatosAuxiliares loads print templates and fills the
' student grid. Printing saves pending edits, pairs each selected student with the current unit
' and sends them to the report.
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.ComponentModel
Imports bdGarlaVan
Imports tsWPF
Imports tsl5.Datos
Imports tsl5
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.LayoutControl

Public Class ucUnidad
    Implements IApCabLin

    ''' <summary>
    ''' Nothing until ObtieneContexto runs; every query in this control goes through it.
    ''' </summary>
    Private bd As calnoriaEntities
    ''' <summary>
    ''' WithEvents lets the Handles clauses receive the host's events once EstableceApCabLin assigns
    ''' it.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Set only in the constructor: when _idLibro has a value the unit belongs to that book,
    ''' otherwise to _idNivelTrinity.
    ''' </summary>
    Private Property _idLibro As Integer?
    Private Property _idNivelTrinity As Integer?

    ''' <summary>
    ''' Both handled states currently do nothing.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(ByVal EstadoAnterior As EstadosCablin, ByVal EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.EnModificacion

            Case EstadosCablin.EnEspera
        End Select
    End Sub

#Region " IApCabLin "

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Unidades"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idUnidad"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "unidades"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Uses only the first database in the connection data, and keeps the returned context in bd.
    ''' </summary>
    Public Function ObtieneContexto(ByVal dcn As DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.PEDAGOGIA", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Joins the unit's LibroONivel and Descripcion with " Ud.: " between them.
    ''' </summary>
    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim ud As unidades = apCL.DataContext

        Return ud.LibroONivel + " Ud.: " + ud.Descripcion
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Only templates under this one code are offered; when any exist the first is preselected.
        Dim plantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-UNIDADES"}, False) 'AV

        DirectCast(apCL.ContenedorCL.cbPlantillaAImprimir, LookUpEditSettingsBase).ItemsSource = plantillas
        If plantillas.Count > 0 Then apCL.ContenedorCL.bePlantilla.EditValue = plantillas.First.idPlantilla

        EstableceAlumnos()
    End Sub

    Private Sub EstableceAlumnos()
        Try
            Dim asx As IOrderedQueryable(Of alumnos)

            ' The Else branch covers any other filter value and keeps only students with an active
            ' class taught by the current teacher.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    ' FechaBaja = Nothing keeps only students who have not been withdrawn.
                    asx = From a In bd.alumnos
                          Where a.FechaBaja = Nothing
                          Order By a.Apellidos,
                                   a.Nombre

                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                    'Filtramos por Centro académico y aquellos alumnos en los que el profesor actual imparta clases
                    asx = From a In bd.alumnos
                          Where (Comun.idCentros.Contains(a.idCentroAcademico) Or
                                 a.alumnosclases.Any(Function(x) x.clases.idProfesor = Comun.idProfesor And x.FechaBaja = Nothing)) And
                                a.FechaBaja = Nothing
                          Order By a.Apellidos,
                                   a.Nombre
                Case Else
                    asx = From a In bd.alumnos
                          Where a.alumnosclases.Any(Function(x) x.clases.idProfesor = Comun.idProfesor And x.FechaBaja = Nothing) And
                                a.FechaBaja = Nothing
                          Order By a.Apellidos,
                                   a.Nombre
            End Select

            ' The related paths are eager-loaded, and ToList runs the query, so the filters below
            ' run in memory on ClaseActual and MatriculaActual.
            Dim asz = asx.Include("alumnosclases.clases.cursos").
                          Include("centrosescolares").
                          Include("centrosacademicos").
                          Include("facturas").
                          Include("alumnosclases.clases.nivelestrinity").
                          Include("matriculas").ToList

            Dim ahora = Now.Date
            ' For example, if today is day 10 of a month, a student stays only if the current
            ' enrolment's course ends after day 10 of the next month.
            Dim asy = ahora.Date.AddMonths(1)

            asz = asz.Where(Function(x) x.MatriculaActual IsNot Nothing AndAlso x.MatriculaActual.cursos.FechaFin > asy).ToList()

            ' With the box unchecked the list narrows to students whose current class matches this
            ' unit's book or level.
            If Not cbIncluirTodos.IsChecked Then
                If _idLibro IsNot Nothing Then
                    ' A student matches when the book is any of the class's three reading books or
                    ' its textbook; empty ids and students without a current class do not match.
                    asz = asz.Where(Function(x) If(x.ClaseActual IsNot Nothing,
                                                   If(x.ClaseActual.idLibroLectura1 IsNot Nothing, x.ClaseActual.idLibroLectura1 = _idLibro, False) OrElse
                                                   If(x.ClaseActual.idLibroLectura2 IsNot Nothing, x.ClaseActual.idLibroLectura2 = _idLibro, False) OrElse
                                                   If(x.ClaseActual.idLibroLectura3 IsNot Nothing, x.ClaseActual.idLibroLectura3 = _idLibro, False) OrElse
                                                   If(x.ClaseActual.idLibroTexto IsNot Nothing, x.ClaseActual.idLibroTexto = _idLibro, False),
                                                   False)).ToList()

                Else
                    ' Used when the control was opened for a Trinity level rather than a book.
                    asz = asz.Where(Function(x) If(x.ClaseActual IsNot Nothing AndAlso x.ClaseActual.idNivelTrinity IsNot Nothing, x.ClaseActual.idNivelTrinity = _idNivelTrinity, False)).ToList()

                End If

            End If

            gcAlumnos.ItemsSource = asz

        Catch ex As Exception
            ' On failure the message is shown and the grid keeps its previous source.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' A Nothing key means a new unit is being created; otherwise the existing unit is loaded by
    ''' its idUnidad.
    ''' </summary>
    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim ud As unidades
        Dim idUd As Integer
        Dim [lib] As libros

        If ValorCampoIndice Is Nothing Then 'Estamos creando una nueva
            ud = New unidades

            If _idLibro IsNot Nothing Then
                ' First throws if the id is not in the database, and the Catch-less caller gets
                ' that exception.
                [lib] = bd.libros.First(Function(x) x.idLibro = _idLibro)
                ud.libros = [lib]
                ud.idLibro = [lib].idLibro

            Else
                Dim nivTr = bd.nivelestrinity.First(Function(x) x.idNivel = _idNivelTrinity)

                ud.nivelestrinity = nivTr
                ud.idNivelTrinity = nivTr.idNivel

            End If

            ' Orden puts the new unit last; for example, with 4 units stored for the book it gets
            ' 5. Only saved rows are counted.
            If _idLibro IsNot Nothing Then
                ud.Orden = bd.unidades.Count(Function(x) x.idLibro = ud.idLibro) + 1
            Else
                Dim idNiv = ud.idNivelTrinity
                ud.Orden = bd.unidades.Count(Function(x) x.idNivelTrinity = idNiv) + 1
            End If

        Else
            idUd = CInt(ValorCampoIndice)
            ud = bd.unidades.First(Function(x) x.idUnidad = idUd)

        End If

        ' The objectives grid edits the unit's own collection, so its changes follow the unit in
        ' this context.
        gcObjetivos.ItemsSource = ud.objetivosunidades

        Return ud
    End Function

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim nombre As String

        Try
            Dim continuar = True

            ' An enabled save button means unsaved edits; printing goes on only when Guardar
            ' returns False.
            If apCL.ContenedorCL.btGuardar.IsEnabled Then
                continuar = Not apCL.Guardar(Nothing, Nothing, False, False)
            End If

            If continuar Then
                Dim alumnos = ObtieneAlumnos()
                If alumnos.Count = 0 Then
                    DXMessageBox.Show("Seleccione primero los alumnos a los que les desea imprimir el modelo seleccionado")
                    Exit Sub

                End If

                ' OverwriteChanges makes the query replace any cached template values with those
                ' in the database.
                bd.plantillas.MergeOption = Objects.MergeOption.OverwriteChanges
                Dim plantilla = bd.plantillas.Where(Function(x) x.idPlantilla = idPlantilla).First
                nombre = plantilla.enumeraciones.Codigo

                ' Only this template code prints; any other code does nothing.
                Select Case nombre
                    Case "GRUPLA.AV-UNIDADES"
                        Informes.ImprimeInforme(plantilla, alumnos)

                End Select
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Every selected student is paired with the same current unit; no selection gives an empty
    ''' list, which the caller rejects.
    ''' </summary>
    Private Function ObtieneAlumnos() As List(Of AlumnoUnidad)
        Dim alumnosSelec = gcAlumnos.ElementosSeleccionados.Cast(Of alumnos).ToList

        Dim alumnosUnid As New List(Of AlumnoUnidad)
        Dim ud As unidades = apCL.DataContext

        For Each alu As alumnos In alumnosSelec
            Dim au As New AlumnoUnidad

            au.Alumno = alu
            au.Unidad = ud

            alumnosUnid.Add(au)
        Next

        Return alumnosUnid
    End Function
#End Region
    ''' <summary>
    ''' The ids are stored before InitializeComponent, so they are set before any data method uses
    ''' them.
    ''' </summary>
    Public Sub New(idLibro As Integer?, idNivelTrinity As Integer?)
        Me._idLibro = idLibro
        Me._idNivelTrinity = idNivelTrinity

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Rebuilds the student list whenever the "include all" box changes.
    ''' </summary>
    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
        EstableceAlumnos()
    End Sub

    ''' <summary>
    ''' Opens an editor for the current row's student or class, depending on the clicked column; the
    ''' window holding this control is cast to dxwInicio to reach its document group.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim al As alumnos = gcAlumnos.CurrentItem

        Select Case Celda.Column.FieldName.ToLower
            Case "nombrecompletomayusculas"
                ' The student editor opens only when idProfesor is 0.
                If Comun.idProfesor = 0 Then
                    Dim ala As Integer = al.idAlumno
                    Dim uca As New ucAlumno
                    Dim v As dxwInicio = Window.GetWindow(Me)

                    Comun.AbrirUcCL(uca, v.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ala, True)
                End If

            Case "claseactual.descripciondetallada"
                Dim ids = al.ClaseActual.idClase
                Dim v As dxwInicio = Window.GetWindow(Me)

                ' A positive idProfesor opens the class in ucClaseProfesor; otherwise ucClase is
                ' used.
                If Comun.idProfesor > 0 Then
                    Dim ucP As New ucClaseProfesor

                    Comun.AbrirUcCL(ucP, v.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ids, True)

                Else
                    Dim ucC As New ucClase

                    Comun.AbrirUcCL(ucC, v.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ids, True)
                End If
        End Select
    End Sub
End Class
