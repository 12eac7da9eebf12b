' Holds one flat record of text about a student, their class and teachers, address and contact
' details, and many per-skill marks, and has no behaviour of its own. Every member is an
' auto-implemented String property, so a new instance starts with all of them Nothing and a caller
' fills in only what it needs. Marks are kept in parallel sets, one plain and one with the
' Asistente suffix, and nothing in the class links or checks the pairs. Because dates and marks
' are strings too, no format, range or numeric check happens here, and any assigned text is read
' back unchanged.
Namespace CombinacionCorrespondencia
''' <summary>
''' Has no constructor, methods or validation, so instances compare by reference, and any property
''' read before assignment yields Nothing rather than an empty string.
''' </summary>
Public Class CombinacionCorrespondenciaCalificaciones

    Public Property DocumentoIdentidad As String
    Public Property Apellidos As String
    Public Property Nombre As String
    ''' <summary>
    ''' Both dates are plain text, so their format is whatever the caller writes, and nothing here
    ''' parses them or checks their order.
    ''' </summary>
    Public Property FechaHoy As String
    Public Property FechaCalificacion As String
    Public Property ClaseActual As String
    Public Property LibroTexto As String
    Public Property LibroLectura As String
    Public Property Unidad As String
    Public Property ProfesorClase As String
    Public Property ProfesorAsistente As String
    Public Property CentroAcademico As String
    Public Property CodigoPostal As String
    Public Property Direccion As String
    Public Property Poblacion As String
    Public Property Provincia As String

    ''' <summary>
    ''' The two phone fields and the email field are independent strings, and nothing requires any
    ''' of them to be set or the two phones to differ.
    ''' </summary>
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property email1 As String

    ''' <summary>
    ''' Each Nota property holds a mark as text, so 7.5 and 7,5 are both accepted and stored exactly
    ''' as given.
    ''' </summary>
    Public Property NotaAttitude As String
    Public Property NotaGrammar As String
    Public Property NotaListening As String
    Public Property NotaReading As String
    Public Property NotaSpeaking As String
    Public Property NotaWriting As String
    Public Property NotaLanguageFunctions As String
    Public Property NotaVocavulary As String
    Public Property NotaPronuntiation As String
    Public Property NotaConversation As String
    Public Property NotaTopic As String
    Public Property NotaPortfolio As String
    Public Property NotaCommands As String
    Public Property NotaSongs As String
    Public Property NotaDrama As String
    Public Property NotaPoems As String
    Public Property NotaInteractiveTasks As String
    Public Property NivelTrinity As String
    ''' <summary>
    ''' Free text with no length limit, and nothing here trims or reformats it.
    ''' </summary>
    Public Property ObservacionesProfesorClase As String

    ''' <summary>
    ''' Mirrors the Nota list above name for name with an Asistente suffix; these are separate
    ''' storage, so setting one never changes its partner.
    ''' </summary>
    Public Property NotaAttitudeAsistente As String
    Public Property NotaGrammarAsistente As String
    Public Property NotaListeningAsistente As String
    Public Property NotaReadingAsistente As String
    Public Property NotaSpeakingAsistente As String
    Public Property NotaWritingAsistente As String
    Public Property NotaLanguageFunctionsAsistente As String
    Public Property NotaVocavularyAsistente As String
    Public Property NotaPronuntiationAsistente As String
    Public Property NotaConversationAsistente As String
    Public Property NotaTopicAsistente As String
    Public Property NotaPortfolioAsistente As String
    Public Property NotaCommandsAsistente As String
    Public Property NotaSongsAsistente As String
    Public Property NotaDramaAsistente As String
    Public Property NotaPoemsAsistente As String
    Public Property NotaInteractiveTasksAsistente As String
    Public Property NivelTrinityAsistente As String

    'Familia 1 para Baby: Vocabulary, Phonics, Skills; Story and Songs and Chants
    Public Property ExVocabularyPronunciation As String
    Public Property ExVocavularySpelling As String
    Public Property ExVocavularyMemory As String

    Public Property ExGrammarRule As String
    Public Property ExGrammarUseOfRule As String

    Public Property ExPhonicsSound As String

    Public Property ExSkillsListening As String
    Public Property ExSkillsSpeaking As String
    Public Property ExSkillsReading As String
    Public Property ExSkillsWriting As String

    Public Property ExStoryPronunciation As String
    Public Property ExStoryNewVocabulary As String
    Public Property ExStoryUseOfStructures As String

    Public Property ExSongPronunciation As String
    Public Property ExSongMemory As String

    Public Property ExChantPronunciation As String
    Public Property ExChantMemory As String


    'Familia 2 para todos excepto from 1 Primary until 5 Advanced 2: Understanding DVD and Book, Use of Language in a Realistic Situation, Reading Books, New Vocabulary, Pronunciation, Use of Grammar, Comprehension
    Public Property ExUnderstandingDVDBook As String
    Public Property ExUseLanguageRealisticSituation As String
    Public Property ExReadingBooks As String
    Public Property ExNewVocabulary As String
    Public Property ExPronunciation As String
    Public Property ExUseOfGrammar As String
    Public Property ExComprehension As String


    'Familia 1 para Baby: Vocabulary, Phonics, Skills; Story and Songs and Chants
    Public Property ExVocabularyPronunciationAsistente As String
    Public Property ExVocavularySpellingAsistente As String
    Public Property ExVocavularyMemoryAsistente As String

    Public Property ExGrammarRuleAsistente As String
    Public Property ExGrammarUseOfRuleAsistente As String

    Public Property ExPhonicsSoundAsistente As String

    Public Property ExSkillsListeningAsistente As String
    Public Property ExSkillsSpeakingAsistente As String
    Public Property ExSkillsReadingAsistente As String
    Public Property ExSkillsWritingAsistente As String

    Public Property ExStoryPronunciationAsistente As String
    Public Property ExStoryNewVocabularyAsistente As String
    Public Property ExStoryUseOfStructuresAsistente As String

    Public Property ExSongPronunciationAsistente As String
    Public Property ExSongMemoryAsistente As String

    Public Property ExChantPronunciationAsistente As String
    Public Property ExChantMemoryAsistente As String


    'Familia 2 para todos excepto from 1 Primary until 5 Advanced 2: Understanding DVD and Book, Use of Language in a Realistic Situation, Reading Books, New Vocabulary, Pronunciation, Use of Grammar, Comprehension
    Public Property ExUnderstandingDVDBookAsistente As String
    Public Property ExUseLanguageRealisticSituationAsistente As String
    Public Property ExReadingBooksAsistente As String
    Public Property ExNewVocabularyAsistente As String
    Public Property ExPronunciationAsistente As String
    Public Property ExUseOfGrammarAsistente As String
    Public Property ExComprehensionAsistente As String

    ''' <summary>
    ''' These two sit outside the families listed above and have no Asistente counterpart.
    ''' </summary>
    Public Property ExUseOfVocabulary As String
    Public Property ExGrammarUnderstandingOfTheRule As String

    'Familia 3 para Advanced + para Primary: Speaking
    Public Property ExSpeakingPronunciation As String
    Public Property ExSpeakingFluency As String
    Public Property ExSpeakingGrammar As String
    Public Property ExSpeakingUnderstanding As String

    'Familia 4 para Advanced + para Primary: Writing
    Public Property ExWritingTaskFulfillment As String
    Public Property ExWritingOrganisationAndStructure As String

    Public Property ExCollaborativeTask As String

    Public Property ObservacionesProfesorAsistente As String

    ''' <summary>
    ''' The absence figure is text as well, so a count of 3 is stored as the string "3", and any
    ''' arithmetic on it needs a conversion by the caller.
    ''' </summary>
    Public Property FaltasTrimestrales As String

    Public Property ExTopicTask As String
    Public Property ExSubjectTask As String
    Public Property ExListening1 As String
    Public Property ExListening2 As String

    Public Property ExReading1 As String
    Public Property ExReading2 As String
    Public Property ExReadingIntoWriting As String
    Public Property ExExtendedWriting As String

    Public Property ExLanguageFunction As String
    Public Property ExLexi As String
    Public Property ExIntonation As String
    Public Property ExUndestanding As String

    ''' <summary>
    ''' Only these four of the items from ExTopicTask onward have Asistente copies; the task,
    ''' listening, reading and writing items above them do not.
    ''' </summary>
    Public Property ExLanguageFunctionAsistente As String
    Public Property ExLexiAsistente As String
    Public Property ExIntonationAsistente As String
    Public Property ExUndestandingAsistente As String

    ''' <summary>
    ''' Free text like every other member, so nothing limits it to a fixed set of values.
    ''' </summary>
    Public Property Trimestre As String

End Class
End Namespace
