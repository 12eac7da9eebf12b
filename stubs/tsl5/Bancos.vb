' Stand-in for the banking part of tsl5 (tsl5 assembly): IBAN check and the SEPA direct-debit file
' in the Spanish flat format "Cuaderno 19.14" (SEPA Core adeudos, records of 600 characters).
' Namespace Bancos at the global level, so that Bancos.X in the screens does not bind to the
' entity class bdGarlaVan.bancos. Only the obligatory records are written (01, 02, 03, 04, 05,
' 99); the ultimate creditor / ultimate debtor fields, which the screen leaves empty, have no place.
Imports System.IO
Imports System.Text
Imports tsl5.Extensiones

Namespace Global.Bancos

    Public Enum CategoriaPropositoEnum
        SalarioEmpleadosPensiones
    End Enum

    Public Enum TiposAdeudosEnum
        CORE
    End Enum

    Public NotInheritable Class Genericas
        ''' <summary>True when the IBAN (spaces allowed) has a valid length and check digits (ISO 13616).</summary>
        Public Shared Function IBANCorrecto(iban As String) As Boolean
            If iban Is Nothing Then Return False
            iban = iban.Replace(" ", "").ToUpper
            If iban.Length < 15 OrElse iban.Length > 34 OrElse Not Text.RegularExpressions.Regex.IsMatch(iban, "^[A-Z]{2}\d{2}[A-Z0-9]+$") Then Return False
            If iban.StartsWith("ES") AndAlso iban.Length <> 24 Then Return False
            Return Modulo97(iban.Substring(4) & iban.Substring(0, 4)) = 1
        End Function

        ''' <summary>Remainder by 97 of the text with letters as numbers (A = 10 ... Z = 35).</summary>
        Friend Shared Function Modulo97(texto As String) As Integer
            Dim resto As Integer = 0
            For Each c As Char In texto
                Dim v As Integer = If(Char.IsDigit(c), AscW(c) - AscW("0"c), AscW(c) - AscW("A"c) + 10)
                resto = (resto * If(v > 9, 100, 10) + v) Mod 97
            Next
            Return resto
        End Function
    End Class

End Namespace

