' Code-behind for a WPF form that edits one waiting-list student record inside a generic
' header/lines host (ApCabLin), which calls back through IApCabLin. ObtieneContexto opens the
' shared database context `bd`, and every later query uses it, so it must run before data loading,
' permissions, auxiliary lists or field validation. ObtieneDataContext loads or creates the record
' and enforces academic-centre authorisation. EstableceOrigenDatosAuxiliares fills the combo
' boxes. Host events stamp users and dates and drive cascading lookups from postal code to
' municipality to province, and from academic centre to schools. A grid lists the record's
' attached documents, which can be opened or replaced from disk.
Imports tsWPF
Imports tsl5
Imports bdGarlaVan

Public Class ucAlumnoListaEspera
    Implements IApCabLin
    ''' <summary>
    ''' Set by ObtieneContexto and shared by all queries in this control.
    ''' </summary>
    Dim bd As calnoriaEntities

#Region "Implementación Interfaz"
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Stamps the current user as creator on insert and as modifier otherwise; Cancelar and
    ''' MensajesError are left untouched, so the save always proceeds.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim Obj As alumnoslistaespera = apCL.DataContext
        If apCL.Estado = EstadosCablin.Insertando Then
            Obj.idUsuarioCreador = apCL.dsc.idUsuario
        Else
            Obj.idUsuarioModificador = apCL.dsc.idUsuario
        End If
    End Sub
    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' Keeps e-mail addresses exactly as typed instead of case-converting them.
        teEmail1.CharacterCasing = Windows.Controls.CharacterCasing.Normal
        teEmail2.CharacterCasing = Windows.Controls.CharacterCasing.Normal
    End Sub
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Dim Obj As alumnoslistaespera = apCL.DataContext
        Select Case EstadoNuevo
            Case EstadosCablin.Insertando
                ' The registration date is filled only on entering insert state, so editing keeps
                ' the stored date.
                Obj.FechaAlta = Comun.AhoraMysql(bd)
            Case EstadosCablin.Editando
        End Select

    End Sub
    ''' <summary>
    ''' Title, key field and base table are fixed strings handed to the host.
    ''' </summary>
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Alumno en Lista de Espera"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idAlumnoListaEspera"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "alumnoslistaespera"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        ' Must be called before any handler or method that reads apCL.
        Me.apCL = ApCabLin
    End Sub
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function
    Public Function ObtienePermisos() As tsWPF.Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under the fixed key "AP.LISTAESPERA" for the logged-in user.
        Return Comun.ObtienePermisos(bd, "AP.LISTAESPERA", apCL.dsc.idUsuario)
    End Function
    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' Read late-bound from the editor's parent; editors without PropiedadesTS are ignored.
        Dim ps As PropiedadesTS = sender.parent.propiedadests
        If ps Is Nothing Then
        Else
            Dim Obj As alumnoslistaespera = apCL.DataContext
            Select Case ps.NombreCampo.ToLower
                ' Reloads the school list so it shows only schools of the chosen academic centre,
                ' or all schools when the centre is cleared.
                Case "idcentroacademico" ' carga de centros de estudios cuando cambia el centro Academico
                    Dim lCentros As List(Of centrosescolares)
                    If e.Value Is Nothing Then
                        lCentros = bd.centrosescolares.Select(Function(c) c).ToList
                    Else
                        Dim idCentro As Integer = DirectCast(e.Value, Integer)
                        lCentros = bd.centrosescolares.Where(Function(c) c.idCentroAcademico = idCentro).ToList
                    End If
                    cbCentroEstudios.ItemsSource = lCentros

                Case "codigopostal"
                    If e.Value IsNot Nothing Then
                        Dim cps As String = e.Value.ToString
                        ' Resolves the postal code to municipalities and copies the first match
                        ' into the record.
                        Dim cp As IQueryable(Of municipios) = bd.codigospostales.Where(Function(c) c.CodigoPostal = cps).Select(Function(c) c.municipios)
                        If cp.Count = 0 Then
                            ' Falls back to the province-level code: for example, "28999" with no
                            ' match becomes "28000". Codes of two characters or fewer are retried
                            ' unchanged.
                            If cps.Length > 2 Then cps = cps.Substring(0, 2) & "000"
                            cp = bd.codigospostales.Where(Function(c) c.CodigoPostal = cps).Select(Function(c) c.municipios)
                        End If
                        If cp.Count > 0 Then Obj.CodigoMunicipio = cp.First.CodigoMunicipio
                    End If

                Case "codigomunicipio"
                    Dim s As String = TryCast(e.Value, String)
                    ' A null value from TryCast compares equal to "" in VB, so both null and empty
                    ' values skip the province lookup.
                    If s <> "" Then
                        Dim p As String = bd.municipios.Where(Function(m) m.CodigoMunicipio = s).First.provincias.Nombre
                        Me.ProvinciaPersona.EditValue = p
                    End If
            End Select
        End If
    End Sub
    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim Obj As alumnoslistaespera = apCL.DataContext
        ' The tab shows surname then name, separated by a space.
        Return Obj.Apellidos & " " & Obj.Nombre
    End Function
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        cbPoblacion.ItemsSource = bdGarlaVan.poblaciones.ObtieneListaPoblaciones(bd)
        Dim lNiveles As List(Of nivelestrinity) = (From n In bd.nivelestrinity Order By n.Descripcion).ToList
        cbNivel.ItemsSource = lNiveles
        ' Centros Academicos
        cbCentroAcademico.ItemsSource = bd.centrosacademicos.Select(Function(e) e).ToList
        Dim Obj As alumnoslistaespera = apCL.DataContext
        ' Centros Estudios por Centro Academico
        cbCentroEstudios.ItemsSource = If(Not Obj.idCentroAcademico.HasValue, bd.centrosescolares.Select(Function(c) c).ToList, bd.centrosescolares.Where(Function(c) c.idCentroAcademico = Obj.idCentroAcademico).ToList)
        ' CausasBaja
        cbCausaBaja.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CAUBAJALE").ToList

        ' horario
        Dim lHorario As New List(Of Horario)
        ' Timetable and modality options are fixed in code rather than read from the database.
        lHorario.Add(New Horario With {.Descripcion = "MAÑANA"})
        lHorario.Add(New Horario With {.Descripcion = "TARDE"})
        cbHorario.ItemsSource = lHorario

        ' modalidad
        Dim lModalidad As New List(Of Modalidad)
        lModalidad.Add(New Modalidad With {.Descripcion = "ACADÉMICO"})
        lModalidad.Add(New Modalidad With {.Descripcion = "INTENSIVO"})
        cbModalidad.ItemsSource = lModalidad
    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Try
            Dim idAlumnoListaEspera As Integer
            Dim Reg As alumnoslistaespera
            ' A Nothing key means a new record. Otherwise the key is converted to Integer, and
            ' First throws if no row matches.
            If ValorCampoIndice Is Nothing Then ' Alta 
                Reg = New alumnoslistaespera
            Else ' Modificacion
                idAlumnoListaEspera = ValorCampoIndice
                Reg = (From a In bd.alumnoslistaespera Where a.idAlumnoListaEspera = idAlumnoListaEspera).First

                ' Filtro Centro Academicos con el que el usuario esta autorizado
                Dim tipoFiltro As Enumeraciones.TipoFiltroProfesor = Comun.TipoFiltrado
                Select Case tipoFiltro
                    Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO, Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                        ' Under either filtering mode, a record with no academic centre, or with
                        ' one outside the user's authorised centres, is rejected with an
                        ' exception, which the host receives.
                        If Not Reg.idCentroAcademico.HasValue OrElse Not Comun.idCentros.Contains(Reg.idCentroAcademico.Value) Then
                            Throw New Exception("El alumno no pertenece actualmente a sus centros académicos autorizados. Permiso Denegado")
                        End If
                End Select

            End If
            ' Binds the documents grid to the record's own document collection.
            gcDocumentosListaEspera.ItemsSource = Reg.documentoslistaespera
            Return Reg
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado

    End Sub

#End Region

#Region "Gestiona Documentos Alumno"
    Private Sub VerDocumento(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            ' Opens the document in the focused grid row, showing any failure in a message box.
            Dim but As documentoslistaespera = gcDocumentosListaEspera.GetFocusedRow
            Comun.IniciaFichero(but.Fichero, but.NombreFichero)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Private Sub Examinar(sender As Object, e As System.Windows.RoutedEventArgs) Handles btFichero.DefaultButtonClick

        Try
            Dim Obj As documentoslistaespera = gcDocumentosListaEspera.GetFocusedRow
            Dim dlg As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog
            Dim result = dlg.ShowDialog()
            ' If the dialog is cancelled, the row is left unchanged.
            If result = True Then
                Dim fichero As Byte() = System.IO.File.ReadAllBytes(dlg.FileName)
                Obj.NombreFichero = System.IO.Path.GetFileName(dlg.FileName)
                Obj.Fichero = fichero
                ' The edit is committed and the row refreshed so the grid shows the new file name
                ' straight away.
                gcDocumentosListaEspera.View.CommitEditing()
                gcDocumentosListaEspera.RefreshRow(gcDocumentosListaEspera.View.FocusedRowHandle)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

#End Region

End Class
''' <summary>
''' Item type for the modality combo, holding only the displayed text.
''' </summary>
Public Class Modalidad
    Public Property Descripcion As String
End Class
Public Class Horario
    Public Property Descripcion As String
End Class
