' Lists the active students of one academic centre who attend a regular class running on a given
' reinforcement date, so the user can pick which of them join a reinforcement session. The
' constructor only stores the context, date, time window and current assignments; the Loaded
' handler runs the queries, builds one AlumnosRefuerzo row per student into Lar, binds it to gc
' and preselects students already assigned. Accepting copies the selected rows into Lars and
' closes with DialogResult True, while cancelling closes with False.
Imports System.Data.Entity
Imports System.Windows
Imports bdGarlaVan
Imports tsWPF

Public Class dxwAgregarAlumnosRefuerzo


    ''' <summary>
    ''' Existing reinforcement assignments, used both to carry their hours onto matching rows and to
    ''' preselect those students in the grid.
    ''' </summary>
    Private _AlumnosRefuerzoActuales As List(Of alumnosrefuerzos)
    Private _FechaRefuerzo As Date
    Private _HoraInicio As TimeSpan
    Private _HoraFin As TimeSpan

    Private _idCentroAcademico As Integer

    Private _bd As calnoriaEntities

    ''' <summary>
    ''' When True, classes are matched by course dates only, ignoring weekday and hours.
    ''' </summary>
    Private _SinFiltroHorario As Boolean

    Private Sub dxwAgregarAlumnos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Cargando Datos de Alumnos, por favor espere ...")


            Dim idsClases As List(Of Integer)
            ' Both branches keep only classes whose course period includes the reinforcement date.
            If _SinFiltroHorario = True Then
                idsClases = (From x In _bd.clases
                             Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo).Select(Function(x) x.idClase).ToList
            Else
                ' On weekdays a class qualifies only if that day's slot lies inside the window:
                ' with a 16:00–19:00 window, a Monday 17:00–18:00 class is kept and an 18:30–19:30
                ' one dropped. Saturday and Sunday fall to Case Else, which applies the date
                ' filter alone.
                Select Case _FechaRefuerzo.DayOfWeek
                    Case DayOfWeek.Monday
                        ' Only classes with a start time on that day are fetched; the hour
                        ' comparison then runs in memory after ToList.
                        idsClases = (From x In _bd.clases
                                     Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo And x.HoraInicioLunes.HasValue).ToList.Where(Function(x) _HoraInicio <= x.HoraInicioLunes AndAlso _HoraFin >= x.HoraFinLunes).Select(Function(x) x.idClase).ToList

                    Case DayOfWeek.Tuesday
                        idsClases = (From x In _bd.clases
                                     Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo And x.HoraInicioMartes.HasValue).ToList.Where(Function(x) _HoraInicio <= x.HoraInicioMartes AndAlso _HoraFin >= x.HoraFinMartes).Select(Function(x) x.idClase).ToList

                    Case DayOfWeek.Wednesday
                        idsClases = (From x In _bd.clases
                                     Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo And x.HoraInicioMiercoles.HasValue).ToList.Where(Function(x) _HoraInicio <= x.HoraInicioMiercoles AndAlso _HoraFin >= x.HoraFinMiercoles).Select(Function(x) x.idClase).ToList

                    Case DayOfWeek.Thursday
                        idsClases = (From x In _bd.clases
                                     Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo And x.HoraInicioJueves.HasValue).ToList.Where(Function(x) _HoraInicio <= x.HoraInicioJueves AndAlso _HoraFin >= x.HoraFinJueves).Select(Function(x) x.idClase).ToList

                    Case DayOfWeek.Friday
                        idsClases = (From x In _bd.clases
                                     Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo And x.HoraInicioViernes.HasValue).ToList.Where(Function(x) _HoraInicio <= x.HoraInicioViernes AndAlso _HoraFin >= x.HoraFinViernes).Select(Function(x) x.idClase).ToList

                    Case Else
                        idsClases = (From x In _bd.clases Where x.cursos.FechaInicio <= _FechaRefuerzo And x.cursos.FechaFin >= _FechaRefuerzo).Select(Function(x) x.idClase).ToList

                End Select
            End If

            'Alumnos
            Dim Alumnos = (From x In _bd.alumnos
                           Where x.FechaBaja Is Nothing And x.idCentroAcademico = _idCentroAcademico).Include("alumnosclases.clases.profesores").Include("alumnosclases.clases.nivelestrinity").ToList.Where(Function(x) x.alumnosclases.Any(Function(ac) ac.FechaBaja Is Nothing And ac.ComoRefuerzo = False And idsClases.Contains(ac.idClase))).ToList()

            ' Alumnos holds students of the centre with no leaving date and at least one active,
            ' non-reinforcement enrolment in a selected class, with teacher and level loaded for
            ' display.
            For Each alumno In Alumnos
                Dim ar As New AlumnosRefuerzo
                ar.Alumno = alumno
                ' First cannot find an empty set because students were chosen by this same
                ' condition; with several matches, the first enrolment's class is shown.
                ar.Clase = alumno.alumnosclases.Where(Function(ac) ac.FechaBaja Is Nothing And ac.ComoRefuerzo = False And idsClases.Contains(ac.idClase)).First.clases
                ar.idAlumno = alumno.idAlumno
                ' The most recent reinforcement class date, or Nothing when the student has never
                ' had one.
                ar.FechaUltimoRefuerzo = If(alumno.alumnosrefuerzos.Any, alumno.alumnosrefuerzos.OrderByDescending(Function(x) x.clasesrefuerzo.Fecha).First.clasesrefuerzo.Fecha, CType(Nothing, Date?))
                ' Students already in the session keep their previously assigned hours.
                If (_AlumnosRefuerzoActuales.Any(Function(x) x.idAlumno = alumno.idAlumno)) Then
                    Dim o = _AlumnosRefuerzoActuales.First(Function(x) x.idAlumno = alumno.idAlumno)
                    ar.HoraInicio = o.HoraInicio
                    ar.HoraFin = o.HoraFin
                End If
                Lar.Add(ar)

            Next

            gc.ItemsSource = Lar

            ' i is the position in Lar; GetRowHandleByListIndex converts it to the grid's row
            ' handle before selecting.
            Dim i = 0
            For Each alumno In Lar
                If (_AlumnosRefuerzoActuales.Any(Function(x) x.idAlumno = alumno.idAlumno)) Then

                    Dim idx As Integer = gc.GetRowHandleByListIndex(i)

                    gc.SelectItem(idx)

                End If


                i = i + 1
            Next

        Catch ex As Exception
            ' The splash is closed before the message box so the error shows on its own; the inner
            ' Try absorbs a failure if it is already closed, and Finally closes it again on every
            ' path.
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch

            End Try
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            Try
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            Catch

            End Try

        End Try
    End Sub

    ''' <summary>
    ''' Only stores arguments; no query runs until the window is loaded, using the caller's context
    ''' bd.
    ''' </summary>
    Public Sub New(ByVal bd As calnoriaEntities, AlumnosActuales As List(Of alumnosrefuerzos), ByVal idCentroAcademico As Integer, FechaRefuerzo As Date, HoraInicio As TimeSpan, HoraFin As TimeSpan, Optional ByVal SinFiltroHorario As Boolean = False)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _idCentroAcademico = idCentroAcademico
        _FechaRefuerzo = FechaRefuerzo
        _HoraInicio = HoraInicio
        _HoraFin = HoraFin
        _AlumnosRefuerzoActuales = AlumnosActuales

        _SinFiltroHorario = SinFiltroHorario
        _bd = bd
    End Sub

    ''' <summary>
    ''' Lar is the grid's source; Lars is read by the caller and stays Nothing unless Accept was
    ''' clicked.
    ''' </summary>
    Private Lar As New List(Of AlumnosRefuerzo)
    Public Lars As List(Of AlumnosRefuerzo)

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' Keeps only the rows selected in gc, cast back to AlumnosRefuerzo.
        Lars = gc.ElementosSeleccionados.Cast(Of AlumnosRefuerzo).ToList
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        ' False tells the caller to ignore Lars.
        DialogResult = False
        Me.Close()
    End Sub
End Class
