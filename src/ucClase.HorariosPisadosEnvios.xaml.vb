' Detects schedule clashes for the class being edited and sends emails or messages to the students
' selected in its grid. The two check functions take the weekday suffix and read the matching
' start and end properties by reflection. They compare those times against the other active
' classes of the same course that share the teacher or the classroom, and return the first
' clashing class's Descripcion. The two click handlers turn the selected student rows into a list
' of students and pass them to the shared sending routines.
Imports bdGarlaVan
Imports tsl5.Extensiones

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Returns the Descripcion of the first clashing class for the same teacher, or an empty string
    ''' when none clashes. DiaDeLaSemana must complete real property names such as HoraInicio plus
    ''' the suffix, or GetProperty returns Nothing and GetValue then fails.
    ''' </summary>
    Private Function CompruebaHorarioPisadoProfesor(DiaDeLaSemana As String) As String

        Dim car = CType(apCL.DataContext, clases)

        Dim _HoraInicio As TimeSpan? = GetType(clases).GetProperty("HoraInicio" & DiaDeLaSemana).GetValue(car, Nothing)
        Dim _HoraFin As TimeSpan? = GetType(clases).GetProperty("HoraFin" & DiaDeLaSemana).GetValue(car, Nothing)

        Dim _HoraI As TimeSpan?
        Dim _HoraF As TimeSpan?
        Dim res = ""
        Dim Salir As Boolean?
        ' With no teacher set (Nothing or 0), no check runs and the empty string is returned.
        If Not (car.idProfesor Is Nothing OrElse car.idProfesor = 0) Then

            Dim lsClases As List(Of clases)
            ' A class still being added is not excluded by id, while in edit mode the class itself
            ' is excluded so it never clashes with its own stored row.
            If apCL.Estado = tsWPF.EstadosCablin.Añadiendo Then
                lsClases = (From cl In bd.clases Where cl.idProfesor = car.idProfesor And cl.idCurso = car.idCurso And cl.FechaBaja.HasValue = False).ToList
            Else
                lsClases = (From cl In bd.clases Where cl.idProfesor = car.idProfesor And cl.idCurso = car.idCurso And cl.idClase <> car.idClase And cl.FechaBaja.HasValue = False).ToList
            End If
            For Each cl In lsClases
                ' If the edited class has no start time on this day, no class is checked and the
                ' result stays empty.
                If _HoraInicio IsNot Nothing Then
                    _HoraI = GetType(clases).GetProperty("HoraInicio" & DiaDeLaSemana).GetValue(cl, Nothing)
                    _HoraF = GetType(clases).GetProperty("HoraFin" & DiaDeLaSemana).GetValue(cl, Nothing)
                    If _HoraI IsNot Nothing Then
                        ' Nullable comparisons yield Nothing when either time is missing, and If
                        ' treats that as False, so a missing end time does not skip the row.
                        Salir = _HoraInicio >= _HoraF
                        If Salir Then Continue For
                        ' Example: editing 10:00–11:00 against 09:30–10:30 falls through to a
                        ' clash, while against 11:00–12:00 the test 11:00 <= 11:00 skips it, so
                        ' back-to-back classes are allowed.
                        Salir = _HoraInicio < _HoraI
                        If Salir Then
                            Salir = _HoraFin <= _HoraI
                            If Salir Then Continue For
                            res = cl.Descripcion
                            Exit For
                        End If
                        ' This repeats the test above, which already failed, so reaching here
                        ' means the start falls inside the other class and it is a clash.
                        Salir = _HoraInicio >= _HoraF
                        If Salir Then Continue For
                        res = cl.Descripcion
                        Exit For
                    End If
                End If
            Next
        End If
        Return res

    End Function

    ''' <summary>
    ''' Runs the same interval test as the teacher check, against classes in the same classroom and
    ''' course. Unlike the teacher check, it runs even when idAula is Nothing.
    ''' </summary>
    Private Function CompruebaHorarioPisadoAula(DiaDeLaSemana As String) As String

        Dim cas = CType(apCL.DataContext, clases)

        Dim _HoraInicio As TimeSpan? = GetType(clases).GetProperty("HoraInicio" & DiaDeLaSemana).GetValue(cas, Nothing)
        Dim _HoraFin As TimeSpan? = GetType(clases).GetProperty("HoraFin" & DiaDeLaSemana).GetValue(cas, Nothing)
        Dim _HoraI As TimeSpan?
        Dim _HoraF As TimeSpan?
        Dim res = ""
        Dim lsClases As List(Of clases)
        If apCL.Estado = tsWPF.EstadosCablin.Añadiendo Then
            lsClases = (From cl In bd.clases Where cl.idAula = cas.idAula And cl.idCurso = cas.idCurso And cl.FechaBaja.HasValue = False).ToList
        Else
            lsClases = (From cl In bd.clases Where cl.idAula = cas.idAula And cl.idCurso = cas.idCurso And cl.idClase <> cas.idClase And cl.FechaBaja.HasValue = False).ToList
        End If
        For Each cl In lsClases
            If _HoraInicio IsNot Nothing Then
                _HoraI = GetType(clases).GetProperty("HoraInicio" & DiaDeLaSemana).GetValue(cl, Nothing)
                _HoraF = GetType(clases).GetProperty("HoraFin" & DiaDeLaSemana).GetValue(cl, Nothing)
                If _HoraI IsNot Nothing Then
                    Dim Salir As Boolean?
                    Salir = _HoraInicio >= _HoraF
                    If Salir Then Continue For
                    Salir = _HoraInicio < _HoraI
                    If Salir Then
                        Salir = _HoraFin <= _HoraI
                        If Salir Then Continue For
                        res = cl.Descripcion
                        Exit For
                    End If
                    Salir = _HoraInicio >= _HoraF
                    If Salir Then Continue For
                    res = cl.Descripcion
                    Exit For
                End If
            End If
        Next

        Return res

    End Function

    ''' <summary>
    ''' Sends an email with the subject, body, template and attachment path to the selected
    ''' students, tagged with "CLASE" and this class's id.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim cls = CType(apCL.DataContext, clases)
            Dim lsAlumnos = (From i As alumnosclases In gcAlumnos.ElementosSeleccionados Select i.alumnos).ToList
            ' An empty selection is thrown as an exception so the shared catch shows the message
            ' to the user.
            If lsAlumnos.Count = 0 Then Throw New Exception("Seleccione al menos un alumno.")
            Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio(), tbCuerpo.Text.NothingAVacio(), cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio(), lsAlumnos, apCL.dsc.idUsuario, Nothing, "CLASE", cls.idClase, True)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Sends a message to the selected students and reports any failure, including an empty
    ''' selection, in an error box.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim cls = CType(apCL.DataContext, clases)
            Dim lsAlumnos = (From i As alumnosclases In gcAlumnos.ElementosSeleccionados Select i.alumnos).ToList
            If lsAlumnos.Count = 0 Then Throw New Exception("Seleccione al menos un alumno.")
            Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio(), lsAlumnos, "CLASE", cls.idClase, True)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
