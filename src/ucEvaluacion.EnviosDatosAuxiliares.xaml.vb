' Wires the evaluation screen's auxiliary data and its outgoing student communications. The two
' click handlers take the grade row currently selected in gcCalificaciones, look up the matching
' students through bd.alumnosclases, and pass them to Comun routines that send an email or a
' message tagged "EVALUACION" with the evaluation id. EstableceOrigenDatosAuxiliares, reached
' through IApCabLin, fills the lookup combos: templates, evaluation types, one shared grade scale
' bound to dozens of teacher and assistant skill combos, the teacher list and the container's
' printable templates. Both bd and apCL must be set before any of this runs, and the handlers need
' a current grid row.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports System.Windows
Imports bdGarlaVan
Imports tsl5.Extensiones
Imports tsCOAS
Imports tsDocumentoPDF
Imports tsWPF

Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Emails the students of the selected grade row, using the subject, body, template and
    ''' attachment path currently entered on the screen.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        ' The grid must have a current row of type calificaciones. CType throws on any other type,
        ' and with no row calificacion is Nothing, so the lookup below fails.
        Dim calificacion As calificaciones = CType(gcCalificaciones.CurrentItem, calificaciones)
        ' Matches enrollment rows on the grade's idAlumnosClases and projects them to their
        ' students. ToList runs the query here, so the recipients are fixed before sending starts.
        Dim alumnosSeleccionados As List(Of alumnos) = bd.alumnosclases.Where(Function(a) a.idalumnoclase = calificacion.idAlumnosClases).Select(Function(a) a.alumnos).ToList
        ' The "EVALUACION" tag and the evaluation id are passed to link the send to this
        ' evaluation. Here the id is read through the evaluaciones navigation property, while the
        ' message handler reads calificacion.idEvaluacion directly. apCL.dsc.idUsuario identifies
        ' the current user. The text fields are passed through NothingAVacio before use.
        Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, alumnosSeleccionados, apCL.dsc.idUsuario, Nothing, "EVALUACION", calificacion.evaluaciones.idEvaluacion, True)
    End Sub

    ''' <summary>
    ''' Sends an internal message instead of an email. It takes only the subject from tbAsunto, not
    ''' tbAsuntoCorreo, and uses no body, template or attachment.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim calificacion As calificaciones = CType(gcCalificaciones.CurrentItem, calificaciones)
        ' Same recipient lookup as the email handler, so the same current-row precondition
        ' applies.
        Dim alumnosSeleccionados As List(Of alumnos) = bd.alumnosclases.Where(Function(a) a.idalumnoclase = calificacion.idAlumnosClases).Select(Function(a) a.alumnos).ToList
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, alumnosSeleccionados, "EVALUACION", calificacion.idEvaluacion, True)
    End Sub

    ''' <summary>
    ''' Binds every lookup source this screen needs. It replaces ItemsSource on each combo, so
    ''' calling it again rebinds the controls to fresh queries against bd.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' The query expression is not materialized, so it runs against bd when the combo
        ' enumerates it. Only templates whose enumeration code is "GRUPLA.ALUMNOS" are offered for
        ' the email.
        cbPlantilla.ItemsSource = From p In bd.plantillas Where p.enumeraciones.Codigo = "GRUPLA.ALUMNOS" Select p
        ' ToList materializes the evaluation types at once, unlike the template and grade-scale
        ' sources, which stay deferred.
        cbTipo.ItemsSource = bd.enumeraciones.Where(Function(en) en.gruposenumeraciones.Grupo = "EVALUACIONES").ToList
        ' One deferred filter over the "CALIFICACIONES" group serves as the grade scale for all
        ' the skill combos below. Changing that group's rows changes the choices in each of them,
        ' and a new skill combo needs only one more assignment of this variable.
        Dim enumeracionesCalificaciones = bd.enumeraciones.Where(Function(en) en.gruposenumeraciones.Grupo = "CALIFICACIONES")
        ' Teacher-side grades for the general skills.
        cbSpeaking.ItemsSource = enumeracionesCalificaciones
        cbListening.ItemsSource = enumeracionesCalificaciones
        cbReading.ItemsSource = enumeracionesCalificaciones
        cbWriting.ItemsSource = enumeracionesCalificaciones
        cbGrammar.ItemsSource = enumeracionesCalificaciones
        cbAttitude.ItemsSource = enumeracionesCalificaciones
        cbLanguageFunctions.ItemsSource = enumeracionesCalificaciones
        cbVocabulary.ItemsSource = enumeracionesCalificaciones
        cbPronunciation.ItemsSource = enumeracionesCalificaciones
        cbConversation.ItemsSource = enumeracionesCalificaciones
        cbTopic.ItemsSource = enumeracionesCalificaciones
        cbPortfolio.ItemsSource = enumeracionesCalificaciones
        cbCommands.ItemsSource = enumeracionesCalificaciones
        cbSongs.ItemsSource = enumeracionesCalificaciones
        cbDrama.ItemsSource = enumeracionesCalificaciones
        cbPoems.ItemsSource = enumeracionesCalificaciones
        cbInteractiveTasks.ItemsSource = enumeracionesCalificaciones
        ' Assistant counterparts of the combos above, bound to the same scale so that teacher and
        ' assistant grades use identical values.
        cbSpeakingAsistente.ItemsSource = enumeracionesCalificaciones
        cbListeningAsistente.ItemsSource = enumeracionesCalificaciones
        cbReadingAsistente.ItemsSource = enumeracionesCalificaciones
        cbWritingAsistente.ItemsSource = enumeracionesCalificaciones
        cbGrammarAsistente.ItemsSource = enumeracionesCalificaciones
        cbAttitudeAsistente.ItemsSource = enumeracionesCalificaciones
        cbLanguageFunctionsAsistente.ItemsSource = enumeracionesCalificaciones
        cbVocabularyAsistente.ItemsSource = enumeracionesCalificaciones
        cbPronunciationAsistente.ItemsSource = enumeracionesCalificaciones
        cbConversationAsistente.ItemsSource = enumeracionesCalificaciones
        cbTopicAsistente.ItemsSource = enumeracionesCalificaciones
        cbPortfolioAsistente.ItemsSource = enumeracionesCalificaciones
        cbCommandsAsistente.ItemsSource = enumeracionesCalificaciones
        cbSongsAsistente.ItemsSource = enumeracionesCalificaciones
        cbDramaAsistente.ItemsSource = enumeracionesCalificaciones
        cbPoemsAsistente.ItemsSource = enumeracionesCalificaciones
        cbInteractiveTasksAsistente.ItemsSource = enumeracionesCalificaciones

        ' The cbEx combos for the detailed criteria share the same scale as the general skills.
        cbExVocabularyPronunciation.ItemsSource = enumeracionesCalificaciones
        cbExVocavularySpelling.ItemsSource = enumeracionesCalificaciones
        cbExVocavularyMemory.ItemsSource = enumeracionesCalificaciones
        cbExGrammarRule.ItemsSource = enumeracionesCalificaciones
        cbExGrammarUseOfRule.ItemsSource = enumeracionesCalificaciones
        cbExPhonicsSound.ItemsSource = enumeracionesCalificaciones
        cbExSkillsListening.ItemsSource = enumeracionesCalificaciones
        cbExSkillsSpeaking.ItemsSource = enumeracionesCalificaciones
        cbExSkillsReading.ItemsSource = enumeracionesCalificaciones
        cbExSkillsWriting.ItemsSource = enumeracionesCalificaciones
        cbExStoryPronunciation.ItemsSource = enumeracionesCalificaciones
        cbExStoryNewVocabulary.ItemsSource = enumeracionesCalificaciones
        cbExStoryUseOfStructures.ItemsSource = enumeracionesCalificaciones
        cbExSongPronunciation.ItemsSource = enumeracionesCalificaciones
        cbExSongMemory.ItemsSource = enumeracionesCalificaciones
        cbExChantPronunciation.ItemsSource = enumeracionesCalificaciones
        cbExChantMemory.ItemsSource = enumeracionesCalificaciones
        cbExUnderstandingDVDBook.ItemsSource = enumeracionesCalificaciones
        cbExUseLanguageRealisticSituation.ItemsSource = enumeracionesCalificaciones
        cbExReadingBooks.ItemsSource = enumeracionesCalificaciones
        cbExNewVocabulary.ItemsSource = enumeracionesCalificaciones
        cbExPronunciation.ItemsSource = enumeracionesCalificaciones
        cbExUseOfGrammar.ItemsSource = enumeracionesCalificaciones
        cbExComprehension.ItemsSource = enumeracionesCalificaciones

        ' Assistant versions of the cbEx block above, one for each combo in it.
        cbExVocabularyPronunciationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExVocavularySpellingAsistente.ItemsSource = enumeracionesCalificaciones
        cbExVocavularyMemoryAsistente.ItemsSource = enumeracionesCalificaciones
        cbExGrammarRuleAsistente.ItemsSource = enumeracionesCalificaciones
        cbExGrammarUseOfRuleAsistente.ItemsSource = enumeracionesCalificaciones
        cbExPhonicsSoundAsistente.ItemsSource = enumeracionesCalificaciones
        cbExSkillsListeningAsistente.ItemsSource = enumeracionesCalificaciones
        cbExSkillsSpeakingAsistente.ItemsSource = enumeracionesCalificaciones
        cbExSkillsReadingAsistente.ItemsSource = enumeracionesCalificaciones
        cbExSkillsWritingAsistente.ItemsSource = enumeracionesCalificaciones
        cbExStoryPronunciationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExStoryNewVocabularyAsistente.ItemsSource = enumeracionesCalificaciones
        cbExStoryUseOfStructuresAsistente.ItemsSource = enumeracionesCalificaciones
        cbExSongPronunciationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExSongMemoryAsistente.ItemsSource = enumeracionesCalificaciones
        cbExChantPronunciationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExChantMemoryAsistente.ItemsSource = enumeracionesCalificaciones
        cbExUnderstandingDVDBookAsistente.ItemsSource = enumeracionesCalificaciones
        cbExUseLanguageRealisticSituationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExReadingBooksAsistente.ItemsSource = enumeracionesCalificaciones
        cbExNewVocabularyAsistente.ItemsSource = enumeracionesCalificaciones
        cbExPronunciationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExUseOfGrammarAsistente.ItemsSource = enumeracionesCalificaciones
        cbExComprehensionAsistente.ItemsSource = enumeracionesCalificaciones

        ' Further cbEx combos. Only the last four of them get assistant versions, which are bound
        ' next.
        cbExTopicTask.ItemsSource = enumeracionesCalificaciones
        cbExSubjectTask.ItemsSource = enumeracionesCalificaciones
        cbExListening1.ItemsSource = enumeracionesCalificaciones
        cbExListening2.ItemsSource = enumeracionesCalificaciones
        cbExReading1.ItemsSource = enumeracionesCalificaciones
        cbExReading2.ItemsSource = enumeracionesCalificaciones
        cbExReadingIntoWriting.ItemsSource = enumeracionesCalificaciones
        cbExExtendedWriting.ItemsSource = enumeracionesCalificaciones
        cbExUseOfVocabulary.ItemsSource = enumeracionesCalificaciones
        cbExGrammarUnderstandingOfTheRule.ItemsSource = enumeracionesCalificaciones
        cbExSpeakingPronunciation.ItemsSource = enumeracionesCalificaciones
        cbExSpeakingFluency.ItemsSource = enumeracionesCalificaciones
        cbExSpeakingGrammar.ItemsSource = enumeracionesCalificaciones
        cbExSpeakingUnderstanding.ItemsSource = enumeracionesCalificaciones
        cbExWritingTaskFulfillment.ItemsSource = enumeracionesCalificaciones
        cbExWritingOrganisationAndStructure.ItemsSource = enumeracionesCalificaciones
        cbExCollaborativeTask.ItemsSource = enumeracionesCalificaciones
        cbExLanguageFunction.ItemsSource = enumeracionesCalificaciones
        cbExLexi.ItemsSource = enumeracionesCalificaciones
        cbExIntonation.ItemsSource = enumeracionesCalificaciones
        cbExUndestanding.ItemsSource = enumeracionesCalificaciones

        ' Assistant versions exist only for these four criteria of the block above.
        cbExLanguageFunctionAsistente.ItemsSource = enumeracionesCalificaciones
        cbExLexiAsistente.ItemsSource = enumeracionesCalificaciones
        cbExIntonationAsistente.ItemsSource = enumeracionesCalificaciones
        cbExUndestandingAsistente.ItemsSource = enumeracionesCalificaciones

        ' Fills the assistant-teacher selector from the shared teacher list that Comun builds from
        ' bd.
        cbProfesorAsistente.ItemsSource = Comun.ObtieneListaProfesores(Me.bd)
        ' Collects the printable templates from the "GRUPLA.AV-CALIFICACIONES" and
        ' "GRUPLA.CALIFICACIONES" groups in a single list.
        Dim pl = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-CALIFICACIONES", "GRUPLA.CALIFICACIONES"}, True)
        ' This combo belongs to the container held by apCL rather than to this control, so the
        ' print template choice is set on the shared container.
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = pl
        ' Preselects the first returned template. If neither group has a template, First throws
        ' InvalidOperationException, so at least one must exist.
        apCL.ContenedorCL.bePlantilla.EditValue = pl.First.idPlantilla
    End Sub

End Class
