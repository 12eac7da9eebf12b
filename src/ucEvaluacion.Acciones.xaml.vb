' Emails grade reports from the evaluation control's toolbar. For action 1 it takes the grade
' records selected in the main grid, or in the assistant grid when the main grid has none. For
' each record it picks a PDF template by the class's grade type and merges that one record into
' it. It then creates one mail record for each non-empty student email address. Templates and the
' sender account are looked up by code through the data context bd.
Imports bdGarlaVan
Imports System.Data.Objects
Imports System.Math
Imports tsl5.Extensiones
Imports tsWPF

Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Only idAccion 1 is handled; any other id does nothing.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Dim oqc As ObjectQuery(Of plantillas) = bd.plantillas
                ' Sets the plantillas query to overwrite cached entities with the values from the
                ' store.
                oqc.MergeOption = MergeOption.OverwriteChanges
                Dim pl As plantillas = bd.plantillas.FirstOrDefault(Function(x) x.Codigo = "CALIF")
                Dim plr As plantillas = bd.plantillas.FirstOrDefault(Function(x) x.Codigo = "CALIFR")
                Dim plg As plantillas = bd.plantillas.FirstOrDefault(Function(x) x.Codigo = "CALIFRCG")
                Dim pls As plantillas = bd.plantillas.FirstOrDefault(Function(x) x.Codigo = "CALIFSG")
                Dim lista As List(Of calificaciones) = gcCalificaciones.ElementosSeleccionados.Cast(Of calificaciones).ToList
                ' The assistant grid's selection is used only when nothing is selected in the main
                ' grid.
                If lista.Count = 0 Then lista = gcCalificacionesAsistente.ElementosSeleccionados.Cast(Of calificaciones).ToList
                ' Every message is sent from the account with code INFO.
                Dim cc As cuentascorreo = bd.cuentascorreo.FirstOrDefault(Function(x) x.Codigo = "INFO")
                For Each c As calificaciones In lista
                    ' NothingAVacio treats Nothing as an empty string, so records with missing or
                    ' empty observations are skipped.
                    If c.Observaciones.NothingAVacio <> "" Then
                        ' The merge helper takes a list, so each PDF holds only this one student's
                        ' grades.
                        Dim colCaliAux As New List(Of calificaciones)
                        colCaliAux.Add(c)
                        Dim bytePDF() As Byte
                        ' The mapping is RubricSS to CALIFSG, RubricYLE to CALIFR and RubricCG to
                        ' CALIFRCG; any other grade type throws and ends the whole loop.
                        Select Case CType(c.alumnosclases.clases.TipoNota, Utilidades.TipoCalificacion)
                            Case Utilidades.TipoCalificacion.RubricSS
                                bytePDF = pls.ficheros.Fichero
                            Case Utilidades.TipoCalificacion.RubricYLE
                                bytePDF = plr.ficheros.Fichero
                            Case Utilidades.TipoCalificacion.RubricCG
                                bytePDF = plg.ficheros.Fichero
                            Case Else
                                Throw New Exception("Plantilla no soportada")
                        End Select
                        ' The merged PDF is built once and attached to both addresses.
                        Dim conPDF As Byte() = CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(bytePDF, CombinacionCorrespondencia.Utilidades.ObtieneCCCalificaciones(colCaliAux))
                        If c.alumnosclases.alumnos.email1.NothingAVacio <> "" Then
                            ' The subject and body use the lowercased evaluation description and
                            ' the student's full name, for example "… primera evaluación del
                            ' alumno …". The attachment is tagged EVALUACIONES with idEvaluacion.
                            GeneraRegistroCorreo(bd, "Academia Horizonte.  " & c.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & c.alumnosclases.alumnos.NombreCompleto,
                                                       "Academia Horizonte tiene el gusto de adjuntarle el boletín de Notas correspondientes a la " & c.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & c.alumnosclases.alumnos.NombreCompleto & vbCrLf & vbCrLf &
                                         "Sin otro particular, aprovechamos la ocasión para saludarle atentamente" & vbCrLf &
                                         "Academia Horizonte", cc, c.alumnosclases.alumnos.email1, conPDF, "Notas.pdf", Nothing, c.alumnosclases.alumnos, 0, "EVALUACIONES", c.idEvaluacion)
                        End If
                        ' The second address gets its own mail record, so a student with two
                        ' emails produces two records.
                        If c.alumnosclases.alumnos.email2.NothingAVacio <> "" Then
                            GeneraRegistroCorreo(bd, "Academia Horizonte.  " & c.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & c.alumnosclases.alumnos.NombreCompleto,
                                                         "Academia Horizonte tiene el gusto de adjuntarle el boletín de Notas correspondientes a la " & c.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & c.alumnosclases.alumnos.NombreCompleto & vbCrLf & vbCrLf &
                                           "Sin otro particular, aprovechamos la ocasión para saludarle atentamente" & vbCrLf &
                                           "Academia Horizonte", cc, c.alumnosclases.alumnos.email2, conPDF, "Notas.pdf", Nothing, c.alumnosclases.alumnos, 0, "EVALUACIONES", c.idEvaluacion)
                        End If
                    End If
                Next
        End Select
    End Sub
End Class
