' Sends notices about a reinforcement class to its students and fills the control's lookup lists.
' The button handler sends a message to the students selected in the grid. The two shared
' functions build the text from the class type, centre, date and time, then pass it to
' EnviaMensaje or EnviaCorreos2 tagged "CLASE_REFUERZO" with the class id.
' EstableceOrigenDatosAuxiliares reads apCL.DataContext as the current clasesrefuerzo, so it needs
' that context to be set first.
Imports System.Windows
Imports bdGarlaVan
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports tsl5.Extensiones
Imports tsWPF
Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        ' The send path runs only when at least one grid row is selected and apCL.Guardar returns
        ' False. In every other case the "select at least one student" box is shown.
        If gcEnvioCorreosMensajes.ElementosSeleccionados.Count > 0 AndAlso Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim cr As clasesrefuerzo
            cr = apCL.DataContext
            ' Each selected row is an alumnosrefuerzos enrolment, so it is mapped to its alumnos
            ' before sending.
            Dim l = gcEnvioCorreosMensajes.ElementosSeleccionados.Cast(Of alumnosrefuerzos).Select(Function(x) x.alumnos).ToList
            EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, l, "CLASE_REFUERZO", cr.idClaseRefuerzo, True)
            ' The control is refreshed after sending so it reflects what the send recorded.
            apCL.RefrescaUC(True, False)
        Else
            DXMessageBox.Show("Al menos debe seleccionar un alumno.")
        End If

    End Sub


    ''' <summary>
    ''' Returns whatever EnviaMensaje returns, using a subject built from the class type, centre,
    ''' date and time.
    ''' </summary>
    Friend Shared Function EnviaMensajesRefuerzoAAlumnos(bd As calnoriaEntities, cr As clasesrefuerzo, Optional MostrarMensajes As Boolean = True) As Integer
        Try

            ' Keeps only enrolments with no FechaBaja whose student also has no FechaBaja.
            Dim la = cr.alumnosrefuerzos.Where(Function(x) Not x.FechaBaja.HasValue AndAlso Not x.alumnos.FechaBaja.HasValue).ToList.Select(Function(x) x.alumnos).ToList
            Dim Tipo As String
            Tipo = "ampliacion de ingles"
            ' When idTipoRefuerzo is set, the type text comes straight from the linked enumeration
            ' and none of the name checks below run, not even the trinity one.
            If cr.idTipoRefuerzo.HasValue Then
                Tipo = cr.enumeraciones.ValorAlfabetico1
            Else
                ' The group-name checks run in order and a later match overwrites an earlier one.
                ' For example, a name containing both "CONVERSACION" and "EXAMEN" ends as "de
                ' preparacion temas colegio".
                If cr.idGrupo.HasValue Then
                    If cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("CONVERSACION") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("CONVERSACIÓN") Then
                        Tipo = "de conversacion"
                    End If
                    If cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("INTEGRACION") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("INTEGRACIÓN") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("COMPLEMENTARIA") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("COMPLEMENTARIA") Then
                        Tipo = "complementaria"
                    End If
                    If cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("EXAMEN") Then
                        Tipo = "de preparacion temas colegio"
                    End If
                End If
                ' This check runs last among the name checks, so "trinity" in the class
                ' description or group name overrides any group-name match.
                If cr.Descripcion.NothingAVacio.ToLower.Contains("trinity") OrElse
                   cr.idGrupo.HasValue AndAlso cr.gruporefuerzo.Nombre.NothingAVacio.ToLower.Contains("trinity") Then
                    Tipo = "preparacion de trinity"
                End If
            End If

            Dim Lugar As String

            ' "ISIDRO" is tested before "NANA". "LOS PALACIOS" is an exact, case-sensitive match
            ' and applies only when neither earlier test matched. Each place text carries its own
            ' leading space.
            Lugar = If(cr.centrosacademicos.Descripcion.ToUpper.Contains("ISIDRO"), " en San Isidro", If(cr.centrosacademicos.Descripcion.ToUpper.Contains("NANA"), " en la nana", ""))
            If Lugar = "" And cr.centrosacademicos.Descripcion = "LOS PALACIOS" Then Lugar = " en Jaime Balmes"

            Dim fechayhora As String
            ' Fecha, HoraInicio and HoraFin must all have values, or .Value throws. Each time is
            ' cut to its first five characters, so a value printing as 09:30:00 becomes 09:30.
            fechayhora = cr.Fecha.Value.ToString("dd/MM/yyyy") & " (" & cr.HoraInicio.Value.ToString.Substring(0, 5) & "-" & cr.HoraFin.Value.ToString.Substring(0, 5) & ")"

            Dim Titulo As String
            ' Because Lugar already starts with a space, the title contains a double space before
            ' the place, as in "... (09:30-10:30)  en San Isidro para $NOMBRE$". The $NOMBRE$
            ' marker is left in the text unchanged.
            Titulo = "Inf.: Clase " & Tipo & " el " & fechayhora & " " & Lugar & " para $NOMBRE$"

            Return EnviaMensaje(bd, Titulo, la, "CLASE_REFUERZO", cr.idClaseRefuerzo, MostrarMensajes)
        Catch ex As Exception
            ' Any failure is rethrown with the same message, with the original kept as the inner
            ' exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    'Envia correo
    Friend Shared Function EnviaCorreosRefuerzoAAlumnos(bd As calnoriaEntities, cr As clasesrefuerzo, Optional MostrarMensajes As Boolean = True) As Integer
        Try

            ' Uses the same active-enrolment filter as the message version.
            Dim la = cr.alumnosrefuerzos.Where(Function(x) Not x.FechaBaja.HasValue AndAlso Not x.alumnos.FechaBaja.HasValue).Select(Function(x) x.alumnos).ToList
            Dim Tipo As String
            Tipo = "ampliacion de ingles"
            If cr.idTipoRefuerzo.HasValue Then
                Tipo = cr.enumeraciones.ValorAlfabetico1
            Else
                If cr.idGrupo.HasValue Then
                    If cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("CONVERSACION") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("CONVERSACIÓN") Then
                        ' The email wording has no leading "de", because the body and title below
                        ' insert "de " themselves.
                        Tipo = "conversacion"
                    End If
                    If cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("INTEGRACION") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("INTEGRACIÓN") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("COMPLEMENTARIA") Or cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("COMPLEMENTARIA") Then
                        Tipo = "complementaria"
                    End If
                    If cr.gruporefuerzo.Nombre.NothingAVacio.ToUpper.Contains("EXAMEN") Then
                        Tipo = "preparacion temas colegio"
                    End If
                End If
                If cr.Descripcion.NothingAVacio.ToLower.Contains("trinity") OrElse
                   cr.idGrupo.HasValue AndAlso cr.gruporefuerzo.Nombre.NothingAVacio.ToLower.Contains("trinity") Then
                    Tipo = "preparación de trinity"
                End If
            End If

            Dim Lugar As String

            Lugar = If(cr.centrosacademicos.Descripcion.ToUpper.Contains("ISIDRO"), " en San Isidro", If(cr.centrosacademicos.Descripcion.ToUpper.Contains("NANA"), " en la nana", ""))
            If Lugar = "" And cr.centrosacademicos.Descripcion = "LOS PALACIOS" Then Lugar = " en Jaime Balmes"

            Dim fechayhora As String
            fechayhora = cr.Fecha.Value.ToString("dd/MM/yyyy") & " (" & cr.HoraInicio.Value.ToString.Substring(0, 5) & "-" & cr.HoraFin.Value.ToString.Substring(0, 5) & ")"



            Dim corr As String
            ' Example body: "Le informamos que el alumno $NOMBRE$ tiene clase el <dd/MM/yyyy>
            ' (09:30-10:30) de conversacion en San Isidro".
            corr = "Le informamos que el alumno $NOMBRE$ tiene clase el " & fechayhora & " de " & Tipo & Lugar

            Dim Titulo As String
            Titulo = "Clase de  " & Tipo & Lugar & " alumno " & "$NOMBRE$"


            ' The email goes out in the name of Utilidades.idUsuario and is tagged like the
            ' message version, with the class id.
            Return EnviaCorreos2(bd, Titulo, corr, Nothing, Nothing, la, Utilidades.idUsuario, Nothing, "CLASE_REFUERZO", cr.idClaseRefuerzo, MostrarMensajes)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function


    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim cr As clasesrefuerzo
        cr = apCL.DataContext
        ' All centres are loaded, with no FechaBaja filter.
        cbCentroAcademico.ItemsSource = bd.centrosacademicos.Select(Function(e) e).ToList

        ' The classrooms listed are those of the class's current centre.
        cbAula.ItemsSource = ObtieneListaAulas(bd, cr.idCentroAcademico)

        Dim lAcc As New Generic.List(Of Accion)

        cbNota.ItemsSource = bd.enumeraciones.Where(Function(en) en.gruposenumeraciones.Grupo = "CALIFICACIONES").ToList
        cbCausaBajaRefuerzo.ItemsSource = (From X In bd.enumeraciones Where X.gruposenumeraciones.Grupo = "CABACR").OrderBy(Function(X) X.Descripcion).ToList
        ' Plantillas que el envío de correos (EnviaCorreos2) adjunta por alumno.
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)

        ' Active groups are listed, plus the class's own group even if it has a FechaBaja, so an
        ' existing selection still shows. The list is sorted in memory, with a null Nombre sorted
        ' as empty.
        Me.cbGrupoRefuerzo.ItemsSource = (From x In bd.gruporefuerzo
                                        Where Not x.FechaBaja.HasValue Or (
                                              cr.idGrupo.HasValue AndAlso cr.idGrupo = x.idGrupo)).ToList.OrderBy(Function(x) x.Nombre.NothingAVacio).ToList

        ' Only books of the two listed type codes are offered. A retired book still appears when
        ' it is the class's current book.
        cbLibro.ItemsSource = (From x In bd.libros
                               Where (
                                      x.enumeraciones.Codigo = "TIPLIB.ESCOLAR" OrElse
                                      x.enumeraciones.Codigo = "TIPLIB.TEXTO") AndAlso
                                      (x.FechaBaja Is Nothing Or x.idLibro = cr.idLibro)).ToList

        cbTipo.ItemsSource = (From x In bd.enumeraciones
                              Where x.gruposenumeraciones.Grupo = "TIPREF" Order By x.Descripcion).ToList

        ' Action ids do not follow display order: id 9 sits between 4 and 5. Code reacting to the
        ' choice must go by idAccion, not by position.
        lAcc.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADIR ALUMNOS AL REFUERZO (COINCIDENTES EN HORARIOS)"})
        lAcc.Add(New Accion With {.idAccion = 2, .Descripcion = "AÑADIR ALUMNOS AL REFUERZO (TODOS)"})
        lAcc.Add(New Accion With {.idAccion = 3, .Descripcion = "GENERAR EXCEL DEL REFUERZO"})
        lAcc.Add(New Accion With {.idAccion = 4, .Descripcion = "GENERAR EXCEL DEL REFUERZO (SIN OBJETIVOS)"})
        lAcc.Add(New Accion With {.idAccion = 9, .Descripcion = "ENVIAR MENSAJES PREDETERMINADOS A PROFESORES Y ALUMNOS Y SMS A ALUMNOS"})
        lAcc.Add(New Accion With {.idAccion = 5, .Descripcion = "ENVIAR EXCEL DEL REFUERZO AL PROFESOR"})
        lAcc.Add(New Accion With {.idAccion = 6, .Descripcion = "ENVIAR EXCEL DEL REFUERZO AL PROFESOR (SIN OBJETIVOS)"})
        lAcc.Add(New Accion With {.idAccion = 7, .Descripcion = "ENVIAR SMS PREDETERMINADO A ALUMNOS"})
        lAcc.Add(New Accion With {.idAccion = 8, .Descripcion = "ENVIAR CORREO PREDETERMINADO A ALUMNOS"})
        Me.apCL.ContenedorCL.cbAcciones.ItemsSource = lAcc
        ' The default choice is the first list entry, id 1.
        apCL.ContenedorCL.beAcciones.EditValue = lAcc.First.idAccion

    End Sub

End Class
