' Loads an evaluation for editing and keeps its two grade grids in step. ObtieneDataContext either
' creates an empty evaluation or loads one by id through the shared context bd. For a loaded
' evaluation tied to a class, it adds a blank grade for each enrolment that has none. It then
' binds the class combo, both grids and the action list, and returns the evaluation as the data
' context. OcultaMuestraMaterias picks which grade columns each grid shows for an evaluation type,
' and the two CurrentItemChanged handlers copy the focused student from one grid to the other by
' idAlumnosClases.
Imports bdGarlaVan
Imports System.Data.Entity

Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl

#Region "Implementación de la interface tsWPF.IApCabLin"

    ''' <summary>
    ''' ValorCampoIndice Nothing means a new, unsaved evaluation; any other value is taken as an
    ''' idEvaluacion. Only the loaded path fills in missing grades; the binding at the end runs for
    ''' both paths on whatever header was chosen.
    ''' </summary>
    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim cabecera As bdGarlaVan.evaluaciones
        Dim idEvaluacion As Integer

        If (ValorCampoIndice Is Nothing) Then
            cabecera = New bdGarlaVan.evaluaciones
        Else
            ' The index arrives as Object and is converted implicitly, so a value that is not
            ' numeric throws here before any query runs.
            idEvaluacion = ValorCampoIndice
            ' First throws when no evaluation has this id, so the caller gets an exception rather
            ' than an empty header.
            cabecera = (From e In bd.evaluaciones Where e.idEvaluacion = idEvaluacion).First

            If cabecera.idClase IsNot Nothing Then
                'Veo los alumnoclase de ua clase, y si el alumno no tiene calificación le pongo la evaluación por si quiere apuntarla en la nota final y no tenerle esperando.
                Dim alumnosClases = bd.alumnosclases.Where(Function(ac) ac.idClase = cabecera.idClase And ac.FechaBaja = Nothing).ToList
                Dim clase = (From c In bd.clases Where c.idClase = cabecera.idClase).First

                For Each AC In alumnosClases
                    ' A grade counts as existing when its alumnosclases is Equals to the
                    ' enrolment. Example: a class with 3 matching enrolments, 2 of them already
                    ' graded, gets 1 new calificaciones entry, and opening the evaluation again
                    ' adds none.
                    If cabecera.calificaciones.Any(Function(c) c.alumnosclases.Equals(AC)) = False Then
                        Dim calificacion As New calificaciones
                        calificacion.alumnosclases = AC
                        ' Each new grade is dated with the value AhoraMysql returns for bd. It is
                        ' added to the header's collection, so it shows in both grids once they
                        ' are bound below.
                        calificacion.Fecha = AhoraMysql(bd)
                        cabecera.calificaciones.Add(calificacion)
                    End If
                Next

                gcCalificaciones.RefreshData()
            End If
        End If

        ' For a new header idClase is Nothing, and that is what is passed here.
        Dim Clases = ObtieneListaClases(bd, True, cabecera.idClase)
        cbClase.ItemsSource = Clases
        ' Both grids are bound to the same calificaciones collection, so an edit made in one grid
        ' is made to the same object shown in the other. The focus handlers at the end of the file
        ' rely on the two grids listing the same grades.
        gcCalificaciones.ItemsSource = cabecera.calificaciones
        gcCalificacionesAsistente.ItemsSource = cabecera.calificaciones

        ' Builds the action list shown in the container with a single entry, id 1. It is
        ' preselected by setting EditValue to acciones.First.idAccion, which is 1 here.
        Dim acciones As New List(Of tsWPF.Accion)
        acciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "ENVIAR EVALUACIONES A ALUMNOS POR EMAIL"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion

        Return cabecera
    End Function

#End Region

    ''' <summary>
    ''' Stores only the chosen path in the editor and does not read the file. GetValueOrDefault
    ''' turns a Nothing dialog result into False, so cancelling leaves the previous path untouched.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As System.Windows.RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick

        Dim dialog As New Microsoft.Win32.OpenFileDialog()
        dialog.CheckPathExists = True
        dialog.Filter = "Todos los archivos|*.*"
        If dialog.ShowDialog().GetValueOrDefault() Then
            RutaDocumentoAdjunto.EditValue = dialog.FileName
        End If

    End Sub

    ''' <summary>
    ''' Each column's Visible is set from an equality test on Tipo, so every call resets every
    ''' listed column, and calling it again with another type cleanly switches sets. Grammar shows
    ''' for every type except EXTRAORDINARIA. TRIMESTRAL adds Speaking, Listening, Reading, Writing
    ''' and Attitude. TRINITY_NO_OFICIAL adds the Trinity columns. EXTRAORDINARIA shows the gcEx
    ''' columns instead. Example: TRIMESTRAL leaves Grammar plus five columns visible in each grid,
    ''' and a type other than these three leaves only Grammar. A column added to the grids must be
    ''' given a line here, or it keeps whatever visibility it had.
    ''' </summary>
    Private Sub OcultaMuestraMaterias(ByVal Tipo As TipoEvaluacion)
        gcGrammar.Visible = Tipo <> TipoEvaluacion.EXTRAORDINARIA

        gcSpeaking.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcListening.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcReading.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcWriting.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcAttitude.Visible = Tipo = TipoEvaluacion.TRIMESTRAL

        gcLanguageFunctions.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcVocabulary.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcPronunciaton.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcConversation.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcTopic.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcPortfolio.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcCommnads.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcSongs.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcDrama.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcPoems.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcInteractiveTasks.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL

        gcExVocabularyPronunciation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExVocavularySpelling.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExVocavularyMemory.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

        gcExGrammarRule.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExGrammarUseOfRule.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

        gcExPhonicsSound.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsListening.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsSpeaking.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsReading.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsWriting.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExStoryPronunciation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExStoryNewVocabulary.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExStoryUseOfStructures.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSongPronunciation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSongMemory.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExChantPronunciation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExChantMemory.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUnderstandingDVDBook.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUseLanguageRealisticSituation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExReadingBooks.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExNewVocabulary.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExPronunciation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUseOfGrammar.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExComprehension.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

        ' From here on, the same rules are applied to the gcCalificacionesAsistente columns, whose
        ' names end in Asistente.
        gcGrammarAsistente.Visible = Tipo <> TipoEvaluacion.EXTRAORDINARIA


        ' These gcEx columns are set for the main grid only; the Asistente block that follows
        ' lists its own set.
        gcExTopicTask.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSubjectTask.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExListening1.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExListening2.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExReading1.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExReading2.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExReadingIntoWriting.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExExtendedWriting.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUseOfVocabulary.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExGrammarUnderstandingOfTheRule.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSpeakingPronunciation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSpeakingFluency.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSpeakingGrammar.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSpeakingUnderstanding.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExWritingTaskFulfillment.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExWritingOrganisationAndStructure.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExCollaborativeTask.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

        gcSpeakingAsistente.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcListeningAsistente.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcReadingAsistente.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcWrintingAsistente.Visible = Tipo = TipoEvaluacion.TRIMESTRAL
        gcAttitudeAsistente.Visible = Tipo = TipoEvaluacion.TRIMESTRAL

        gcLanguageFunctionsAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcVocabularyAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcPronunciatonAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcConversationAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcTopicAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcPortfolioAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcCommnadsAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcSongsAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcDramaAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcPoemsAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL
        gcInteractiveTasksAsistente.Visible = Tipo = TipoEvaluacion.TRINITY_NO_OFICIAL

        gcExVocabularyPronunciationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExVocavularySpellingAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExVocavularyMemoryAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

        gcExGrammarRuleAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExGrammarUseOfRuleAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

        gcExPhonicsSoundAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsListeningAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsSpeakingAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsReadingAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSkillsWritingAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExStoryPronunciationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExStoryNewVocabularyAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExStoryUseOfStructuresAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSongPronunciationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExSongMemoryAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExChantPronunciationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExChantMemoryAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUnderstandingDVDBookAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUseLanguageRealisticSituationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExReadingBooksAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExNewVocabularyAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExPronunciationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUseOfGrammarAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExComprehensionAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExLanguageFunction.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExLexi.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExIntonation.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUndestanding.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA


        gcExLanguageFunctionAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExLexiAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExIntonationAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA
        gcExUndestandingAsistente.Visible = Tipo = TipoEvaluacion.EXTRAORDINARIA

    End Sub

    ''' <summary>
    ''' When the assistant grid moves to another grade, the main grid's view is focused on the row
    ''' with the same idAlumnosClases. With no current item, calificacion is Nothing and reading its
    ''' id throws. That exception, and any other raised while matching the row, is swallowed, so the
    ''' other grid keeps its previous focus.
    ''' </summary>
    Private Sub gcCalificacionesAsistente_CurrentItemChanged(sender As Object, e As DevExpress.Xpf.Grid.CurrentItemChangedEventArgs) Handles gcCalificacionesAsistente.CurrentItemChanged
        Try
            Dim calificacion As calificaciones = gcCalificacionesAsistente.CurrentItem
            tvCalificaciones.FocusedRowHandle = gcCalificaciones.FindRowByValue("idAlumnosClases", calificacion.idAlumnosClases)
        Catch ex As Exception
            'No necesito capturar este error
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of the handler above: a move in the main grid focuses the assistant view on
    ''' the same student. Setting FocusedRowHandle can raise the other grid's CurrentItemChanged,
    ''' which points back to this same row.
    ''' </summary>
    Private Sub gcCalificaciones_CurrentItemChanged(sender As Object, e As DevExpress.Xpf.Grid.CurrentItemChangedEventArgs) Handles gcCalificaciones.CurrentItemChanged
        Try
            Dim calificacion As calificaciones = gcCalificaciones.CurrentItem
            tvCalificacionesAsistente.FocusedRowHandle = gcCalificacionesAsistente.FindRowByValue("idAlumnosClases", calificacion.idAlumnosClases)
        Catch ex As Exception
            'No necesito capturar este error
        End Try
    End Sub
End Class
