' Reacts to edits and toolbar actions in the exam-preparation editor bound to apCL, and sends
' notices about the preparation class. A field change refreshes the dependent combo lists, the
' historical centre data or the agenda records, while each toolbar action id maps to adding
' students or to sending notices. Sending actions 2 to 4 first call apCL.Guardar and go on only
' when it returns False, then reject classes dated before today. The Shared send functions take
' the context and the record as parameters, so they run without the control. The teacher's Excel
' is filled from an embedded template and is zipped together with the record's attached documents
' when there are any.
Imports System.Windows.Data
Imports bdGarlaVan
Imports tsl5
Imports tsWPF

Partial Public Class ucPreparacionExamen
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
        ' CType throws if the DataContext is not a preparacionesexamenes, so every branch below
        ' can assume a typed record.
        Dim lpl = CType(apCL.DataContext, preparacionesexamenes)
        ' The field's properties come from the parent of the sender through a late-bound call; a
        ' parent without them gives Nothing, and then no branch runs.
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        If pr IsNot Nothing Then
            Dim dtAhora As DateTime = Now
            ' The field name is lowercased so that matching does not depend on how the name is
            ' cased.
            Select Case pr.NombreCampo.ToLower
                Case "idcentroacademico"
                    cbAula.ItemsSource = Comun.ObtieneListaAulas(bd, lpl.idCentroAcademico)
                    ' A central centre is looked up only when a centre is chosen; First throws if
                    ' no row with that id exists.
                    Dim idCentroAcademicoCentral = If(lpl.idCentroAcademico IsNot Nothing, bd.centrosacademicos.First(Function(x) x.idCentroAcademico = lpl.idCentroAcademico).idCentroAcademicoCentral, Nothing)
                    cbCentroEscolar.ItemsSource = Comun.ObtieneListaCentrosEscolares(bd, lpl.idCentroAcademico, If(lpl.idCentroAcademico IsNot Nothing, idCentroAcademicoCentral, Nothing))
                Case "idcentroestudios"
                    EstableceDatosHistoricoCE(lpl)
                ' These fields match here but trigger nothing.
                Case "cursoescolar"
                Case "letracursoescolar"
                Case "idprofesor"
                    ObtieneTodosRegistrosAgenda()
                ' Any change to the date or the start or end time re-runs ModificaRegistroActual.
                Case "fecha", "horainicio", "horafin"
                    ModificaRegistroActual()
            End Select

        End If
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Dim tr = CType(apCL.DataContext, preparacionesexamenes)
        Select Case idAccion
            ' Actions 1 and 6 share one routine, and the flag is True only for 6.
            Case 1, 6
                AñadirAlumnos(idAccion = 6)
            Case 2 ' ENVIA EXCEL A PROFESOR
                ' The Then branch is empty, so the Excel is sent only when Guardar returns False.
                If apCL.Guardar(Nothing, Nothing, False, False) Then
                Else
                    ' Only dates before today are rejected, so a class dated today can still be
                    ' notified.
                    If tr.Fecha < Now.Date Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    ' A teacher must be set and at least one of the two addresses must be
                    ' non-empty, or EnviaExcelAProfesor would have no recipient.
                    If tr.idProfesor IsNot Nothing AndAlso (tr.profesores.email1.NothingAVacio <> "" OrElse tr.profesores.email2.NothingAVacio <> "") Then


                        EnviaExcelAProfesor(bd, tr, True)
                        ' The control is refreshed after sending so that what the send stored
                        ' shows up.
                        apCL.RefrescaUC(True, False)

                    Else
                        DevExpress.Xpf.Core.DXMessageBox.Show("El profesor no tiene ningún correo", "Atención")
                    End If
                End If
            Case 3 ' ENVIA MENSAJES ALUMNOS
                If apCL.Guardar(Nothing, Nothing, False, False) Then
                Else
                    If tr.Fecha < Now.Date Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    EnviaMensajesPreparacionExamenAAlumnos(bd, tr, True)
                End If
            Case 4 ' ENVIA CORREOS ALUMNOS
                If apCL.Guardar(Nothing, Nothing, False, False) Then
                Else
                    If tr.Fecha < Now.Date Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    EnviaCorreosPreparacionExamenAAlumnos(bd, tr, True)
                End If
            ' Unlike actions 2 to 4, this action does not call Guardar first.
            Case 5
                If tr.Fecha < Now.Date Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                    Exit Sub
                End If

                If tr.idProfesor IsNot Nothing AndAlso (tr.profesores.email1.NothingAVacio <> "" OrElse tr.profesores.email2.NothingAVacio <> "") Then
                    EnviaExcelAProfesor(bd, tr, True)
                    apCL.RefrescaUC(True, False)
                Else
                    DevExpress.Xpf.Core.DXMessageBox.Show("El profesor no tiene ningún correo", "Atención")
                End If
                ' Students get the message and the email even when the teacher has no address and
                ' the Excel was skipped.
                EnviaMensajesPreparacionExamenAAlumnos(bd, tr, True)
                EnviaCorreosPreparacionExamenAAlumnos(bd, tr, True)
        End Select
    End Sub

    ''' <summary>
    ''' The recipients are the alumnos of every linked row, and the result is whatever
    ''' Comun.EnviaMensaje returns.
    ''' </summary>
    Friend Shared Function EnviaMensajesPreparacionExamenAAlumnos(bd As calnoriaEntities, cr As preparacionesexamenes, Optional MostrarMensajes As Boolean = True) As Integer
        Try
            Dim lsAlumnos As List(Of alumnos) = cr.alumnospreparacionesexamenes.Select(Function(x) x.alumnos).ToList


            ' ISIDRO is tested before NANA, so a description holding both gets " en San Isidro";
            ' the Palacios text is used only on an exact match and only when neither word is
            ' found.
            Dim CA As String = If(cr.centrosacademicos.Descripcion.Contains("ISIDRO"), " en San Isidro", If(cr.centrosacademicos.Descripcion.Contains("NANA"), " en la nana", ""))
            If CA = "" And cr.centrosacademicos.Descripcion = "LOS PALACIOS" Then CA = " en Jaime Balmes"

            ' HoraInicio and HoraFin are TimeSpans whose default text is hh:mm:ss, so the first
            ' five characters give the clock time, for example 17:05:00 becomes 17:05.
            Dim strFechaHora As String = cr.Fecha.Value.ToString("dd/MM/yyyy") & " de " & cr.HoraInicio.Value.ToString.Substring(0, 5) & " a " & cr.HoraFin.Value.ToString.Substring(0, 5)
            ' The $NOMBRE$ token is handed to Comun.EnviaMensaje unchanged.
            Dim strMens As String = "El alumno $NOMBRE$ tiene refuerzo del colegio el " & strFechaHora & CA & ". Deben traer el libro del colegio"

            Return Comun.EnviaMensaje(bd, strMens, lsAlumnos,
                                          "PREPARACION_EXAMEN", cr.idPreparacionExamen, MostrarMensajes)

        Catch ex As Exception
            ' The exception is rethrown with the same message, and the original is kept as
            ' InnerException.
            Throw New Exception(ex.Message, ex)
        End Try

    End Function


    Friend Shared Function EnviaCorreosPreparacionExamenAAlumnos(bd As calnoriaEntities, cr As preparacionesexamenes, Optional MostrarMensajes As Boolean = True) As Integer
        Try
            Dim lsAlumnos As List(Of alumnos) = cr.alumnospreparacionesexamenes.Select(Function(x) x.alumnos).ToList

            ' This location text has only the ISIDRO and NANA cases.
            Dim CA As String = If(cr.centrosacademicos.Descripcion.Contains("ISIDRO"), " en San Isidro", If(cr.centrosacademicos.Descripcion.Contains("NANA"), " en la nana", ""))

            Dim strFechaHora As String = cr.Fecha.Value.ToString("dd/MM/yyyy") & " de " & cr.HoraInicio.Value.ToString.Substring(0, 5) & " a " & cr.HoraFin.Value.ToString.Substring(0, 5)
            Dim strMens As String = "Le informamos que el alumno $NOMBRE$ tiene refuerzo del colegio el " & strFechaHora & " de " & CA

            ' The subject holds the same $NOMBRE$ token as the body.
            Return Comun.EnviaCorreos2(bd, "Preparación de examen " & CA & " alumno $NOMBRE$", strMens, Nothing, Nothing, lsAlumnos, Utilidades.idUsuario, Nothing, "PREPARACION_EXAMEN", cr.idPreparacionExamen, MostrarMensajes)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

    Friend Shared Function EnviaExcelAProfesor(bd As calnoriaEntities, ra As preparacionesexamenes, Optional MostrarMensajesEnviados As Boolean = True) As Integer
        Try
            Dim mailsProfesorValidos As New List(Of String)
            ' Addresses go in as email1 then email2, and blank ones are left out.
            If Not (ra.profesores.email1.NothingAVacio = "") Then mailsProfesorValidos.Add(ra.profesores.email1)
            If Not (ra.profesores.email2.NothingAVacio = "") Then mailsProfesorValidos.Add(ra.profesores.email2)

            Dim centroAcademico = ""
            ' The later checks overwrite the earlier ones, so ISIDRO beats PALACIOS, which beats
            ' NANA; a description holding NANA and ISIDRO gives " at San Isidro".
            If ra.centrosacademicos.Descripcion.Contains("NANA") Then centroAcademico = " at la nana"
            If ra.centrosacademicos.Descripcion.Contains("PALACIOS") Then centroAcademico = " at Jaime Balmes"
            If ra.centrosacademicos.Descripcion.Contains("ISIDRO") Then centroAcademico = " at San Isidro"

            ' The date uses the default DateTime format, time part included, while the hours use
            ' the escaped TimeSpan format, for example 09:30.
            Dim strAsunto As String = "English Skills exam preparation class " & ra.Fecha.Value.ToString & " " & ra.HoraInicio.Value.ToString("hh\:mm") & " - " & ra.HoraFin.Value.ToString("hh\:mm") & centroAcademico

            Dim Excel As Byte() = GeneraExcelExamen(ra)

            Dim cont = ra.documentospreparacionesexamenes.Count
            ' With no attached documents the Excel goes alone as <id>.xls.
            If cont = 0 Then
                Comun.EnviaCorreos4(bd, strAsunto, strAsunto, Nothing, Excel, ra.idPreparacionExamen.ToString & ".xls",
                                 mailsProfesorValidos,
                                 Utilidades.idUsuario,
                                 "PREPARACION_EXAMEN",
                                 ra.idPreparacionExamen, MostrarMensajesEnviados)

            Else

                ' Dictionary.Add throws on a repeated key, so two documents with the same file
                ' name, or one named <id>.xls, end the send with an exception.
                Dim dc As New Dictionary(Of String, Byte()) 'diccionario para los archivos que se van a comprimir
                dc.Add(ra.idPreparacionExamen.ToString & ".xls", Excel)
                For Each da As documentospreparacionesexamenes In ra.documentospreparacionesexamenes
                    ' Documents with an empty name or no content are left out of the zip.
                    If da.NombreFichero.NothingAVacio <> "" AndAlso da.Fichero IsNot Nothing Then
                        dc.Add(da.NombreFichero, da.Fichero)
                    End If
                Next

                Dim compr As Byte() = tsZIP.zip.ComprimirArchivos(dc)

                Return Comun.EnviaCorreos4(bd, strAsunto, strAsunto, Nothing, compr, ra.idPreparacionExamen.ToString & ".zip",
                                 mailsProfesorValidos,
                                 Utilidades.idUsuario,
                                 "PREPARACION_EXAMEN",
                                 ra.idPreparacionExamen, True)
            End If

        Catch ex As Exception
            ' A bare Throw rethrows and keeps the original stack trace.
            Throw
        End Try

    End Function


    Friend Shared Function GeneraExcelExamen(ra As preparacionesexamenes) As Byte()
        Dim _WorkB As New DevExpress.Spreadsheet.Workbook
        ' The template is an embedded resource read from memory as xlsx.
        Dim ms As New IO.MemoryStream(My.Resources.PreparacionExamen)
        _WorkB.LoadDocument(ms, DevExpress.Spreadsheet.DocumentFormat.Xlsx)

        With _WorkB
            With CType(.Worksheets(0), DevExpress.Spreadsheet.Worksheet)
                ' The sheet is protected so that cells can be selected but not edited.
                .Protect("SHEET_PASSWORD_PLACEHOLDER", DevExpress.Spreadsheet.WorksheetProtectionPermissions.SelectLockedCells Or DevExpress.Spreadsheet.WorksheetProtectionPermissions.SelectUnlockedCells)


                .Cells("F1").Value = ra.idPreparacionExamen.ToString
                .Cells("B2").Value = ra.centrosacademicos.Descripcion
                .Cells("D3").Value = ra.alumnospreparacionesexamenes.Count.ToString
                ' The "d" format prints the short date of the current culture.
                .Cells("D1").Value = ra.Fecha.Value.ToString("d")
                If ra.FechaExamen.HasValue Then .Cells("F4").Value = ra.FechaExamen.Value.ToString("d")
                .Cells("B1").Value = ra.profesores.Nombre & " " & ra.profesores.Apellidos
                If ra.idAula IsNot Nothing Then .Cells("B3").Value = ra.aulas.Identificador
                ' The hours and minutes are padded by hand, so 9 hours 5 minutes becomes 09:05.
                .Cells("D2").Value = ra.HoraInicio.Value.Hours.ToString.PadLeft(2, "0"c) & ":" & ra.HoraInicio.Value.Minutes.ToString.PadLeft(2, "0"c)
                .Cells("F2").Value = ra.HoraFin.Value.Hours.ToString.PadLeft(2, "0"c) & ":" & ra.HoraFin.Value.Minutes.ToString.PadLeft(2, "0"c)
                .Cells("B4").Value = ra.TemasAReforzar.NothingAVacio

                ' Row 6 holds the headers and students start at row 7, so three students fill rows
                ' 7 to 9.
                Dim idxFila = 6
                .Cells("A" & idxFila.ToString).Value = "STUDENT ID"
                .Cells("A" & idxFila.ToString).FillColor = System.Drawing.Color.DarkGray

                .Cells("B" & idxFila.ToString).Value = "STUDENT NAME"
                .Cells("B" & idxFila.ToString).FillColor = System.Drawing.Color.DarkGray

                .Cells("D" & idxFila.ToString).Value = "ABSENCE"
                .Cells("D" & idxFila.ToString).FillColor = System.Drawing.Color.DarkGray

                For Each oAlumno As alumnospreparacionesexamenes In ra.alumnospreparacionesexamenes

                    Dim strAlumno = oAlumno.alumnos.Nombre & " " & oAlumno.alumnos.Apellidos
                    If oAlumno.idClase IsNot Nothing Then
                        ' The Trinity level is appended only when the student has a class and that
                        ' class has a level.
                        strAlumno = strAlumno & If(oAlumno.clases.idNivelTrinity IsNot Nothing, " (Trinity: " & oAlumno.clases.nivelestrinity.Descripcion & ")", "")
                    End If
                    idxFila += 1
                    .Cells("A" & idxFila.ToString).Value = oAlumno.alumnos.idAlumno
                    .Cells("A" & idxFila.ToString).FillColor = System.Drawing.Color.SkyBlue
                    ' Text format keeps the student id as text and not as a number.
                    CType(.Cells("A" & idxFila.ToString), DevExpress.Spreadsheet.Formatting).NumberFormat = "@"

                    .Cells("B" & idxFila.ToString).Value = strAlumno
                    .Cells("B" & idxFila.ToString).FillColor = System.Drawing.Color.SkyBlue

                    If oAlumno.HaFaltado Then
                        .Cells("E" & idxFila.ToString).Value = "YES"
                        .Cells("E" & idxFila.ToString).FillColor = System.Drawing.Color.SkyBlue
                    End If
                Next

                Dim msSalida As New IO.MemoryStream
                ' The workbook is saved in the older binary Xls format, to match the .xls name
                ' given to the attachment.
                _WorkB.SaveDocument(msSalida, DevExpress.Spreadsheet.DocumentFormat.Xls)
                Return msSalida.ToArray
            End With

        End With
    End Function
End Class
