' Queues outgoing email, stores files and builds PDF attachments from templates, and records SMS
' messages for students, as shared members of Comun. EnviaCorreos3 resolves the sending account
' and optional template, then calls GeneraRegistroCorreo once per recipient. The two EnviaMensaje
' overloads pick one mobile number per student and add one mensajes row for each, saved in a
' single SaveChanges. idCuentaCorreo is shared state that caches the sending account between email
' calls. Both email and SMS methods catch their own errors, show them in a DXMessageBox and return
' a count instead of throwing.
Imports System.Linq.Expressions
Imports bd = bdGarlaVan
Imports tsUtils
Imports DevExpress.Xpf.Core
Imports System.Windows
Imports tsl5.Extensiones.DBEntityObjectExtensions
Imports bdGarlaVan
Imports System.Net.Mail
Imports ConstantesT4
Imports GarlaVan.Constantes
Imports System.Data.Objects.SqlClient
Imports DevExpress.XtraReports.UI
Imports System.Text.RegularExpressions

Partial Public Class Comun

    ''' <summary>
    ''' Shared cache of the sending account id. Once filled by EnviaCorreos3, it is reused by every
    ''' later call in the process, whatever idUsuario those calls pass.
    ''' </summary>
    Friend Shared idCuentaCorreo As Integer ?

