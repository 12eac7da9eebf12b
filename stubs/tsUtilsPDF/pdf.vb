' Stand-in for the tsUtilsPDF assembly: joins PDF files, page after page, into one new PDF. A small
' reader: the objects are found by scanning each file (classic xref tables and compressed object
' streams both work; object streams only with FlateDecode); encrypted PDFs are refused. Pages keep
' their contents, resources and annotations; outlines, forms and metadata of the files are left out.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions

Namespace tsUtilsPDF

    Public NotInheritable Class pdf

        ' One character per byte, so text offsets are byte offsets and binary data survives.
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
        Private Shared ReadOnly ReObjeto As New Regex("(\d+)\s+(\d+)\s+obj\b")
        Private Shared ReadOnly ReReferencia As New Regex("\G\s+\d+\s+R\b")

        ' Parsed values: Dictionary(Of String, Object) (keys keep their "/"), List(Of Object),
        ' Referencia, Flujo (a stream) and, for anything else, the text of the token.
        Private Class Referencia
            Public Numero As Integer
        End Class

        Private Class Flujo
            Public Diccionario As Dictionary(Of String, Object)
            Public Datos As String
        End Class

        ''' <summary>One PDF with the pages of the files, in the given order.</summary>
        Public Shared Function UnePdfsITS(rutas As String()) As MemoryStream
            Dim objetos As New Dictionary(Of Integer, String)
            Dim hijos As New List(Of String)
            Dim siguiente As Integer = 3 ' 1 = catalog, 2 = page tree
            For Each ruta In rutas
                Dim tabla As Dictionary(Of Integer, Object) = LeeObjetos(Latin1.GetString(File.ReadAllBytes(ruta)), ruta)
                Dim raiz As Dictionary(Of String, Object) = tabla(CType(tabla(0), Referencia).Numero)
                Dim paginas As New List(Of KeyValuePair(Of Integer, Dictionary(Of String, Object)))
                RecogePaginas(raiz("/Pages"), tabla, New Dictionary(Of String, Object), paginas)
                Dim nuevos As New Dictionary(Of Integer, Integer)
                Dim pendientes As New Queue(Of Integer)
                Dim numeroDe As Func(Of Integer, Integer) =
                    Function(viejo)
                        If Not nuevos.ContainsKey(viejo) Then
                            nuevos(viejo) = siguiente : siguiente += 1 : pendientes.Enqueue(viejo)
                        End If
                        Return nuevos(viejo)
                    End Function
                For Each pagina In paginas
                    nuevos(pagina.Key) = siguiente : siguiente += 1
                    pagina.Value("/Parent") = "2 0 R"
                    hijos.Add(nuevos(pagina.Key) & " 0 R")
                Next
                For Each pagina In paginas
                    objetos(nuevos(pagina.Key)) = Escribe(pagina.Value, numeroDe)
                Next
                While pendientes.Count > 0
                    Dim viejo As Integer = pendientes.Dequeue
                    objetos(nuevos(viejo)) = If(tabla.ContainsKey(viejo) AndAlso viejo > 0, Escribe(tabla(viejo), numeroDe), "null")
                End While
            Next
            objetos(1) = "<< /Type /Catalog /Pages 2 0 R >>"
            objetos(2) = "<< /Type /Pages /Kids [" & String.Join(" ", hijos) & "] /Count " & hijos.Count & " >>"

            Dim sb As New StringBuilder("%PDF-1.4" & vbLf & "%" & ChrW(226) & ChrW(227) & ChrW(207) & ChrW(211) & vbLf)
            Dim posiciones(siguiente - 1) As Integer
            For n As Integer = 1 To siguiente - 1
                posiciones(n) = sb.Length
                sb.Append(n & " 0 obj" & vbLf & objetos(n) & vbLf & "endobj" & vbLf)
            Next
            Dim inicioXref As Integer = sb.Length
            sb.Append("xref" & vbLf & "0 " & siguiente & vbLf & "0000000000 65535 f " & vbLf)
            For n As Integer = 1 To siguiente - 1
                sb.Append(posiciones(n).ToString("0000000000") & " 00000 n " & vbLf)
            Next
            sb.Append("trailer" & vbLf & "<< /Size " & siguiente & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & inicioXref & vbLf & "%%EOF" & vbLf)
            Return New MemoryStream(Latin1.GetBytes(sb.ToString))
        End Function

        ''' <summary>The pages under the node, each with the attributes it inherits from the tree.</summary>
        Private Shared Sub RecogePaginas(nodo As Object, tabla As Dictionary(Of Integer, Object), heredados As Dictionary(Of String, Object),
                                         paginas As List(Of KeyValuePair(Of Integer, Dictionary(Of String, Object))))
            Dim numero As Integer = CType(nodo, Referencia).Numero
            Dim d As Dictionary(Of String, Object) = tabla(numero)
            If d.ContainsKey("/Kids") Then
                Dim h As New Dictionary(Of String, Object)(heredados)
                For Each clave In {"/Resources", "/MediaBox", "/CropBox", "/Rotate"}
                    If d.ContainsKey(clave) Then h(clave) = d(clave)
                Next
                Dim hijos As Object = d("/Kids")
                If TypeOf hijos Is Referencia Then hijos = tabla(CType(hijos, Referencia).Numero)
                For Each hijo In CType(hijos, List(Of Object))
                    RecogePaginas(hijo, tabla, h, paginas)
                Next
            Else
                Dim pagina As New Dictionary(Of String, Object)(d)
                For Each par In heredados
                    If Not pagina.ContainsKey(par.Key) Then pagina(par.Key) = par.Value
                Next
                paginas.Add(New KeyValuePair(Of Integer, Dictionary(Of String, Object))(numero, pagina))
            End If
        End Sub

        ''' <summary>The value in PDF syntax, with its references renumbered.</summary>
        Private Shared Function Escribe(valor As Object, numeroDe As Func(Of Integer, Integer)) As String
            If TypeOf valor Is Referencia Then Return numeroDe(CType(valor, Referencia).Numero) & " 0 R"
            If TypeOf valor Is List(Of Object) Then Return "[" & String.Join(" ", CType(valor, List(Of Object)).Select(Function(v) Escribe(v, numeroDe))) & "]"
            If TypeOf valor Is Dictionary(Of String, Object) Then
                Return "<<" & String.Concat(CType(valor, Dictionary(Of String, Object)).Select(Function(p) p.Key & " " & Escribe(p.Value, numeroDe) & vbLf)) & ">>"
            End If
            If TypeOf valor Is Flujo Then
                Dim f As Flujo = valor
                Dim d As New Dictionary(Of String, Object)(f.Diccionario)
                d("/Length") = f.Datos.Length.ToString
                Return Escribe(d, numeroDe) & vbLf & "stream" & vbLf & f.Datos & vbLf & "endstream"
            End If
            Return CStr(valor)
        End Function

        ''' <summary>
        ''' Every object of the file by number; entry 0 holds the reference to the catalog.
        ''' </summary>
        Private Shared Function LeeObjetos(texto As String, ruta As String) As Dictionary(Of Integer, Object)
            Dim tabla As New Dictionary(Of Integer, Object)
            Dim l As New Lector With {.S = texto}
            Dim m As Match = ReObjeto.Match(texto)
            Dim trailers As New List(Of Dictionary(Of String, Object))
            While m.Success
                l.P = m.Index + m.Length
                Dim v As Object = l.Valor()
                l.SaltaEspacios()
                If TypeOf v Is Dictionary(Of String, Object) AndAlso String.CompareOrdinal(texto, l.P, "stream", 0, 6) = 0 Then
                    Dim d As Dictionary(Of String, Object) = v
                    Dim inicio As Integer = l.P + 6
                    If texto(inicio) = vbCr Then inicio += 1
                    If texto(inicio) = vbLf Then inicio += 1
                    Dim longitud As Integer = -1
                    If TypeOf d("/Length") Is String AndAlso inicio + CInt(d("/Length")) <= texto.Length Then longitud = CInt(d("/Length"))
                    If longitud < 0 OrElse Not texto.Substring(inicio + longitud).TrimStart.StartsWith("endstream") Then
                        longitud = texto.IndexOf("endstream", inicio) - inicio
                        If longitud > 0 AndAlso texto(inicio + longitud - 1) = vbLf Then longitud -= 1
                        If longitud > 0 AndAlso texto(inicio + longitud - 1) = vbCr Then longitud -= 1
                    End If
                    v = New Flujo With {.Diccionario = d, .Datos = texto.Substring(inicio, longitud)}
                    If d.ContainsKey("/Root") Then trailers.Add(d)
                    l.P = inicio + longitud
                End If
                tabla(CInt(m.Groups(1).Value)) = v
                m = ReObjeto.Match(texto, l.P)
            End While
            Dim i As Integer = texto.LastIndexOf("trailer")
            If i >= 0 Then
                l.P = i + 7
                trailers.Add(l.Valor())
            End If
            For Each t In trailers
                If t.ContainsKey("/Encrypt") Then Throw New NotSupportedException("El fichero " & ruta & " está cifrado y no se puede unir")
            Next
            Dim conRaiz = trailers.LastOrDefault(Function(t) t.ContainsKey("/Root"))
            If conRaiz Is Nothing Then Throw New InvalidDataException("El fichero " & ruta & " no parece un PDF")
            tabla(0) = conRaiz("/Root")
            ' Objects kept in compressed object streams.
            For Each f In tabla.Values.OfType(Of Flujo).Where(Function(x) x.Diccionario.ContainsKey("/Type") AndAlso CStr(x.Diccionario("/Type")) = "/ObjStm").ToList
                Dim lf As New Lector With {.S = Descomprime(f)}
                Dim primero As Integer = CInt(f.Diccionario("/First"))
                Dim pares As New List(Of Integer)
                For k As Integer = 1 To 2 * CInt(f.Diccionario("/N"))
                    pares.Add(CInt(lf.Token()))
                Next
                For k As Integer = 0 To pares.Count - 1 Step 2
                    lf.P = primero + pares(k + 1)
                    Dim v As Object = lf.Valor()
                    If Not tabla.ContainsKey(pares(k)) Then tabla(pares(k)) = v
                Next
            Next
            Return tabla
        End Function

        Private Shared Function Descomprime(f As Flujo) As String
            Dim filtro As Object = Nothing
            f.Diccionario.TryGetValue("/Filter", filtro)
            If filtro Is Nothing Then Return f.Datos
            If TypeOf filtro Is List(Of Object) AndAlso CType(filtro, List(Of Object)).Count = 1 Then filtro = CType(filtro, List(Of Object))(0)
            If Not "/FlateDecode".Equals(filtro) Then Throw New NotSupportedException("Compresión de PDF no soportada: " & filtro.ToString)
            Dim bytes As Byte() = Latin1.GetBytes(f.Datos)
            Using ms As New MemoryStream(bytes, 2, bytes.Length - 2), ds As New DeflateStream(ms, CompressionMode.Decompress), res As New MemoryStream
                ds.CopyTo(res)
                Return Latin1.GetString(res.ToArray)
            End Using
        End Function

        ''' <summary>Reads PDF values from a text.</summary>
        Private Class Lector
            Public S As String
            Public P As Integer
            Private Shared ReadOnly Blancos As String = " " & vbTab & vbCr & vbLf & vbFormFeed & ChrW(0)
            Private Shared ReadOnly FinDeToken As String = "()<>[]{}/%" & Blancos

            Public Sub SaltaEspacios()
                Do While P < S.Length
                    If S(P) = "%"c Then
                        Do While P < S.Length AndAlso S(P) <> vbCr AndAlso S(P) <> vbLf
                            P += 1
                        Loop
                    ElseIf Blancos.IndexOf(S(P)) >= 0 Then
                        P += 1
                    Else
                        Exit Do
                    End If
                Loop
            End Sub

            ''' <summary>A number, keyword or name.</summary>
            Public Function Token() As String
                SaltaEspacios()
                Dim i As Integer = P
                P += 1
                Do While P < S.Length AndAlso FinDeToken.IndexOf(S(P)) < 0
                    P += 1
                Loop
                Return S.Substring(i, P - i)
            End Function

            Public Function Valor() As Object
                SaltaEspacios()
                Dim c As Char = S(P)
                If c = "<"c AndAlso S(P + 1) = "<"c Then
                    P += 2
                    Dim d As New Dictionary(Of String, Object)
                    Do
                        SaltaEspacios()
                        If S(P) = ">"c Then P += 2 : Return d
                        Dim clave As String = Token()
                        d(clave) = Valor()
                    Loop
                ElseIf c = "["c Then
                    P += 1
                    Dim lista As New List(Of Object)
                    Do
                        SaltaEspacios()
                        If S(P) = "]"c Then P += 1 : Return lista
                        lista.Add(Valor())
                    Loop
                ElseIf c = "("c Then
                    Dim i As Integer = P, nivel As Integer = 0
                    Do
                        If S(P) = "\"c Then
                            P += 1
                        ElseIf S(P) = "("c Then
                            nivel += 1
                        ElseIf S(P) = ")"c Then
                            nivel -= 1
                        End If
                        P += 1
                    Loop While nivel > 0
                    Return S.Substring(i, P - i)
                ElseIf c = "<"c Then
                    Dim i As Integer = P
                    P = S.IndexOf(">"c, P) + 1
                    Return S.Substring(i, P - i)
                End If
                Dim t As String = Token()
                If Char.IsDigit(t(0)) AndAlso t.All(AddressOf Char.IsDigit) Then
                    Dim m As Match = ReReferencia.Match(S, P)
                    If m.Success Then
                        P += m.Length
                        Return New Referencia With {.Numero = CInt(t)}
                    End If
                End If
                Return t
            End Function
        End Class

    End Class

End Namespace
