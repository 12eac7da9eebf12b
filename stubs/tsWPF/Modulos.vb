' Stand-in for tsWPF (tsWPF assembly): the shared helpers. Rutinas (type lookup by name, tag
' values in OtrosParametros), modExtensiones (ancestor lookup, window capture) and the module
' tsWPF.Comun (the dock manager and the refresh of the other open tabs).
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Docking

Namespace tsWPF

    Public Module Rutinas

        ''' <summary>
        ''' The type with this full name (or, failing that, simple name) in the loaded assemblies,
        ''' ignoring case; Nothing when there is none.
        ''' </summary>
        Public Function FindType(Nombre As String) As Type
            Dim tipos = AppDomain.CurrentDomain.GetAssemblies.SelectMany(Function(a) TiposDe(a)).ToList
            Return If(tipos.FirstOrDefault(Function(t) String.Equals(t.FullName, Nombre, StringComparison.OrdinalIgnoreCase)),
                      tipos.FirstOrDefault(Function(t) String.Equals(t.Name, Nombre, StringComparison.OrdinalIgnoreCase)))
        End Function

        Private Function TiposDe(a As Reflection.Assembly) As IEnumerable(Of Type)
            Try
                Return a.GetTypes
            Catch ex As Reflection.ReflectionTypeLoadException
                Return ex.Types.Where(Function(t) t IsNot Nothing)
            End Try
        End Function

        ''' <summary>The text between &lt;Etiqueta&gt; and &lt;/Etiqueta&gt; in Texto, or "" when absent.</summary>
        Public Function Ttagi(Texto As String, Etiqueta As String) As String
            If String.IsNullOrEmpty(Texto) Then Return ""
            Dim inicio = Texto.IndexOf("<" & Etiqueta & ">", StringComparison.OrdinalIgnoreCase)
            If inicio < 0 Then Return ""
            inicio += Etiqueta.Length + 2
            Dim fin = Texto.IndexOf("</" & Etiqueta & ">", inicio, StringComparison.OrdinalIgnoreCase)
            Return If(fin < 0, Texto.Substring(inicio), Texto.Substring(inicio, fin - inicio))
        End Function

    End Module

    Public Module modExtensiones

        ''' <summary>The nearest ancestor of type T (visual tree first, then logical), or Nothing.</summary>
        Public Function ObtienePadreDeTipo(Of T As Class)(Elemento As Object) As T
            Dim actual = TryCast(Elemento, DependencyObject)
            Do While actual IsNot Nothing
                Dim padre As DependencyObject = Nothing
                If TypeOf actual Is Visual OrElse TypeOf actual Is Media3D.Visual3D Then padre = VisualTreeHelper.GetParent(actual)
                If padre Is Nothing Then padre = LogicalTreeHelper.GetParent(actual)
                If TypeOf padre Is T Then Return CType(CObj(padre), T)
                actual = padre
            Loop
            Return Nothing
        End Function

        ''' <summary>A JPEG capture of the element, scaled by Escala, with the given quality (1-100).</summary>
        Public Function ObtieneImagen(Elemento As FrameworkElement, Escala As Double, Calidad As Integer) As Byte()
            Dim ancho = CInt(Math.Ceiling(Elemento.ActualWidth * Escala))
            Dim alto = CInt(Math.Ceiling(Elemento.ActualHeight * Escala))
            If ancho <= 0 OrElse alto <= 0 Then Throw New InvalidOperationException("El elemento no tiene tamaño para capturarlo")
            Dim rtb As New RenderTargetBitmap(ancho, alto, 96 * Escala, 96 * Escala, PixelFormats.Pbgra32)
            rtb.Render(Elemento)
            Dim codificador As New JpegBitmapEncoder With {.QualityLevel = Math.Max(1, Math.Min(100, Calidad))}
            codificador.Frames.Add(BitmapFrame.Create(rtb))
            Using ms As New MemoryStream
                codificador.Save(ms)
                Return ms.ToArray
            End Using
        End Function

    End Module

    Public Module Comun

        ''' <summary>The application's dock manager; the main window sets it.</summary>
        Public dm As DockLayoutManager

        ''' <summary>The hosts of the open tabs (ApCabLin and ApLineas).</summary>
        Friend ReadOnly Anfitriones As New List(Of IAnfitrion)

        ''' <summary>
        ''' Reloads every open tab except the one whose DocPanel.Tag is Etiqueta, when it has no
        ''' changes not yet saved (a record's edits, a list's inline edits or moved rows): such a tab
        ''' keeps them and stays marked with Refrescar. Tabs no longer in a group are forgotten.
        ''' </summary>
        Public Sub RefrescaAplicaciones(Contenedor As Object, Origen As Object, Etiqueta As String, Parametros As Object)
            For Each a In Anfitriones.ToList
                If a.DocPanel.Parent Is Nothing Then
                    Anfitriones.Remove(a)
                    Continue For
                End If
                If String.Equals(CStr(a.DocPanel.Tag), Etiqueta) Then Continue For
                a.Refrescar = True
                Dim cl = TryCast(a, ApCabLin)
                Try
                    If Not a.HayCambiosPendientes Then a.RefrescaUC(cl IsNot Nothing, cl Is Nothing)
                Catch ex As Exception
                    ' A tab that cannot reload now (its record is gone...) keeps Refrescar set.
                End Try
            Next
        End Sub

    End Module

    ''' <summary>What ApCabLin and ApLineas share for tsWPF.Comun.</summary>
    Friend Interface IAnfitrion
        ReadOnly Property DocPanel As DocumentPanel
        Property Refrescar As Boolean
        Sub RefrescaUC(p1 As Boolean, BackGround As Boolean)
        Function HayCambiosPendientes() As Boolean
    End Interface

End Namespace
