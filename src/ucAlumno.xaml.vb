Imports System.Data.Entity
Imports WebEye
Imports bd = bdGarlaVan.calnoriaEntities
Imports System.ComponentModel

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin

    ''' <summary>
    ''' Fields of this part of the partial class. Every Friend WithEvents field below can be the
    ''' target of a Handles clause in any other part of ucAlumno. Friend also makes each one
    ''' reachable from anywhere in the same assembly, not only from inside this control. inf holds
    ''' one informesacademicos entity and stays Nothing until something assigns it.
    ''' </summary>
    Private inf As bdGarlaVan.informesacademicos

    ''' <summary>
    ''' Inside this class the name bd resolves to this field, not to the file's Imports alias bd for
    ''' calnoriaEntities, because type members take precedence over import aliases in name lookup.
    ''' Code here that needs the context type must write bdGarlaVan.calnoriaEntities in full, as this
    ''' declaration does. Renaming either the field or the alias changes what bd binds to in every
    ''' member.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities

    ''' <summary>
    ''' Private and not WithEvents, so no Handles clause can bind to expActual. It is Nothing until
    ''' assigned.
    ''' </summary>
    Private expActual As bdGarlaVan.expedientes

    ''' <summary>
    ''' The type of this field is ucAlumno itself. Handles on Alumno binds to whichever ucAlumno the
    ''' field holds, which need not be Me.
    ''' </summary>
    Friend WithEvents Alumno As ucAlumno
    Friend WithEvents contenido As System.Windows.Controls.Grid
    Friend WithEvents Foto As DevExpress.Xpf.Editors.ImageEdit
    Friend WithEvents lgDatosIdentificativos As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents teDocumentoIdentidad As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbSexo As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbCausaBaja As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents lgContacto As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents tslPoblacion As tsWPF.tsLayoutItem
    Friend WithEvents cbPoblacion As DevExpress.Xpf.Grid.LookUp.LookUpEdit
    Friend WithEvents LayoutItem13 As tsWPF.tsLayoutItem
    Friend WithEvents teEmail1 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teCodigoPostal As DevExpress.Xpf.Editors.TextEdit
    ''' <summary>
    ''' ProvinciaPersona has no te prefix although it is a TextEdit, and neither does
    ''' ProvinciaFacturacion, so a search by that prefix skips both.
    ''' </summary>
    Friend WithEvents ProvinciaPersona As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teEmail2 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teEmailAlumno As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents wcc As WebEye.WebCameraControl
    ''' <summary>
    ''' The identifier contains ñ. VB accepts it, but every reference must use the same character;
    ''' an ASCII spelling names a different, undeclared field.
    ''' </summary>
    Friend WithEvents tcPestañas As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents gcMatriculas As tsWPF.tsGridControl
    Friend WithEvents tvMatriculas As DevExpress.Xpf.Grid.TableView
    Friend WithEvents cbCursos As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbCausaBajaMatricula As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbCentroAcademico As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents teClaseActual As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbCentroEstudios As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents tifacturas As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcfacturas As tsWPF.tsGridControl
    Friend WithEvents tvfacturas As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcFaltasAsistencia As tsWPF.tsGridControl
    Friend WithEvents tvFaltasAsistencia As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcPreevaluaciones As tsWPF.tsGridControl
    ''' <summary>
    ''' Declared as tsWPF.tsTableView, unlike the DevExpress TableView used for the other views.
    ''' Members that exist only on tsTableView are reachable through this field alone.
    ''' </summary>
    Friend WithEvents tvPreevaluaciones As tsWPF.tsTableView
    Friend WithEvents gcCalificacionesOficiales As tsWPF.tsGridControl
    Friend WithEvents tvCalificacionesOficiales As DevExpress.Xpf.Grid.TableView
    ''' <summary>
    ''' The official grades grid declares six criterion columns, each followed by a
    ''' ComboBoxEditSettings. Here the column field is spelled gcWrintingOficial while the settings
    ''' field after it is cbWritingOficial.
    ''' </summary>
    Friend WithEvents gcSpeakingOficial As tsWPF.tsGridColumn
    Friend WithEvents cbSpeakingOficial As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcListeningOficial As tsWPF.tsGridColumn
    Friend WithEvents cbListeningOficial As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcReadingOficial As tsWPF.tsGridColumn
    Friend WithEvents cbReadingOficial As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcWrintingOficial As tsWPF.tsGridColumn
    Friend WithEvents cbWritingOficial As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcGrammarOficial As tsWPF.tsGridColumn
    Friend WithEvents cbGrammarOficial As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcAttitudeOficial As tsWPF.tsGridColumn
    Friend WithEvents cbAttitudeOficial As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' Each criterion is a column field gc… followed by a ComboBoxEditSettings cb…. Several
    ''' neighbours are not spelled alike: gcWrinting and cbWriting, gcPronunciaton and
    ''' cbPronunciation, gcCommnads and cbCommands. A rename or search by one spelling misses the
    ''' other.
    ''' </summary>
    Friend WithEvents gcCalificaciones As tsWPF.tsGridControl
    Friend WithEvents tvCalificaciones As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcSpeaking As tsWPF.tsGridColumn
    Friend WithEvents cbSpeaking As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcListening As tsWPF.tsGridColumn
    Friend WithEvents cbListening As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcReading As tsWPF.tsGridColumn
    Friend WithEvents cbReading As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcWrinting As tsWPF.tsGridColumn
    Friend WithEvents cbWriting As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcGrammar As tsWPF.tsGridColumn
    Friend WithEvents cbGrammar As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcAttitude As tsWPF.tsGridColumn
    Friend WithEvents cbAttitude As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcLanguageFunctions As tsWPF.tsGridColumn
    Friend WithEvents cbLanguageFunctions As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcVocabulary As tsWPF.tsGridColumn
    Friend WithEvents cbVocabulary As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPronunciaton As tsWPF.tsGridColumn
    Friend WithEvents cbPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcConversation As tsWPF.tsGridColumn
    Friend WithEvents cbConversation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcTopic As tsWPF.tsGridColumn
    Friend WithEvents cbTopic As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPortfolio As tsWPF.tsGridColumn
    Friend WithEvents cbPortfolio As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcCommnads As tsWPF.tsGridColumn
    Friend WithEvents cbCommands As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcSongs As tsWPF.tsGridColumn
    Friend WithEvents cbSongs As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcDrama As tsWPF.tsGridColumn
    Friend WithEvents cbDrama As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPoems As tsWPF.tsGridColumn
    Friend WithEvents cbPoems As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcInteractiveTasks As tsWPF.tsGridColumn
    Friend WithEvents cbInteractiveTasks As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocabularyPronunciation As tsWPF.tsGridColumn
    Friend WithEvents cbExVocabularyPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularySpelling As tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularySpelling As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularyMemory As tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularyMemory As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarRule As tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarRule As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarUseOfRule As tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarUseOfRule As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPhonicsSound As tsWPF.tsGridColumn
    Friend WithEvents cbExPhonicsSound As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsListening As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsListening As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsSpeaking As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsSpeaking As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsReading As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsReading As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsWriting As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsWriting As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryPronunciation As tsWPF.tsGridColumn
    Friend WithEvents cbExStoryPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryNewVocabulary As tsWPF.tsGridColumn
    Friend WithEvents cbExStoryNewVocabulary As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryUseOfStructures As tsWPF.tsGridColumn
    Friend WithEvents cbExStoryUseOfStructures As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongPronunciation As tsWPF.tsGridColumn
    Friend WithEvents cbExSongPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongMemory As tsWPF.tsGridColumn
    Friend WithEvents cbExSongMemory As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantPronunciation As tsWPF.tsGridColumn
    Friend WithEvents cbExChantPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantMemory As tsWPF.tsGridColumn
    Friend WithEvents cbExChantMemory As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUnderstandingDVDBook As tsWPF.tsGridColumn
    Friend WithEvents cbExUnderstandingDVDBook As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseLanguageRealisticSituation As tsWPF.tsGridColumn
    Friend WithEvents cbExUseLanguageRealisticSituation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReadingBooks As tsWPF.tsGridColumn
    Friend WithEvents cbExReadingBooks As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExNewVocabulary As tsWPF.tsGridColumn
    Friend WithEvents cbExNewVocabulary As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPronunciation As tsWPF.tsGridColumn
    Friend WithEvents cbExPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseOfGrammar As tsWPF.tsGridColumn
    Friend WithEvents cbExUseOfGrammar As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExComprehension As tsWPF.tsGridColumn
    Friend WithEvents cbExComprehension As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExTopicTask As tsWPF.tsGridColumn
    Friend WithEvents cbExTopicTask As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSubjectTask As tsWPF.tsGridColumn
    Friend WithEvents cbExSubjectTask As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExListening1 As tsWPF.tsGridColumn
    Friend WithEvents cbExListening1 As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExListening2 As tsWPF.tsGridColumn
    Friend WithEvents cbExListening2 As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReading1 As tsWPF.tsGridColumn
    Friend WithEvents cbExReading1 As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReading2 As tsWPF.tsGridColumn
    Friend WithEvents cbExReading2 As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReadingIntoWriting As tsWPF.tsGridColumn
    Friend WithEvents cbExReadingIntoWriting As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExExtendedWriting As tsWPF.tsGridColumn
    Friend WithEvents cbExExtendedWriting As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseOfVocabulary As tsWPF.tsGridColumn
    Friend WithEvents cbExUseOfVocabulary As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarUnderstandingOfTheRule As tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarUnderstandingOfTheRule As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingPronunciation As tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingPronunciation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingFluency As tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingFluency As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingGrammar As tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingGrammar As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSpeakingUnderstanding As tsWPF.tsGridColumn
    Friend WithEvents cbExSpeakingUnderstanding As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExWritingTaskFulfillment As tsWPF.tsGridColumn
    Friend WithEvents cbExWritingTaskFulfillment As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExWritingOrganisationAndStructure As tsWPF.tsGridColumn
    Friend WithEvents cbExWritingOrganisationAndStructure As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExCollaborativeTask As tsWPF.tsGridColumn
    Friend WithEvents cbExCollaborativeTask As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLanguageFunction As tsWPF.tsGridColumn
    Friend WithEvents cbExLanguageFunction As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLexi As tsWPF.tsGridColumn
    Friend WithEvents cbExLexi As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExIntonation As tsWPF.tsGridColumn
    Friend WithEvents cbExIntonation As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' This column field has no gc prefix, unlike its neighbours, and its settings field is
    ''' cbExUndestanding. A search on the gc prefix skips it.
    ''' </summary>
    Friend WithEvents ExUndestanding As tsWPF.tsGridColumn
    Friend WithEvents cbExUndestanding As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcObservaciones As tsWPF.tsGridColumn
    ''' <summary>
    ''' gcidAlumno is declared only for this grades grid. The Asistente grid has no matching column
    ''' field.
    ''' </summary>
    Friend WithEvents gcidAlumno As tsWPF.tsGridColumn
    ''' <summary>
    ''' The Asistente grid repeats the criteria of gcCalificaciones with an Asistente suffix, but
    ''' not all of them. It has no fields for gcExTopicTask through gcExCollaborativeTask, and none
    ''' for gcidAlumno. A criterion added to one grid must be added to the other by hand if both
    ''' should carry it.
    ''' </summary>
    Friend WithEvents gcCalificacionesAsistente As tsWPF.tsGridControl
    Friend WithEvents tvCalificacionesAsistente As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcSpeakingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbSpeakingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcListeningAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbListeningAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcReadingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbReadingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcWrintingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbWritingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcGrammarAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbGrammarAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcAttitudeAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbAttitudeAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcLanguageFunctionsAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbLanguageFunctionsAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcVocabularyAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbVocabularyAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPronunciatonAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbPronunciationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcConversationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbConversationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcTopicAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbTopicAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPortfolioAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbPortfolioAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcCommnadsAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbCommandsAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcSongsAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbSongsAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcDramaAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbDramaAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcPoemsAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbPoemsAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcInteractiveTasksAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbInteractiveTasksAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocabularyPronunciationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExVocabularyPronunciationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularySpellingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularySpellingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExVocavularyMemoryAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExVocavularyMemoryAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarRuleAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarRuleAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExGrammarUseOfRuleAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExGrammarUseOfRuleAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPhonicsSoundAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExPhonicsSoundAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsListeningAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsListeningAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsSpeakingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsSpeakingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsReadingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsReadingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSkillsWritingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExSkillsWritingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryPronunciationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExStoryPronunciationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryNewVocabularyAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExStoryNewVocabularyAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExStoryUseOfStructuresAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExStoryUseOfStructuresAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongPronunciationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExSongPronunciationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExSongMemoryAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExSongMemoryAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantPronunciationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExChantPronunciationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExChantMemoryAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExChantMemoryAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUnderstandingDVDBookAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExUnderstandingDVDBookAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseLanguageRealisticSituationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExUseLanguageRealisticSituationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExReadingBooksAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExReadingBooksAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExNewVocabularyAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExNewVocabularyAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExPronunciationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExPronunciationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExUseOfGrammarAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExUseOfGrammarAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExComprehensionAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExComprehensionAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLanguageFunctionAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExLanguageFunctionAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExLexiAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExLexiAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExIntonationAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExIntonationAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' Like ExUndestanding, this column field has no gc prefix. Its settings field is
    ''' cbExUndestandingAsistente.
    ''' </summary>
    Friend WithEvents ExUndestandingAsistente As tsWPF.tsGridColumn
    Friend WithEvents cbExUndestandingAsistente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcObservacionesAsistente As tsWPF.tsGridColumn
    Friend WithEvents tiDatosEconomicos As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents cbFormaPago As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbSerieFactura As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents lgDatosFacturacion As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents cbIRPF As DevExpress.Xpf.Editors.ComboBoxEdit
    ''' <summary>
    ''' The billing address has its own postal code, town lookup and province fields, separate from
    ''' teCodigoPostal, cbPoblacion and ProvinciaPersona. A change made to one set of declarations
    ''' has to be repeated on the other.
    ''' </summary>
    Friend WithEvents teCodigoPostalFacturacion As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbPoblacionFacturacion As DevExpress.Xpf.Grid.LookUp.LookUpEdit
    Friend WithEvents ProvinciaFacturacion As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents gcInformes As tsWPF.tsGridControl
    Friend WithEvents tvInformes As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcPlantilla As tsWPF.tsGridColumn
    Friend WithEvents cbPlantilla As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcExpediente As tsWPF.tsGridControl
    Friend WithEvents tvExpediente As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcConfidencial As tsWPF.tsGridColumn
    Friend WithEvents btFichero As DevExpress.Xpf.Editors.Settings.ButtonEditSettings
    ''' <summary>
    ''' The grid is gcClases but its view is tvHistoricoClases, so searching one name does not find
    ''' the other.
    ''' </summary>
    Friend WithEvents gcClases As tsWPF.tsGridControl
    Friend WithEvents tvHistoricoClases As DevExpress.Xpf.Grid.TableView
    ''' <summary>
    ''' The identifier contains an accented letter, so references must use the same character. No
    ''' view field is declared for this grid, so no Handles clause can bind to its view's events.
    ''' </summary>
    Friend WithEvents gcPreparacionesExámenes As tsWPF.tsGridControl
    Friend WithEvents gcGruposRefuerzos As tsWPF.tsGridControl
    Friend WithEvents tvGruposRefuerzo As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcClasesRefuerzos As tsWPF.tsGridControl
    Friend WithEvents tvClasesRefuerzo As DevExpress.Xpf.Grid.TableView
    ''' <summary>
    ''' A plain DevExpress GridControl rather than tsWPF.tsGridControl as on the other grids. Any
    ''' member that exists only on tsGridControl cannot be called through this field.
    ''' </summary>
    Friend WithEvents gcObjetivosPorAlumno As DevExpress.Xpf.Grid.GridControl
    Friend WithEvents tvObjetivosPorAlumno As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcNota As tsWPF.tsGridColumn
    Friend WithEvents cbNota As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    ''' <summary>
    ''' The grid field is gcExamenesTrinity while the view after it is tvExamenes. Searching one
    ''' name does not find the other.
    ''' </summary>
    Friend WithEvents gcExamenesTrinity As tsWPF.tsGridControl
    Friend WithEvents tvExamenes As DevExpress.Xpf.Grid.TableView
    Friend WithEvents cbConvocatoria As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbNivel As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoListening As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoSpeaking As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoOral As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoWriting As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoReading As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoEscrito As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents gcCorreos As tsWPF.tsGridControl
    Friend WithEvents tvCorreos As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcMensaje As tsWPF.tsGridControl
    Friend WithEvents tvMensaje As DevExpress.Xpf.Grid.TableView

End Class
