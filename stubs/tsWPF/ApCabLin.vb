' Stand-in for tsWPF (tsWPF assembly): ApCabLin, the host of a record screen (IApCabLin). It puts
' the screen under a toolbar in a DocumentPanel, applies the screen's permissions, loads the record
' (new or by key; a new one joins the screen's context once loaded), validates its fields, and saves
' (AntesGuardar, refused while a validation error stands, SaveChanges, DespuesGuardar), deletes,
' prints templates and runs actions, raising the events the screens handle.
Imports System.Data
Imports System.Data.Metadata.Edm
Imports System.Data.Objects
Imports System.Windows.Controls
Imports System.Windows.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

Namespace tsWPF

    Public Class ApCabLin
        Implements IAnfitrion

#Region " Enlace (attached) "
        ''' <summary>"S": the grid column (or control) is a link raising Enlazar; "N": it is not.</summary>
        Public Shared ReadOnly EnlaceProperty As DependencyProperty = DependencyProperty.RegisterAttached("Enlace", GetType(String), GetType(ApCabLin))

        Public Shared Function GetEnlace(d As DependencyObject) As String
            Return CStr(d.GetValue(EnlaceProperty))
        End Function

        Public Shared Sub SetEnlace(d As DependencyObject, valor As String)
            d.SetValue(EnlaceProperty, valor)
        End Sub
#End Region

#Region " tsCampoRuta (attached) "
        ''' <summary>True on a ButtonEdit: its button chooses a file and the field takes its path.</summary>
        Public Shared ReadOnly tsCampoRutaProperty As DependencyProperty = DependencyProperty.RegisterAttached("tsCampoRuta", GetType(Boolean), GetType(ApCabLin), New PropertyMetadata(False, AddressOf tsCampoRutaCambiado))

        Public Shared Sub SettsCampoRuta(d As DependencyObject, valor As Boolean)
            d.SetValue(tsCampoRutaProperty, valor)
        End Sub

        Private Shared Sub tsCampoRutaCambiado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim be = TryCast(d, DevExpress.Xpf.Editors.ButtonEdit)
            If be Is Nothing Then Return
            RemoveHandler be.DefaultButtonClick, AddressOf EligeRuta
            If CBool(e.NewValue) Then AddHandler be.DefaultButtonClick, AddressOf EligeRuta
        End Sub

        Private Shared Sub EligeRuta(sender As Object, e As RoutedEventArgs)
            Dim dialogo As New Microsoft.Win32.OpenFileDialog With {.CheckPathExists = True, .Filter = "Todos los archivos|*.*"}
            If dialogo.ShowDialog().GetValueOrDefault Then CType(sender, DevExpress.Xpf.Editors.ButtonEdit).EditValue = dialogo.FileName
        End Sub
