' A list control that loads student-group records from the context in bd, sorted by start date,
' and shows them in the grid gc. ObtieneContexto sets bd, and the loading and permission methods
' read it, so that call must come first. Opening a row and creating a new record both open
' ucGrupoAlumnos through Comun.AbrirUcCL.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsl5.Datos
Imports tsWPF

Public Class ucGruposAlumnos: Implements IApLineas
    ''' <summary>
    ''' Set only after a load succeeds, so checkbox changes before the first load run no query.
    ''' </summary>
    Private DataContextEstablecido As Boolean = False
    Dim bd As bdGarlaVan.calnoriaEntities

#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Viajes al Extranjero"
        End Get
    End Property

    Private WithEvents ApLineas As tsWPF.ApLineas
#End Region

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Opens the clicked row.
        Dim idGrupo = CType(Celda.RowData.Row, bdGarlaVan.gruposalumnos).idGrupo
        Dim uccl As New ucGrupoAlumnos
        Dim ventana As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uccl, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idGrupo, True)
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            Dim resultado As List(Of bdGarlaVan.gruposalumnos)

            If cbIncluirTodos.IsChecked Then
                resultado = bd.gruposalumnos.OrderBy(Function(x) x.FechaInicio).ToList
            Else
                ' Midnight today: a group whose FechaFin was yesterday is hidden, while one ending
                ' today is still listed.
                Dim bgi = Now.Date
                resultado = (From r In bd.gruposalumnos
                Where r.FechaFin >= bgi
                            Order By r.FechaInicio).ToList
            End If

            ' The same list instance feeds both DataContext and the grid.
            Me.DataContext = resultado
            gc.ItemsSource = resultado

            DataContextEstablecido = True
        Catch ex As Exception
            ' On failure the message is shown and the flag keeps its previous value.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "gruposalumnos"
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        Dim uccl As New ucGrupoAlumnos
        Dim ventana As dxwInicio = Window.GetWindow(Me)
        ' Passes Nothing where ApLineas_Enlazar passes the clicked row's idGrupo.
        Comun.AbrirUcCL(uccl, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        ' Each call builds a new context on the first listed database and replaces bd.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GRUPOSALUMNOS", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return "idGrupo"
    End Function

    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As System.Windows.RoutedEventArgs)
        If DataContextEstablecido Then
            ' The argument is not used by the method, which rebuilds the list from bd.
            EstableceDataContext(Me.DataContext)
        End If
    End Sub
End Class
