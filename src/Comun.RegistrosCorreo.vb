' Records outgoing emails as rows in the correos table instead of sending them, storing any
' attachment first through GeneraNuevoFichero and putting the returned id on the row. Both
' GeneraRegistroCorreo overloads choose between no attachment, a PDF rendered from a template by
' generaficheroPlantilla, a caller's document, or a ZIP holding both.
' GeneraRegistroCorreoExcepcion turns an exception chain into a report row sent through the
' account coded "LOGS". Each writer calls SaveChanges on the context it is given, so any other
' pending changes tracked by that context are saved too. The file also fills the shared Profesores
' list and lists unfinished courses.
Imports System.IO
Imports bdGarlaVan
Imports bdGarlaVan.Utilidades

Partial Public Class Comun

#Region "Envio correos en background"
    ''' <summary>
    ''' Byte-array overload. With neither a document nor a template there is no attachment; with
    ''' only a template, the PDF is stored as Descripcion plus ".pdf"; with only a document, it is
    ''' stored under NombreDocumenoAdjunto; with both, they are zipped. Any error is written to the
    ''' debug output and rethrown, so the row is not saved and the caller sees the failure.
    ''' </summary>
    Friend Shared Sub GeneraRegistroCorreo(bd As calnoriaEntities, Asunto As String, Cuerpo As String, cuenta As cuentascorreo, Destinatario As String, DocumentoAdjunto As Byte(), NombreDocumenoAdjunto As String, Plantilla As plantillas, a As alumnos, Optional idRegistro As Integer = 0, Optional Aplicacion As String = "", Optional idAplicacion As Integer? = Nothing)
        Try
            Dim Fichero As Byte() = Nothing
            Dim idFicheroAdjunto As Integer? = Nothing
            ' First() throws when no enumeration has code "TIPFIC.ADJUNTO", so that row must exist
            ' even when the email has no attachment.
            Dim idEnumeracion As Integer = (From en In bd.enumeraciones Where en.Codigo = "TIPFIC.ADJUNTO" Select idEnum = en.idEnumeracion).First()

            If DocumentoAdjunto IsNot Nothing Or Plantilla IsNot Nothing Then
                If DocumentoAdjunto Is Nothing Then
                    If Plantilla IsNot Nothing Then
                        Fichero = generaficheroPlantilla(Plantilla, a, idRegistro)
                        idFicheroAdjunto = GeneraNuevoFichero(Fichero, Plantilla.Descripcion & ".pdf", Plantilla.Descripcion, idEnumeracion)
                    End If
                Else
                    If Plantilla Is Nothing Then
                        Fichero = DocumentoAdjunto
                        idFicheroAdjunto = GeneraNuevoFichero(Fichero, NombreDocumenoAdjunto, "Archivo Adjunto", idEnumeracion)
                    Else
                        Dim Ficheros As New Dictionary(Of String, Byte())
                        Dim FicheroPlantilla As Byte() = generaficheroPlantilla(Plantilla, a, idRegistro)
                        Ficheros.Add(Plantilla.Descripcion & ".pdf", FicheroPlantilla)
                        ' NombreDocumenoAdjunto must not be Nothing here, because ToLower is
                        ' called on it next.
                        Dim NombreAdjunto As String = NombreDocumenoAdjunto
                        ' Avoids a duplicate dictionary key, which would make Add throw. For
                        ' example, with Descripcion "Informe" and attachment "informe.PDF", both
                        ' lower-case to "informe.pdf", so the attachment becomes "2_informe.PDF".
                        ' Because the check ignores case, names that differ only in case are
                        ' renamed too.
                        If NombreAdjunto.ToLower() = Plantilla.Descripcion.ToLower() & ".pdf" Then NombreAdjunto = "2_" & NombreAdjunto
                        Ficheros.Add(NombreAdjunto, DocumentoAdjunto)
                        Fichero = tsZIP.zip.ComprimirArchivos(Ficheros)
                        idFicheroAdjunto = GeneraNuevoFichero(Fichero, Plantilla.Descripcion & ".zip", Plantilla.Descripcion, idEnumeracion)
                    End If
                End If
            Else
                Fichero = Nothing
                idFicheroAdjunto = Nothing
            End If

            ' The account's Remitente is used both as sender and as reply address.
            Dim registro As New correos With {
                    .Remitente = cuenta.Remitente,
                    .Asunto = Asunto,
                    .Cuerpo = Cuerpo,
                    .Destinatario = Destinatario,
                    .DireccionRespuesta = cuenta.Remitente,
                    .FechaCreacion = AhoraMysql(bd),
                    .idFicheroAdjunto = idFicheroAdjunto,
                    .idcuenta = cuenta.idCuenta,
                    .Aplicacion = Aplicacion,
                    .idAplicacion = idAplicacion
            }
            ' idAlumno stays Nothing when no student is given, so the row is not linked to one.
            registro.idAlumno = Nothing
            If a IsNot Nothing Then registro.idAlumno = a.idAlumno

            bd.correos.AddObject(registro)
            bd.SaveChanges()
        Catch ex As Exception
            Debug.Write(ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Path overload: the same attachment choice as above, but the document is read from disk with
    ''' File.ReadAllBytes, and its file name comes from the path.
    ''' </summary>
    Friend Shared Sub GeneraRegistroCorreo(bd As calnoriaEntities, Asunto As String, Cuerpo As String, cuenta As cuentascorreo, Destinatario As String, RutaDocumentoAdjunto As String, Plantilla As plantillas, a As alumnos, Optional idRegistro As Integer = 0, Optional Aplicacion As String = "", Optional idAplicacion As Integer? = Nothing)
        Try
            Dim Fichero As Byte() = Nothing
            Dim idFicheroAdjunto As Integer? = Nothing
            Dim idEnumeracion As Integer = (From en In bd.enumeraciones Where en.Codigo = "TIPFIC.ADJUNTO" Select idEnum = en.idEnumeracion).First()

            Dim RutaAdjunto As String = ""
            ' In Visual Basic, comparing Nothing with "" gives equality, so a Nothing path leaves
            ' RutaAdjunto empty and counts as no attachment.
            If RutaDocumentoAdjunto <> "" Then RutaAdjunto = RutaDocumentoAdjunto

            If RutaAdjunto <> "" Or Plantilla IsNot Nothing Then
                If RutaAdjunto = "" Then
                    If Plantilla IsNot Nothing Then
                        Fichero = generaficheroPlantilla(Plantilla, a, idRegistro)
                        idFicheroAdjunto = GeneraNuevoFichero(Fichero, Plantilla.Descripcion & ".pdf", Plantilla.Descripcion, idEnumeracion)
                    End If
                Else
                    If Plantilla Is Nothing Then
                        ' A missing or unreadable file throws here; the catch below rethrows it,
                        ' so no row is saved.
                        Fichero = File.ReadAllBytes(RutaDocumentoAdjunto)
                        idFicheroAdjunto = GeneraNuevoFichero(Fichero, Path.GetFileName(RutaDocumentoAdjunto), "Archivo Adjunto", idEnumeracion)
                    Else
                        Dim Ficheros As New Dictionary(Of String, Byte())
                        Dim FicheroPlantilla As Byte() = generaficheroPlantilla(Plantilla, a, idRegistro)
                        Dim FicheroAdjunto As Byte() = File.ReadAllBytes(RutaDocumentoAdjunto)
                        Ficheros.Add(Plantilla.Descripcion & ".pdf", FicheroPlantilla)
                        Dim NombreAdjunto As String = Path.GetFileName(RutaDocumentoAdjunto)
                        ' The same case-insensitive name-clash rename as in the byte-array
                        ' overload, applied to the file name taken from the path.
                        If NombreAdjunto.ToLower() = Plantilla.Descripcion.ToLower() & ".pdf" Then NombreAdjunto = "2_" & NombreAdjunto
                        Ficheros.Add(NombreAdjunto, FicheroAdjunto)
                        Fichero = tsZIP.zip.ComprimirArchivos(Ficheros)
                        idFicheroAdjunto = GeneraNuevoFichero(Fichero, Plantilla.Descripcion & ".zip", Plantilla.Descripcion, idEnumeracion)
                    End If
                End If
            Else
                Fichero = Nothing
                idFicheroAdjunto = Nothing
            End If

            Dim registro As New correos With {
                    .Asunto = Asunto,
                    .Cuerpo = Cuerpo,
                    .Destinatario = Destinatario,
                    .DireccionRespuesta = cuenta.Remitente,
                    .FechaCreacion = AhoraMysql(bd),
                    .idFicheroAdjunto = idFicheroAdjunto,
                    .idcuenta = cuenta.idCuenta,
                    .Aplicacion = Aplicacion,
                    .idAplicacion = idAplicacion
            }
            registro.idAlumno = Nothing
            If a IsNot Nothing Then registro.idAlumno = a.idAlumno

            bd.correos.AddObject(registro)
            bd.SaveChanges()
        Catch ex As Exception
            Debug.Write(ex.Message)
            Throw
        End Try
    End Sub

    'Cuando hay algún error generador interno 
    Public Shared Sub GeneraRegistroCorreoExcepcion(bd As bdGarlaVan.calnoriaEntities, ex As Exception, Rutina As String, Optional Fichero As Byte() = Nothing)
        Try
            ' Opens its own connection when none is passed, so this can be called where no context
            ' is available.
            If bd Is Nothing Then bd = bdGarlaVan.Utilidades.NuevaConexion(Utilidades.bbdd, False, False)

            Dim Asunto As String = "Mensaje Automático de CalnoRia. Error en " & Rutina
            Dim Cuerpo As String = "Usuario: " & NombreUsuario & vbCrLf

            Dim TextoExcepcion As String = "Tipo excepción: " & ex.ToString() & vbCrLf
            ' Walks the InnerException chain and appends each level's stack trace. For an
            ' exception with one inner exception, two traces are appended after the text from
            ' ToString.
            Do
                TextoExcepcion += ex.StackTrace & vbCrLf
                ex = ex.InnerException
            Loop Until (IsNothing(ex))

            If TextoExcepcion <> "" Then Cuerpo += vbCrLf & "StackTrace: " & TextoExcepcion
            ' Requires a mail account with code "LOGS"; First() throws otherwise, and the catch
            ' below swallows that error.
            Dim Cuenta As cuentascorreo = (From c In bd.cuentascorreo Select c Where c.Codigo = "LOGS").First()
            Dim idEnumeracion As Integer = (From en In bd.enumeraciones Where en.Codigo = "TIPFIC.ADJUNTO" Select idEnum = en.idEnumeracion).First()

            Dim idFicheroAdjunto As Integer? = Nothing

            ' An optional screenshot is stored as a JPG attachment only when bytes are passed.
            If Fichero IsNot Nothing Then
                idFicheroAdjunto = GeneraNuevoFichero(Fichero, "CapturaPantallaError.jpg", "Captura Pantalla Error", idEnumeracion)
            End If

            Dim registro As New bdGarlaVan.correos With {
                    .Asunto = Asunto,
                    .Cuerpo = Cuerpo,
                    .Destinatario = "errores@soporte.example",
                    .DireccionRespuesta = Cuenta.Remitente,
                    .FechaCreacion = AhoraMysql(bd),
                    .idFicheroAdjunto = If(Fichero IsNot Nothing, idFicheroAdjunto, Nothing),
                    .idcuenta = Cuenta.idCuenta,
                    .Aplicacion = Rutina
            }

            bd.correos.AddObject(registro)
            bd.SaveChanges()
        Catch ex2 As Exception
            ' Errors are only written to the debug output and not rethrown, so a failure while
            ' reporting an error never reaches the caller, and no row is saved.
            Debug.Write(ex2.Message)
        End Try
    End Sub

#End Region

    Public Shared Sub CargaListaProfesores(bd As calnoriaEntities)
        ' Replaces the whole shared Profesores list with every teacher row, loaded into memory at
        ' once.
        Profesores = bd.profesores.ToList()
    End Sub

    Public Shared Function ObtieneCursosActuales(bd As calnoriaEntities) As List(Of cursos)

        ' Uses the database clock, cut to midnight, so results do not depend on the client
        ' machine's time.
        Dim ahora As Date = AhoraMysql(bd).Date
        Dim ListaCursos As List(Of cursos)
        ' The comparison is strict against today's midnight: a course whose FechaFin is today at
        ' 00:00 is excluded, while one ending today at 18:00 is kept. Results are grouped by the
        ' related enumeration's Descripcion, with the latest end date first within each group.
        ListaCursos = (From c In bd.cursos Where c.FechaFin > ahora Order By c.enumeraciones.Descripcion, c.FechaFin Descending).ToList

        Return ListaCursos

    End Function
End Class
