' Queues outgoing email for lists of recipients. Each routine resolves the sending account, checks
' the subject and loads the optional template. It then calls GeneraRegistroCorreo once per address
' and reports the count in a DevExpress message box. The sending account id is kept in the
' class-level idCuentaCorreo, which is looked up from the user's record only while it has no
' value, so once filled, later calls reuse it whatever idUsuario they pass. EnviaCorreos4 takes
' raw addresses and an in-memory attachment, while EnviaCorreos2 and EnviaCorreos take student
' records and an attachment path and skip students with neither address. Errors are shown to the
' user instead of being thrown to the caller.
Imports System.Security.Cryptography
Imports tsl5.Extensiones
Imports DevExpress.Spreadsheet
Imports DevExpress.Export
Imports DevExpress.XtraRichEdit
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports bdGarlaVan
Imports System.Data.Objects
Imports System.Data.Entity
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports System.Data
Imports DevExpress.Xpf.Scheduler.Commands
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.Docking
Imports System.Net.Mail
Imports DevExpress.Data
Imports DevExpress.Utils


Partial Public Class Comun

    ''' <summary>
    ''' Generates one record per string in Destinatarios with no blank or duplicate check, so
    ''' repeated or empty strings each become a record. On success it returns Destinatarios.Count.
    ''' It returns 0 on any exception, including a missing account or template, and also for an
    ''' empty list. With MostrarMensajes False the summary box is skipped, but the error box in the
    ''' Catch still appears.
    ''' </summary>
    Friend Shared Function EnviaCorreos4(bd As calnoriaEntities, Asunto As String, Cuerpo As String, idPlantilla As Integer?, DocumentoAdjunto As Byte(), NombreDocumentoAdjunto As String, Destinatarios As List(Of String), idUsuario As Integer, Optional Aplicacion As String = "", Optional idAplicacion As Integer? = Nothing, Optional MostrarMensajes As Boolean = True) As Integer
        Try
            ' Recuperamos el correo electrónico del que hay que enviar los mensajes
            If Not idCuentaCorreo.HasValue Then
                Try
                    ' First throws when no user matches, and the empty Catch swallows that so the
                    ' check below reports the missing account instead. A user whose idCuentaCorreo
                    ' is null also leaves the field empty and ends in the same exception.
                    idCuentaCorreo = (bd.usuarios.Where(Function(u) u.idUsuario = idUsuario).First.idCuentaCorreo)
                Catch ex As Exception
                End Try
            End If
            If Not idCuentaCorreo.HasValue Then
                Throw New Exception("El usuario no tiene asignada una cuenta de correo desde la que enviar los emails")
            End If

            ' In VB a Nothing string compares equal to an empty string, so a Nothing subject is
            ' rejected here too.
            If Asunto = "" Then
                Throw New Exception("El asunto es obligatorio en los correos")
            End If

            ' First throws if the stored account id has no row, and the outer Catch turns that
            ' into a message and a 0 result before any record is generated.
            Dim EmailEnvia = (From c In bd.cuentascorreo Select c Where c.idCuenta = idCuentaCorreo).First

            ' Si se ha seleccionado una plantilla recuperamos los datos necesarios   
            Dim PlantillaDocumento As Byte() = Nothing
            Dim Plantilla As plantillas = Nothing
            If idPlantilla.HasValue Then
                ' Without a template, Plantilla stays Nothing and is passed on as such. An unknown
                ' template id throws here, again before any record.
                Plantilla = (From p In bd.plantillas Where p.idPlantilla = idPlantilla).First
            End If

            ' Insertamos en la tabla de correos
            Dim RegistrosInsertados As Integer = 0
            Dim AlumnosSinEmail As String = ""
            Dim idAlumnosBloqueo As Integer? = Nothing

            For Each EmailDestino In Destinatarios

                RegistrosInsertados += 1

                ' Passes Nothing in the student position and 0 in the record-id position, the same
                ' values EnviaCorreos2 uses when it has no student ids list.
                GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, EmailDestino, DocumentoAdjunto, NombreDocumentoAdjunto, Plantilla, Nothing, 0, _
                                     Aplicacion, idAplicacion)

            Next

            If MostrarMensajes Then
                If AlumnosSinEmail <> "" Then
                    DXMessageBox.Show(RegistrosInsertados.ToString & " correos generados." & vbCrLf & "Los alumnos: " & AlumnosSinEmail & vbCrLf & "No tienen correo electrónico", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    DXMessageBox.Show(RegistrosInsertados.ToString & " correos generados.", "Correos", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If

            Return RegistrosInsertados
        Catch ex As Exception
            ' Only the message text is shown, and records already generated for earlier recipients
            ' are not undone here.
            DXMessageBox.Show(ex.Message, "Atención")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same flow as EnviaCorreos4 but over alumnos entities. Each student yields up to two records,
    ''' one per non-empty email1 or email2, and students with neither are collected by name for the
    ''' summary. idsRegistros, when given, is read with the same index n as Alumnos, so it must have
    ''' at least as many entries; a shorter list throws partway through and the Catch returns 0.
    ''' </summary>
    Friend Shared Function EnviaCorreos2(bd As calnoriaEntities, Asunto As String, Cuerpo As String, idPlantilla As Integer?, RutaDocumentoAdjunto As String, Alumnos As List(Of alumnos), idUsuario As Integer, Optional idsRegistros As List(Of Integer) = Nothing, Optional Aplicacion As String = "", Optional idAplicacion As Integer? = Nothing, Optional MostrarMensajes As Boolean = True) As Integer
        Try
            ' Recuperamos el correo electrónico del que hay que enviar los mensajes
            If Not idCuentaCorreo.HasValue Then
                Try
                    idCuentaCorreo = (bd.usuarios.Where(Function(u) u.idUsuario = idUsuario).First.idCuentaCorreo)
                Catch ex As Exception
                End Try
            End If
            If Not idCuentaCorreo.HasValue Then
                Throw New Exception("El usuario no tiene asignada una cuenta de correo desde la que enviar los emails")
            End If

            If Asunto = "" Then
                Throw New Exception("El asunto es obligatorio en los correos")
            End If

            Dim EmailEnvia = (From c In bd.cuentascorreo Select c Where c.idCuenta = idCuentaCorreo).First

            ' Si se ha seleccionado una plantilla recuperamos los datos necesarios   
            Dim PlantillaDocumento As Byte() = Nothing
            Dim Plantilla As plantillas = Nothing
            If idPlantilla.HasValue Then
                Plantilla = (From p In bd.plantillas Where p.idPlantilla = idPlantilla).First
            End If


            ' Insertamos en la tabla de correos
            Dim RegistrosInsertados As Integer = 0
            Dim AlumnosSinEmail As String = ""
            Dim idAlumnosBloqueo As Integer? = Nothing

            ' Example: take three students where the first has both addresses, the second only
            ' email2 and the third none. This gives RegistrosInsertados = 3 and a summary naming
            ' the third student.
            For n As Integer = 0 To Alumnos.Count - 1

                Dim Alumno = Alumnos(n)

                ' Or does not short-circuit, so both fields are evaluated. The outer test only
                ' decides between generating records and listing the student as having no address.
                If Alumno.email1.NothingAVacio <> "" Or Alumno.email2.NothingAVacio <> "" Then

                    ' Si el email1 no está vacío se genera un registro para él.
                    If Alumno.email1.NothingAVacio <> "" Then
                        RegistrosInsertados += 1

                        If Not idsRegistros Is Nothing Then
                            ' Both calls for one student receive the same idsRegistros(n), so a
                            ' student with two addresses produces two records carrying one id.
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email1, RutaDocumentoAdjunto, Plantilla, Alumno, idsRegistros(n), Aplicacion, idAplicacion)
                        Else
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email1, RutaDocumentoAdjunto, Plantilla, Alumno, 0, Aplicacion, idAplicacion)
                        End If
                    End If

                    ' Si el email2 no está vacío se genera un registro para él.
                    If Alumno.email2.NothingAVacio <> "" Then
                        RegistrosInsertados += 1
                        If Not idsRegistros Is Nothing Then
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email2, RutaDocumentoAdjunto, Plantilla, Alumno, idsRegistros(n), Aplicacion, idAplicacion)
                        Else
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email2, RutaDocumentoAdjunto, Plantilla, Alumno, 0, Aplicacion, idAplicacion)
                        End If
                    End If
                Else
                    ' Se añade el alumno al listado de alumnos sin correo electrónico
                    AlumnosSinEmail &= Alumno.NombreCompletoMayusculas & "; " & vbCrLf
                End If

            Next

            If MostrarMensajes Then
                If AlumnosSinEmail <> "" Then
                    ' Each student without an address appears on its own line followed by a
                    ' semicolon, and the count still reflects only the records generated.
                    DXMessageBox.Show(RegistrosInsertados.ToString & " correos generados." & vbCrLf & "Los alumnos: " & AlumnosSinEmail & vbCrLf & "No tienen correo electrónico", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    DXMessageBox.Show(RegistrosInsertados.ToString & " correos generados.", "Correos", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If

            ' Counts addresses, not students, so it can exceed Alumnos.Count, for instance four
            ' records for two students who each have both addresses.
            Return RegistrosInsertados
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Waiting-list variant with the same per-address loop as EnviaCorreos2. It passes Nothing as
    ''' the student to GeneraRegistroCorreo and builds names from Apellidos and Nombre. It returns
    ''' no count, and since it has no MostrarMensajes option, it always shows the summary box.
    ''' </summary>
    Friend Shared Sub EnviaCorreos(bd As calnoriaEntities, Asunto As String, Cuerpo As String, idPlantilla As Integer?, RutaDocumentoAdjunto As String, Alumnos As List(Of alumnoslistaespera), idUsuario As Integer, Optional idsRegistros As List(Of Integer) = Nothing, Optional Aplicacion As String = "", Optional idAplicacion As Integer? = Nothing)
        Try
            ' Recuperamos el correo electrónico del que hay que enviar los mensajes
            If Not idCuentaCorreo.HasValue Then
                Try
                    ' Same lookup and silent fallback as in the other routines, and a value found
                    ' here is kept for the other two routines as well.
                    idCuentaCorreo = (bd.usuarios.Where(Function(u) u.idUsuario = idUsuario).First.idCuentaCorreo)
                Catch ex As Exception
                End Try
            End If
            If Not idCuentaCorreo.HasValue Then
                Throw New Exception("El usuario no tiene asignada una cuenta de correo desde la que enviar los emails")
            End If

            If Asunto = "" Then
                Throw New Exception("El asunto es obligatorio en los correos")
            End If

            Dim EmailEnvia = (From c In bd.cuentascorreo Select c Where c.idCuenta = idCuentaCorreo).First

            ' Si se ha seleccionado una plantilla recuperamos los datos necesarios   
            Dim PlantillaDocumento As Byte() = Nothing
            Dim Plantilla As plantillas = Nothing
            If idPlantilla.HasValue Then
                Plantilla = (From p In bd.plantillas Where p.idPlantilla = idPlantilla).First
            End If


            ' Insertamos en la tabla de correos
            Dim RegistrosInsertados As Integer = 0
            Dim AlumnosSinEmail As String = ""
            Dim idAlumnosBloqueo As Integer? = Nothing

            For n As Integer = 0 To Alumnos.Count - 1

                Dim Alumno = Alumnos(n)

                If Alumno.email1.NothingAVacio <> "" Or Alumno.email2.NothingAVacio <> "" Then

                    ' Si el email1 no está vacío se genera un registro para él.
                    If Alumno.email1.NothingAVacio <> "" Then
                        RegistrosInsertados += 1

                        If Not idsRegistros Is Nothing Then
                            ' idsRegistros is indexed in step with Alumnos here too, so its length
                            ' must cover every waiting-list entry.
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email1, RutaDocumentoAdjunto, Plantilla, Nothing, idsRegistros(n), Aplicacion, idAplicacion)
                        Else
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email1, RutaDocumentoAdjunto, Plantilla, Nothing, 0, Aplicacion, idAplicacion)
                        End If
                    End If

                    ' Si el email2 no está vacío se genera un registro para él.
                    If Alumno.email2.NothingAVacio <> "" Then
                        RegistrosInsertados += 1
                        If Not idsRegistros Is Nothing Then
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email2, RutaDocumentoAdjunto, Plantilla, Nothing, idsRegistros(n), Aplicacion, idAplicacion)
                        Else
                            GeneraRegistroCorreo(bd, Asunto, Cuerpo, EmailEnvia, Alumno.email2, RutaDocumentoAdjunto, Plantilla, Nothing, 0, Aplicacion, idAplicacion)
                        End If
                    End If
                Else
                    ' Se añade el alumno al listado de alumnos sin correo electrónico
                    AlumnosSinEmail &= Alumno.Apellidos & ", " & Alumno.Nombre & "; " & vbCrLf
                End If

            Next

            If AlumnosSinEmail <> "" Then
                ' The summary is shown even when no records were generated, giving "0 correos
                ' generados." for an empty or address-less list.
                DXMessageBox.Show(RegistrosInsertados.ToString & " correos generados." & vbCrLf & "Los alumnos: " & AlumnosSinEmail & vbCrLf & "No tienen correo electrónico", "Atención", MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                DXMessageBox.Show(RegistrosInsertados.ToString & " correos generados.", "Correos", MessageBoxButton.OK, MessageBoxImage.Information)
            End If


        Catch ex As Exception
            ' A failure ends the Sub with a message only, and the caller gets no return value or
            ' exception to detect it.
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub


End Class
