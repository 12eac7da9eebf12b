' Code-behind for a reinforcement-class editor. ObtieneDataContext loads an existing
' clasesrefuerzo row by key, or creates a new one, and checks access. It then fills the teacher
' combo and binds the student, message and e-mail grids to that class. apCL_AntesGuardar runs
' before each save and cancels it with a validation error when the time range is invalid.
Imports tsWPF
Imports System.Data.Entity
Imports DevExpress.Xpf.Scheduler
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports DevExpress.Data.Filtering
Imports tsl5.Extensiones

Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim ClaseRefuerzoDevuelta As clasesrefuerzo

        If ValorCampoIndice Is Nothing Then
            ClaseRefuerzoDevuelta = New clasesrefuerzo()
            ' A new class offers only teachers whose FechaBaja equals Nothing.
            Dim l = (From p In bd.profesores
                     Where p.FechaBaja = Nothing
                     Select NombreCompleto = p.Nombre & " " & p.Apellidos, p.idProfesor).ToList
            cbProfesores.ItemsSource = l
        Else
            Dim idClaseRefuerzo = CInt(ValorCampoIndice)

            ' First() throws when no row has this key, so a missing class surfaces as an exception
            ' rather than as Nothing.
            ClaseRefuerzoDevuelta = (From c In bd.clasesrefuerzo
                              Where c.idClaseRefuerzo = idClaseRefuerzo).First()
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                    ' Access is refused here when the class's centre is not among the user's
                    ' centres, unless the class is the current teacher's own.
                    If Not (ClaseRefuerzoDevuelta.idProfesor.HasValue AndAlso ClaseRefuerzoDevuelta.idProfesor.Value = Comun.idProfesor) AndAlso Not Comun.idCentros.Contains(ClaseRefuerzoDevuelta.idCentroAcademico) Then Throw New Exception("La clase no pertenece actualmente a su centro académico. Permiso Denegado")
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    If ClaseRefuerzoDevuelta.idProfesor <> Comun.idProfesor Then
                        ' A teacher opening someone else's class passes only with Consultar rights
                        ' on the PROFESOR-AV permission.
                        If Not Comun.ObtienePermisos(bd, "PROFESOR-AV", apCL.dsc.idUsuario).Consultar Then
                            Throw New Exception("La clase pertenece a otro profesor. Permiso Denegado")
                        End If
                    End If
            End Select
            If ClaseRefuerzoDevuelta.idProfesor Is Nothing OrElse ClaseRefuerzoDevuelta.idProfesor = 0 Then
                Dim listaProfesores = (From p In bd.profesores
                                       Where p.FechaBaja = Nothing
                                       Select NombreCompleto = p.Nombre & " " & p.Apellidos, p.idProfesor).ToList
                cbProfesores.ItemsSource = listaProfesores
            Else
                ' The assigned teacher is added even if they have a FechaBaja, so the combo can
                ' still show the stored value.
                Dim listaProfesores = (From p In bd.profesores
                                       Where (p.FechaBaja = Nothing Or p.idProfesor = ClaseRefuerzoDevuelta.idProfesor)
                                       Select NombreCompleto = p.Nombre & " " & p.Apellidos, p.idProfesor).ToList
                cbProfesores.ItemsSource = listaProfesores
            End If
            ' A missing or empty description is replaced by the group's name when there is a
            ' group, otherwise by REFUERZO.
            If ClaseRefuerzoDevuelta.Descripcion.NothingAVacio = "" Then
                If ClaseRefuerzoDevuelta.idGrupo IsNot Nothing Then
                    ClaseRefuerzoDevuelta.Descripcion = ClaseRefuerzoDevuelta.gruporefuerzo.Nombre
                Else
                    ClaseRefuerzoDevuelta.Descripcion = "REFUERZO"
                End If
            End If
        End If

        ' Both student grids share the same collection, so changes made in one appear in the
        ' other.
        gcAlumnos.ItemsSource = ClaseRefuerzoDevuelta.alumnosrefuerzos
        gcEnvioCorreosMensajes.ItemsSource = ClaseRefuerzoDevuelta.alumnosrefuerzos
        ' Messages and e-mails are linked to the class by the CLASE_REFUERZO application tag plus
        ' the class id, and are materialised into lists when the form loads.
        gcMensaje.ItemsSource = (From x In bd.mensajes Where x.Aplicacion = "CLASE_REFUERZO" And x.idAplicacion = ClaseRefuerzoDevuelta.idClaseRefuerzo).ToList
        gcCorreos.ItemsSource = (From x In bd.correos Where x.Aplicacion = "CLASE_REFUERZO" And x.idAplicacion = ClaseRefuerzoDevuelta.idClaseRefuerzo).ToList

        Return ClaseRefuerzoDevuelta
    End Function

    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar

        Try
            Dim b = CType(apCL.DataContext, clasesrefuerzo)
            Dim hi = b.HoraInicio
            Dim hf = b.HoraFin

            ' Equal times are rejected too; for example, a 10:00 start with a 10:00 end cancels
            ' the save.
            If hi >= hf Then
                Dim ve As New ErrorValidacion("almacenar-horario", HoraInicio, "La Hora de Fin tiene que ser Posterior a la de inicio", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(ve, Nothing)
            End If

        Catch ex As Exception
            ' Any failure during validation, such as a DataContext that is not a clasesrefuerzo,
            ' also blocks the save and reports the exception message.
            Dim ve As New ErrorValidacion("almacenar-generica", Nothing, ex.Message, Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Cancelar = True
            apCL.ErroresValidacion.AgregaError(ve, Nothing)
        End Try
    End Sub

End Class
