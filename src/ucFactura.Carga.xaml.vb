' Loads an invoice into the editor and, once it is saved, links it to a customer record and
' refreshes its products. With no key, ObtieneDataContext builds a new facturas prefilled from the
' selected student or client; with a key it loads the stored invoice and looks up the class tied
' to its enrolment. Both paths bind the same invoice to the header, detail grid, receipts grid and
' town list through the shared bd context. apCL_DespuesGuardar later reads that invoice back from
' apCL.DataContext and saves through the same bd.
Imports tsWPF
Imports tsl5.Extensiones
Imports bdGarlaVan
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Core
Imports System.Windows

Partial Public Class ucFactura
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Returns the object that becomes the form's data context; a Nothing key means a new invoice.
    ''' BackGround is not read here.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) Implements IApCabLin.ObtieneDataContext

        Dim fra As New facturas
        If ValorCampoIndice Is Nothing Then
            'intentamos cargar datos del alumno/cliente
            If idAlumno.HasValue Then
                ' First throws if idAlumno matches no student.
                Dim alumno = bd.alumnos.First(Function(x) x.idAlumno = idAlumno)
                With alumno
                    fra.DocumentoIdentidad = .DocumentoIdentidad
                    fra.RazonSocial = .NombreCompletoMayusculas
                    fra.Direccion = .Direccion
                    fra.CodigoPostal = .CodigoPostal
                    fra.Municipio = If(.municipios Is Nothing, "", .municipios.Nombre)
                    fra.Provincia = If(.municipios Is Nothing, "", .municipios.provincias.Nombre)
                    ' A billing field replaces the general one only when it is non-empty, so a
                    ' blank RazonSocialFacturacion keeps NombreCompletoMayusculas.
                    If .DocumentoIdentidadFacturacion.NothingAVacio <> "" Then fra.DocumentoIdentidad = .DocumentoIdentidadFacturacion
                    If .RazonSocialFacturacion.NothingAVacio <> "" Then fra.RazonSocial = .RazonSocialFacturacion
                    If .DireccionFacturacion.NothingAVacio <> "" Then fra.Direccion = .DireccionFacturacion
                    If .CodigoPostalFacturacion.NothingAVacio <> "" Then fra.CodigoPostal = .CodigoPostalFacturacion
                    ' When a billing municipality code is set, town and province come from
                    ' municipios1 instead of municipios.
                    If .CodigoMunicipioFacturacion <> "" Then fra.Municipio = .municipios1.Nombre
                    If .CodigoMunicipioFacturacion <> "" Then fra.Provincia = .municipios1.provincias.Nombre
                    fra.idAlumno = idAlumno
                    fra.alumnos = alumno
                    fra.idCentroAcademico = .idCentroAcademico
                End With
            ElseIf idCliente.HasValue Then
                ' Client data is used only when there is no idAlumno, and it also supplies the
                ' invoice series.
                Dim cliente = bd.clientes.First(Function(x) x.idCliente = idCliente)
                With cliente
                    fra.DocumentoIdentidad = .CIF.NothingAVacio
                    fra.RazonSocial = .RazonSocial
                    fra.Direccion = .Direccion.NothingAVacio
                    fra.CodigoPostal = .CodigoPostal.NothingAVacio
                    If .municipios IsNot Nothing Then fra.Municipio = .municipios.Nombre
                    If .municipios IsNot Nothing Then fra.Provincia = .municipios.provincias.Nombre
                    fra.idCliente = idCliente
                    fra.idSerieFactura = .idSerieFactura
                    fra.clientes = cliente
                End With
            End If

            ' New invoices offer only products with no FechaBaja outside the FAMPRO.SOLOSTOCKS
            ' family; First throws if that enumeration row does not exist.
            Dim idFamiliaSoloStocks = bd.enumeraciones.First(Function(x) x.Codigo = "FAMPRO.SOLOSTOCKS").idEnumeracion
            cbProductos.ItemsSource = (From X As productos In bd.productos Where X.FechaBaja.HasValue = False And X.idFamilia <> idFamiliaSoloStocks).ToList
        Else
            ' CInt requires the key to be numeric.
            Dim idFactura As Integer = CInt(ValorCampoIndice)
            fra = (From c In bd.facturas Select c Where c.idFactura = idFactura).First
            If Not fra.idMatricula.HasValue Then
                ' With no idMatricula on the invoice, the enrolment is found the other way,
                ' through its idFacturaMatricula; If(..., False) turns a null comparison into
                ' False.
                With From m In bd.matriculas Where If(m.idFacturaMatricula = fra.idFactura, False)
                    If .Count > 0 Then
                        Dim idMatriculaFactura As Integer = .First.idmatricula
                        ' Only the first class of the first matching enrolment is shown. The panel
                        ' is cleared otherwise, so a previous invoice's class does not stay
                        ' visible.
                        Dim lsClases = (From a In bd.alumnosclases Where a.idMatricula = idMatriculaFactura Select a.clases).ToList
                        If lsClases IsNot Nothing AndAlso lsClases.Count > 0 Then
                            lgDatosClase.DataContext = lsClases.First
                        Else
                            lgDatosClase.DataContext = Nothing
                        End If
                    Else
                        lgDatosClase.DataContext = Nothing
                    End If
                End With
            Else
                With From a In bd.alumnosclases Where If(a.idMatricula = fra.idMatricula, False) Select a.clases
                    If .Count > 0 Then
                        lgDatosClase.DataContext = .First
                    Else
                        lgDatosClase.DataContext = Nothing
                    End If
                End With
            End If

            ' Stored invoices list every product, including those with FechaBaja set, unlike new
            ' ones.
            cbProductos.ItemsSource = From p In bd.productos

        End If

        teAnnomes.DataContext = fra
        gcDetalle.ItemsSource = fra.detallesfacturas
        gcRecibos.ItemsSource = fra.recibos
        cbPoblacion.ItemsSource = poblaciones.ObtieneListaPoblaciones(bd)
        Return fra

    End Function
    ''' <summary>
    ''' Runs after apCL saves; Cancelar is not read.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Try
            Dim fra = DirectCast(apCL.DataContext, facturas)
            ' The inner Try shows customer-linking errors and lets the stock update below still
            ' run.
            Try
            'asegurarnos que existe el cliente y si no lo creamos SOLO SI ES UN CIF DE EMPRESA
            If Not fra.idCliente.HasValue Then
                ' A client whose CIF equals the invoice's DocumentoIdentidad is linked and saved
                ' at once.
                If bd.clientes.Any(Function(x) x.CIF = fra.DocumentoIdentidad) Then
                    fra.idCliente = bd.clientes.First(Function(x) x.CIF = fra.DocumentoIdentidad).idCliente
                    bd.SaveChanges()
                Else
                    If fra.DocumentoIdentidad.NothingAVacio.Length > 0 Then
                        ' Only the first character is checked, lowercased. "B12345678" gives "b",
                        ' which is not in the list, so a client is created. "12345678Z" gives "1",
                        ' which is in the list, so nothing is created.
                        If Not "1234567890XxYyZzMmLlKk".Contains(fra.DocumentoIdentidad.ToLower.Substring(0, 1)) Then
                            'se da de alta
                            Dim nuevoCliente As New clientes
                            With nuevoCliente
                                .CIF = fra.DocumentoIdentidad
                                .RazonSocial = fra.RazonSocial
                                ' The municipality is found through its postal codes; First throws
                                ' if none has fra.CodigoPostal, and the inner Catch reports it.
                                If fra.CodigoPostal.NothingAVacio <> "" Then .CodigoMunicipio = bd.municipios.First(Function(x) x.codigospostales.Any(Function(y) y.CodigoPostal = fra.CodigoPostal)).CodigoMunicipio
                                .CodigoPostal = fra.CodigoPostal
                                .FechaAlta = Comun.AhoraMysql(bd)
                                .idUsuarioCreador = Comun.dsc.idUsuario
                                .Direccion = fra.Direccion
                                .idCentroAcademico = fra.idCentroAcademico
                            End With
                            bd.AddToclientes(nuevoCliente)
                            ' Setting the navigation property links the invoice to the new client
                            ' when SaveChanges runs.
                            fra.clientes = nuevoCliente
                            bd.SaveChanges()
                        End If
                    End If
                End If
            End If
            Catch ex As Exception
                DXMessageBox.Show(ex.Message, "Atención")
            End Try
            'ok, seguimos
            'update de stock si se ha modificado
            For Each dt In fra.detallesfacturas
                ' Each detail line's product is refreshed through ActualizaProducto with the
                ' shared context.
                dt.productos.ActualizaProducto(bd)
            Next

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub
End Class
