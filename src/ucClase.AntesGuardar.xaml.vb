' Runs the checks that decide whether a class record may be saved, as the handler for the data
' panel's before-save event. Five weekday schedule checks can cancel outright, and later steps run
' only while Cancelar is still False. Those steps are a transport check, a teacher-overlap check
' and a classroom-overlap check, and each asks the user to confirm. Finally it sets the shared
' flag AgregarNuevoProfesorClase, and when the class has a FechaBaja it copies that date onto
' enrolments that are still open, through the entity context bd.
Imports GarlaVan.AppEstaticas
Imports System.Data.Entity
Imports System.Windows
Imports tsWPF
Imports Devexpress.Xpf.Grid
Imports devexpress.xpf.Navigation
Imports devexpress.xpf.layoutcontrol
Imports tsZIP
Imports tsPDF
Imports devexpress.xpf.docking
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports WebCameraControl
Imports System.Windows.Controls.Primitives
Imports DevExpress.XtraReports.Parameters
Imports System.Security.Policy
Imports bdGarlaVan
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports DevExpress.Xpf.Editors

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin




    ''' <summary>
    ''' Setting Cancelar to True stops the save. MensajesError is replaced rather than appended to,
    ''' so it holds at most one entry when this handler returns.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Try

            ' Each of the five checks runs even after an earlier one returns True, because each is
            ' a separate If.
            If CompruebaHorario("Lunes") Then Cancelar = True
            If CompruebaHorario("Martes") Then Cancelar = True
            If CompruebaHorario("Miercoles") Then Cancelar = True
            If CompruebaHorario("Jueves") Then Cancelar = True
            If CompruebaHorario("Viernes") Then Cancelar = True

            ' The confirmation dialogs below appear only when no schedule check has cancelled, so
            ' the user is never asked about a save that is already refused.
            If Cancelar = False Then
                If CompruebaTransportes() Then
                    If DevExpress.Xpf.Core.DXMessageBox.Show("Atención los transportes parecen no coincidir con el horario de las clases. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        Cancelar = True
                    End If
                End If
            End If

            If Cancelar = False Then
                Dim LunesProfesorPisada As String = CompruebaHorarioPisadoProfesor("Lunes")
                Dim MartesProfesorPisada As String = CompruebaHorarioPisadoProfesor("Martes")
                Dim MiercolesProfesorPisada As String = CompruebaHorarioPisadoProfesor("Miercoles")
                Dim JuevesProfesorPisada As String = CompruebaHorarioPisadoProfesor("Jueves")
                Dim ViernesProfesorPisada As String = CompruebaHorarioPisadoProfesor("Viernes")
                If LunesProfesorPisada <> "" Or MartesProfesorPisada <> "" Or MiercolesProfesorPisada <> "" Or JuevesProfesorPisada <> "" Or ViernesProfesorPisada <> "" Then
                    Dim Mensaje As String = ""
                    ' Each day's text is prefixed with ", ", so the list starts with a comma; if
                    ' only Martes returns "A1", Mensaje becomes ", A1".
                    If LunesProfesorPisada <> "" Then Mensaje = Mensaje & ", " & LunesProfesorPisada
                    If MartesProfesorPisada <> "" Then Mensaje = Mensaje & ", " & MartesProfesorPisada
                    If MiercolesProfesorPisada <> "" Then Mensaje = Mensaje & ", " & MiercolesProfesorPisada
                    If JuevesProfesorPisada <> "" Then Mensaje = Mensaje & ", " & JuevesProfesorPisada
                    If ViernesProfesorPisada <> "" Then Mensaje = Mensaje & ", " & ViernesProfesorPisada
                    ' Answering Yes leaves Cancelar False and MensajesError untouched, so the save
                    ' continues despite the overlap.
                    If DevExpress.Xpf.Core.DXMessageBox.Show("Atención este profesor ya tiene horas en designadas en las siguientes clases que se pisan: " + Mensaje + vbCrLf + "¿Desea continuar guardando los cambios?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        Cancelar = True
                        MensajesError = New Hashtable
                        MensajesError.Add("AulasPisadas", "Esta profesor ya tiene horas en designadas en las siguientes clases que se pisan: " + Mensaje)
                    End If
                End If
            End If


            ' This runs only if the user accepted the teacher overlaps or none were found.
            If Cancelar = False Then
                Dim LunesAulaPisada As String = CompruebaHorarioPisadoAula("Lunes")
                Dim MartesAulaPisada As String = CompruebaHorarioPisadoAula("Martes")
                Dim MiercolesAulaPisada As String = CompruebaHorarioPisadoAula("Miercoles")
                Dim JuevesAulaPisada As String = CompruebaHorarioPisadoAula("Jueves")
                Dim ViernesAulaPisada As String = CompruebaHorarioPisadoAula("Viernes")
                If LunesAulaPisada <> "" Or MartesAulaPisada <> "" Or MiercolesAulaPisada <> "" Or JuevesAulaPisada <> "" Or ViernesAulaPisada <> "" Then
                    Dim Mensaje As String = ""
                    If LunesAulaPisada <> "" Then Mensaje = Mensaje & ", " & LunesAulaPisada
                    If MartesAulaPisada <> "" Then Mensaje = Mensaje & ", " & MartesAulaPisada
                    If MiercolesAulaPisada <> "" Then Mensaje = Mensaje & ", " & MiercolesAulaPisada
                    If JuevesAulaPisada <> "" Then Mensaje = Mensaje & ", " & JuevesAulaPisada
                    If ViernesAulaPisada <> "" Then Mensaje = Mensaje & ", " & ViernesAulaPisada
                    If DevExpress.Xpf.Core.DXMessageBox.Show("Atención esta aula ya tiene horas en designadas en las siguientes clases que se pisan: " + Mensaje + vbCrLf + "¿Desea continuar guardando los cambios?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                        Cancelar = True
                        MensajesError = New Hashtable
                        ' The key is the same as in the teacher branch, but only one of the two
                        ' Add calls can run in one save: a No in the teacher branch skips this
                        ' block.
                        MensajesError.Add("AulasPisadas", "Esta aula ya tiene horas en designadas en las siguientes clases que se pisan: " + Mensaje)
                    End If
                End If
            End If

            ' The flag is reset on every save attempt so that a True from an earlier save does not
            ' carry over.
            AgregarNuevoProfesorClase = False
            If apCL.Estado = EstadosCablin.Insertando Then
                AgregarNuevoProfesorClase = True
            Else
                'comprobar si cambia el id del profesor de la clase
                Dim clase As clases = CType(apCL.DataContext, clases)
                ' The value loaded from the database comes from the context's state entry; DBNull
                ' is mapped to Nothing so it can be compared as an Integer?.
                Dim idProfesorOriginal As Integer? = CType(If(bd.ObjectStateManager.GetObjectStateEntry(clase).OriginalValues("idProfesor") Is DBNull.Value, Nothing, bd.ObjectStateManager.GetObjectStateEntry(clase).OriginalValues("idProfesor")), Integer?)
                ' Nullable.Equals treats two Nothing values as equal, so a class left without a
                ' teacher does not raise the flag; a change from Nothing to 5 does.
                If Not Nullable.Equals(clase.idProfesor, idProfesorOriginal) Then AgregarNuevoProfesorClase = True

                If clase.FechaBaja IsNot Nothing Then
                    ' Only enrolments without their own FechaBaja are updated, so earlier leave
                    ' dates are kept.
                    For Each ac As alumnosclases In (From x As alumnosclases In clase.alumnosclases Where x.FechaBaja Is Nothing)
                        ac.FechaBaja = clase.FechaBaja
                    Next
                End If

            End If
        Catch ex As Exception
            ' An exception is only shown. Cancelar keeps whatever value it had, so an error raised
            ' before any cancel lets the save go ahead.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