Namespace Global.Bancos.SEPA

    Public Class CuentaBancaria
        Public Property IBAN As String
        Public Property BIC As String
    End Class

    Public Class DatosPresentador
        Public Property Nombre As String
        Public Property NIF As String
        Public Property Sufijo As String
        Public Property EntidadReceptora As String
        Public Property Oficina As String
        Public Property DOMICILIO As String
        Public Property CPO As String
        Public Property CIUDAD As String
        Public Property PAIS As String
    End Class

    Public Class DatosAcreedor
        Public Property Nombre As String
        Public Property NIF As String
        Public Property Sufijo As String
        Public Property CodigoPais As String
        Public Property CodigoPostal As String
        Public Property Direccion As String
        Public Property Municipio As String
        Public Property Provincia As String
        Public Property Libre1 As String
        Public Property Libre2 As String
        Public Property FechaCobro As Date
        Public Property CuentaAbono As New CuentaBancaria
        Public Property DatosRecibo As New List(Of DatosRecibo)
    End Class

    Public Class DatosRecibo
        Public Property CodigoReferencia As String
        Public Property CodigoReferenciaMandato As String
        Public Property Concepto As String
        Public Property NombreTitularDomiciliacion As String
        Public Property CodigoPaisDeudor As String
        Public Property DireccionDeudor1 As String
        Public Property DireccionDeudor2 As String
        Public Property DireccionDeudor3 As String
        Public Property IdentificacionDeudor As String
        Public Property IdentificacionDeudorEmisorCodigo As String
        Public Property IdentificacionTitularDomiciliacion As String
        Public Property IdentificacionTitularDomiciliacionEmisorCodigo As String
        Public Property IdentificacionUltimoAcreedor As String
        Public Property IdentificacionUltimoAcreedorEmisorCodigo As String
        Public Property Libre As String
        Public Property Libre2 As String
        Public Property NombreDeudor As String
        Public Property NombreUltimoAcreedor As String
        Public Property PropositoAdeudo As String
        Public Property TipoIdentificacionDeudor As String
        Public Property TipoIdentificacionUltimoAcreedor As String
        Public Property TITitularDomiciliacion As String
        Public Property Importe As Double
        Public Property FechaMandato As Date
        Public Property CategoriaProposito As CategoriaPropositoEnum
        Public Property TipoAdeudo As TiposAdeudosEnum
        Public Property CuentaAdeudo As New CuentaBancaria
    End Class

    Public Class DatosFichero
        Public Property Presentador As DatosPresentador
        Public Property FechaCargo As Date
        Public Property FechaSoporte As Date
        Public Property ReferenciaIdentificativa As String
        Public Property Acreedores As New List(Of DatosAcreedor)
    End Class

    Public NotInheritable Class Utilidades

        Private Const Version As String = "19143"

        ''' <summary>A date as the file writes it: AAAAMMDD.</summary>
        Public Shared Function FechaSEPA(fecha As Date) As String
            Return fecha.ToString("yyyyMMdd")
        End Function

        ''' <summary>
        ''' Creditor / presenter identifier (AT-02): country, two check digits (ISO 7064 mod 97-10
        ''' over the NIF and the country), the three-character business suffix, the NIF.
        ''' </summary>
        Friend Shared Function IdentificadorAcreedor(nif As String, sufijo As String, Optional pais As String = "ES") As String
            nif = Limpia(nif).Replace(" ", "").ToUpper
            Dim control As Integer = 98 - Genericas.Modulo97(nif & pais & "00")
            Return pais & control.ToString("00") & sufijo.NothingAVacio.PadLeft(3, "0"c) & nif
        End Function

        ''' <summary>Writes the whole 19.14 file (ISO-8859-1, CRLF after each record) into destino.</summary>
        Public Shared Sub GeneraFichero19_14(datos As DatosFichero, destino As Stream)
            Dim lineas As New List(Of String)
            Dim p As DatosPresentador = datos.Presentador
            lineas.Add("01" & Version & "001" & Campo(IdentificadorAcreedor(p.NIF, p.Sufijo), 35) & Campo(p.Nombre, 70) &
                       FechaSEPA(datos.FechaSoporte) &
                       Campo("PRE" & datos.FechaSoporte.ToString("yyyyMMddHHmmssfff") & "00" & Campo(datos.ReferenciaIdentificativa, 13), 35) &
                       Numero(p.EntidadReceptora, 4) & Numero(p.Oficina, 4) & Campo("", 434))
            Dim totalImporte As Long = 0, totalAdeudos As Integer = 0
            For Each a As DatosAcreedor In datos.Acreedores
                Dim id As String = IdentificadorAcreedor(a.NIF, a.Sufijo, If(String.IsNullOrEmpty(a.CodigoPais), "ES", a.CodigoPais))
                Dim fechaCobro As Date = If(a.FechaCobro = Nothing, datos.FechaCargo, a.FechaCobro)
                lineas.Add("02" & Version & "002" & Campo(id, 35) & FechaSEPA(fechaCobro) & Campo(a.Nombre, 70) &
                           Campo(a.Direccion, 50) & Campo(Trim(a.CodigoPostal.NothingAVacio & " " & a.Municipio.NothingAVacio), 50) &
                           Campo(a.Provincia, 40) & Campo(a.CodigoPais, 2) & Campo(a.CuentaAbono.IBAN.NothingAVacio.Replace(" ", ""), 34) & Campo("", 301))
                Dim importeAcreedor As Long = 0
                For Each r As DatosRecibo In a.DatosRecibo
                    Dim centimos As Long = CLng(Math.Round(r.Importe * 100, MidpointRounding.AwayFromZero))
                    importeAcreedor += centimos
                    lineas.Add("03" & Version & "003" & Campo(r.CodigoReferencia, 35) & Campo(r.CodigoReferenciaMandato, 35) &
                               "RCUR" & CodigoCategoria(r.CategoriaProposito) & Numero(centimos.ToString, 11) & FechaSEPA(r.FechaMandato) &
                               Campo(r.CuentaAdeudo.BIC, 11) &
                               Campo(If(r.NombreTitularDomiciliacion.NothingAVacio <> "", r.NombreTitularDomiciliacion, r.NombreDeudor), 70) &
                               Campo(r.DireccionDeudor1, 50) & Campo(r.DireccionDeudor2, 50) & Campo(r.DireccionDeudor3, 40) &
                               Campo(r.CodigoPaisDeudor, 2) & Campo(r.TipoIdentificacionDeudor, 1) & Campo(r.IdentificacionDeudor, 36) &
                               Campo(r.IdentificacionDeudorEmisorCodigo, 35) & "A" & Campo(r.CuentaAdeudo.IBAN.NothingAVacio.Replace(" ", ""), 34) &
                               Campo(r.PropositoAdeudo, 4) & Campo(r.Concepto, 140) & Campo(r.Libre, 19))
                Next
                Dim n As Integer = a.DatosRecibo.Count
                lineas.Add("04" & Campo(id, 35) & FechaSEPA(fechaCobro) & Numero(importeAcreedor.ToString, 17) & Numero(n.ToString, 8) &
                           Numero((n + 2).ToString, 10) & Campo("", 520))
                lineas.Add("05" & Campo(id, 35) & Numero(importeAcreedor.ToString, 17) & Numero(n.ToString, 8) &
                           Numero((n + 3).ToString, 10) & Campo("", 528))
                totalImporte += importeAcreedor
                totalAdeudos += n
            Next
            lineas.Add("99" & Numero(totalImporte.ToString, 17) & Numero(totalAdeudos.ToString, 8) & Numero((lineas.Count + 1).ToString, 10) & Campo("", 563))
            Dim bytes As Byte() = Encoding.GetEncoding("ISO-8859-1").GetBytes(String.Join(vbCrLf, lineas) & vbCrLf)
            destino.Write(bytes, 0, bytes.Length)
        End Sub

        Private Shared Function CodigoCategoria(categoria As CategoriaPropositoEnum) As String
            Select Case categoria
                Case CategoriaPropositoEnum.SalarioEmpleadosPensiones : Return "SALA"
                Case Else : Throw New ArgumentOutOfRangeException(NameOf(categoria))
            End Select
        End Function

        ''' <summary>Text left-aligned and cut or padded with spaces to the length.</summary>
        Private Shared Function Campo(texto As String, longitud As Integer) As String
            Dim t As String = Limpia(texto)
            Return If(t.Length > longitud, t.Substring(0, longitud), t.PadRight(longitud))
        End Function

        ''' <summary>Digits right-aligned with leading zeros.</summary>
        Private Shared Function Numero(texto As String, longitud As Integer) As String
            Dim t As String = texto.NothingAVacio.Trim
            Return If(t.Length > longitud, t.Substring(t.Length - longitud), t.PadLeft(longitud, "0"c))
        End Function

        ''' <summary>Only the SEPA character set (plus Ñ and Ç): accents dropped, anything else a space.</summary>
        Private Shared Function Limpia(texto As String) As String
            Const Permitidos As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789/-?:().,'+ ÑñÇç"
            Dim sb As New StringBuilder
            For Each c As Char In texto.NothingAVacio
                If Permitidos.IndexOf(c) < 0 Then
                    Dim baseLetra As Char = c.ToString.Normalize(NormalizationForm.FormD)(0)
                    c = If(Permitidos.IndexOf(baseLetra) >= 0, baseLetra, " "c)
                End If
                sb.Append(c)
            Next
            Return sb.ToString
        End Function

    End Class

End Namespace
