' Stand-in for the shared functions of tsl5 (tsl5 assembly), reached as tsl5.Utilidades.X. A module
' inside namespace tsl5.Utilidades, so that Utilidades.X in files importing tsl5 and bdGarlaVan
' binds to the type bdGarlaVan.Utilidades.
Imports System.IO

Namespace tsl5.Utilidades

    Public Module FuncionesUtilidades

        Private ReadOnly NombresMeses As String() = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio",
                                                     "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}

        ''' <summary>Month name in Spanish ("Marzo" for 3); "" outside 1-12.</summary>
        Public Function MesCastellano(mes As Integer) As String
            If mes < 1 OrElse mes > 12 Then Return ""
            Return NombresMeses(mes - 1)
        End Function

        ''' <summary>The twelve months, Valor = month number, Descripcion = name.</summary>
        Public Function Meses() As List(Of DescripcionValor)
            Return Enumerable.Range(1, 12).Select(Function(m) New DescripcionValor(MesCastellano(m), m)).ToList
        End Function

        ''' <summary>The date in Spanish words: DiaDeMesDeAño gives "5 de marzo de 2024".</summary>
        Public Function FechaEnCastellano(fecha As Date, formato As FormatoFechasEnum) As String
            Select Case formato
                Case FormatoFechasEnum.DiaDeMesDeAño
                    Return fecha.Day.ToString & " de " & MesCastellano(fecha.Month).ToLower & " de " & fecha.Year.ToString
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(formato))
            End Select
        End Function

        ''' <summary>True when the two intervals share at least one instant (bounds included).</summary>
        Public Function IntervalosFechasCoincidentes(inicio1 As Date, fin1 As Date, inicio2 As Date, fin2 As Date) As Boolean
            Return inicio1 <= fin2 AndAlso inicio2 <= fin1
        End Function

        ''' <summary>As above; a missing start or end leaves that side of the interval open.</summary>
        Public Function IntervalosFechasCoincidentes(inicio1 As Date?, fin1 As Date?, inicio2 As Date?, fin2 As Date?) As Boolean
            Return IntervalosFechasCoincidentes(If(inicio1, Date.MinValue), If(fin1, Date.MaxValue), If(inicio2, Date.MinValue), If(fin2, Date.MaxValue))
        End Function

        ''' <summary>
        ''' The identity document upper-cased, without spaces, dots or hyphens, and with its control
        ''' character recalculated: DNI (8 digits + letter), NIE (X/Y/Z + 7 digits + letter) and CIF
        ''' (letter + 7 digits + digit or letter). Anything else comes back only upper-cased.
        ''' </summary>
        Public Function CalculoLetraCif(documento As Object) As String
            If documento Is Nothing Then Return ""
            Dim original As String = documento.ToString.ToUpper
            Dim d As String = original.Replace(" ", "").Replace("-", "").Replace(".", "")
            Const LetrasDni As String = "TRWAGMYFPDXBNJZSQVHLCKE"
            Dim m = Text.RegularExpressions.Regex.Match(d, "^(\d{1,8})[A-Z]?$")
            If m.Success Then
                Dim numero As String = m.Groups(1).Value.PadLeft(8, "0"c)
                Return numero & LetrasDni(CInt(Long.Parse(numero) Mod 23))
            End If
            m = Text.RegularExpressions.Regex.Match(d, "^([XYZ])(\d{7})[A-Z]?$")
            If m.Success Then
                Dim numero As String = "XYZ".IndexOf(m.Groups(1).Value).ToString & m.Groups(2).Value
                Return m.Groups(1).Value & m.Groups(2).Value & LetrasDni(CInt(Long.Parse(numero) Mod 23))
            End If
            m = Text.RegularExpressions.Regex.Match(d, "^([ABCDEFGHJNPQRSUVW])(\d{7})([0-9A-J])?$")
            If m.Success Then
                Dim cifras As String = m.Groups(2).Value
                Dim suma As Integer = 0
                For i As Integer = 0 To 6
                    Dim c As Integer = AscW(cifras(i)) - AscW("0"c)
                    If i Mod 2 = 0 Then c *= 2 : c = c \ 10 + c Mod 10
                    suma += c
                Next
                Dim digito As Integer = (10 - suma Mod 10) Mod 10
                Dim letra As Char = "JABCDEFGHI"(digito)
                Dim tipo As String = m.Groups(1).Value
                Dim conLetra As Boolean = "NPQRSW".Contains(tipo) OrElse (Not "ABEH".Contains(tipo) AndAlso m.Groups(3).Value <> "" AndAlso Char.IsLetter(m.Groups(3).Value(0)))
                Return tipo & cifras & If(conLetra, letra.ToString, digito.ToString)
            End If
            Return original
        End Function

        ''' <summary>Writes the bytes to the file; without sobrescribir an existing file is an error.</summary>
        Public Sub ByteArrayAFichero(datos As Byte(), ruta As String, sobrescribir As Boolean)
            If Not sobrescribir AndAlso File.Exists(ruta) Then Throw New IOException("El fichero " & ruta & " ya existe")
            File.WriteAllBytes(ruta, datos)
        End Sub

    End Module

End Namespace
