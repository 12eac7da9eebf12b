' Builds one monthly tuition invoice for an enrolment, and looks up the school centres and
' classrooms of an academic centre. GenerarFacturaMensual checks the course's billing form, the
' price and any earlier invoice for the period. It then fills a new facturas object with one
' detail line and returns it, without adding it to bd; otherwise it returns Nothing. The two list
' helpers query bd ordered by name or identifier and return an empty list when no centre id is
' given.
Imports tsl5.Extensiones

Partial Public Class Comun

    Public Shared Function GenerarFacturaMensual(bd As bdGarlaVan.calnoriaEntities, m As bdGarlaVan.matriculas, Annomes As Integer,
                Precio As Double) As bdGarlaVan.facturas
        Dim esMensual, esMensualSCA As Boolean
        Dim Existe As Boolean
        Dim AnnomesAnterior As Integer
        Dim producto, productomen As bdGarlaVan.productos
        Dim fechaEmision As Date

        ' First throws when no product has the code, so both codes must exist in productos.
        producto = (From p In bd.productos Select p Where p.Codigo = "CURMENCI").First
        productomen = (From p In bd.productos Select p Where p.Codigo = "CURMENSI").First

        'Solo se considera el mensual, no el trimestral
        esMensual = m.cursos.enumeraciones.Codigo = "FORCOB.MENSUAL"
        esMensualSCA = m.cursos.enumeraciones.Codigo = "FORCOB.MENSUALSCA"
        fechaEmision = AhoraMysql(bd)

        ' Only June gets an earlier period: 202406 gives (2024 - 1) * 100 + 9 = 202309. For every
        ' other month AnnomesAnterior stays 0.
        If Annomes Mod 100 = 6 Then
            AnnomesAnterior = (Annomes \ 100 - 1) * 100 + 9
        End If

        If Precio > 0 And (esMensual Or esMensualSCA) Then
            If esMensual Or esMensualSCA Then
                If Annomes > 0 Then
                    ' For MENSUALSCA in June, the duplicate check looks for this enrolment's
                    ' invoice of the previous September, not of June. Otherwise it looks for one
                    ' whose Mes equals Annomes.
                    If AnnomesAnterior > 0 And esMensualSCA Then
                        Existe = (From f In bd.facturas Where f.idMatricula = m.idmatricula And f.Mes = AnnomesAnterior Select f.idFactura).Count > 0
                    Else
                        Existe = (From f In bd.facturas Where f.idMatricula = m.idmatricula And f.Mes = Annomes Select f.idFactura).Count > 0
                    End If

                Else
                    ' A period of zero or less counts as already invoiced, so no invoice is built.
                    Existe = True
                End If
            Else
                'Son trimestrales, en la factura queda recogido el trimestre laboral
                Existe = (From f In bd.facturas Where f.idMatricula = m.idmatricula Select f.idFactura).Count > 0
            End If

            If Not Existe Then
                Dim factura As New bdGarlaVan.facturas
                Dim detalle As New bdGarlaVan.detallesfacturas
                factura.idUsuarioCreador = dsc.idUsuario
                detalle.Cantidad = 1

                factura.FechaEmision = fechaEmision
                factura.idMatricula = m.idmatricula
                factura.idAlumno = m.idAlumno
                factura.idCentroAcademico = m.alumnos.idCentroAcademico

                factura.DocumentoIdentidad = m.alumnos.DocumentoIdentidad
                factura.RazonSocial = m.alumnos.NombreCompletoMayusculas
                If m.alumnos.municipios IsNot Nothing Then factura.Municipio = m.alumnos.municipios.Nombre
                If m.alumnos.municipios IsNot Nothing Then factura.Provincia = m.alumnos.municipios.provincias.Nombre
                factura.CodigoPostal = m.alumnos.CodigoPostal
                factura.Direccion = m.alumnos.Direccion

                ' Each billing field replaces the student's ordinary value only when it is
                ' non-empty. NothingAVacio lets a Nothing value compare as empty.
                If m.alumnos.RazonSocialFacturacion.NothingAVacio <> "" Then factura.RazonSocial = m.alumnos.RazonSocialFacturacion
                If m.alumnos.CodigoMunicipioFacturacion.NothingAVacio <> "" Then factura.Municipio = m.alumnos.municipios1.Nombre
                If m.alumnos.CodigoMunicipioFacturacion.NothingAVacio <> "" Then factura.Provincia = m.alumnos.municipios1.provincias.Nombre
                If m.alumnos.CodigoPostalFacturacion.NothingAVacio <> "" Then factura.CodigoPostal = m.alumnos.CodigoPostalFacturacion
                If m.alumnos.DireccionFacturacion.NothingAVacio <> "" Then factura.Direccion = m.alumnos.DireccionFacturacion
                If m.alumnos.DocumentoIdentidadFacturacion.NothingAVacio <> "" Then factura.DocumentoIdentidad = m.alumnos.DocumentoIdentidadFacturacion

                If esMensual Or esMensualSCA Then factura.Mes = Annomes

                Dim coeficiente As Double = 1
                ' June is billed at half price: Precio 120 gives 60 for the base, the line price
                ' and the line amount.
                If (m.cursos.enumeraciones.Codigo = "FORCOB.MENSUAL" Or m.cursos.enumeraciones.Codigo = "FORCOB.MENSUALSCA") And
                        (Annomes Mod 100 = 6) Then coeficiente = 0.5

                factura.Importe = Precio * coeficiente
                factura.PorcentajeIVA = 0
                factura.BaseImponible = Precio * coeficiente
                factura.ImporteIVA = 0
                detalle.idProducto = productomen.idProducto
                detalle.Precio = Precio * coeficiente
                detalle.Importe = Precio * coeficiente
                ' The year comes from Int(Annomes / 100): 202406 / 100 = 2024.06, which gives
                ' 2024.
                detalle.Concepto = productomen.Descripcion & " " &
                    "Mensualidad " & tsl5.Utilidades.MesCastellano(Annomes Mod 100) & " " &
                    String.Format("{0}", Int(Annomes / 100))

                ' The withholding rate comes from the student's enumeraciones2.ValorNumerico1, and
                ' the amount is rounded to cents. Value throws if that number is empty.
                If m.alumnos.idTipoIRPF IsNot Nothing Then
                    factura.PorcentajeIRPF = m.alumnos.enumeraciones2.ValorNumerico1.Value
                    factura.IRPF = Math.Round(factura.BaseImponible * factura.PorcentajeIRPF / 100, 2)
                Else
                    factura.PorcentajeIRPF = 0
                    factura.IRPF = 0
                End If
                ' Importe is recomputed net of withholding: base 100, VAT 0 and IRPF 15% give 85.
                ' That is also the starting pending amount.
                factura.Importe = factura.BaseImponible + factura.ImporteIVA - factura.IRPF
                factura.ImportePendiente = factura.Importe

                ' The detail line reaches the database only through this navigation collection,
                ' once the caller saves the invoice.
                factura.detallesfacturas.Add(detalle)
                Return factura
            End If
        End If
        Return Nothing
    End Function

    Friend Shared Function ObtieneListaCentrosEscolares(bd As bdGarlaVan.calnoriaEntities,
       idCentroAcademico As Integer?, idCentroPrincipal As Integer?) As List(Of bdGarlaVan.centrosescolares)
        If idCentroAcademico Is Nothing Then Return New List(Of bdGarlaVan.centrosescolares)
        Dim vListaCent = (From x In bd.centrosescolares Where x.idCentroAcademico = idCentroAcademico Order By x.Nombre).ToList
        ' The principal centre's schools are used only when the academic centre itself has none.
        If vListaCent.Count() = 0 AndAlso idCentroPrincipal IsNot Nothing Then
            vListaCent = (From x In bd.centrosescolares Where x.idCentroAcademico = idCentroPrincipal Order By x.Nombre).ToList
        End If
        Return vListaCent
    End Function

    Friend Shared Function ObtieneListaAulas(bd As bdGarlaVan.calnoriaEntities, idCentroAcademico As Integer?) As List(Of bdGarlaVan.aulas)
        ' With no centre id, an empty list is returned instead of querying.
        If idCentroAcademico Is Nothing Then Return New List(Of bdGarlaVan.aulas)
        Dim vLista = (From x In bd.aulas Where x.idCentroAcademico = idCentroAcademico Order By x.Identificador).ToList
        Return vLista
    End Function

End Class
