' Lets an ApCabLin host show a student's reinforcement view, with this control supplying the data
' context, permissions, tab title and the student record. The host first passes itself in through
' EstableceApCabLin, then calls ObtieneContexto, which opens bd; permissions and
' ObtieneDataContext both need bd open. ObtieneDataContext loads the student by idAlumno, applies
' the professor access filter and stores the result as the host's DataContext, which the tab title
' then reads. Clicking a student name in a grid opens a separate ucAlumno for that student.
Imports bdGarlaVan
Imports tsWPF
Imports tsWPF.Comun.Controles.LayoutControl

Public Class AlumnoUnidad
    Public Property Alumno As alumnos
    Public Property Unidad As unidades
End Class
Partial Public Class ucRefuerzoAlumno
    Implements IApCabLin
    ''' <summary>
    ''' Stays Nothing until ObtieneContexto runs.
    ''' </summary>
    Private bd As calnoriaEntities
    ''' <summary>
    ''' Because of WithEvents, the Handles clauses attach to whatever ApCabLin is assigned here.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Edicion
            Case EstadosCablin.Inicial
        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Refuerzo de alumno"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idAlumno"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "alumnos"
        End Get
    End Property

    Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements ITabla.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements ITabla.ObtieneContexto
        ' Only the first database listed in the connection data is used.
        Me.bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Function ObtienePermisos() As tsWPF.Permisos Implements ITabla.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", apCL.dsc.idUsuario)
    End Function

    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The cast only succeeds after ObtieneDataContext has stored an alumnos record.
        Dim alumno = DirectCast(apCL.DataContext, alumnos)
        Return alumno.NombreCompletoMayusculas
    End Function

    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements ITabla.ObtieneDataContext

        ' CInt throws if the key value is not numeric.
        Dim ati = CInt(ValorCampoIndice)

        ' First throws when no student has this id.
        Dim a = (From c In bd.alumnos
                 Where c.idAlumno = ati).First

        Select Case Comun.TipoFiltrado
            Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO

                ' Access is allowed when the student's centre is in Comun.idCentros, or when
                ' idProfesor is 0 or less, or when the professor teaches any of the student's
                ' classes.
                If Not Comun.idCentros.Contains(a.idCentroAcademico) AndAlso Comun.idProfesor > 0 Then
                    'Comprobamos que el profe al menos tenga alguna clase con el alumno
                    If Not (From x In a.alumnosclases
                            Where x.clases.idProfesor = Comun.idProfesor).Any Then
                        'Si el centro académico no pertenece al centro elegido ni tiene clases con el profe, certificaremos, que no puede
                        'acceder a los datos para saltarnos los filtros que se ha puesto.
                        Throw New Exception("El alumno no pertenece actualmente a sus centros académicos autorizados. Permiso Denegado")
                    End If
                End If
            Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                ' This mode has no idProfesor bypass. Any other filter type skips all checks.
                If (From x In a.alumnosclases
                        Where x.clases.idProfesor = Comun.idProfesor).Count = 0 Then
                    Throw New Exception("El alumno no pertenece a ninguna de sus clases. Permiso Denegado")
                End If
        End Select

        ' Assigned only after the checks pass, so a denied student never becomes the bound record.
        apCL.DataContext = a
        Return a
    End Function

    Private Sub ApCablin_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' Lower-casing makes the column match case-insensitive.
        Select Case Celda.Column.FieldName.ToLower
            Case "nombrecompletomayusculas"
                ' Rows in this grid are expected to be matriculas.
                Dim m = DirectCast(Celda.RowData.Row, matriculas)
                Dim ucAl As New ucAlumno()
                Dim dxw = DirectCast(Window.GetWindow(Me), dxwInicio)
                ' Opens the student by m.idAlumno in the main window's document group.
                Comun.AbrirUcCL(ucAl, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, m.idAlumno, True)
        End Select
    End Sub
End Class
