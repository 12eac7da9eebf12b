Imports DevExpress.Mvvm
Imports tsWPF
Imports System.Windows.Threading
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports System.Runtime.Remoting.Contexts
Imports System.Windows.Controls.Primitives
Imports DevExpress.Data
Imports DevExpress.Xpf.Grid
Imports Task = System.Threading.Tasks.Task
Imports System.Threading
Imports System.Data.Objects
Imports DevExpress.XtraReports
Imports System.Threading.Tasks
Imports DevExpress.XtraReports.UI
Imports System.IO
Imports System.Runtime.InteropServices.WindowsRuntime
Imports tsl5.Datos
Imports System.Data.Entity.SqlServer
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports bdGarlaVan
Imports System.Net.Sockets

Public Class ucNivelesTrinity: Implements tsWPF.IApLineas

#Region "Variables Generales"
   'Variables Generales
   Private bd As calnoriaEntities
   Private htA As New Hashtable

#End Region

#Region "Metodos de IApLineas"

   Private WithEvents ApLineas As tsWPF.ApLineas

   Public ReadOnly Property Titulo() As String Implements IApLineas.Titulo
      Get
         Return "Niveles Triniry"
      End Get
   End Property

   Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
      ' Clicks in the class grid are routed to Seleccionar.
      gcClases.ComandoDelegado = New DelegateCommand(Of Object)(AddressOf Seleccionar)
   End Sub

   Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar

      Dim idNivel As Integer

      ' The clicked level is opened, with its idNivel passed as the record to edit.
      idNivel = CType(Celda.RowData.Row, nivelestrinity).idNivel
      Dim uc As New ucNivelTrinity
      Dim wPrin As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
      AbrirUcCL(uc, wPrin.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idNivel, True)
   End Sub

   'Cargar el DataContext de la vista. Recibe el objeto que se pondrá en data context, para cargarle posteriormente las colecciones, con lo 
   'que se asegura que cuando se establezca el DataContext,ya estén cargadas todas las propiedades y colecciones.
   Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IVista.EstableceDataContext

      Try

         ' The includes load each level's classes with course, centre, classroom, teacher and
         ' enrolments in one query, so the detail grid and its counts need no further loading.
         Dim cn = (From n In bd.nivelestrinity Select n).Include("clases.cursos").Include("clases.centrosacademicos").Include("clases.aulas").Include("clases.profesores").Include("clases.alumnosclases")
         Dim cnivelestrinity As List(Of nivelestrinity) = cn.ToList
         ' DataContext is passed ByRef, so the caller receives the loaded list.
         DataContext = cnivelestrinity

         gc.ItemsSource = cnivelestrinity

      Catch ex As Exception

         DXMessageBox.Show(ex.Message, "Error")
      End Try
   End Sub

   'Propiedad donde se especifica el nombre de la tabla base del formulario
   Public ReadOnly Property NombreTablaBase() As String Implements IApLineas.NombreTablaBase
      Get
         Return "nivelestrinity"
      End Get
   End Property

   'Abrir el formulario seleccionado en modo nuevo
   Public Sub Nuevo() Implements IApLineas.Nuevo
      Dim uc As New ucNivelTrinity
      Dim wPrin As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)

      ' Passing Nothing as the record id opens the level form empty, for a new record.
      AbrirUcCL(uc, wPrin.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

   End Sub

   'Devuelve el control que contiene la rejilla (principalmente usado para exportar)
   Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
      Return gc
   End Function

   Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
      ApLineas = ApLin
   End Sub

   'Devuelve el contexto de datos para conectar al gestor
   Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
      ' bd is assigned only here. EstableceDataContext, the unbound columns and ObtienePermisos
      ' all read it, so this must run before them.
      bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
      Return bd
   End Function

   Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
      ' Permissions are read for the current user under the "AP.NIVELES" key.
      Return Comun.ObtienePermisos(bd, "AP.NIVELES", ApLineas.dsc.idUsuario)
   End Function
#End Region

#Region "Varias"
   Private Sub gc_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs) Handles gc.CustomUnboundColumnData
      'En este evento, si lo hubiese, se calculan los campos calculados.
      'las columnas que deben recalcularse deben tener:
      'Binding="{Binding Path=SubGrupo}"
      'UnboundDataType="{x:Type sys:String}" 

      If (e.IsGetData) Then
         Dim ColumnName As String = CType(e.Column, GridColumn).FieldName
         Select Case ColumnName.ToLower
            Case "numeroalumnos"
               Try
                  Dim idNivel As Integer? = CInt(e.GetListSourceFieldValue("idNivel"))
                  If idNivel.HasValue Then
                     ' Only classes whose course ends after the current moment count as open.
                     ' Their ids are loaded first and then matched in memory against each student
                     ' row.
                     Dim idclases As List(Of Integer) = (From x In bd.clases Where x.idNivelTrinity = idNivel And x.cursos.FechaFin > Now() Select x.idClase).ToList
                     ' Counts only enrolments with no FechaBaja, so students who have left are
                     ' excluded.
                     e.Value = (From x In bd.alumnosclases Where Not (x.FechaBaja.HasValue) AndAlso x.clases.idNivelTrinity = idNivel AndAlso (From xx In idclases Where xx = x.idClase).Any).Count
                  End If
               Catch ex As Exception
                  ' Any failure while counting shows 0 and writes to the debug output instead of
                  ' breaking the grid.
                  e.Value = 0
                  Debug.WriteLine(ex.Message)
               End Try

            Case "numeroclases"
               Try
                  Dim idNivel As Integer? = CInt(e.GetListSourceFieldValue("idNivel"))
                  If idNivel.HasValue Then
                     ' Uses the same open-class rule as the student count: the course end date
                     ' must be after now.
                     e.Value = (From x In bd.clases Where x.cursos.FechaFin > Now() AndAlso x.idNivelTrinity = idNivel).Count
                  End If
               Catch ex As Exception
                  e.Value = 0
                  Debug.WriteLine(ex.Message)
               End Try
         End Select
      End If
   End Sub

   Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
      Return "idNivel"
   End Function
