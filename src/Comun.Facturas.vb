' Builds unsaved invoice entities, each a facturas header with detallesfacturas lines, for three
' cases: Trinity exam fees on a matriculas row, one product billed to a student, and a set of work
' albaranes billed to a client. The student builders copy identity and address from the student
' and let each non-empty Facturacion field override it. All three set VAT to zero and compute
' Importe as BaseImponible + ImporteIVA - IRPF. None of them saves or sets NumeroFactura or
' FechaFactura. ObtieneNumeroFactura takes the next number from a series counter and saves it on
' its own connection, and ObtieneUltimaFechaFactura reports the latest numbered invoice date of a
' series.
Imports System.Data.Entity
Imports System.Data.Objects.SqlClient
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports System.Security.AccessControl
Imports System.Windows.Markup
Imports System.Windows.Shell
Imports bd = bdGarlaVan
Imports bdGarlaVan
Imports DevExpress.DataAccess.ObjectBinding
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.RichEdit
Imports PKICOAS
Imports tsl5
Imports tsl5.Extensiones
Imports tsl5.Datos
Imports tsWPF

Partial Public Class Comun

    ''' <summary>
    ''' Returns a one-line invoice for the matriculation's Trinity level without adding it to the
    ''' context, so the caller decides whether to save it.
    ''' </summary>
    Friend Shared Function GenerarFacturaTasasTrinity(bd As m3academiaEntities, mt As matriculas) As bd.facturas
        '44910 Facturación servicio Tasas Examen
        Dim producto = (From p In bd.productos Where p.Codigo = "TASASTRINITY").First

        Dim a = mt.alumnos
        Dim c = mt.cursos

        Dim r As New facturas With {.idUsuarioCreador = dsc.idUsuario}
        Dim df As New detallesfacturas With {.Cantidad = 1.0}

        r.FechaEmision = AhoraMysql(bd)
        r.idAlumno = a.idAlumno
        r.idCentroAcademico = a.idCentroAcademico
        r.DocumentoIdentidad = a.DocumentoIdentidad
        r.RazonSocial = a.NombreCompletoMayusculas
        ' When the student has no municipality code, Municipio and Provincia start empty rather
        ' than failing on the navigation property.
        r.Municipio = If(a.CodigoMunicipio.NothingAVacio = "", "", a.municipios.Nombre)
        r.Provincia = If(a.CodigoMunicipio.NothingAVacio = "", "", a.municipios.provincias.Nombre)
        r.CodigoPostal = a.CodigoPostal
        r.Direccion = a.Direccion
        r.idMatricula = mt.idmatricula

        ' Billing fields override the personal ones only when non-empty, so a student with just a
        ' billing address keeps the personal name and document.
        If a.RazonSocialFacturacion <> "" Then
            r.RazonSocial = a.RazonSocialFacturacion
        End If
        If a.CodigoMunicipioFacturacion.NothingAVacio <> "" Then
            r.Municipio = a.municipios1.Nombre
        End If
        If a.CodigoMunicipioFacturacion.NothingAVacio <> "" Then
            r.Provincia = a.municipios1.provincias.Nombre
        End If
        If a.CodigoPostalFacturacion.NothingAVacio <> "" Then
            r.CodigoPostal = a.CodigoPostalFacturacion
        End If
        If a.DireccionFacturacion.NothingAVacio <> "" Then
            r.Direccion = a.DireccionFacturacion
        End If
        If a.DocumentoIdentidadFacturacion.NothingAVacio <> "" Then
            r.DocumentoIdentidad = a.DocumentoIdentidadFacturacion
        End If


        ' A price stored on the matriculation takes precedence; with none, the level's PrecioVenta
        ' is billed, and the header and the single line carry the same amount.
        If mt.PrecioTrinity Is Nothing Then
            r.Importe = mt.nivelestrinity.PrecioVenta
            r.BaseImponible = mt.nivelestrinity.PrecioVenta
            df.Precio = mt.nivelestrinity.PrecioVenta
            df.Importe = mt.nivelestrinity.PrecioVenta
        Else
            r.Importe = mt.PrecioTrinity
            r.BaseImponible = mt.PrecioTrinity
            df.Precio = mt.PrecioTrinity
            df.Importe = mt.PrecioTrinity
        End If

        r.PorcentajeIVA = 0.0
        r.ImporteIVA = 0.0

        df.idProducto = producto.idProducto
        df.Concepto = "Tasas Trinity Nivel " & mt.nivelestrinity.Descripcion

        ' ImportePendiente copies Importe here, before the IRPF deduction below recomputes
        ' Importe.
        r.ImportePendiente = r.Importe

        'IRPF
        If a.idTipoIRPF Is Nothing Then
            r.PorcentajeIRPF = 0
            r.IRPF = 0
        Else
            ' The withholding percentage comes from the student's IRPF type; for a base of 200 and
            ' 15 percent, IRPF is 30.00 and Importe becomes 200 + 0 - 30 = 170.
            r.PorcentajeIRPF = a.enumeraciones2.ValorNumerico1
            r.IRPF = Math.Round(r.BaseImponible * r.PorcentajeIRPF / 100.0, 2)
        End If

        r.Importe = r.BaseImponible + r.ImporteIVA - r.IRPF

        r.detallesfacturas.Add(df)

        Return r

    End Function

    ''' <summary>
    ''' Bills one unit of the given product at Precio; Detalle replaces the product description as
    ''' the line text when supplied.
    ''' </summary>
    Friend Shared Function GenerarFactura1Producto(bd As m3academiaEntities, alumno As bd.alumnos, idProducto As Integer, Precio As Double, Optional Detalle As String = "") As bd.facturas
        ' The Catch rethrows unchanged, so any failure, including a missing product, reaches the
        ' caller with its original stack.
        Try
            Dim producto = (From p In bd.productos Where p.idProducto = idProducto).First

            Dim r As New facturas With {.idUsuarioCreador = dsc.idUsuario}
            Dim df As New detallesfacturas With {.Cantidad = 1.0}

            r.FechaEmision = AhoraMysql(bd)
            r.idAlumno = alumno.idAlumno
            r.DocumentoIdentidad = alumno.DocumentoIdentidad
            r.RazonSocial = alumno.NombreCompletoMayusculas
            ' Each level of the municipality chain is checked for Nothing, so a student without a
            ' municipality or province leaves those fields unset.
            If Not alumno.municipios Is Nothing Then r.Municipio = alumno.municipios.Nombre
            If Not alumno.municipios Is Nothing AndAlso Not alumno.municipios.provincias Is Nothing Then r.Provincia = alumno.municipios.provincias.Nombre
            r.CodigoPostal = alumno.CodigoPostal
            r.Direccion = alumno.Direccion

            If alumno.RazonSocialFacturacion <> "" Then
                r.RazonSocial = alumno.RazonSocialFacturacion
            End If
            If alumno.CodigoMunicipioFacturacion.NothingAVacio <> "" Then
                r.Municipio = alumno.municipios1.Nombre
            End If
            If alumno.CodigoMunicipioFacturacion.NothingAVacio <> "" Then
                r.Provincia = alumno.municipios1.provincias.Nombre
            End If
            If alumno.CodigoPostalFacturacion.NothingAVacio <> "" Then
                r.CodigoPostal = alumno.CodigoPostalFacturacion
            End If
            If alumno.DireccionFacturacion.NothingAVacio <> "" Then
                r.Direccion = alumno.DireccionFacturacion
            End If
            If alumno.DocumentoIdentidadFacturacion.NothingAVacio <> "" Then
                r.DocumentoIdentidad = alumno.DocumentoIdentidadFacturacion
            End If

            r.idCentroAcademico = alumno.idCentroAcademico

            r.Importe = Precio
            r.PorcentajeIVA = 0.0
            r.BaseImponible = Precio
            r.ImporteIVA = 0.0

            df.idProducto = producto.idProducto
            df.Precio = Precio
            df.Importe = Precio
            ' An empty Detalle, the default, falls back to the product's own description.
            If Detalle = "" Then
                df.Concepto = producto.Descripcion
            Else
                df.Concepto = Detalle
            End If

            r.ImportePendiente = r.Importe

            'IRPF
            If alumno.idTipoIRPF Is Nothing Then
                r.PorcentajeIRPF = 0
                r.IRPF = 0
            Else
                r.PorcentajeIRPF = alumno.enumeraciones2.ValorNumerico1
                r.IRPF = Math.Round(r.BaseImponible * r.PorcentajeIRPF / 100.0, 2)
            End If

            r.Importe = r.BaseImponible + r.ImporteIVA - r.IRPF

            r.detallesfacturas.Add(df)

            Return r
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Builds one invoice for a client with a line per albaran, each quantity taken from
    ''' NumeroHoras and linked back through idAlbaranTrabajo.
    ''' </summary>
    Friend Shared Function GenerarFacturaAlbaranes(bd As m3academiaEntities, cliente As bd.clientes, albaranes As List(Of bd.albaranestrabajo)) As bd.facturas
        Dim producto = (From p In bd.productos Where p.Codigo = "ALBTRA").First
        'Primero la cabecera
        Dim r As New facturas With {.idUsuarioCreador = dsc.idUsuario}
        r.FechaEmision = AhoraMysql(bd)
        r.idAlumno = Nothing
        r.idCliente = cliente.idCliente
        r.DocumentoIdentidad = cliente.CIF
        r.RazonSocial = cliente.RazonSocial
        r.Municipio = cliente.municipios.Nombre
        r.Provincia = cliente.municipios.provincias.Nombre
        r.CodigoPostal = cliente.CodigoPostal
        r.Direccion = cliente.Direccion
        r.BaseImponible = 0.0
        ' The series comes from the client here, unlike the student builders.
        r.idSerieFactura = cliente.idSerieFactura

        For Each a As albaranestrabajo In albaranes
            Dim l As New bdGarlaVan.detallesfacturas
            l.Cantidad = a.NumeroHoras
            l.idProducto = producto.idProducto
            l.Precio = a.Precio
            l.Importe = a.Importe
            l.Concepto = a.Descripcion
            l.idAlbaranTrabajo = a.idAlbaran
            ' The base is the sum of the albaran amounts; albaranes of 100 and 50 give a base and
            ' Importe of 150, since VAT and IRPF are zero.
            r.BaseImponible += a.Importe
            r.detallesfacturas.Add(l)
        Next

        r.PorcentajeIVA = 0.0
        r.ImporteIVA = 0.0

        r.PorcentajeIRPF = 0.0
        r.IRPF = 0.0

        r.Importe = r.BaseImponible + r.ImporteIVA - r.IRPF
        r.ImportePendiente = r.Importe

        Return r
    End Function

    ''' <summary>
    ''' Returns the next formatted number for the series; FechaFactura is ByRef and may be moved
    ''' forward when RecalculaFechaFactura is True.
    ''' </summary>
    Public Shared Function ObtieneNumeroFactura(idSerie As Integer, ByRef FechaFactura As Date, Optional RecalculaFechaFactura As Boolean = False) As String
        Dim bd = Utilidades.NuevaConexion(Utilidades.bbdd, False, False)
        Dim ii = FechaFactura.Year
        Dim inicio As DateTime = New DateTime(ii, 1, 1)
        Dim fin As DateTime = New DateTime(ii + 1, 1, 1)
        ' First throws if the series id does not exist.
        Dim serie = (From s In bd.seriesfacturas Where s.idSerieFactura = idSerie).First
        ' Only invoices dated in the same calendar year as FechaFactura are considered, so
        ' numbering restarts each year.
        Dim ultimaFactura = From f In bd.facturas Where f.idSerieFactura = idSerie And f.FechaFactura >= inicio And f.FechaFactura < fin Order By f.NumeroFactura Descending
        If ultimaFactura.Count = 0 Then
            serie.AnnoActual = FechaFactura.Year
            ' The first invoice of a year resets the counter to the year's last two digits times
            ' 100000; for a year ending in 5 it becomes 500000, and the number below is
            ' Serie-0500001.
            serie.Contador = (FechaFactura.Year Mod 100) * 100000
        Else
            ' The invoice with the highest number in the year is compared by date; if it is later,
            ' the requested date is either raised to match it or rejected.
            If ultimaFactura.First.FechaFactura > FechaFactura Then
                If RecalculaFechaFactura Then
                    FechaFactura = ultimaFactura.First.FechaFactura
                Else
                    Throw New Exception("Existen Facturas con una fecha posterior a la elegida")
                End If
            End If
        End If
        serie.Contador += 1
        ' The counter is padded to seven digits with leading zeros and joined to the series prefix
        ' with a hyphen.
        Dim fi As Object = serie.Serie & "-" & serie.Contador.ToString.PadLeft(7, "0"c)
        ' The incremented counter is saved on this separate context, so the number is taken even
        ' if the caller never saves the invoice.
        bd.SaveChanges()

        Return fi
    End Function

    Public Shared Function ObtieneUltimaFechaFactura(bd As m3academiaEntities, idSerie As Integer) As DateTime
        ' Only invoices that already have a number count, ordered by date so First is the latest.
        Dim ultimaFactura = From f In bd.facturas Where f.idSerieFactura = idSerie And f.NumeroFactura IsNot Nothing Order By f.FechaFactura Descending
        If ultimaFactura.Count > 0 Then
            Return ultimaFactura.First.FechaFactura
        Else
            ' With no numbered invoices in the series, the current time from AhoraMysql is
            ' returned instead.
            Return AhoraMysql(bd)
        End If
    End Function


End Class
