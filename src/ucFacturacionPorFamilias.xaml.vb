' A WPF user control that lists invoice detail lines, filtered by product family and by an
' emission-date range, in a grid. It plugs into the ApLineas host through IApLineas. The host must
' call ObtieneContexto before anything else, because it creates the bd context that every query
' and permission lookup uses. EstableceDataContext fills the filter editors and loads the first
' result. After that, each change to a filter editor reruns ObtieneDetallesFacturas, which
' rebuilds the query and resets the grid. Clicking an invoice or customer cell opens that record
' in a new document tab.
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Editors
Imports System.Data.Entity
Imports tsWPF
Imports System.Data.Objects
Imports tsZIP

Public Class ucFacturacionPorFamilias
    Implements IApLineas
    ''' <summary>
    ''' Context created by ObtieneContexto and shared by all queries here; it stays Nothing until
    ''' that call.
    ''' </summary>
    Dim bd As m3academiaEntities
    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Facturacion Por Productos"
        End Get
    End Property

    ''' <summary>
    ''' Handles navigation from a grid cell, chosen by the lower-cased field name of the column. It
    ''' opens a new editor control for the row under the cursor, passing the host's configuration
    ''' and the record id.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar

        Select Case Celda.Column.FieldName.ToLower

            Case "idfactura"
                Dim f As detallesfacturas = gc.CurrentItem
                Dim idFactura As Integer = f.idFactura
                Dim uc As New ucFactura

                Dim main As dxwInicio = Window.GetWindow(Me)
                AbrirUcCL(uc, main.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idFactura, True)


            Case "facturas.razonsocial", "facturas.alumnos.nombrecompletomayusculas"
                Dim f As detallesfacturas = gc.CurrentItem
                Dim fact As facturas = f.facturas
                ' A linked student takes priority over a client. If the invoice has neither, the
                ' click does nothing.
                If fact.idAlumno IsNot Nothing Then
                    Dim idalumn As Integer = fact.idAlumno
                    Dim uc As New ucAlumno
                    Dim main As dxwInicio = Window.GetWindow(Me)
                    AbrirUcCL(uc, main.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idalumn, True)
                Else
                    If fact.idCliente IsNot Nothing Then
                        Dim idCliente As Integer = fact.idCliente
                        Dim uc As New ucCliente
                        Dim main As dxwInicio = Window.GetWindow(Me)
                        AbrirUcCL(uc, main.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idCliente, True)
                    End If
                End If
        End Select

    End Sub

    Dim DataContextEstablecido As Boolean = False


    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try

            ' When a date editor is empty it is set to today, so the first load covers a single
            ' day.
            Dim hoy As Date = AhoraMysql(bd)

            If teFechaInicial.EditValue Is Nothing Then
                teFechaInicial.EditValue = hoy
            End If
            If teFechaFinal.EditValue Is Nothing Then
                teFechaFinal.EditValue = hoy
            End If
            Dim fams As List(Of bdGarlaVan.enumeraciones) = (From e In bd.enumeraciones
                                      Where e.gruposenumeraciones.Grupo = "FAMPRO"
                                      Order By e.Descripcion
                                      Select e).ToList
            ' The synthetic id 0 means "all families"; ObtieneDetallesFacturas treats ave = 0 as
            ' no family filter.
            fams.Insert(0, New bdGarlaVan.enumeraciones With {.idEnumeracion = 0, .Descripcion = "** TODAS **"})
            cbFamilia.ItemsSource = fams
            ' Setting the editor values raises their EditValueChanged handlers, each of which
            ' reruns the query before the explicit load below.
            cbFamilia.EditValue = 0
            DataContextEstablecido = True

            Dim dfac As List(Of detallesfacturas) = ObtieneDetallesFacturas()

            DataContext = dfac


        Catch ex As Exception
            ' On any error the message is shown and the caller's DataContext is left as it was.
            MsgBox(ex.Message)
            Return
        End Try

    End Sub
    Private Function ObtieneDetallesFacturas() As List(Of detallesfacturas)
        Dim ave As Integer = cbFamilia.EditValue
        Dim dfac As List(Of detallesfacturas)
        Dim consulta As IQueryable(Of detallesfacturas)

        ' For example, ave = 3 keeps only lines whose product has idFamilia 3, while ave = 0 makes
        ' the condition true for every line.
        consulta = From x In bd.detallesfacturas
                   Where x.productos.idFamilia = ave Or ave = 0
                   Select x

        If teFechaInicial.EditValue IsNot Nothing Then
            ' Both bounds drop the time of day and are inclusive, so a range from day A to day B
            ' compares FechaEmision against midnight of A and midnight of B.
            Dim avf As Date = DirectCast(teFechaInicial.EditValue, Date).Date
            consulta = From x In consulta
                       Where x.facturas.FechaEmision >= avf
                       Select x
        End If

        If teFechaFinal.EditValue IsNot Nothing Then
            Dim avg As Date = DirectCast(teFechaFinal.EditValue, Date).Date
            consulta = From x In consulta
                       Where x.facturas.FechaEmision <= avg
                       Select x
        End If

        ' The Include eager-loads the invoice, its student and the student's academic centre, so
        ' columns bound to paths such as facturas.razonsocial can be read. ToList runs the query
        ' once.
        dfac = consulta.Include("facturas.alumnos.centrosacademicos").ToList
        gc.ItemsSource = dfac
        Return dfac
    End Function
    'Lectura/Escritura de datos
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "detallesfacturas"
        End Get
    End Property
    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub
    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        Me.ApLineas = ApLin

    End Sub
    ''' <summary>
    ''' Opens a fresh context on the first database of the client connection and keeps it in bd for
    ''' later calls.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions reuse the "AP.FACTURAS" entry for the current user. Delete and create are
        ' then forced off, which matches the empty Nuevo.
        Dim perm As Permisos = Comun.ObtienePermisos(bd, "AP.FACTURAS", ApLineas.dsc.idUsuario)
        perm.Eliminar = False
        perm.Nuevos = False
        Return perm
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idDetalleFactura"

    End Function

    Private Sub gc_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs)
    End Sub

    ''' <summary>
    ''' Each of the three filter handlers reloads the grid. The returned list is discarded, because
    ''' ObtieneDetallesFacturas already assigns it to gc.
    ''' </summary>
    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        ObtieneDetallesFacturas()

    End Sub

    Private Sub cbFamilia_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbFamilia.EditValueChanged
        ObtieneDetallesFacturas()
    End Sub

    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        ObtieneDetallesFacturas()
    End Sub
End Class
