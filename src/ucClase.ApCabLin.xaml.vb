' Code-behind for an editor of class records (clases) hosted by an ApCabLin framework. The host
' passes itself in through EstableceApCabLin, then asks this control for its data context,
' permissions, titles and key field. Field-change and state-change events keep the classroom list,
' the previous-year columns and the seat totals in step with the record. Students are added
' through a dialog and saved straight away, and removing a student from the grid is blocked or
' confirmed depending on their history.
Imports bd = bdGarlaVan.m3academiaEntities
Imports System.Linq.Dynamic
Imports Microsoft.Win32
Imports System.Enum
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports tsWPF
Imports System.Drawing.Printing
Imports DevExpress.Xpf.Editors
Imports bdGarlaVan
Imports DevExpress.Mvvm.UI
Imports System.ComponentModel
Imports System.Data.Objects.DataClasses
Imports DevExpress.Xpf.Scheduler
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.iCalendar
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports System.Windows.Data

Partial Public Class ucClase
    Inherits Global.System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' The changed field is read through a late-bound sender.parent.propiedadests and matched by
    ''' its lower-cased NombreCampo, so other fields fall through with no effect.
    ''' </summary>
    Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
        Dim dsp As PropiedadesTS = sender.parent.propiedadests
        If dsp IsNot Nothing Then
            Dim c = CType(apCL.DataContext, clases)
            Select Case dsp.NombreCampo.ToLower
                Case "idprofesor"
                    ' An emptied teacher combo sets idProfesor to Nothing.
                    If CStr(cbProfesores.EditValue) = "" Then
                        c.idProfesor = Nothing
                    End If
                Case "idcurso"

                    If c.idCurso IsNot Nothing Then
                        Dim CursoC = bd.cursos.First(Function(X) X.idCurso = c.idCurso)
                        ' An academic year with a dash is shifted back one year and shown in the
                        ' previous-class and previous-book column headers. For example, "10-11"
                        ' splits into "10" and "11" and gives "9-10". Integer.Parse throws if
                        ' either part is not numeric, and any parts after the second are ignored.
                        If CursoC.CursoAcademico.Contains("-") Then
                            Dim Anyo = bd.cursos.First(Function(x) x.idCurso = c.idCurso).CursoAcademico.Split("-")
                            CursoAcademicoAnt = (Integer.Parse(Anyo(0)) - 1).ToString & "-" & (Integer.Parse(Anyo(1)) - 1).ToString
                            gcClaseAnterior.Header = "Clase (" & CursoAcademicoAnt & ")"
                            gcLibroAnterior.Header = "Libro (" & CursoAcademicoAnt & ")"
                            gcClaseAnterior.Visible = True
                            gcLibroAnterior.Visible = True
                        Else
                            CursoAcademicoAnt = ""
                            gcClaseAnterior.Visible = False
                            gcLibroAnterior.Visible = False
                        End If
                        ' Only while adding, a class start date earlier than the course start is
                        ' moved forward to the course start.
                        If CursoC.FechaInicio > c.FechaInicioClase AndAlso apCL.Estado = EstadosCablin.Añadiendo Then
                            c.FechaInicioClase = CursoC.FechaInicio
                        End If
                    Else
                        CursoAcademicoAnt = ""
                        gcClaseAnterior.Visible = False
                        gcLibroAnterior.Visible = False
                    End If

                Case "idaula"
                    CalculaTotales()
                Case "idcentroacademico"
                    ' The classroom combo lists only rooms of the selected centre, so it is
                    ' reloaded whenever the centre changes.
                    cbAula.ItemsSource = (From A In bd.aulas Where A.idCentroAcademico = c.idCentroAcademico).ToList
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Entering the add or view state recalculates the totals. The view state also reloads the
    ''' rooms for the displayed record's centre, because no field-change event fires for it.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Añadiendo
                CalculaTotales()
            Case EstadosCablin.Visualizando
                Dim c = CType(apCL.DataContext, clases)
                cbAula.ItemsSource = (From A In bd.aulas Where A.idCentroAcademico = c.idCentroAcademico).ToList
                CalculaTotales()
        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Clases"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idClase"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "clases"
        End Get
    End Property

    ''' <summary>
    ''' Must be called before anything that reads apCL, which covers every handler and method below.
    ''' </summary>
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        ' Replaces bd, the context that every later query in this control runs against.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        ' Permissions are looked up under the key "AP.CLASES" for the host's current user.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.CLASES", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim c = CType(apCL.DataContext, clases)
        Return c.Descripcion
    End Function

    Private Sub AñadirAlumnos(ComoRefuerzo As Boolean)
        Dim c = CType(apCL.DataContext, clases)
        ' The dialog opens only when this first Guardar call returns False.
        If Not apCL.Guardar(Nothing, Nothing, True, False) Then
            ' The ids of active students, those without a FechaBaja, are passed to the dialog.
            Dim alu = (From X In c.alumnosclases Where X.FechaBaja Is Nothing Select X.idAlumno).ToList
            Dim dxw As New dxwAgregarAlumnos(apCL.dcn, alu, c.idCurso, c.idCentroAcademico, Nothing, "", "", Nothing, False, ComoRefuerzo)
            dxw.Title = "Agregar alumnos a la clase " & c.Descripcion & " (Plazas Disponibles: " & tePlazasLibres.EditValue.ToString & ")"
            If dxw.ShowDialog() Then
                Dim Seleccionados As List(Of AlumnosUltimaClase) = (From n In dxw.NuevosAlumnos Where n.Seleccionado).ToList
                Dim al As bdGarlaVan.alumnosclases
                For Each nu In Seleccionados
                    ' Each selected student becomes an enrolment with no leave date and the
                    ' server's current time. It also takes the student's current matricula, and
                    ' the student entity is loaded with First, which throws if that id is absent.
                    al = New bdGarlaVan.alumnosclases With {.idAlumno = nu.idAlumno, .FechaBaja = Nothing,
                                                             .FechaInscripcion = Comun.AhoraMysql(bd),
                                                             .idMatricula = nu.MatriculaActual.idmatricula, .ComoRefuerzo = ComoRefuerzo,
                                                             .alumnos = (From a In bd.alumnos Where a.idAlumno = nu.idAlumno).First}
                    c.alumnosclases.Add(al)
                Next
                ' The totals and the student and Trinity data are refreshed before the second
                ' save, which uses a different third flag.
                CalculaTotales()
                ObtieneAlumnos(c)
                ObtieneConvocatoriasTrinity(c)
                apCL.Guardar(Nothing, Nothing, False, False)
            End If
        End If
    End Sub

    Private Sub CalculaTotales()
        Dim c As bdGarlaVan.clases = apCL.DataContext
        ' Only students without FechaBaja count. For example, a room with 30 seats and 25 active
        ' students leaves 5 free seats. With no room, the seat total is 0, so 25 students give
        ' -25.
        teTotalAlumnos.EditValue = (From X In c.alumnosclases Where X.FechaBaja Is Nothing).Count
        teTotalPlazasAula.EditValue = 0
        If c.idAula IsNot Nothing Then
            teTotalPlazasAula.EditValue = (From a In bd.aulas Where a.idAula = c.idAula).First.NumeroPlazas
        End If
        tePlazasLibres.EditValue = teTotalPlazasAula.EditValue - teTotalAlumnos.EditValue
    End Sub

    ''' <summary>
    ''' A student with grades or absences can't be deleted and must be given a leave date instead.
    ''' Otherwise the user must confirm, because deleting drops their history in this class.
    ''' </summary>
    Private Sub gcAlumnos_AntesEliminar(gc As tsWPF.tsGridControl, ByRef Cancelar As Boolean) Handles gcAlumnos.AntesEliminar
        Dim gr = CType(gc.CurrentItem, alumnosclases)
        If gr.calificaciones.Count > 0 OrElse gr.faltasasistencias.Count > 0 Then
            DXMessageBox.Show("No se puede eliminar este alumno ya que tiene calificaciones y/o faltas de asistencia en esta clase, en su lugar ponga fecha de baja en esta clase", "Atención")
            Cancelar = True
        Else
            Dim R = DXMessageBox.Show("Si elimina el alumno de la clase, no se conservará el historial, para conservar el historial se debe poner fecha de baja en la clase. ¿Desea continuar eliminandolo de la clase?", "Atención", MessageBoxButton.YesNo)
            If R = MessageBoxResult.No Then
                Cancelar = True
            End If
        End If
    End Sub

End Class