#End Region

        Private _Estado As EstadosCablin = EstadosCablin.Inicial
        Private _EstadoFijadoPorPantalla As Boolean
        Private _Cargando As Boolean
        Private _Abierto As Boolean
        Private _SoloLectura As Boolean

        Public Event Cargado()
        Public Event EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin)
        Public Event AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable)
        Public Event DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean)
        Public Event AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable)
        Public Event DespuesEliminar(sender As Object)
        Public Event ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ErrorValidacion As ErrorValidacion, ByRef ValorOriginalCambiado As Object)
        Public Event CampoActualizado(sender As Object, e As DataTransferEventArgs)
        Public Event Enlazar(Celda As EditGridCellData, Defecto As Boolean)
        Public Event ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer)
        Public Event EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)

        Public Sub New(Pantalla As IApCabLin, GrupoDocumentos As DocumentGroup, dcfg As tsl5.Datos.DatosConfiguracionCliente,
                       dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String)
            Me.Pantalla = Pantalla
            Me.GrupoDocumentos = GrupoDocumentos
            Me.dcfg = dcfg
            Me.dcn = dcn
            Me.dsc = dsc
            Me.OtrosParametros = If(OtrosParametros, "")
            ContenedorCL = New ContenedorApCabLin(TryCast(Pantalla, UIElement))
            DocPanel = New DocumentPanel With {.Caption = Pantalla.Titulo, .Content = ContenedorCL, .Tag = Etiqueta(Pantalla, Nothing)}
            AddHandler ContenedorCL.btNuevo.ItemClick, AddressOf btNuevo_ItemClick
            AddHandler ContenedorCL.btGuardar.ItemClick, AddressOf btGuardar_ItemClick
            AddHandler ContenedorCL.btEliminar.ItemClick, AddressOf btEliminar_ItemClick
            AddHandler ContenedorCL.btActualizar.ItemClick, AddressOf btActualizar_ItemClick
            AddHandler ContenedorCL.btImprimir.ItemClick, AddressOf btImprimir_ItemClick
            AddHandler ContenedorCL.btEjecutar.ItemClick, AddressOf btEjecutar_ItemClick
        End Sub

        Public ReadOnly Property Pantalla As IApCabLin
        Public ReadOnly Property GrupoDocumentos As DocumentGroup
        Public ReadOnly Property DocPanel As DocumentPanel Implements IAnfitrion.DocPanel
        Public ReadOnly Property ContenedorCL As ContenedorApCabLin
        Public ReadOnly Property dcfg As tsl5.Datos.DatosConfiguracionCliente
        Public ReadOnly Property dcn As tsl5.Datos.DatosConexionCliente
        Public ReadOnly Property dsc As tsl5.Datos.DatosSesionCliente
        Public ReadOnly Property OtrosParametros As String
        ''' <summary>The screen's context (from ObtieneContexto); saves and deletes go through it.</summary>
        Public ReadOnly Property Contexto As ObjectContext
        Public ReadOnly Property Permisos As New Permisos
        Public ReadOnly Property ErroresValidacion As New ListaErroresValidacion
        ''' <summary>The record (or, for grid screens, the list) the screen shows.</summary>
        Public Property DataContext As Object
        ''' <summary>Set when another tab saved: this one reloads when it has no pending changes.</summary>
        Public Property Refrescar As Boolean Implements IAnfitrion.Refrescar
        ''' <summary>True: a save does not mark the other tabs for reloading.</summary>
        Public Property DeshabilitarRefrescarOtrasPestañas As Boolean

        ''' <summary>True once the record is loaded: editor validation applies (not while loading).</summary>
        Public ReadOnly Property ValidarControles As Boolean
            Get
                Return _Abierto AndAlso Not _Cargando
            End Get
        End Property

        ''' <summary>State of the record. A screen may set it while loading (grid screens do).</summary>
        Public Property Estado As EstadosCablin
            Get
                Return _Estado
            End Get
            Set(value As EstadosCablin)
                If _Cargando Then
                    _Estado = value
                    _EstadoFijadoPorPantalla = True
                Else
                    CambiarEstado(value, _Estado, True)
                End If
            End Set
        End Property

        ''' <summary>The tab's identifier: the screen's type and the record's key (new records: unique).</summary>
        Public Shared Function Etiqueta(Pantalla As Object, Clave As Object) As String
            If Clave Is Nothing Then Return "nuevo|" & Guid.NewGuid.ToString
            Return Pantalla.GetType.FullName & "|" & Clave.ToString
        End Function

#Region " Opening and loading "

        ''' <summary>
        ''' Hands the screen this host, gets its context and permissions (False, and nothing more, when
        ''' the user may not consult it), prepares its editors and grids, raises Cargado and loads the
        ''' record whose key is Id (Nothing: a new record).
        ''' </summary>
        Public Function Abrir(Optional Id As Object = Nothing) As Boolean
            Pantalla.EstableceApCabLin(Me)
            _Contexto = Pantalla.ObtieneContexto(dcn)
            _Permisos = If(Pantalla.ObtienePermisos(), New Permisos)
            If Not Permisos.Consultar Then Return False
            PreparaControles()
            AplicaPermisos()
            RaiseEvent Cargado()
            CargaRegistro(Id, False, True)
            _Abierto = True
            Comun.Anfitriones.Add(Me)
            Return True
        End Function

        ''' <summary>
        ''' Loads a record through the screen (an unsaved new record shown before leaves the
        ''' context), then its auxiliary data, sets the state (new when Id is Nothing, unless the
        ''' screen set one) and raises EstadoCambiado; a new record is then added to its entity set
        ''' and its references follow its ids; the tab is updated.
        ''' </summary>
        Private Sub CargaRegistro(Id As Object, BackGround As Boolean, Auxiliares As Boolean)
            Dim anterior = _Estado
            _Cargando = True
            _EstadoFijadoPorPantalla = False
            _SoloLectura = False
            ErroresValidacion.Errores.Clear()
            Try
                DescartaNuevo()
                DataContext = Pantalla.ObtieneDataContext(Id, BackGround)
                Dim fe = TryCast(Pantalla, FrameworkElement)
                If fe IsNot Nothing Then fe.DataContext = DataContext
                If Auxiliares Then Pantalla.EstableceOrigenDatosAuxiliares(BackGround)
            Finally
                _Cargando = False
            End Try
            If Not _EstadoFijadoPorPantalla Then _Estado = If(Id Is Nothing, EstadosCablin.Añadiendo, EstadosCablin.Editando)
            DocPanel.Tag = Etiqueta(Pantalla, ValorClave())
            AplicaPermisos()
            RaiseEvent EstadoCambiado(anterior, _Estado)
            If Id Is Nothing Then
                ' Joined after EstadoCambiado: what the screen attached first and replaced there stays out.
                AgregaSiEsNuevo(DataContext)
                SigueReferencias()
            End If
            ActualizaPestaña()
        End Sub

        ''' <summary>Called by a screen while loading: the record opens read-only (no save, no delete).</summary>
        Public Sub EstableceSoloLectura()
            _SoloLectura = True
            AplicaPermisos()
        End Sub

        ''' <summary>
        ''' Upper-cases the text editors (unless OtrosParametros holds NOMAYUSCULIZAR), hooks the
        ''' editors of tsLayoutItems (Validate → ValidarControl, bound value stored → CampoActualizado)
        ''' and the grids (context for row deletion, links → Enlazar, their ApLinBarButtonItems on
        ''' the toolbar).
        ''' </summary>
        Private Sub PreparaControles()
            Dim uc = TryCast(Pantalla, FrameworkElement)
            If uc Is Nothing Then Return
            Dim mayusculas = OtrosParametros.IndexOf("NOMAYUSCULIZAR", StringComparison.OrdinalIgnoreCase) < 0
            For Each d In Descendientes(uc)
                Dim gc = TryCast(d, tsGridControl)
                If gc IsNot Nothing Then
                    gc.Contexto = Contexto
                    AddHandler gc.EnlaceSolicitado, AddressOf Rejilla_EnlaceSolicitado
                    ContenedorCL.AgregaBotonesRejilla(gc)
                End If
                Dim editor = TryCast(d, BaseEdit)
                If editor IsNot Nothing AndAlso TypeOf LogicalTreeHelper.GetParent(editor) Is tsLayoutItem Then
                    AddHandler editor.Validate, AddressOf Editor_Validate
                End If
                If mayusculas AndAlso (d.GetType Is GetType(TextEdit) OrElse TypeOf d Is tsTextEdit) Then
                    CType(d, TextEdit).CharacterCasing = CharacterCasing.Upper
                End If
            Next
            uc.AddHandler(Binding.SourceUpdatedEvent, New EventHandler(Of DataTransferEventArgs)(AddressOf Editor_SourceUpdated))
        End Sub

        Friend Shared Iterator Function Descendientes(raiz As DependencyObject) As IEnumerable(Of DependencyObject)
            For Each hijo In LogicalTreeHelper.GetChildren(raiz).OfType(Of DependencyObject)()
                Yield hijo
                For Each nieto In Descendientes(hijo)
                    Yield nieto
                Next
            Next
        End Function

        ''' <summary>Enables the toolbar by the permissions, the state and read-only mode.</summary>
        Private Sub AplicaPermisos()
            Dim nuevo = (_Estado = EstadosCablin.Añadiendo)
            With ContenedorCL
                .btNuevo.IsEnabled = Permisos.Nuevos
                .btGuardar.IsEnabled = PuedeGuardar()
                .btEliminar.IsEnabled = Not _SoloLectura AndAlso Not nuevo AndAlso _Estado <> EstadosCablin.Borrado AndAlso Permisos.Eliminar
                .bePlantilla.IsEnabled = Permisos.Impresion
                .btImprimir.IsEnabled = Permisos.Impresion
                .beAcciones.IsEnabled = Permisos.Otros
                .btEjecutar.IsEnabled = Permisos.Otros
                .siEstado.Content = TextoEstado(_Estado) & If(_SoloLectura, " (solo lectura)", "")
            End With
        End Sub

        Private Function PuedeGuardar() As Boolean
            If _SoloLectura OrElse _Estado = EstadosCablin.Borrado OrElse _Estado = EstadosCablin.Inicial Then Return False
            Return If(_Estado = EstadosCablin.Añadiendo, Permisos.Nuevos, Permisos.Modificar)
        End Function

        Private Shared Function TextoEstado(e As EstadosCablin) As String
            Select Case e
                Case EstadosCablin.Añadiendo : Return "Nuevo"
                Case EstadosCablin.Editando : Return "Edición"
                Case EstadosCablin.Borrado : Return "Borrado"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>The tab shows the screen's title and the record's (ObtieneTituloPestaña).</summary>
        Private Sub ActualizaPestaña()
            Dim t As String = Nothing
            Try
                t = Pantalla.ObtieneTituloPestaña()
            Catch ex As Exception
                ' A record without the data its title needs (often a new one) shows the screen title.
            End Try
            DocPanel.Caption = If(String.IsNullOrWhiteSpace(t), Pantalla.Titulo, Pantalla.Titulo & ": " & t)
        End Sub

        ''' <summary>The key (CampoIndice) of the record; Nothing for grid screens and unsaved records.</summary>
        Private Function ValorClave() As Object
            If String.IsNullOrEmpty(Pantalla.CampoIndice) OrElse DataContext Is Nothing OrElse TypeOf DataContext Is IEnumerable Then Return Nothing
            Dim p = DataContext.GetType.GetProperty(Pantalla.CampoIndice, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If p Is Nothing Then Return Nothing
            Dim v = p.GetValue(DataContext, Nothing)
            If v Is Nothing OrElse (TypeOf v Is Integer AndAlso CInt(v) = 0 AndAlso _Estado = EstadosCablin.Añadiendo) Then Return Nothing
            Return v
        End Function

#End Region

#Region " Editors and grids "

        ''' <summary>
        ''' The field's error (keyed by its item's NumeroObjeto or field name, or by the editor) goes,
        ''' then ValidarControl runs: the error it gives (or the exception it throws) marks the value
        ''' invalid until the field is validated again without one.
        ''' </summary>
        Private Sub Editor_Validate(sender As Object, e As ValidationEventArgs)
            If Not ValidarControles Then Return
            Dim item = TryCast(LogicalTreeHelper.GetParent(CType(sender, DependencyObject)), tsLayoutItem)
            Dim p = If(item Is Nothing, Nothing, item.PropiedadesTS)
            If p Is Nothing Then
                ErroresValidacion.EliminaError(sender)
            Else
                ErroresValidacion.EliminaError(p.NumeroObjeto)
                ErroresValidacion.EliminaError(p.NombreCampo.ToLower)
            End If
            Dim ev As ErrorValidacion = Nothing
            Dim valor As Object = Nothing
            Try
                RaiseEvent ValidarControl(sender, e, ev, valor)
            Catch ex As Exception
                ev = New ErrorValidacion(If(p Is Nothing, CObj(sender), p.NombreCampo.ToLower), sender, ex.Message)
            End Try
            If ev IsNot Nothing Then ErroresValidacion.AgregaError(ev, e)
            If valor IsNot Nothing Then CType(sender, BaseEdit).EditValue = valor
        End Sub

        ''' <summary>A field of the record was stored: references follow their ids, then CampoActualizado.</summary>
        Private Sub Editor_SourceUpdated(sender As Object, e As DataTransferEventArgs)
            If Not ValidarControles Then Return
            Dim fe = TryCast(e.TargetObject, FrameworkElement)
            If fe IsNot Nothing AndAlso TypeOf fe.Parent Is tsLayoutItem Then
                SigueReferencias()
                RaiseEvent CampoActualizado(fe, e)
            End If
        End Sub

        Private Sub Rejilla_EnlaceSolicitado(Celda As EditGridCellData, Defecto As Boolean)
            RaiseEvent Enlazar(Celda, Defecto)
        End Sub

#End Region

#Region " New, save, delete, refresh, state "

        ''' <summary>Starts a new record in this tab (needs the Nuevos permission).</summary>
        Public Sub Nuevo()
            If Not Permisos.Nuevos Then
                Mensaje("No tiene permiso para crear registros en " & Pantalla.Titulo & ".")
                Return
            End If
            CargaRegistro(Nothing, False, False)
        End Sub

        ''' <summary>
        ''' Saves the record: rows being typed in its grids are committed, references follow their
        ''' ids, AntesGuardar (any handler may cancel), refused with their messages while validation
        ''' errors stand (a field's, or those
        ''' AntesGuardar added), SaveChanges on the screen's context, the state set to a stored
        ''' record, DespuesGuardar, and the other tabs marked for reloading unless
        ''' DeshabilitarRefrescarOtrasPestañas or SinRefrescarOtrasPestañas. Returns True when the
        ''' record was NOT saved (cancelled, refused or failed), False when it was. SinConfirmacion is
        ''' accepted for the callers (no step asks).
        ''' </summary>
        Public Function Guardar(Optional sender As Object = Nothing, Optional e As ItemClickEventArgs = Nothing,
                                Optional SinConfirmacion As Boolean = False, Optional SinRefrescarOtrasPestañas As Boolean = False) As Boolean
            If DataContext Is Nothing Then Return True
            If Not PuedeGuardar() Then
                Mensaje("No tiene permiso para guardar en " & Pantalla.Titulo & ".")
                Return True
            End If
            ErroresValidacion.EliminaErroresQueEmpiezan("almacenar")
            Dim cancelar As Boolean
            Dim mensajes As New Hashtable
            Try
                AgregaSiEsNuevo(DataContext)
                TerminaEdicionRejillas()
                SigueReferencias()
                RaiseEvent AntesGuardar(sender, e, cancelar, mensajes)
                If cancelar OrElse ErroresValidacion.Errores.Count > 0 Then
                    MuestraErrores(mensajes)
                    Return True
                End If
                Contexto.SaveChanges()
            Catch ex As Exception
                Mensaje("No se ha podido guardar: " & TextoError(ex))
                Return True
            End Try
            Dim anterior = _Estado
            _Estado = EstadosCablin.Editando
            DocPanel.Tag = Etiqueta(Pantalla, ValorClave())
            AplicaPermisos()
            Try
                If anterior <> _Estado Then RaiseEvent EstadoCambiado(anterior, _Estado)
                ActualizaPestaña()
                RaiseEvent DespuesGuardar(sender, e, False)
            Catch ex As Exception
                Mensaje("Guardado, pero ha fallado un paso posterior: " & TextoError(ex))
            End Try
            If Not (DeshabilitarRefrescarOtrasPestañas OrElse SinRefrescarOtrasPestañas) Then
                Comun.RefrescaAplicaciones(If(GrupoDocumentos Is Nothing, Nothing, GrupoDocumentos.Parent), Me, CStr(DocPanel.Tag), Nothing)
            End If
            Return False
        End Function

        ''' <summary>A row still being typed in a grid of the screen (a toolbar click keeps the focus) is committed.</summary>
        Private Sub TerminaEdicionRejillas()
            Dim uc = TryCast(Pantalla, FrameworkElement)
            If uc Is Nothing Then Return
            For Each gc In Descendientes(uc).OfType(Of GridControl)().Where(Function(g) g.View IsNot Nothing)
                gc.View.CommitEditing()
            Next
        End Sub

        ''' <summary>A record not yet tracked by the context is added to the entity set of its type.</summary>
        Private Sub AgregaSiEsNuevo(dc As Object)
            If dc Is Nothing OrElse TypeOf dc Is IEnumerable Then Return
            Dim entrada As ObjectStateEntry = Nothing
            If Contexto.ObjectStateManager.TryGetObjectStateEntry(dc, entrada) Then Return
            Contexto.AddObject(NombreConjunto(dc), dc)
        End Sub

        Private Function NombreConjunto(dc As Object) As String
            Dim tipo = ObjectContext.GetObjectType(dc.GetType)
            Dim contenedor As EntityContainer = Nothing
            If Contexto.MetadataWorkspace.TryGetEntityContainer(Contexto.DefaultContainerName, DataSpace.CSpace, contenedor) Then
                Do While tipo IsNot Nothing
                    Dim t = tipo
                    Dim conjunto = contenedor.BaseEntitySets.OfType(Of EntitySet).FirstOrDefault(Function(s) s.ElementType.Name = t.Name)
                    If conjunto IsNot Nothing Then Return contenedor.Name & "." & conjunto.Name
                    tipo = tipo.BaseType
                Loop
            End If
            Return Pantalla.NombreTablaBase
        End Function

        ''' <summary>An unsaved new record about to be replaced leaves the context with what was added with it.</summary>
        Private Sub DescartaNuevo()
            Dim entrada As ObjectStateEntry = Nothing
            If Contexto Is Nothing OrElse DataContext Is Nothing OrElse TypeOf DataContext Is IEnumerable OrElse
               Not Contexto.ObjectStateManager.TryGetObjectStateEntry(DataContext, entrada) OrElse entrada.State <> EntityState.Added Then Return
            For Each añadida In Contexto.ObjectStateManager.GetObjectStateEntries(EntityState.Added).Where(Function(x) Not x.IsRelationship).ToList
                Contexto.Detach(añadida.Entity)
            Next
        End Sub

        ''' <summary>
        ''' References follow ids: once DetectChanges has seen the edits, each reference of a record
        ''' added or changed in the context (the screen's record, stored or new, and the rows typed into
        ''' its grids) whose foreign key is set points at the record with that key (read from the
        ''' database when the context does not hold it).
        ''' </summary>
        Private Sub SigueReferencias()
            If Contexto Is Nothing Then Return
            Contexto.DetectChanges()
            For Each entrada In Contexto.ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Modified).Where(Function(x) Not x.IsRelationship AndAlso x.Entity IsNot Nothing).ToList
                SigueReferencias(entrada)
            Next
        End Sub

        Private Sub SigueReferencias(entrada As ObjectStateEntry)
            For Each nav In CType(entrada.EntitySet.ElementType, EntityType).NavigationProperties
                Dim asociacion = CType(nav.RelationshipType, AssociationType)
                Dim rc = asociacion.ReferentialConstraints.FirstOrDefault(Function(r) r.ToRole Is nav.FromEndMember)
                If rc Is Nothing OrElse nav.ToEndMember.RelationshipMultiplicity = RelationshipMultiplicity.Many Then Continue For
                Dim claves As New List(Of KeyValuePair(Of String, Object))
                For i = 0 To rc.ToProperties.Count - 1
                    Dim v = entrada.CurrentValues(rc.ToProperties(i).Name)
                    If v Is Nothing OrElse IsDBNull(v) Then Exit For
                    claves.Add(New KeyValuePair(Of String, Object)(rc.FromProperties(i).Name, v))
                Next
                If claves.Count < rc.ToProperties.Count Then Continue For
                Dim conjunto = entrada.EntitySet.EntityContainer.BaseEntitySets.OfType(Of AssociationSet).
                    First(Function(a) a.ElementType Is asociacion).AssociationSetEnds(rc.FromRole.Name).EntitySet
                Dim principal As Object = Nothing
                If Not Contexto.TryGetObjectByKey(New EntityKey(conjunto.EntityContainer.Name & "." & conjunto.Name, claves), principal) Then Continue For
                Dim p = entrada.Entity.GetType.GetProperty(nav.Name)
                If p IsNot Nothing AndAlso p.CanWrite AndAlso p.GetValue(entrada.Entity, Nothing) IsNot principal Then p.SetValue(entrada.Entity, principal, Nothing)
            Next
        End Sub

        ''' <summary>
        ''' Deletes the record: AntesEliminar (may cancel), DeleteObject and SaveChanges, DespuesEliminar,
        ''' then the state Borrado closes the tab. Returns True when the record was NOT deleted.
        ''' </summary>
        Public Function Eliminar(Optional sender As Object = Nothing, Optional e As ItemClickEventArgs = Nothing) As Boolean
            If Not Permisos.Eliminar OrElse _SoloLectura Then
                Mensaje("No tiene permiso para eliminar en " & Pantalla.Titulo & ".")
                Return True
            End If
            Dim cancelar As Boolean
            Dim mensajes As New Hashtable
            Try
                RaiseEvent AntesEliminar(sender, e, cancelar, mensajes)
                If cancelar Then
                    MuestraErrores(mensajes)
                    Return True
                End If
                Dim entrada As ObjectStateEntry = Nothing
                If DataContext IsNot Nothing AndAlso Not TypeOf DataContext Is IEnumerable AndAlso
                   Contexto.ObjectStateManager.TryGetObjectStateEntry(DataContext, entrada) Then
                    Contexto.DeleteObject(DataContext)
                    Contexto.SaveChanges()
                End If
            Catch ex As Exception
                Mensaje("No se ha podido eliminar: " & TextoError(ex))
                Return True
            End Try
            RaiseEvent DespuesEliminar(sender)
            CambiarEstado(EstadosCablin.Borrado, _Estado, True)
            Return False
        End Function

        ''' <summary>
        ''' Sets the state and, when Notificar, raises EstadoCambiado(EstadoAnterior, EstadoNuevo). The
        ''' state Borrado means the record is gone: the tab closes.
        ''' </summary>
        Public Sub CambiarEstado(EstadoNuevo As EstadosCablin, EstadoAnterior As EstadosCablin, Notificar As Boolean)
            _Estado = EstadoNuevo
            AplicaPermisos()
            If Notificar Then RaiseEvent EstadoCambiado(EstadoAnterior, EstadoNuevo)
            If EstadoNuevo = EstadosCablin.Borrado Then Cerrar()
        End Sub

        ''' <summary>Closes the tab.</summary>
        Public Sub Cerrar()
            Comun.Anfitriones.Remove(Me)
            If DocPanel.Parent Is Nothing Then Return
            If Comun.dm IsNot Nothing Then
                Comun.dm.DockController.Close(DocPanel)
            Else
                DocPanel.Parent.Items.Remove(DocPanel)
            End If
        End Sub

        ''' <summary>
        ''' Reloads the record from the database through a new context of the screen (ObtieneContexto),
        ''' then ObtieneDataContext with its key, and EstableceOrigenDatosAuxiliares when
        ''' RecargarAuxiliares. A new, unsaved record starts again empty.
        ''' </summary>
        Public Sub RefrescaUC(RecargarAuxiliares As Boolean, BackGround As Boolean) Implements IAnfitrion.RefrescaUC
            Dim clave = ValorClave()
            _Contexto = Pantalla.ObtieneContexto(dcn)
            For Each gc In Descendientes(CType(Pantalla, DependencyObject)).OfType(Of tsGridControl)()
                gc.Contexto = Contexto
            Next
            CargaRegistro(clave, BackGround, RecargarAuxiliares)
            Refrescar = False
        End Sub

        ''' <summary>True for a new record and when the context holds changes not yet saved.</summary>
        Friend Function HayCambiosPendientes() As Boolean Implements IAnfitrion.HayCambiosPendientes
            If _Estado = EstadosCablin.Añadiendo Then Return True
            Return CambiosPendientes(Contexto)
        End Function

        ''' <summary>
        ''' True when the context holds changes not yet saved. The screens' entities are compared with
        ''' their snapshots only on DetectChanges (which the screens' context runs in its own
        ''' ObjectStateManager): without it no edit of a loaded entity would show.
        ''' </summary>
        Friend Shared Function CambiosPendientes(Contexto As ObjectContext) As Boolean
            If Contexto Is Nothing Then Return False
            Contexto.DetectChanges()
            Return Contexto.ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Modified Or EntityState.Deleted).Any
        End Function

#End Region

#Region " Toolbar "

        Private Sub btNuevo_ItemClick(sender As Object, e As ItemClickEventArgs)
            Ejecuta(Sub() Nuevo())
        End Sub

        Private Sub btGuardar_ItemClick(sender As Object, e As ItemClickEventArgs)
            Ejecuta(Sub() Guardar(sender, e))
        End Sub

        Private Sub btEliminar_ItemClick(sender As Object, e As ItemClickEventArgs)
            If DXMessageBox.Show("¿Desea eliminar este registro?", Pantalla.Titulo, MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Return
            Ejecuta(Sub() Eliminar(sender, e))
        End Sub

        Private Sub btActualizar_ItemClick(sender As Object, e As ItemClickEventArgs)
            Ejecuta(Sub() RefrescaUC(True, False))
        End Sub

        Private Sub btImprimir_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not Permisos.Impresion OrElse ContenedorCL.bePlantilla.EditValue Is Nothing Then Return
            Ejecuta(Sub() RaiseEvent ImprimirPlantilla(sender, e, CInt(ContenedorCL.bePlantilla.EditValue)))
        End Sub

        Private Sub btEjecutar_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not Permisos.Otros OrElse ContenedorCL.beAcciones.EditValue Is Nothing Then Return
            Ejecuta(Sub() RaiseEvent EjecutarAccion(sender, e, CInt(ContenedorCL.beAcciones.EditValue)))
        End Sub

        Private Sub Ejecuta(Accion As Action)
            Try
                Accion()
            Catch ex As Exception
                Mensaje(TextoError(ex))
            End Try
        End Sub

#End Region

        Private Sub MuestraErrores(Mensajes As Hashtable)
            Dim textos As New List(Of String)
            If Mensajes IsNot Nothing Then textos.AddRange(Mensajes.Values.Cast(Of Object).Select(Function(m) CStr(m)))
            textos.AddRange(ErroresValidacion.Errores.Select(Function(x) x.Mensaje))
            If textos.Count > 0 Then Mensaje(String.Join(Environment.NewLine, textos.Distinct))
        End Sub

        Private Sub Mensaje(Texto As String)
            DXMessageBox.Show(Texto, Pantalla.Titulo)
        End Sub

        Friend Shared Function TextoError(ex As Exception) As String
            Do While ex.InnerException IsNot Nothing
                ex = ex.InnerException
            Loop
            Return ex.Message
        End Function

    End Class

End Namespace
