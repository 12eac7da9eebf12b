Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Prints the chosen template (GRUPLA.AV-CALIFICACIONES report or GRUPLA.CALIFICACIONES merge)
    ''' with the grades of this evaluation, as the list ucEvaluaciones does: what is saved, and only
    ''' students still in the class and enrolled.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
        bd.plantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        Dim plt = bd.plantillas.First(Function(x) x.idPlantilla = idPlantilla)
        Dim ev = DirectCast(apCL.DataContext, evaluaciones)
        Dim lCalificaciones = ev.calificaciones.Where(Function(x) Not x.alumnosclases.FechaBaja.HasValue And Not x.alumnosclases.matriculas.FechaBaja.HasValue).ToList
        Select Case plt.enumeraciones.Codigo
            Case "GRUPLA.AV-CALIFICACIONES"
                Informes.ImprimeInforme(plt, lCalificaciones)
            Case "GRUPLA.CALIFICACIONES"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plt, CombinacionCorrespondencia.Utilidades.ObtieneCCCalificaciones(lCalificaciones), False)
        End Select
    End Sub

    ''' <summary>
    ''' Refuses, while the class or the type is being chosen, a second evaluation of the same class
    ''' and type (the rule AntesGuardar applies at save time, as ucPreEvaluacion checks it). e.Value
    ''' is compared because the entity is not updated yet; EVALUACIONES.EX types may repeat.
    ''' </summary>
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim p As PropiedadesTS = sender.parent.propiedadests
        If p Is Nothing OrElse e.Value Is Nothing Then Exit Sub
        Dim ev = DirectCast(apCL.DataContext, evaluaciones)
        Dim idClase As Integer? = ev.idClase
        Dim idTipo As Integer? = ev.idTipo
        Select Case p.NombreCampo.ToLower
            Case "idclase" : idClase = CInt(e.Value)
            Case "idtipo" : idTipo = CInt(e.Value)
            Case Else : Exit Sub
        End Select
        If Not idClase.HasValue OrElse Not idTipo.HasValue Then Exit Sub
        If bd.enumeraciones.First(Function(en) en.idEnumeracion = idTipo.Value).ValorAlfabetico1 = "EVALUACIONES.EX" Then Exit Sub
        ' A new evaluation has idEvaluacion 0, which no stored one has.
        If bd.evaluaciones.Any(Function(x) x.idClase = idClase.Value And x.idTipo = idTipo.Value And x.idEvaluacion <> ev.idEvaluacion) Then
            ErrorValidacion = New ErrorValidacion(p.NumeroObjeto, sender, "Ya existe esa evaluación para esta clase.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
        End If
    End Sub

End Class