#Region "Envio correos introduciendo manualmente los destinatarios"

    ''' <summary>
    ''' Returns how many recipients were passed to GeneraRegistroCorreo, for example 3 for three
    ''' addresses, or 0 when any step throws, after the error text has been shown.
    ''' </summary>
    Friend Shared Function EnviaCorreos3(ByVal bd As bdGarlaVan.calnoriaEntities,
                                             ByVal Asunto As String, ByVal Cuerpo As String, ByVal idPlantilla As Integer ?, ByVal RutaDocumentoAdjunto As String,
                                             ByVal Destinatarios As List(Of String), idUsuario As Integer,
                                             Optional ByVal Aplicacion As String = "", Optional ByVal idAplicacion As Integer ? = Nothing,
                                             Optional ByVal MostrarMensajeEnviados As Boolean = True) As Integer

        Try
            ' A missing user makes First throw; the inner Catch swallows that so the check below
            ' reports the clearer "no account" message instead.
            If Not idCuentaCorreo.HasValue Then
                Try
                    idCuentaCorreo = (From u In bd.usuarios
                                Where u.idUsuario = idUsuario).First.idCuentaCorreo
                Catch ex As Exception
                End Try
            End If
            ' Covers both a user that was not found and a user whose idCuentaCorreo column is
            ' null.
            If Not idCuentaCorreo.HasValue Then
                Throw New Exception("El usuario no tiene asignada una cuenta de correo desde la que enviar los emails")
            End If

            If Asunto = "" Then
                Throw New Exception("El asunto es obligatorio en los correos")
            End If
            Dim todasCT = From c In bd.cuentascorreo
                          Select c
            ' First throws if no cuentascorreo row matches the cached id; the outer Catch turns
            ' that into a message box and a return value of 0.
            Dim Cuenta = (From c In todasCT
                          Where c.idCuenta = idCuentaCorreo).First

            Dim Fichero As Byte() = Nothing
            Dim Plantilla As bdGarlaVan.plantillas = Nothing
            ' With no idPlantilla, Plantilla stays Nothing and is passed on as such to
            ' GeneraRegistroCorreo.
            If idPlantilla.HasValue Then
                Plantilla = (From p In bd.plantillas
                             Where p.idPlantilla = idPlantilla).First
            End If

            Dim NoHayEmail As String = ""
            Dim IdRegistro As Integer ?
            Dim idFichero As Integer
            ' The counter goes up before each call, so it equals the number of recipients
            ' processed when the loop ends normally.
            For Each Destinatario In Destinatarios
                idFichero += 1
                GeneraRegistroCorreo(bd, Asunto, Cuerpo, Cuenta, Destinatario, RutaDocumentoAdjunto, Plantilla, Nothing, Nothing, Aplicacion, idAplicacion)
            Next

            ' Callers that run in batches can pass False to suppress the summary box and rely on
            ' the returned count.
            If MostrarMensajeEnviados Then
                If NoHayEmail <> "" Then
                    DXMessageBox.Show(idFichero.ToString & " correos generados." & vbCrLf & "Los alumnos: " & NoHayEmail & vbCrLf & "No tienen correo electrónico", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    DXMessageBox.Show(idFichero.ToString & " correos generados.", "Correos", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If
            Return idFichero
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
            Return 0
        End Try

    End Function

#End Region

#Region "Fichero"

    ''' <summary>
    ''' Inserts one ficheros row on its own new connection and returns the key that SaveChanges
    ''' fills in, so it does not depend on any context the caller holds open.
    ''' </summary>
    Friend Shared Function GeneraNuevoFichero(ByVal Fichero As Byte(), NombreFichero As String, Descripcion As String, Tipo As Integer) As Integer

        Try
            Using db = Utilidades.NuevaConexion(Utilidades.bbdd)
            ' Fecha is taken from AhoraMysql on the same connection used for the insert.
            Dim NuevoFichero As New ficheros With {.Fecha = AhoraMysql(db),
                                                  .Descripcion = Descripcion,
                                                  .NombreFichero = NombreFichero,
                                                  .Fichero = Fichero,
                                                  .idTipo = Tipo}
            db.ficheros.AddObject(NuevoFichero)
            db.SaveChanges()
            ' idFichero is read after SaveChanges, because the generated key is only available
            ' once the row has been written.
            Return NuevoFichero.idFichero
            End Using
        Catch ex As Exception
            ' Rethrows with the same message and the original exception as inner, so callers still
            ' see the full cause.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

#End Region

#Region "Plantillas"

    ''' <summary>
    ''' Builds one PDF for a single student from a stored template, choosing the method by the
    ''' template type code. idRegistro is only used by the group and grading cases, and its meaning
    ''' depends on which case runs.
    ''' </summary>
    Private Shared Function generaficheroPlantilla(Plantilla As plantillas, alumno As alumnos, Optional idRegistro As Integer = 0) As Byte()
        Dim memoryStream = New System.IO.MemoryStream()
        ' Codigo comes from the enumeraciones row linked to the template; only the four codes
        ' below are handled.
        Dim Codigo = Plantilla.enumeraciones.Codigo
        Select Case Codigo
            Case "GRUPLA.AV-ALUMNOS"
                Dim list = New List(Of alumnos)
                list.Add(alumno)
                Dim xtraReport1 = New DevExpress.XtraReports.UI.XtraReport()
                ' The report layout is stored as UTF-8 bytes in the linked ficheros row; it is
                ' decoded to text, written into a fresh MemoryStream and loaded from there with
                ' XtraReport.FromStream.
                Dim plantillatexto = System.Text.Encoding.UTF8.GetString(Plantilla.ficheros.Fichero)
                Using tw = New System.IO.StreamWriter(New System.IO.MemoryStream())
                    tw.Write(plantillatexto)
                    tw.Flush()
                    xtraReport1 = DevExpress.XtraReports.UI.XtraReport.FromStream(tw.BaseStream, True)
                    xtraReport1.DataSource = list
                    ' The report is bound to a one-item list, so the PDF holds only this student.
                    xtraReport1.ExportToPdf(memoryStream)
                End Using
                Return memoryStream.ToArray()
            ' Word-style templates go through mail merge instead of XtraReport: the student's
            ' fields from ObtieneCCAlumnnos are merged into the template bytes, and the result is
            ' returned as PDF.
            Case "GRUPLA.ALUMNOS"
                Dim list = New List(Of alumnos)
                list.Add(alumno)
                Return CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(Plantilla.ficheros.Fichero, CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(list))
            ' Here idRegistro is an idAlumnoGrupo; First throws unless this student has an
            ' alumnosdegrupos row with that id, so the default of 0 only works if such a row
            ' exists.
            Case "GRUPLA.AV-ALUMNOSDEGRUPOS"
                Dim list = New List(Of alumnosdegrupos)
                list.Add(alumno.alumnosdegrupos.Where(Function(x) x.idAlumnoGrupo = idRegistro).First)

                Dim xtraReport1 = New DevExpress.XtraReports.UI.XtraReport()
                Dim plantillatexto = System.Text.Encoding.UTF8.GetString(Plantilla.ficheros.Fichero)
                Using tw = New System.IO.StreamWriter(New System.IO.MemoryStream())
                    tw.Write(plantillatexto)
                    tw.Flush()
                    xtraReport1 = DevExpress.XtraReports.UI.XtraReport.FromStream(tw.BaseStream, True)
                    xtraReport1.DataSource = list
                    xtraReport1.ExportToPdf(memoryStream)
                End Using
                Return memoryStream.ToArray()
            ' Here idRegistro is an idEvaluacion; the report receives this student's grade rows
            ' for that personalised evaluation, read through a newly opened connection.
            Case "GRUPLA.AV-CALIFICACIONESPER"
                Dim bd = Utilidades.NuevaConexion(Utilidades.bbdd)

                Dim DatosImprimir = From x In bd.evaluacionespersonalizadas.Where(Function(e) e.idEvaluacion = idRegistro).First.CalificacionesPorAlumnos.Where(Function(y) y.calificacionesobjetivo.idAlumno = alumno.idAlumno)

                Dim xtraReport1 = New DevExpress.XtraReports.UI.XtraReport()
                Dim plantillatexto = System.Text.Encoding.UTF8.GetString(Plantilla.ficheros.Fichero)
                Using tw = New System.IO.StreamWriter(New System.IO.MemoryStream())
                    tw.Write(plantillatexto)
                    tw.Flush()
                    xtraReport1 = DevExpress.XtraReports.UI.XtraReport.FromStream(tw.BaseStream, True)
                    xtraReport1.DataSource = DatosImprimir
                    xtraReport1.ExportToPdf(memoryStream)
                End Using
                Return memoryStream.ToArray()
            ' Any other template code is rejected with an exception, so new template types must be
            ' added as a case here.
            Case Else
                Throw New Exception("Plantilla no soportada")
        End Select

    End Function

#End Region

#Region "Mensajes"

    ''' <summary>
    ''' Adds one SMS per AlumnosMensajes entry, each with its own text, and returns how many rows
    ''' were added. It returns 0 if the user declines, and on error returns the count added so far
    ''' after showing the error.
    ''' </summary>
    Friend Shared Function EnviaMensaje(bd As calnoriaEntities, AlumnosMensajes As List(Of AlumnosMensajes), Optional Aplicacion As String = "", Optional idAplicacion As Integer ? = Nothing, Optional MostrarMensajes As Boolean = True) As Integer
        Dim NumMensajes As Integer
        Try
            ' Without the prompt, as when MostrarMensajes is False, sending goes ahead directly.
            Dim Continuar As Boolean = True
            If MostrarMensajes Then
                Continuar = DXMessageBox.Show("Se van a enviar " & AlumnosMensajes.Count.ToString & " mensajes. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes
            End If
            If Continuar Then
                ' The VAR.CTAAFILNET enumeration row supplies the account (ValorAlfabetico1) and
                ' sender (ValorAlfabetico2) copied into every message; First throws if it is
                ' missing.
                Dim Cuenta = (From en In bd.enumeraciones
                              Where en.Codigo = "VAR.CTAAFILNET"
                              Select en).First
                Dim Destinatario As String = ""
                Dim NoHayTelefono As String = ""
                Dim mensaje As bdGarlaVan.mensajes
                Dim ahora = AhoraMysql(bd)
                ' Runs only if at least one text has the $NOMBRE$ placeholder in any letter case.
                ' Every text is then checked with the student's full name put in place of the
                ' placeholder, and one that exceeds 140 characters stops the whole run before
                ' anything is added. For example, 120 characters including "$nombre$" (8) and a
                ' 30-character name give 142, which throws.
                If AlumnosMensajes.Any(Function(x) x.Mensaje.ToUpper.Contains("$NOMBRE$")) Then
                    For Each am In AlumnosMensajes
                        ' The substitution is only used to measure length; the stored Mensaje
                        ' keeps the placeholder as written.
                        If Regex.Replace(am.Mensaje, "([$][Nn][Oo][Mm][Bb][Rr][Ee][$])", am.alumno.NombreCompleto).Length > 140 Then
                            Throw New Exception("El mensaje es demasiado largo si se incluye el nombre del alumno")
                        End If
                    Next
                End If
                For Each am In AlumnosMensajes
                    Dim Alumno = am.alumno
                    Destinatario = ""
                    ' A number counts as mobile if it starts with 6 or 7. Tlf1 is tried first, so
                    ' a student gets at most one message.
                    If (Alumno.Tlf1.NothingAVacio.StartsWith("6") Or Alumno.Tlf1.NothingAVacio.StartsWith(7)) Then
                        Destinatario = Alumno.Tlf1
                        mensaje = New bdGarlaVan.mensajes With {
                            .Cuenta = Cuenta.ValorAlfabetico1,
                            .Destinatario = Destinatario,
                            .Mensaje = am.Mensaje,
                            .Remitente = Cuenta.ValorAlfabetico2,
                            .FechaCreacion = ahora,
                            .idAlumno = Alumno.idAlumno,
                            .Aplicacion = Aplicacion,
                            .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(mensaje)
                        NumMensajes += 1
                    End If
                    ' Tlf2 is used only when Tlf1 did not qualify. For example, Tlf1 "912…" and
                    ' Tlf2 "655…" send to Tlf2.
                    If (Alumno.Tlf2.NothingAVacio.StartsWith("6") Or Alumno.Tlf2.NothingAVacio.StartsWith(7)) And Destinatario = "" Then
                        Destinatario = Alumno.Tlf2
                        mensaje = New bdGarlaVan.mensajes With {.Cuenta = Cuenta.ValorAlfabetico1,
                            .Destinatario = Destinatario,
                            .Mensaje = am.Mensaje,
                            .Remitente = Cuenta.ValorAlfabetico2,
                            .FechaCreacion = ahora,
                            .idAlumno = Alumno.idAlumno,
                            .Aplicacion = Aplicacion,
                            .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(mensaje)
                        NumMensajes += 1
                    End If
                    ' Students with neither number qualifying are listed, one per line, in the
                    ' summary shown at the end.
                    If Destinatario = "" Then
                        NoHayTelefono &= Alumno.NombreCompletoMayusculas & "; " & vbCrLf
                    End If
                Next
                ' All added rows are written in this single call; nothing is saved if an exception
                ' is thrown earlier in the loop.
                bd.SaveChanges()
                If MostrarMensajes Then
                    If NoHayTelefono <> "" Then
                        DXMessageBox.Show(NumMensajes.ToString & " Mensaje generados." & vbCrLf & "Los alumnos: " & NoHayTelefono & vbCrLf & "No tienen teléfono móvil", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
                    Else
                        DXMessageBox.Show(NumMensajes.ToString & " Mensaje generados.", "Mensaje", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
                Return NumMensajes
            Else
                Return 0
            End If
        Catch ex As Exception
            ' NumMensajes may already be above zero here if the failure came after rows were
            ' added.
            DXMessageBox.Show(ex.Message, "Atención")
            Return NumMensajes
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the overload above, except that one text (Asunto) is sent to every student in
    ''' the list.
    ''' </summary>
    Friend Shared Function EnviaMensaje(bd As calnoriaEntities, Asunto As String, Alumnos As List(Of alumnos), Optional Aplicacion As String = "", Optional idAplicacion As Integer ? = Nothing, Optional MostrarMensajes As Boolean = True) As Integer
        Dim NumMensajes As Integer
        Try
            Dim Continuar As Boolean = True
            If MostrarMensajes Then
                Continuar = DXMessageBox.Show("Se van a enviar " & Alumnos.Count.ToString & " mensajes. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes
            End If
            If Continuar Then
                Dim Cuenta = (From en In bd.enumeraciones
                              Where en.Codigo = "VAR.CTAAFILNET"
                              Select en).First
                Dim Destinatario As String = ""
                Dim NoHayTelefono As String = ""
                Dim mensaje As bdGarlaVan.mensajes
                Dim ahora = AhoraMysql(bd)
                ' The 140-character check uses the same Asunto with each student's name
                ' substituted, so a single long name stops the whole batch.
                If Asunto.ToUpper.Contains("$NOMBRE$") Then
                    For Each a In Alumnos
                        If Regex.Replace(Asunto, "([$][Nn][Oo][Mm][Bb][Rr][Ee][$])", a.NombreCompleto).Length > 140 Then
                            Throw New Exception("El mensaje es demasiado largo si se incluye el nombre del alumno")
                        End If
                    Next
                End If

                ' Phone choice is the same as in the other overload: Tlf1 if it starts with 6 or
                ' 7, otherwise Tlf2 under the same rule, otherwise the student is listed as having
                ' no mobile.
                For Each Alumno In Alumnos

                    Destinatario = ""
                    If (Alumno.Tlf1.NothingAVacio.StartsWith("6") Or Alumno.Tlf1.NothingAVacio.StartsWith(7)) Then
                        Destinatario = Alumno.Tlf1
                        mensaje = New bdGarlaVan.mensajes With {
                            .Cuenta = Cuenta.ValorAlfabetico1,
                            .Destinatario = Destinatario,
                            .Mensaje = Asunto,
                            .Remitente = Cuenta.ValorAlfabetico2,
                            .FechaCreacion = ahora,
                            .idAlumno = Alumno.idAlumno,
                            .Aplicacion = Aplicacion,
                            .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(mensaje)
                        NumMensajes += 1
                    End If
                    If (Alumno.Tlf2.NothingAVacio.StartsWith("6") Or Alumno.Tlf2.NothingAVacio.StartsWith(7)) And Destinatario = "" Then
                        Destinatario = Alumno.Tlf2
                        mensaje = New bdGarlaVan.mensajes With {.Cuenta = Cuenta.ValorAlfabetico1,
                            .Destinatario = Destinatario,
                            .Mensaje = Asunto,
                            .Remitente = Cuenta.ValorAlfabetico2,
                            .FechaCreacion = ahora,
                            .idAlumno = Alumno.idAlumno,
                            .Aplicacion = Aplicacion,
                            .idAplicacion = idAplicacion}
                        bd.mensajes.AddObject(mensaje)
                        NumMensajes += 1
                    End If
                    If Destinatario = "" Then
                        NoHayTelefono &= Alumno.NombreCompletoMayusculas & "; " & vbCrLf
                    End If
                Next
                ' One save for the whole batch, as in the other overload.
                bd.SaveChanges()
                If MostrarMensajes Then
                    If NoHayTelefono <> "" Then
                        DXMessageBox.Show(NumMensajes.ToString & " Mensaje generados." & vbCrLf & "Los alumnos: " & NoHayTelefono & vbCrLf & "No tienen teléfono móvil", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
                    Else
                        DXMessageBox.Show(NumMensajes.ToString & " Mensaje generados.", "Mensaje", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
                Return NumMensajes
            Else
                Return 0
            End If
        Catch ex As Exception
            ' Errors from the account lookup, the length check or SaveChanges all end here, are
            ' shown to the user and are not rethrown.
            DXMessageBox.Show(ex.Message, "Atención")
            Return NumMensajes
        End Try
    End Function

#End Region

End Class
