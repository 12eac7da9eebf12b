' Provides a grid screen of school centres inside an ApCabLin container, which passes itself in
' through EstableceApCabLin. ObtieneContexto opens the entity context that the permission check,
' the academic-centre list and the main query all share, so it must run before them.
' ObtieneDataContext loads the centres and precomputes per-centre student counts into two
' hashtables, which the unbound-column handler reads while the grid draws. Deleting a centre that
' still has students asks for confirmation first.
Imports bdGarlaVan
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports System.ComponentModel
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Controls
Imports tsWPF

Public Class ucCentrosEscolares
    Implements IApCabLin

    Private bd As calnoriaEntities

#Region "ApCabLin"
    Private WithEvents apCL As ApCabLin

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    'ID en BD
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "centrosescolares"
        End Get
    End Property
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database of the connection data is used, and the context is kept in bd
        ' for every later query.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Needs both bd and apCL, so it depends on ObtieneContexto and EstableceApCabLin having
        ' run first.
        Return Comun.ObtienePermisos(bd, "AP.CENTROSESCOLARES", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Centros Escolares"
    End Function

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Centros Escolares"
        End Get
    End Property

    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False
    End Sub


#End Region

    Private Sub tvCajas_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs)
    End Sub

    Private Sub gc_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gc.AntesEliminar
        Dim centroescolar = DirectCast(gc.CurrentItem, centrosescolares)
        ' With no related students the deletion goes ahead without asking; answering No sets
        ' Cancelar, which stops it.
        If centroescolar.alumnos IsNot Nothing AndAlso centroescolar.alumnos.Count > 0 Then
            If DXMessageBox.Show("Hay " & centroescolar.alumnos.Count.ToString & " alumnos con ese colegio. Si lo elimina tendrá que asignarle otro a dichos alumnos. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo, MessageBoxImage.Exclamation) = MessageBoxResult.No Then Cancelar = True
        End If
    End Sub

#Region "Tablas auxiliares"

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim centrosacademicos = (From c In bd.centrosacademicos Select c).ToList

        cbCentroAcademico.ItemsSource = centrosacademicos

    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Ordered by academic-centre description, then centre name; the query is deferred and is
        ' enumerated again by ToList below.
        Dim data = From c In bd.centrosescolares Order By c.centrosacademicos.Descripcion, c.Nombre

        gc.ItemsSource = data
        ' New tables on each load, so Add below never meets keys left from an earlier load.
        htAA = New Hashtable
        htAB = New Hashtable
        ' Taken once before the loop, so every centre is counted against the same instant.
        Dim ahora = Comun.AhoraMysql(bd)
        For Each centrosescolar In data.ToList
            ' Active students: assigned to this centre, no FechaBaja, and at least one enrolment
            ' in a course whose dates include ahora.
            Dim intAnteriores = bd.alumnos.Count(Function(a) (a.idCentroEstudiosActual = centrosescolar.idCentrosEscolar And a.FechaBaja Is Nothing) _
                                             AndAlso (a.matriculas.Any(Function(m) (m.cursos.FechaInicio <= ahora) AndAlso (m.cursos.FechaFin >= ahora))))

            htAA.Add(centrosescolar.idCentrosEscolar, intAnteriores)
            Dim intPosteriores = bd.alumnos.Count(Function(a) (a.idCentroEstudiosActual = centrosescolar.idCentrosEscolar))
            ' All other students assigned to the centre, including those without a current
            ' enrolment. Example: 10 assigned and 6 active gives 6 in htAA and 4 in htAB.
            Dim intBajas = intPosteriores - bd.alumnos.Count(Function(a) (a.idCentroEstudiosActual = centrosescolar.idCentrosEscolar And a.FechaBaja Is Nothing) _
                                             AndAlso (a.matriculas.Any(Function(m) (m.cursos.FechaInicio <= ahora) AndAlso (m.cursos.FechaFin >= ahora))))
            htAB.Add(centrosescolar.idCentrosEscolar, intBajas)
        Next
        apCL.Estado = EstadosCablin.Correcto
        Return data
    End Function

    ''' <summary>
    ''' Both are keyed by idCentrosEscolar: htAA holds active counts, htAB the rest.
    ''' </summary>
    Dim htAA As New Hashtable
    Dim htAB As New Hashtable

    Private Sub gc_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs)
        Try
            If e.IsGetData = True Then
                ' Field names are compared in lower case, so the column names match regardless of
                ' case.
                Select Case e.Column.FieldName.ToLower
                    Case "numeroalumnosalta"
                        If e.GetListSourceFieldValue("idCentrosEscolar") Then
                            e.Value = htAA(e.GetListSourceFieldValue("idCentrosEscolar"))
                        End If
                    Case "numeroalumnosbaja"
                        If htAB.Contains(e.GetListSourceFieldValue("idCentrosEscolar")) Then
                            e.Value = htAB(e.GetListSourceFieldValue("idCentrosEscolar"))
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Any failure while reading a row shows 0 instead of breaking the grid.
            e.Value = 0
            Debug.WriteLine(ex.Message)
        End Try
    End Sub


#End Region

End Class
