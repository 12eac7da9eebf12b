' Shows a modal list of classes and returns the one the user picks. On load it builds a query from
' Comun.TipoFiltrado and the cbIncluirTodas checkbox, loads related rows with it, sorts the
' results and binds them to the grid gc. Changing the checkbox runs the same load again, but only
' after the first load has finished. Accepting or double-clicking stores the focused row in cl and
' closes with DialogResult True, so the caller should read cl only after that result.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports bdGarlaVan
Imports tsWPF
Imports DevExpress.Xpf.Core

''' <summary>
''' Lógica de interacción para dxwSeleccionarClase.xaml
''' </summary>
Partial Public Class dxwSeleccionarClase
    Private _bd As calnoriaEntities
    Public Sub New(bd As calnoriaEntities)
        _bd = bd
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Stays False until the first load has bound the grid, so the checkbox handler cannot start a
    ''' reload before then.
    ''' </summary>
    Private DatosCargados As Boolean = False
    ''' <summary>
    ''' Set only by the accept and double-click handlers; cancelling never assigns it.
    ''' </summary>
    Friend cl As bdGarlaVan.clases
    Private Sub dxwSeleccionarClase_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The same adx value is used by every filtered branch below, so all of them compare course
        ' end dates against one moment.
        Dim adx = AhoraMysql(_bd) ' para poder filtrar por una fecha del servidor (con el formato necesario para mysql)
        If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)()
        DXSplashScreen.SetState("Cargando Datos, por favor espere ...")
        Dim clases1 As IQueryable(Of bdGarlaVan.clases)
        Dim clases_ As List(Of bdGarlaVan.clases)
        ' Mostrar las clases en función de si debe estar activas o no
        Select Case Comun.TipoFiltrado
            Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO ' se muestran todas

                If cbIncluirTodas.IsChecked Then
                    clases1 = From c In _bd.clases
                              Order By c.Descripcion
                              Select c
                Else
                    ' When the checkbox is unchecked, a class is listed only if its course ends at
                    ' or after adx and it has no FechaBaja.
                    clases1 = From c In _bd.clases
                              Where c.cursos.FechaFin >= adx AndAlso Not c.FechaBaja.HasValue
                              Order By c.Descripcion
                              Select c

                End If


            Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES ' se muestran solo las suyas

                If cbIncluirTodas.IsChecked Then
                    clases1 = From c In _bd.clases
                              Where c.idProfesor = idProfesor
                              Order By c.Descripcion
                              Select c

                Else
                    clases1 = From c In _bd.clases
                              Where c.idProfesor = idProfesor AndAlso
                        c.cursos.FechaFin >= adx AndAlso
                        Not c.FechaBaja.HasValue
                              Order By c.Descripcion
                              Select c
                End If


            ' A class of an allowed centre or one of the teacher's own is shown, as in Comun.Listas.
            Case Else ' es profesor (otro filtro)

                If cbIncluirTodas.IsChecked Then
                    clases1 = From c In _bd.clases
                              Where idCentros.Contains(c.idCentroAcademico) OrElse c.idProfesor = idProfesor
                              Order By c.Descripcion
                              Select c
                Else
                    clases1 = From c In _bd.clases
                              Where (idCentros.Contains(c.idCentroAcademico) OrElse c.idProfesor = idProfesor) AndAlso Not c.FechaBaja.HasValue AndAlso c.cursos.FechaFin >= adx
                              Order By c.Descripcion
                              Select c
                End If

        End Select
        ' The Include paths load the related rows together with the classes, and ToList runs the
        ' query against the database.
        clases_ = clases1.Include("alumnosclases.alumnos").Include("alumnosclases.matriculas").Include("profesores").Include("libros").Include("clases1").Include("clases2").Include("alumnosclases.faltasasistencias").ToList
        ' The in-memory sort puts DescripcionDetalladaCurso in descending order. LINQ's OrderBy is
        ' stable, so classes with the same value keep the Descripcion order from the query.
        clases_ = (From x In clases_ Order By x.DescripcionDetalladaCurso Descending).ToList
        clases.RellenaPropiedadesSL(clases_)
        gc.ItemsSource = clases_
        DatosCargados = True
        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
    End Sub
    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        If DatosCargados Then
            ' Calls the Loaded handler directly with Nothing arguments; it shows the splash screen
            ' again and replaces the grid's items.
            dxwSeleccionarClase_Loaded(Nothing, Nothing)
        End If


    End Sub
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' CurrentItem can be Nothing when no row is focused, so cl may be Nothing even though the
        ' result is True.
        cl = gc.CurrentItem
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        ' Closing with False leaves cl as it was.
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub gc_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        cl = gc.CurrentItem
        Me.DialogResult = True
        Me.Close()
    End Sub
End Class
