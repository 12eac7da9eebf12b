' Reacts to field edits and toolbar actions on a reinforcement-class record shown in the apCL
' editor. When a field changes, apCL_CampoActualizado keeps related data in step: it reloads the
' classroom list, removes or adds students, or refreshes agenda entries. apCL_EjecutarAccion
' either adds students or, for export and send actions, calls apCL.Guardar first and stops if that
' returns True, then exports the class to Excel or sends it by mail. EnviaExcelAProfesor writes a
' temporary spreadsheet, builds its subject with ObtieneAsunto, mails it to the teacher's
' addresses and deletes the file.
Imports bdGarlaVan.Utilidades
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Windows.Data
Imports tsl5.Extensiones
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class ucClaseRefuerzo
    Inherits UserControl
    Implements tsWPF.IApCabLin

    ''' <summary>
    ''' Runs after a bound field is edited. The field is identified by the lower-cased NombreCampo
    ''' of the sender's parent, and nothing happens if that parent has no PropiedadesTS. Any
    ''' exception is shown in a message box and not passed on.
    ''' </summary>
    Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
        Try
            Dim ra As bdGarlaVan.clasesrefuerzo = apCL.DataContext

            Dim propts As tsWPF.PropiedadesTS = sender.parent.propiedadests
            If propts Is Nothing Then Exit Sub

            ' The classroom list is reloaded only while editing or inserting. In the Inicial
            ' state, a centre change is still handled by the second Select below.
            Select Case apCL.Estado
                Case tsWPF.EstadosCablin.Inicial

                Case tsWPF.EstadosCablin.Edición, tsWPF.EstadosCablin.Insertando
                    Select Case propts.NombreCampo.ToLower
                        Case "idcentroacademico"
                            cbAula.ItemsSource = ObtieneListaAulas(bd, ra.idCentroAcademico)
                    End Select
            End Select

            Select Case propts.NombreCampo.ToLower
                Case "idcentroacademico"
                    ' One Yes/No question covers all students. The loop stops at the first student
                    ' with no enrolment in the new centre, and the answer decides whether any
                    ' students are removed.
                    Dim HayQueExcluir As Boolean = False
                    For Each Alrf As bdGarlaVan.alumnosrefuerzos In ra.alumnosrefuerzos
                        ' First throws if no matching student exists, which ends in the error
                        ' message box.
                        Dim a As bdGarlaVan.alumnos = bd.alumnos.First(Function(x) x.idAlumno = Alrf.idAlumno)
                        If Not a.matriculas.Any(Function(x) x.idCentroAcademico = ra.idCentroAcademico) Then
                            HayQueExcluir = DXMessageBox.Show("Hay alumnos que no pertenecen a este centro académico. ¿Desea quitarlos de la clase de refuerzo?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes
                            Exit For
                        End If
                    Next
                    If HayQueExcluir Then
                        ' Iterates from the last index down, so that if a deletion removes an
                        ' entry from ra.alumnosrefuerzos, the indices not yet visited stay valid.
                        ' For example, with 3 entries it visits 2, 1, 0.
                        For i As Integer = ra.alumnosrefuerzos.Count - 1 To 0 Step -1
                            Dim Alrf As bdGarlaVan.alumnosrefuerzos = ra.alumnosrefuerzos(i)
                            Dim a As bdGarlaVan.alumnos = bd.alumnos.First(Function(x) x.idAlumno = Alrf.idAlumno)
                            If Not a.matriculas.Any(Function(x) x.idCentroAcademico = ra.idCentroAcademico) Then
                                bd.DeleteObject(Alrf)
                            End If
                        Next
                        ' Agenda entries are reloaded only when the user chose to remove students.
                        ObtieneTodosRegistrosAgenda()
                    End If
                Case "idprofesor"
                    ' A teacher change reloads the agenda entries.
                    ObtieneTodosRegistrosAgenda()
                Case "fecha", "horainicio", "horafin"
                    ' Date and time changes go to ModificaRegistroActual rather than a full
                    ' reload.
                    ModificaRegistroActual()
                Case "idgrupo"
                    ' Choosing a group copies in every group member who is active now. Students
                    ' already in the class are skipped, so picking the same group again adds no
                    ' duplicates. Clearing the group removes nobody.
                    If ra.idGrupo.HasValue Then
                        Dim gr = bd.gruporefuerzo.First(Function(x) x.idGrupo = ra.idGrupo)
                        ' The moment is taken once, so every member is tested against the same
                        ' instant. A member counts as active if they joined on or before it and
                        ' have no FechaRecogida or one not yet reached.
                        Dim Momento = Now()
                        For Each als In gr.alumnosgruporefuerzo.Where(Function(x) x.Fecha <= Momento And (x.FechaRecogida Is Nothing Or x.FechaRecogida >= Momento))
                            If Not ra.alumnosrefuerzos.Any(Function(x) x.idAlumno = als.idAlumno) Then
                                Dim br As New bdGarlaVan.alumnosrefuerzos
                                ' The new entry is attached to the class before its fields are
                                ' filled in.
                                ra.alumnosrefuerzos.Add(br)
                                br.idAlumno = als.idAlumno
                                ' Students with no current enrolment get no idMatricula. Their id
                                ' is only written to debug output.
                                If als.alumnos.MatriculaActual IsNot Nothing Then
                                    br.idMatricula = als.alumnos.MatriculaActual.idmatricula
                                Else
                                    Debug.Write(als.idAlumno.ToString)
                                End If
                                br.alumnos = bd.alumnos.First(Function(X) X.idAlumno = als.idAlumno)
                                ' The class link is set only when the student has a current class.
                                If als.alumnos.ClaseActual IsNot Nothing Then br.clases = bd.clases.First(Function(X) X.idClase = als.alumnos.ClaseActual.idClase)
                                br.HaFaltado = False
                                ' Missing class times default to 16:00 and 23:59. For example, a
                                ' class with HoraInicio 17:30 and no HoraFin gives the new student
                                ' 17:30 to 23:59.
                                Dim HoraInicio = If(ra.HoraInicio, New TimeSpan(16, 0, 0))
                                Dim HoraFin = If(ra.HoraFin, New TimeSpan(23, 59, 0))
                                br.HoraInicio = HoraInicio
                                br.HoraFin = HoraFin
                                If als.alumnos.MatriculaActual IsNot Nothing Then
                                    br.idMatricula = als.alumnos.MatriculaActual.idmatricula
                                End If
                            End If
                        Next
                    End If
            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches toolbar actions by number. 1 and 2 call AñadirAlumnos with False and True, 3 and
    ''' 4 export to Excel, 5 and 6 mail the teacher, 7 and 8 send student messages and emails, and 9
    ''' performs the teacher mail and both student sends.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try
            Dim ra As bdGarlaVan.clasesrefuerzo = apCL.DataContext

            Select Case idAccion
                Case 1
                    AñadirAlumnos(False)
                Case 2
                    AñadirAlumnos(True)
                Case 3, 4
                    ' The action stops when Guardar returns True, so nothing is exported unless
                    ' that call returns False.
                    If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
                    Dim Dlg As New Microsoft.Win32.SaveFileDialog()
                    ' Slashes are replaced because they are not valid in file names, and ".xls" is
                    ' appended below. For example, class 12 yields "Clase Refuerzo 12 " followed
                    ' by the numeric date value.
                    Dlg.FileName = ("Clase Refuerzo " & ra.idClaseRefuerzo.ToString & " " & ra.Fecha.ValorNumerico.ToString).Replace("/", "-")
                    Dlg.Filter = "Fichero Excel | *.xls"
                    Dlg.DefaultExt = "xls"
                    Dlg.FileName = Dlg.FileName & ".xls"
                    Dlg.AddExtension = True
                    If Dlg.ShowDialog Then
                        ' Action 3 passes True for the objectives flag and action 4 passes False.
                        ' The saved file is then opened with its default program.
                        GeneraExcelRefuerzo(ra, idAccion = 3, Dlg.FileName)
                        Process.Start(Dlg.FileName)
                    End If
                Case 5, 6
                    If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
                    ' Classes dated before today cannot be messaged. Only the date part of Now is
                    ' used, so a class dated today still passes.
                    If ra.Fecha < Now.Date Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    ' A teacher must be set and have at least one non-empty address. Action 5
                    ' sends with objectives and 6 without, and the editor is refreshed afterwards.
                    If ra.idProfesor.HasValue AndAlso (ra.profesores.email1.NothingAVacio <> "" OrElse ra.profesores.email2.NothingAVacio <> "") Then
                        EnviaExcelAProfesor(bd, ra, idAccion = 5)
                        apCL.RefrescaUC(True, False)
                    Else
                        DXMessageBox.Show("El profesor no tiene ningún correo", "Atención")
                        Exit Sub
                    End If
                Case 7
                    If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
                    If ra.Fecha < Now.Date Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    EnviaMensajesRefuerzoAAlumnos(bd, ra, True)
                Case 8
                    If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
                    If ra.Fecha < Now.Date Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    EnviaCorreosRefuerzoAAlumnos(bd, ra, True)
                Case 9
                    If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
                    If ra.Fecha < Now.Date Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    ' Unlike actions 5 and 6, a missing teacher address only shows a warning here,
                    ' and the student messages and emails below are still sent.
                    If ra.idProfesor.HasValue AndAlso (ra.profesores.email1.NothingAVacio <> "" OrElse ra.profesores.email2.NothingAVacio <> "") Then
                        EnviaExcelAProfesor(bd, ra, idAccion = 5)
                        apCL.RefrescaUC(True, False)
                    Else
                        DXMessageBox.Show("El profesor no tiene ningún correo", "Atención")
                    End If

                    EnviaMensajesRefuerzoAAlumnos(bd, ra, True)
                    EnviaCorreosRefuerzoAAlumnos(bd, ra, True)

            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Builds the mail subject. A venue suffix comes from the centre description, with later
    ''' matches overriding earlier ones. The heading is chosen in this order: reinforcement type, an
    ''' "EXAMEN" group (case-sensitive), "trinity" in the description or group name (any case), else
    ''' a generic class. Date and times follow, then an optional description and group name. Fecha,
    ''' HoraInicio and HoraFin must have values, or Value throws.
    ''' </summary>
    Private Shared Function ObtieneAsunto(Ra As bdGarlaVan.clasesrefuerzo) As String
        Try
            Dim Salon As String = ""
            If Ra.centrosacademicos.Descripcion.Contains("NANA") Then Salon = " at la nana"
            If Ra.centrosacademicos.Descripcion.Contains("PALACIOS") Then Salon = " at Jaime Balmes"
            If Ra.centrosacademicos.Descripcion.Contains("ISIDRO") Then Salon = " at San Isidro"
            Dim cabecera As String
            If Ra.idTipoRefuerzo.HasValue Then
                ' Times use the hh\:mm TimeSpan format, so 17:30:00 becomes 17:30.
                cabecera = "English Skills " & Ra.enumeraciones.ValorAlfabetico2 & " " & Ra.Fecha.Value.ToString("dd/MM/yyyy") & " " & Ra.HoraInicio.Value.ToString("hh\:mm") & " - " & Ra.HoraFin.Value.ToString("hh\:mm") & Salon
            ElseIf Ra.idGrupo.HasValue AndAlso Ra.gruporefuerzo.Nombre.NothingAVacio.Contains("EXAMEN") Then
                cabecera = "English Skills Trinity Exam Preparation Class " & Ra.Fecha.Value.ToString("dd/MM/yyyy") & " " & Ra.HoraInicio.Value.ToString("hh\:mm") & " - " & Ra.HoraFin.Value.ToString("hh\:mm") & Salon
            ElseIf Ra.Descripcion.NothingAVacio.ToLower.Contains("trinity") OrElse (Ra.idGrupo.HasValue AndAlso Ra.gruporefuerzo.Nombre.NothingAVacio.ToLower.Contains("trinity")) Then
                cabecera = "English Skills Trinity Preparation Class " & Ra.Fecha.Value.ToString("dd/MM/yyyy") & " " & Ra.HoraInicio.Value.ToString("hh\:mm") & " - " & Ra.HoraFin.Value.ToString("hh\:mm") & Salon
            Else
                cabecera = "English Skills Reinforcement Class " & Ra.Fecha.Value.ToString("dd/MM/yyyy") & " " & Ra.HoraInicio.Value.ToString("hh\:mm") & " - " & Ra.HoraFin.Value.ToString("hh\:mm") & Salon
            End If
            If Ra.Descripcion.NothingAVacio <> "" Then
                cabecera = cabecera & ". Description: " & Ra.Descripcion.NothingAVacio
            End If
            If Ra.idGrupo.HasValue Then
                cabecera = cabecera & ". Reinforcement Group: " & Ra.gruporefuerzo.Nombre
            End If

            Return cabecera
        Catch ex As Exception
            ' Errors are rethrown with the same message and the original exception as the inner
            ' exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the count that EnviaCorreos3 reports. The temporary name combines the numeric date
    ''' with the start and end times; for example, 17:30 to 19:00 gives a name ending in
    ''' -1730-1900.xls. Any existing file with that name is deleted and the folder is created if
    ''' missing.
    ''' </summary>
    Friend Shared Function EnviaExcelAProfesor(bd As bdGarlaVan.calnoriaEntities, ra As bdGarlaVan.clasesrefuerzo, IncluirObjetivos As Boolean, Optional MostrarMensajesEnviados As Boolean = True) As Integer
        Dim RutaFichero As String = RutaTemporal & "Reforcement-" & ra.Fecha.ValorNumerico.ToString & "-" & ra.HoraInicio.Value.ToString("hhmm") & "-" & ra.HoraFin.Value.ToString("hhmm") & ".xls"
        If IO.File.Exists(RutaFichero) Then
            IO.File.Delete(RutaFichero)
        End If
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(RutaFichero)) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(RutaFichero))
        End If

        Try
            Dim Asunto As String = ObtieneAsunto(ra)
            GeneraExcelRefuerzo(ra, IncluirObjetivos, RutaFichero)
            Dim Destinatarios As New List(Of String)
            If ra.profesores.email1.NothingAVacio <> "" Then Destinatarios.Add(ra.profesores.email1)
            If ra.profesores.email2.NothingAVacio <> "" Then Destinatarios.Add(ra.profesores.email2)
            ' The subject is passed twice and the spreadsheet path as the attachment, together
            ' with the tag CLASE_REFUERZO and the class id.
            Dim NumeroCorreosEnviados As Integer = EnviaCorreos3(bd, Asunto, Asunto, Nothing, RutaFichero, Destinatarios, idUsuario, "CLASE_REFUERZO", ra.idClaseRefuerzo, MostrarMensajesEnviados)
            ' The temporary file is removed only after sending returns without error.
            IO.File.Delete(RutaFichero)
            Return NumeroCorreosEnviados
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try

    End Function

End Class