#End Region

#Region "Eventos"
   Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
      ' Changing the checkbox reloads the whole level list from the database.
      EstableceDataContext(DataContext)
   End Sub

   Private Sub gcClases_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs)
      'En este evento, si lo hubiese, se calculan los campos calculados.
      'las columnas que deben recalcularse deben tener:
      'Binding="{Binding Path=SubGrupo}"
      'UnboundDataType="{x:Type sys:String}" 

      If (e.IsGetData) Then
         Dim ColumnName As String = CType(e.Column, GridColumn).FieldName
         Select Case ColumnName.ToLower
            Case "numeroalumnos"
               Try
                  Dim idClase As Integer? = CType(e.GetListSourceFieldValue("idClase"), Integer?)
                  If idClase.HasValue Then
                     Dim idNivelTrinity As Integer? = CType(e.GetListSourceFieldValue("idNivelTrinity"), Integer?)
                     ' Counts students from the list already loaded with
                     ' Include("clases.alumnosclases"), so no database query runs per row. If the
                     ' level or class is not found, First throws and the catch shows 0.
                     e.Value = (From x In CType(gc.DataContext, List(Of nivelestrinity)).First(Function(n) n.idNivel = idNivelTrinity).clases.First(Function(c) c.idClase = idClase).alumnosclases Where Not (x.FechaBaja.HasValue)).Count
                  End If
               Catch ex As Exception
                  e.Value = 0
                  Debug.WriteLine(ex.Message)
               End Try
         End Select
      End If
   End Sub

   'Una fila ha sido seleccionada. La celda, es la que contiene la columna que ha disparado el evento
   Private Sub Seleccionar(Celda As EditGridCellData)
      Dim reg As clases = CType(Celda.RowData.Row, clases)
      Select Case Celda.Column.FieldName.ToLower
         ' The teacher column opens that class's teacher record. Any other column opens the class
         ' itself.
         Case "profesor"
            Dim uc As New ucProfesor
            Dim wPrin As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(uc, wPrin.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, reg.idProfesor, True)
         Case Else
            Dim uc As New ucClase
            Dim wPrin As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(uc, wPrin.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, reg.idClase, True)
      End Select
   End Sub

#End Region

End Class
