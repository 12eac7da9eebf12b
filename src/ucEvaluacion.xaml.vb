Imports tsWPF
Imports bdGarlaVan
Imports tsLibreria
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Office.Utils
Imports GarlaVan.Modulos
Imports Microsoft.Win32

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin, System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Entity Framework context for this screen. It is not a WithEvents field and is not tied to
    ''' the markup, so it stays Nothing until code here assigns it.
    ''' </summary>
    Dim bd As calnoriaEntities
    Friend WithEvents Evaluacion As ucEvaluacion
    Friend WithEvents contenido As Global.System.Windows.Controls.Grid
    Friend WithEvents lgDatosClase As Global.DevExpress.Xpf.LayoutControl.LayoutGroup
    ''' <summary>
    ''' Only the class, the type and the assistant teacher are ComboBoxEdit pickers. Course,
    ''' teacher, textbook and academic centre are plain TextEdit boxes.
    ''' </summary>
    Friend WithEvents cbClase As Global.DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents teCurso As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teProfesor As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teLibroTexto As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbTipo As Global.DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents teCentroAcademico As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbProfesorAsistente As Global.DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents DXTabControl1 As Global.DevExpress.Xpf.Core.DXTabControl
    ''' <summary>
    ''' Main teacher grid. Each rating column gcX is declared next to a ComboBoxEditSettings cbX
    ''' that serves as its cell editor. Keep each pair together when adding, removing or renaming a
    ''' column. This grid declares 62 such pairs (35 to 158).
    ''' </summary>
    Friend WithEvents gcCalificaciones As Global.tsWPF.tsGridControl
    Friend WithEvents tvCalificaciones As Global.DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcSpeaking As Global.tsWPF.tsGridColumn
    Friend WithEvents cbSpeaking As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcListening As Global.tsWPF.tsGridColumn
    Friend WithEvents cbListening As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcReading As Global.tsWPF.tsGridColumn
    Friend WithEvents cbReading As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcWriting As Global.tsWPF.tsGridColumn
    Friend WithEvents cbWriting As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcGrammar As Global.tsWPF.tsGridColumn
    Friend WithEvents cbGrammar As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcAttitude As Global.tsWPF.tsGridColumn
    Friend WithEvents cbAttitude As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcLanguageFunctions As Global.tsWPF.tsGridColumn
    Friend WithEvents cbLanguageFunctions As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcVocabulary As Global.tsWPF.tsGridColumn
    Friend WithEvents cbVocabulary As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' The column and settings names in a pair are not always spelled the same. This one and the
    ''' Commnads, Vocavulary and Undestanding columns must be looked up by their exact names, not
    ''' inferred from their partners.
    ''' </summary>
    Friend WithEvents gcPronunciaton As Global.tsWPF.tsGridColumn
    Friend WithEvents cbPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcConversation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbConversation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcTopic As Global.tsWPF.tsGridColumn
    Friend WithEvents cbTopic As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPortfolio As Global.tsWPF.tsGridColumn
    Friend WithEvents cbPortfolio As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcCommnads As Global.tsWPF.tsGridColumn
    Friend WithEvents cbCommands As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcSongs As Global.tsWPF.tsGridColumn
    Friend WithEvents cbSongs As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcDrama As Global.tsWPF.tsGridColumn
    Friend WithEvents cbDrama As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPoems As Global.tsWPF.tsGridColumn
    Friend WithEvents cbPoems As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcInteractiveTasks As Global.tsWPF.tsGridColumn
    Friend WithEvents cbInteractiveTasks As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocabularyPronunciation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExVocabularyPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularySpelling As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularySpelling As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularyMemory As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularyMemory As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarRule As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarRule As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarUseOfRule As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarUseOfRule As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPhonicsSound As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExPhonicsSound As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsListening As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsListening As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsSpeaking As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsSpeaking As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsReading As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsReading As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsWriting As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsWriting As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryPronunciation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExStoryPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryNewVocabulary As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExStoryNewVocabulary As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryUseOfStructures As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExStoryUseOfStructures As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongPronunciation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSongPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongMemory As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSongMemory As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantPronunciation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExChantPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantMemory As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExChantMemory As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUnderstandingDVDBook As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUnderstandingDVDBook As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseLanguageRealisticSituation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUseLanguageRealisticSituation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReadingBooks As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExReadingBooks As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExNewVocabulary As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExNewVocabulary As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPronunciation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseOfGrammar As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUseOfGrammar As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExComprehension As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExComprehension As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' The block from ExTopicTask to ExCollaborativeTask has 17 pairs with no Asistente
    ''' counterpart. A change in this range does not carry over to the assistant grid.
    ''' </summary>
    Friend WithEvents gcExTopicTask As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExTopicTask As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSubjectTask As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSubjectTask As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExListening1 As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExListening1 As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExListening2 As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExListening2 As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReading1 As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExReading1 As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReading2 As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExReading2 As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReadingIntoWriting As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExReadingIntoWriting As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExExtendedWriting As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExExtendedWriting As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseOfVocabulary As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUseOfVocabulary As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarUnderstandingOfTheRule As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarUnderstandingOfTheRule As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingPronunciation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingPronunciation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingFluency As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingFluency As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingGrammar As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingGrammar As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingUnderstanding As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingUnderstanding As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExWritingTaskFulfillment As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExWritingTaskFulfillment As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExWritingOrganisationAndStructure As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExWritingOrganisationAndStructure As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExCollaborativeTask As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExCollaborativeTask As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLanguageFunction As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExLanguageFunction As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLexi As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExLexi As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExIntonation As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExIntonation As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUndestanding As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUndestanding As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' No ComboBoxEditSettings is declared for the observations column, so it does not use a rating
    ''' picker like the others.
    ''' </summary>
    Friend WithEvents gcObservaciones As Global.tsWPF.tsGridColumn
    ''' <summary>
    ''' Only the main grid declares a student id column. The assistant grid has no gcidAlumno field.
    ''' </summary>
    Friend WithEvents gcidAlumno As Global.tsWPF.tsGridColumn
    ''' <summary>
    ''' Assistant teacher grid. Its fields are the main grid's names with the suffix Asistente, in
    ''' the same order, except that the 17-column block noted above is left out. That gives 45
    ''' rating pairs here against 62 in the main grid. Code that walks both grids in step cannot
    ''' pair their columns by position past ExComprehension.
    ''' </summary>
    Friend WithEvents gcCalificacionesAsistente As Global.tsWPF.tsGridControl
    Friend WithEvents tvCalificacionesAsistente As Global.DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcSpeakingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbSpeakingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcListeningAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbListeningAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcReadingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbReadingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' The column is spelled Wrinting and its settings Writing. Use each name as written.
    ''' </summary>
    Friend WithEvents gcWrintingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbWritingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcGrammarAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbGrammarAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcAttitudeAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbAttitudeAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcLanguageFunctionsAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbLanguageFunctionsAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcVocabularyAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbVocabularyAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPronunciatonAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbPronunciationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcConversationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbConversationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcTopicAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbTopicAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPortfolioAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbPortfolioAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcCommnadsAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbCommandsAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcSongsAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbSongsAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcDramaAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbDramaAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPoemsAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbPoemsAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcInteractiveTasksAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbInteractiveTasksAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocabularyPronunciationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExVocabularyPronunciationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularySpellingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularySpellingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularyMemoryAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularyMemoryAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarRuleAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarRuleAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarUseOfRuleAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarUseOfRuleAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPhonicsSoundAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExPhonicsSoundAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsListeningAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsListeningAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsSpeakingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsSpeakingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsReadingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsReadingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsWritingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsWritingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryPronunciationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExStoryPronunciationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryNewVocabularyAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExStoryNewVocabularyAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryUseOfStructuresAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExStoryUseOfStructuresAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongPronunciationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSongPronunciationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongMemoryAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExSongMemoryAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantPronunciationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExChantPronunciationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantMemoryAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExChantMemoryAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUnderstandingDVDBookAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUnderstandingDVDBookAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseLanguageRealisticSituationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUseLanguageRealisticSituationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReadingBooksAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExReadingBooksAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExNewVocabularyAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExNewVocabularyAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPronunciationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExPronunciationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseOfGrammarAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUseOfGrammarAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExComprehensionAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExComprehensionAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' These four assistant pairs come straight after ExComprehension. In the main grid, the same
    ''' four come after the 17-column block.
    ''' </summary>
    Friend WithEvents gcExLanguageFunctionAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExLanguageFunctionAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLexiAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExLexiAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExIntonationAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExIntonationAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUndestandingAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents cbExUndestandingAsistente As Global.DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' Assistant observations column. Like the main one, it has no settings field.
    ''' </summary>
    Friend WithEvents gcObservacionesAsistente As Global.tsWPF.tsGridColumn
    Friend WithEvents lgDetalleAlumno As Global.DevExpress.Xpf.LayoutControl.LayoutGroup
    ''' <summary>
    ''' This identifier contains a non-ASCII letter. The source file must be saved in an encoding
    ''' that keeps it, or the name changes and no longer matches its uses elsewhere.
    ''' </summary>
    Friend WithEvents tcPestañas As Global.DevExpress.Xpf.Core.DXTabControl
    ''' <summary>
    ''' Email tab. Subject, body, template and attachment path each have their own field here.
    ''' </summary>
    Friend WithEvents tiEnviosCorreos As Global.DevExpress.Xpf.Core.DXTabItem
    ''' <summary>
    ''' The email subject is a separate control from the message subject in tbAsunto. Reading one
    ''' does not give the other's text.
    ''' </summary>
    Friend WithEvents tbAsuntoCorreo As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents tbCuerpo As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbPlantilla As Global.DevExpress.Xpf.Editors.ComboBoxEdit
    ''' <summary>
    ''' The attachment path is a ButtonEdit, so the path can be typed directly as well as set
    ''' through the button.
    ''' </summary>
    Friend WithEvents RutaDocumentoAdjunto As Global.DevExpress.Xpf.Editors.ButtonEdit
    Friend WithEvents btEnviarCorreos As Global.System.Windows.Controls.Button
    ''' <summary>
    ''' Message tab. It declares only a subject box and a send button. It has no body, template or
    ''' attachment fields of its own.
    ''' </summary>
    Friend WithEvents tiEnviosMensaje As Global.DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents tbAsunto As Global.DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents btEnviarMensaje As Global.System.Windows.Controls.Button

    ''' <summary>
    ''' Boolean field that starts as False. It is part of the IComponentConnector pattern this class
    ''' implements.
    ''' </summary>
    Private _contentLoaded As Boolean

End Class
