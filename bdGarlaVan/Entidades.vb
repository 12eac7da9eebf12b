' Entidades de GarlaVan: una clase por tabla (y la vista vf_alumnosextendidos), con las claves,
' columnas y navegaciones que usa el programa. Las navegaciones son Overridable para que EF cree
' proxies con carga diferida; las colecciones son ICollection (EntityCollection en los proxies).
' Clave y clave ajena por atributo; el nombre de la tabla es el de la clase (<Table>).
' Los miembros calculados (no mapeados) están en EntidadesParciales.vb.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

<Table("agenda")> Partial Public Class agenda
    <Key> Public Property idAgenda As Integer
    Public Property idClase As Integer
    Public Property Fecha As Date
    Public Property DiaNoLectivo As Boolean
    Public Property Observaciones As String
    Public Property Objetivos As String
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <InverseProperty("agenda")> Public Overridable Property objetivosdiarios As ICollection(Of objetivosdiarios) = New List(Of objetivosdiarios)
End Class

<Table("agendagruposalumnos")> Partial Public Class agendagruposalumnos
    <Key> Public Property idAgendaGrupoAlumnos As Integer
    Public Property idGrupo As Integer
    Public Property Fecha As Date?
    Public Property Descripcion As String
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("albaranestrabajo")> Partial Public Class albaranestrabajo
    <Key> Public Property idAlbaran As Integer
    Public Property FechaCreacion As Date
    Public Property FechaTrabajo As Date?
    Public Property HoraInicio As TimeSpan?
    Public Property HoraFin As TimeSpan?
    Public Property NumeroHoras As Decimal?
    Public Property Precio As Decimal?
    Public Property Importe As Decimal?
    Public Property Descripcion As String
    Public Property Observaciones As String
    Public Property ImpartidaEn As String
    Public Property idCliente As Integer?
    Public Property idProfesor As Integer?
    <ForeignKey("idCliente")> Public Overridable Property clientes As clientes
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <InverseProperty("albaranestrabajo")> Public Overridable Property detallesfacturas As ICollection(Of detallesfacturas) = New List(Of detallesfacturas)
End Class

<Table("alumnos")> Partial Public Class alumnos
    <Key> Public Property idAlumno As Integer
    Public Property Nombre As String
    Public Property Apellidos As String
    Public Property Codigo As String
    Public Property Codigo2 As String
    Public Property DocumentoIdentidad As String
    Public Property Sexo As String
    Public Property FechaNacimiento As Date?
    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property CodigoMunicipio As String
    Public Property Tlf1 As String
    Public Property Tlf2 As String
    Public Property Tlf3 As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property EmailAlumno As String
    Public Property FechaAlta As Date?
    Public Property FechaBaja As Date?
    Public Property FechaPrimeraMatricula As Date?
    Public Property idCausaBaja As Integer?
    Public Property idCentroAcademico As Integer?
    Public Property idCentroEstudiosActual As Integer?
    Public Property CursoActual As String
    Public Property LetraCursoActual As String
    Public Property idFormaPago As Integer?
    Public Property idTipoIRPF As Integer?
    Public Property IBAN As String
    Public Property TitularCuentaBancaria As String
    Public Property FechaMandato As Date?
    Public Property idSerieFacturaEspecifica As Integer?
    Public Property RazonSocialFacturacion As String
    Public Property DocumentoIdentidadFacturacion As String
    Public Property DireccionFacturacion As String
    Public Property CodigoPostalFacturacion As String
    Public Property CodigoMunicipioFacturacion As String
    Public Property NombreMadre As String
    Public Property NombrePadre As String
    Public Property idFicheroFoto As Integer?
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    Public Property Observaciones As String
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <ForeignKey("idCentroEstudiosActual")> Public Overridable Property centrosescolares As centrosescolares
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
    <ForeignKey("CodigoMunicipioFacturacion")> Public Overridable Property municipios1 As municipios
    <ForeignKey("idFormaPago")> Public Overridable Property enumeraciones1 As enumeraciones
    <ForeignKey("idTipoIRPF")> Public Overridable Property enumeraciones2 As enumeraciones
    <ForeignKey("idFicheroFoto")> Public Overridable Property ficheros As ficheros
    <InverseProperty("alumnos")> Public Overridable Property alumnosclases As ICollection(Of alumnosclases) = New List(Of alumnosclases)
    <InverseProperty("alumnos")> Public Overridable Property matriculas As ICollection(Of matriculas) = New List(Of matriculas)
    <InverseProperty("alumnos")> Public Overridable Property facturas As ICollection(Of facturas) = New List(Of facturas)
    <InverseProperty("alumnos")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos) = New List(Of alumnosdegrupos)
    <InverseProperty("alumnos")> Public Overridable Property alumnosrefuerzos As ICollection(Of alumnosrefuerzos) = New List(Of alumnosrefuerzos)
    <InverseProperty("alumnos")> Public Overridable Property alumnosgruporefuerzo As ICollection(Of alumnosgruporefuerzo) = New List(Of alumnosgruporefuerzo)
    <InverseProperty("alumnos")> Public Overridable Property alumnospreparacionesexamenes As ICollection(Of alumnospreparacionesexamenes) = New List(Of alumnospreparacionesexamenes)
    <InverseProperty("alumnos")> Public Overridable Property correos As ICollection(Of correos) = New List(Of correos)
    <InverseProperty("alumnos")> Public Overridable Property mensajes As ICollection(Of mensajes) = New List(Of mensajes)
    <InverseProperty("alumnos")> Public Overridable Property informesacademicos As ICollection(Of informesacademicos) = New List(Of informesacademicos)
    <InverseProperty("alumnos")> Public Overridable Property expedientes As ICollection(Of expedientes) = New List(Of expedientes)
End Class

<Table("alumnosclases")> Partial Public Class alumnosclases
    <Key> Public Property idalumnoclase As Integer
    Public Property idAlumno As Integer
    Public Property idClase As Integer
    Public Property idMatricula As Integer?
    Public Property FechaInscripcion As Date
    Public Property FechaBaja As Date?
    Public Property idCausa As Integer?
    Public Property ComoRefuerzo As Boolean
    Public Property Online As Boolean
    Public Property idTransporteRecogidaLunes As Integer?
    Public Property idTransporteRecogidaMartes As Integer?
    Public Property idTransporteRecogidaMiercoles As Integer?
    Public Property idTransporteRecogidaJueves As Integer?
    Public Property idTransporteRecogidaViernes As Integer?
    Public Property idTransporteEntregaLunes As Integer?
    Public Property idTransporteEntregaMartes As Integer?
    Public Property idTransporteEntregaMiercoles As Integer?
    Public Property idTransporteEntregaJueves As Integer?
    Public Property idTransporteEntregaViernes As Integer?
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <ForeignKey("idMatricula")> Public Overridable Property matriculas As matriculas
    <InverseProperty("alumnosclases")> Public Overridable Property faltasasistencias As ICollection(Of faltasasistencias) = New List(Of faltasasistencias)
    <InverseProperty("alumnosclases")> Public Overridable Property calificaciones As ICollection(Of calificaciones) = New List(Of calificaciones)
    <InverseProperty("alumnosclases")> Public Overridable Property precalificaciones As ICollection(Of precalificaciones) = New List(Of precalificaciones)
End Class

<Table("alumnosdegrupos")> Partial Public Class alumnosdegrupos
    <Key> Public Property idAlumnoGrupo As Integer
    Public Property idAlumno As Integer
    Public Property idGrupo As Integer
    Public Property idFactura As Integer?
    Public Property idFamilia As Integer?
    Public Property ImporteEspecial As Decimal?
    Public Property FechaBaja As Date?
    Public Property FechaInscripcion As Date
    Public Property EsMonitor As Boolean
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
    <ForeignKey("idFactura")> Public Overridable Property facturas As facturas
    <ForeignKey("idFamilia")> Public Overridable Property familias As familias
    <InverseProperty("alumnosdegrupos")> Public Overridable Property documentosporalumno As ICollection(Of documentosporalumno) = New List(Of documentosporalumno)
End Class

<Table("alumnosgruporefuerzo")> Partial Public Class alumnosgruporefuerzo
    <Key> Public Property idAlumnoGrupoRefuerzo As Integer
    Public Property idAlumno As Integer
    Public Property idGrupo As Integer
    Public Property Fecha As Date
    Public Property FechaRecogida As Date?
    Public Property FechaBaja As Date?
    Public Property idCausaBaja As Integer?
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruporefuerzo As gruporefuerzo
End Class

<Table("alumnoslistaespera")> Partial Public Class alumnoslistaespera
    <Key> Public Property idAlumnoListaEspera As Integer
    Public Property Nombre As String
    Public Property Apellidos As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property Tlf1 As String
    Public Property Tlf2 As String
    Public Property CodigoPostal As String
    Public Property CodigoMunicipio As String
    Public Property FechaAlta As Date
    Public Property FechaBaja As Date?
    Public Property idCausaBaja As Integer?
    Public Property idCentroAcademico As Integer?
    Public Property idCentroEstudios As Integer?
    Public Property idNivelTrinity As Integer?
    Public Property Horario As String
    Public Property Modalidad As String
    Public Property Observaciones As String
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    <ForeignKey("idCentroEstudios")> Public Overridable Property centrosescolares As centrosescolares
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
    <InverseProperty("alumnoslistaespera")> Public Overridable Property documentoslistaespera As ICollection(Of documentoslistaespera) = New List(Of documentoslistaespera)
End Class

<Table("alumnospreparacionesexamenes")> Partial Public Class alumnospreparacionesexamenes
    <Key> Public Property idAlumnoPreparacionExamen As Integer
    Public Property idAlumno As Integer
    Public Property idPreparacionExamen As Integer
    Public Property idMatricula As Integer?
    Public Property idClase As Integer?
    Public Property HaFaltado As Boolean
    Public Property Tlf1 As String
    Public Property Tlf2 As String
    Public Property FechaAnulacionAvisoFaltaAsistenciaM1 As Date?
    <ForeignKey("idPreparacionExamen")> Public Overridable Property preparacionesexamenes As preparacionesexamenes
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idClase")> Public Overridable Property clases As clases
End Class

<Table("alumnosrefuerzos")> Partial Public Class alumnosrefuerzos
    <Key> Public Property idAlumnoRefuerzo As Integer
    Public Property idAlumno As Integer
    Public Property idClaseRefuerzo As Integer
    Public Property idMatricula As Integer?
    Public Property idClase As Integer?
    Public Property FechaBaja As Date?
    Public Property FechaFin As Date?
    Public Property idCausaBaja As Integer?
    Public Property HoraInicio As TimeSpan?
    Public Property HoraFin As TimeSpan?
    Public Property HaFaltado As Boolean
    Public Property FueraDeHorario As Boolean
    Public Property idTipoRefuerzo As Integer?
    Public Property Fecha As Date?
    <ForeignKey("idClaseRefuerzo")> Public Overridable Property clasesrefuerzo As clasesrefuerzo
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <ForeignKey("idMatricula")> Public Overridable Property matriculas As matriculas
    <InverseProperty("alumnosrefuerzos")> Public Overridable Property objetivosporalumnoclaserefuerzo As ICollection(Of objetivosporalumnoclaserefuerzo) = New List(Of objetivosporalumnoclaserefuerzo)
End Class

<Table("asistenciassinmatricula")> Partial Public Class asistenciassinmatricula
    <Key> Public Property idAsistenciaSinMatricula As Integer
    Public Property Fecha As Date
    Public Property idClase As Integer
End Class

<Table("aulas")> Partial Public Class aulas
    <Key> Public Property idAula As Integer
    Public Property Identificador As String
    Public Property Descripcion As String
    Public Property idCentroAcademico As Integer
    Public Property NumeroPlazas As Integer
    Public Property Proyector As Boolean
    Public Property Ordenador As Boolean
    Public Property PantallaElectronica As Boolean
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
End Class

<Table("autorizacionesgrupos")> Partial Public Class autorizacionesgrupos
    <Key> Public Property idAutorizacionGrupo As Integer
    Public Property idGrupo As Integer
    Public Property idPermiso As Integer
    Public Property PermitirConsultas As Boolean?
    Public Property PermitirEliminaciones As Boolean?
    Public Property PermitirNuevos As Boolean?
    Public Property PermitirModificaciones As Boolean?
    Public Property PermitirImpresiones As Boolean?
    Public Property PermitirExportar As Boolean?
    Public Property OtrosPermisos As Boolean?
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permiso
    <ForeignKey("idGrupo")> Public Overridable Property gruposusuarios As gruposusuarios
End Class

<Table("autorizacionesusuarios")> Partial Public Class autorizacionesusuarios
    <Key> Public Property idAutorizacionUsuario As Integer
    Public Property idUsuario As Integer
    Public Property idPermiso As Integer
    Public Property PermitirConsultas As Boolean?
    Public Property PermitirEliminaciones As Boolean?
    Public Property PermitirNuevos As Boolean?
    Public Property PermitirModificaciones As Boolean?
    Public Property PermitirImpresiones As Boolean?
    Public Property PermitirExportar As Boolean?
    Public Property OtrosPermisos As Boolean?
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permiso
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
End Class

<Table("avisos")> Partial Public Class avisos
    <Key> Public Property idAviso As Integer
    Public Property idUsuario As Integer?
    Public Property FechaProgramada As Date?
    Public Property Asunto As String
    Public Property Mensaje As String
    Public Property DestinatarioSMS As String
    Public Property email1 As String
    Public Property email2 As String
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
End Class

<Table("bancos")> Partial Public Class bancos
    <Key> Public Property idBanco As Integer
    Public Property Codigo As String
    Public Property BIC As String
End Class

<Table("cajas")> Partial Public Class cajas
    <Key> Public Property idCaja As Integer
    Public Property Descripcion As String
    Public Property idTipo As Integer
    Public Property idCentroAcademico As Integer?
    Public Property idSerieFactura As Integer?
    Public Property idPermiso As Integer?
    Public Property FechaBaja As Date?
    Public Property IBAN As String
    Public Property SufijoBancario As String
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <ForeignKey("idSerieFactura")> Public Overridable Property seriesfacturas As seriesfacturas
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permiso
    <InverseProperty("cajas")> Public Overridable Property recibos As ICollection(Of recibos) = New List(Of recibos)
End Class

<Table("calificaciones")> Partial Public Class calificaciones
    <Key> Public Property idCalificacion As Integer
    Public Property idAlumnosClases As Integer
    Public Property idEvaluacion As Integer
    Public Property Fecha As Date?
    Public Property FechaEvaluacionAsistente As Date?
    Public Property Observaciones As String
    Public Property ObservacionesAsistente As String
    Public Property FaltasTrimestrales As Integer?
    Public Property NotaAttitude As String
    Public Property NotaGrammar As String
    Public Property NotaListening As String
    Public Property NotaReading As String
    Public Property NotaSpeaking As String
    Public Property NotaWriting As String
    Public Property NotaLanguageFunctions As String
    Public Property NotaVocavulary As String
    Public Property NotaPronunciation As String
    Public Property NotaConversation As String
    Public Property NotaTopic As String
    Public Property NotaPortfolio As String
    Public Property NotaCommands As String
    Public Property NotaSongs As String
    Public Property NotaDrama As String
    Public Property NotaPoems As String
    Public Property NotaInteractiveTasks As String
    Public Property NotaAttitudeAsistente As String
    Public Property NotaGrammarAsistente As String
    Public Property NotaListeningAsistente As String
    Public Property NotaReadingAsistente As String
    Public Property NotaSpeakingAsistente As String
    Public Property NotaWritingAsistente As String
    Public Property NotaLanguageFunctionsAsistente As String
    Public Property NotaVocavularyAsistente As String
    Public Property NotaPronunciationAsistente As String
    Public Property NotaConversationAsistente As String
    Public Property NotaTopicAsistente As String
    Public Property NotaPortfolioAsistente As String
    Public Property NotaCommandsAsistente As String
    Public Property NotaSongsAsistente As String
    Public Property NotaDramaAsistente As String
    Public Property NotaPoemsAsistente As String
    Public Property NotaInteractiveTasksAsistente As String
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
    Public Property ExUnderstandingDVDBook As String
    Public Property ExUseLanguageRealisticSituation As String
    Public Property ExReadingBooks As String
    Public Property ExNewVocabulary As String
    Public Property ExPronunciation As String
    Public Property ExUseOfGrammar As String
    Public Property ExComprehension As String
    Public Property ExLanguageFunction As String
    Public Property ExLexi As String
    Public Property ExIntonation As String
    Public Property ExUndestanding As String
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
    Public Property ExUnderstandingDVDBookAsistente As String
    Public Property ExUseLanguageRealisticSituationAsistente As String
    Public Property ExReadingBooksAsistente As String
    Public Property ExNewVocabularyAsistente As String
    Public Property ExPronunciationAsistente As String
    Public Property ExUseOfGrammarAsistente As String
    Public Property ExComprehensionAsistente As String
    Public Property ExLanguageFunctionAsistente As String
    Public Property ExLexiAsistente As String
    Public Property ExIntonationAsistente As String
    Public Property ExUndestandingAsistente As String
    Public Property ExTopicTask As String
    Public Property ExSubjectTask As String
    Public Property ExListening1 As String
    Public Property ExListening2 As String
    Public Property ExReading1 As String
    Public Property ExReading2 As String
    Public Property ExReadingIntoWriting As String
    Public Property ExExtendedWriting As String
    Public Property ExUseOfVocabulary As String
    Public Property ExGrammarUnderstandingOfTheRule As String
    Public Property ExSpeakingPronunciation As String
    Public Property ExSpeakingFluency As String
    Public Property ExSpeakingGrammar As String
    Public Property ExSpeakingUnderstanding As String
    Public Property ExWritingTaskFulfillment As String
    Public Property ExWritingOrganisationAndStructure As String
    Public Property ExCollaborativeTask As String
    <ForeignKey("idAlumnosClases")> Public Overridable Property alumnosclases As alumnosclases
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluaciones As evaluaciones
End Class

<Table("calificacionesobjetivosporalumno")> Partial Public Class calificacionesobjetivosporalumno
    <Key> Public Property idCalificacionObjetivoPorAlumno As Integer
    Public Property idCalificacion As Integer
    Public Property idAlumno As Integer
    Public Property idObjetivo As Integer
    Public Property idNota As Integer?
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idCalificacion")> Public Overridable Property calificacionesporunidad As calificacionesporunidad
End Class

<Table("calificacionesporalumnoyconcepto")> Partial Public Class calificacionesporalumnoyconcepto
    <Key> Public Property idCalificacionPorAlumnoYConcepto As Integer
    Public Property idAlumnoClase As Integer
    Public Property idConceptoAEvaluar As Integer
    Public Property idEvaluacion As Integer
    Public Property PruebasCorrectas As Double?
    <ForeignKey("idConceptoAEvaluar")> Public Overridable Property conceptosaevaluar As conceptosaevaluar
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluacionespersonalizadas As evaluacionespersonalizadas
End Class

<Table("calificacionesporunidad")> Partial Public Class calificacionesporunidad
    <Key> Public Property idCalificacion As Integer
    Public Property idClase As Integer
    Public Property idUnidad As Integer?
    Public Property Fecha As Date?
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <ForeignKey("idUnidad")> Public Overridable Property unidades As unidades
    <InverseProperty("calificacionesporunidad")> Public Overridable Property calificacionesobjetivosporalumno As ICollection(Of calificacionesobjetivosporalumno) = New List(Of calificacionesobjetivosporalumno)
End Class

<Table("centrosacademicos")> Partial Public Class centrosacademicos
    <Key> Public Property idCentroAcademico As Integer
    Public Property Descripcion As String
    Public Property Nombre As String
    Public Property FechaBaja As Date?
    Public Property idCentroAcademicoCentral As Integer?
    Public Property TrinityCenterNumber As String
    <InverseProperty("centrosacademicos")> Public Overridable Property cajas As ICollection(Of cajas) = New List(Of cajas)
End Class

<Table("centrosacademicosautorizados")> Partial Public Class centrosacademicosautorizados
    <Key> Public Property idCentroAcademicoAutorizado As Integer
    Public Property idUsuario As Integer
    Public Property idCentroAcademico As Integer
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
End Class

<Table("centrosescolares")> Partial Public Class centrosescolares
    <Key> Public Property idCentrosEscolar As Integer
    Public Property Nombre As String
    Public Property Descripcion As String
    Public Property idCentroAcademico As Integer?
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <InverseProperty("centrosescolares")> Public Overridable Property alumnos As ICollection(Of alumnos) = New List(Of alumnos)
End Class

<Table("clases")> Partial Public Class clases
    <Key> Public Property idClase As Integer
    Public Property Descripcion As String
    Public Property Grupo As String
    Public Property Observaciones As String
    Public Property idCurso As Integer?
    Public Property idCentroAcademico As Integer
    Public Property idAula As Integer?
    Public Property idProfesor As Integer?
    Public Property idSerieFactura As Integer?
    Public Property idLibroTexto As Integer?
    Public Property idLibroLectura1 As Integer?
    Public Property idLibroLectura2 As Integer?
    Public Property idLibroLectura3 As Integer?
    Public Property idNivelTrinity As Integer?
    Public Property idTipo As Integer?
    Public Property idModalidad As Integer?
    Public Property HoraInicioLunes As TimeSpan?
    Public Property HoraInicioMartes As TimeSpan?
    Public Property HoraInicioMiercoles As TimeSpan?
    Public Property HoraInicioJueves As TimeSpan?
    Public Property HoraInicioViernes As TimeSpan?
    Public Property HoraFinLunes As TimeSpan?
    Public Property HoraFinMartes As TimeSpan?
    Public Property HoraFinMiercoles As TimeSpan?
    Public Property HoraFinJueves As TimeSpan?
    Public Property HoraFinViernes As TimeSpan?
    Public Property FechaInicioClase As Date
    Public Property FechaBaja As Date?
    Public Property FechaUltimaCopia As Date
    Public Property idClaseCursoAnterior As Integer?
    Public Property idClaseInicialCopiada As Integer?
    Public Property AnnosConMismoLibro As Integer
    Public Property TipoNota As Integer
    Public Property Revisada As Boolean
    <ForeignKey("idCurso")> Public Overridable Property cursos As cursos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <ForeignKey("idAula")> Public Overridable Property aulas As aulas
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
    <ForeignKey("idLibroTexto")> Public Overridable Property libros As libros
    <ForeignKey("idLibroLectura1")> Public Overridable Property libros1 As libros
    <ForeignKey("idLibroLectura2")> Public Overridable Property libros2 As libros
    <ForeignKey("idLibroLectura3")> Public Overridable Property libros3 As libros
    <ForeignKey("idClaseCursoAnterior")> Public Overridable Property clases1 As clases
    <ForeignKey("idClaseInicialCopiada")> Public Overridable Property clases2 As clases
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idModalidad")> Public Overridable Property enumeraciones1 As enumeraciones
    <InverseProperty("clases")> Public Overridable Property alumnosclases As ICollection(Of alumnosclases) = New List(Of alumnosclases)
    <InverseProperty("clases")> Public Overridable Property profesoresclases As ICollection(Of profesoresclases) = New List(Of profesoresclases)
    <InverseProperty("clases")> Public Overridable Property expedientesclases As ICollection(Of expedientesclases) = New List(Of expedientesclases)
    <InverseProperty("clases")> Public Overridable Property evaluaciones As ICollection(Of evaluaciones) = New List(Of evaluaciones)
    <InverseProperty("clases")> Public Overridable Property preevaluaciones As ICollection(Of preevaluaciones) = New List(Of preevaluaciones)
    <InverseProperty("clases")> Public Overridable Property evaluacionespersonalizadas As ICollection(Of evaluacionespersonalizadas) = New List(Of evaluacionespersonalizadas)
    <InverseProperty("clases")> Public Overridable Property programacion As ICollection(Of programacion) = New List(Of programacion)
    <InverseProperty("clases")> Public Overridable Property calificacionesporunidad As ICollection(Of calificacionesporunidad) = New List(Of calificacionesporunidad)
    <InverseProperty("clases")> Public Overridable Property agenda As ICollection(Of agenda) = New List(Of agenda)
End Class

<Table("clasesrefuerzo")> Partial Public Class clasesrefuerzo
    <Key> Public Property idClaseRefuerzo As Integer
    Public Property Descripcion As String
    Public Property Tipo As String
    Public Property Fecha As Date?
    Public Property HoraInicio As TimeSpan?
    Public Property HoraFin As TimeSpan?
    Public Property idTipoRefuerzo As Integer?
    Public Property idGrupo As Integer?
    Public Property idProfesor As Integer?
    Public Property idCentroAcademico As Integer?
    Public Property idAula As Integer?
    Public Property idLibro As Integer?
    Public Property idFicheroAnotaciones As Integer?
    <ForeignKey("idGrupo")> Public Overridable Property gruporefuerzo As gruporefuerzo
    <ForeignKey("idTipoRefuerzo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <ForeignKey("idAula")> Public Overridable Property aulas As aulas
    <ForeignKey("idLibro")> Public Overridable Property libros As libros
    <ForeignKey("idFicheroAnotaciones")> Public Overridable Property ficheros As ficheros
    <InverseProperty("clasesrefuerzo")> Public Overridable Property alumnosrefuerzos As ICollection(Of alumnosrefuerzos) = New List(Of alumnosrefuerzos)
End Class

<Table("clientes")> Partial Public Class clientes
    <Key> Public Property idCliente As Integer
    Public Property RazonSocial As String
    Public Property CIF As String
    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property CodigoMunicipio As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property idCentroAcademico As Integer?
    Public Property idSerieFactura As Integer?
    Public Property FechaAlta As Date
    Public Property FechaBaja As Date?
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <InverseProperty("clientes")> Public Overridable Property facturas As ICollection(Of facturas) = New List(Of facturas)
    <InverseProperty("clientes")> Public Overridable Property albaranestrabajo As ICollection(Of albaranestrabajo) = New List(Of albaranestrabajo)
End Class

<Table("codigospostales")> Partial Public Class codigospostales
    <Key> Public Property idCodigoPostal As Integer
    Public Property CodigoPostal As String
    Public Property CodigoMunicipio As String
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
End Class

<Table("conceptosaevaluar")> Partial Public Class conceptosaevaluar
    <Key> Public Property idConceptoAEvaluar As Integer
    Public Property idEvaluacion As Integer
    Public Property Concepto As String
    Public Property NumeroPruebas As Integer
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluacionespersonalizadas As evaluacionespersonalizadas
End Class

<Table("convocatoriastrinity")> Partial Public Class convocatoriastrinity
    <Key> Public Property idConvocatoria As Integer
    Public Property Anno As Integer
    Public Property Mes As Integer
    Public Property Tipo As Integer
    Public Property FechaExamenEscrito As Date?
    Public Property FechaExamenOral As Date?
    Public Property FechaBaja As Date?
    Public Property idCentroAcademico As Integer
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <InverseProperty("convocatoriastrinity")> Public Overridable Property matriculas As ICollection(Of matriculas) = New List(Of matriculas)
    <InverseProperty("convocatoriastrinity")> Public Overridable Property expedientesconvocatorias As ICollection(Of expedientesconvocatorias) = New List(Of expedientesconvocatorias)
End Class

<Table("correos")> Partial Public Class correos
    <Key> Public Property idCorreo As Integer
    Public Property Remitente As String
    Public Property Destinatario As String
    Public Property Asunto As String
    Public Property Cuerpo As String
    Public Property DireccionRespuesta As String
    Public Property FechaCreacion As Date
    Public Property idFicheroAdjunto As Integer?
    Public Property idcuenta As Integer
    Public Property Aplicacion As String
    Public Property idAplicacion As Integer?
    Public Property idAlumno As Integer?
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
End Class

<Table("cuentascorreo")> Partial Public Class cuentascorreo
    <Key> Public Property idCuenta As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property Remitente As String
    Public Property CuentaCorreo As String
    Public Property Password As String
    Public Property SSL As Boolean
End Class

<Table("cursos")> Partial Public Class cursos
    <Key> Public Property idCurso As Integer
    Public Property Descripcion As String
    Public Property CursoAcademico As String
    Public Property FechaInicio As Date?
    Public Property FechaFin As Date?
    Public Property idCentroAcademico As Integer
    Public Property idFormaCobro As Integer?
    Public Property ImporteMatricula As Decimal?
    Public Property Precio As Decimal?
    Public Property Importe As Decimal?
    Public Property Observaciones As String
    Public Property IncluyeExamenTrinity As Boolean
    <ForeignKey("idFormaCobro")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <InverseProperty("cursos")> Public Overridable Property matriculas As ICollection(Of matriculas) = New List(Of matriculas)
    <InverseProperty("cursos")> Public Overridable Property clases As ICollection(Of clases) = New List(Of clases)
End Class

<Table("detallesfacturas")> Partial Public Class detallesfacturas
    <Key> Public Property idDetalleFactura As Integer
    Public Property idFactura As Integer
    Public Property idProducto As Integer?
    Public Property idAlbaranTrabajo As Integer?
    Public Property Concepto As String
    Public Property Cantidad As Decimal
    Public Property Precio As Decimal
    Public Property Importe As Decimal
    <ForeignKey("idFactura")> Public Overridable Property facturas As facturas
    <ForeignKey("idProducto")> Public Overridable Property productos As productos
    <ForeignKey("idAlbaranTrabajo")> Public Overridable Property albaranestrabajo As albaranestrabajo
End Class

<Table("documentacioninternaviajes")> Partial Public Class documentacioninternaviajes
    <Key> Public Property idDocumentacionInternaViaje As Integer
    Public Property idGrupo As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("documentosgruposalumnos")> Partial Public Class documentosgruposalumnos
    <Key> Public Property idDocumentoGrupoAlumnos As Integer
    Public Property idGrupo As Integer
    Public Property Descripcion As String
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("documentoslistaespera")> Partial Public Class documentoslistaespera
    <Key> Public Property idDocumentoListaEspera As Integer
    Public Property idAlumnoListaEspera As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date?
    <ForeignKey("idAlumnoListaEspera")> Public Overridable Property alumnoslistaespera As alumnoslistaespera
End Class

<Table("documentosporalumno")> Partial Public Class documentosporalumno
    <Key> Public Property idDocumentoPorAlumno As Integer
    Public Property idGrupo As Integer?
    Public Property idAlumnoGrupo As Integer?
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date?
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
    <ForeignKey("idAlumnoGrupo")> Public Overridable Property alumnosdegrupos As alumnosdegrupos
End Class

<Table("documentospreparacionesexamenes")> Partial Public Class documentospreparacionesexamenes
    <Key> Public Property idDocumentoPreparacionExamen As Integer
    Public Property idPreparacionExamen As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date?
    <ForeignKey("idPreparacionExamen")> Public Overridable Property preparacionesexamenes As preparacionesexamenes
End Class

<Table("enumeraciones")> Partial Public Class enumeraciones
    <Key> Public Property idEnumeracion As Integer
    Public Property idGrupo As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property ValorAlfabetico1 As String
    Public Property ValorAlfabetico2 As String
    Public Property ValorNumerico1 As Decimal?
    <ForeignKey("idGrupo")> Public Overridable Property gruposenumeraciones As gruposenumeraciones
End Class

<Table("evaluaciones")> Partial Public Class evaluaciones
    <Key> Public Property idEvaluacion As Integer
    Public Property idClase As Integer?
    Public Property idTipo As Integer?
    Public Property idProfesor As Integer?
    Public Property idProfesorAsistente As Integer?
    Public Property Fecha As Date?
    Public Property UnidadAEvaluar As String
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <ForeignKey("idProfesorAsistente")> Public Overridable Property profesores1 As profesores
    <InverseProperty("evaluaciones")> Public Overridable Property calificaciones As ICollection(Of calificaciones) = New List(Of calificaciones)
End Class

<Table("evaluacionespersonalizadas")> Partial Public Class evaluacionespersonalizadas
    <Key> Public Property idEvaluacion As Integer
    Public Property idClase As Integer?
    Public Property idProfesor As Integer?
    Public Property Fecha As Date?
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <InverseProperty("evaluacionespersonalizadas")> Public Overridable Property conceptosaevaluar As ICollection(Of conceptosaevaluar) = New List(Of conceptosaevaluar)
    <InverseProperty("evaluacionespersonalizadas")> Public Overridable Property calificacionesporalumnoyconcepto As ICollection(Of calificacionesporalumnoyconcepto) = New List(Of calificacionesporalumnoyconcepto)
    <InverseProperty("evaluacionespersonalizadas")> Public Overridable Property observacionesevaluacionespersonalizadas As ICollection(Of observacionesevaluacionespersonalizadas) = New List(Of observacionesevaluacionespersonalizadas)
End Class

<Table("expedientes")> Partial Public Class expedientes
    <Key> Public Property idExpediente As Integer
    Public Property idAlumno As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    Public Property Confidencial As Boolean
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
End Class

<Table("expedientesclases")> Partial Public Class expedientesclases
    <Key> Public Property idExpedienteClase As Integer
    Public Property idClase As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    Public Property Confidencial As Boolean
    <ForeignKey("idClase")> Public Overridable Property clases As clases
End Class

<Table("expedientesconvocatorias")> Partial Public Class expedientesconvocatorias
    <Key> Public Property idExpedienteConvocatoria As Integer
    Public Property idConvocatoria As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    <ForeignKey("idConvocatoria")> Public Overridable Property convocatoriastrinity As convocatoriastrinity
End Class

<Table("expedientesfamilias")> Partial Public Class expedientesfamilias
    <Key> Public Property idExpedienteFamilia As Integer
    Public Property idFamilia As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    <ForeignKey("idFamilia")> Public Overridable Property familias As familias
End Class

<Table("expedientesprofesores")> Partial Public Class expedientesprofesores
    <Key> Public Property idExpedienteProfesor As Integer
    Public Property idProfesor As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    Public Property Confidencial As Boolean
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
End Class

<Table("facturas")> Partial Public Class facturas
    <Key> Public Property idFactura As Integer
    Public Property NumeroFactura As String
    Public Property idSerieFactura As Integer?
    Public Property FechaFactura As Date?
    Public Property FechaEmision As Date?
    Public Property FechaPago As Date?
    Public Property Mes As Integer?
    Public Property idAlumno As Integer?
    Public Property idCliente As Integer?
    Public Property idMatricula As Integer?
    Public Property idCentroAcademico As Integer?
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    Public Property RazonSocial As String
    Public Property DocumentoIdentidad As String
    Public Property Direccion As String
    Public Property CodigoPostal As String
    Public Property Municipio As String
    Public Property Provincia As String
    Public Property Observaciones As String
    Public Property Detalle As String
    Public Property BaseImponible As Decimal
    Public Property PorcentajeIVA As Decimal
    Public Property ImporteIVA As Decimal
    Public Property PorcentajeIRPF As Decimal
    Public Property IRPF As Decimal
    Public Property Importe As Decimal
    Public Property ImportePendiente As Decimal
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idCliente")> Public Overridable Property clientes As clientes
    <ForeignKey("idMatricula")> Public Overridable Property matriculas As matriculas
    <ForeignKey("idSerieFactura")> Public Overridable Property seriesfacturas As seriesfacturas
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <InverseProperty("facturas1")> Public Overridable Property matriculas1 As ICollection(Of matriculas) = New List(Of matriculas)
    <InverseProperty("facturas")> Public Overridable Property detallesfacturas As ICollection(Of detallesfacturas) = New List(Of detallesfacturas)
    <InverseProperty("facturas")> Public Overridable Property recibos As ICollection(Of recibos) = New List(Of recibos)
    <InverseProperty("facturas")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos) = New List(Of alumnosdegrupos)
End Class

<Table("faltasasistenciaprofesores")> Partial Public Class faltasasistenciaprofesores
    <Key> Public Property idFaltaAsistenciaProfesor As Integer
    Public Property idProfesor As Integer
    Public Property Fecha As Date
    Public Property idProfesorSustituto As Integer?
    Public Property Observaciones As String
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
End Class

<Table("faltasasistencias")> Partial Public Class faltasasistencias
    <Key> Public Property idfaltasasistencia As Integer
    Public Property idAlumnoClase As Integer
    Public Property Fecha As Date?
    Public Property HaFaltado As Boolean
    Public Property Observaciones As String
    Public Property FechaCreacion As Date
    Public Property FechaAvisoEmail1 As Date?
    Public Property FechaAvisoEmail2 As Date?
    Public Property FechaAvisoMensaje1 As Date?
    Public Property FechaAvisoMensaje2 As Date?
    Public Property Email1 As String
    Public Property Email2 As String
    Public Property Tlf1 As String
    Public Property Tlf2 As String
    <ForeignKey("idAlumnoClase")> Public Overridable Property alumnosclases As alumnosclases
End Class

<Table("familias")> Partial Public Class familias
    <Key> Public Property idFamilia As Integer
    Public Property NombreFamilia As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property FechaAlta As Date
    Public Property FechaBaja As Date?
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    <InverseProperty("familias")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos) = New List(Of alumnosdegrupos)
    <InverseProperty("familias")> Public Overridable Property expedientesfamilias As ICollection(Of expedientesfamilias) = New List(Of expedientesfamilias)
End Class

<Table("ficheros")> Partial Public Class ficheros
    <Key> Public Property idFichero As Integer
    Public Property Fichero As Byte()
    Public Property NombreFichero As String
    Public Property Descripcion As String
    Public Property Fecha As Date
    Public Property idTipo As Integer
End Class

<Table("ficherosconfiguracion")> Partial Public Class ficherosconfiguracion
    <Key> Public Property idFicheroConfiguracion As Integer
    Public Property idUsuario As Integer?
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
End Class

<Table("grupobd")> Partial Public Class grupobd
    <Key> Public Property idGrupoBD As Integer
    Public Property Descripcion As String
End Class

<Table("gruporefuerzo")> Partial Public Class gruporefuerzo
    <Key> Public Property idGrupo As Integer
    Public Property Nombre As String
    Public Property idTipo As Integer?
    Public Property FechaCreacion As Date
    Public Property FechaBaja As Date?
    <InverseProperty("gruporefuerzo")> Public Overridable Property clasesrefuerzo As ICollection(Of clasesrefuerzo) = New List(Of clasesrefuerzo)
    <InverseProperty("gruporefuerzo")> Public Overridable Property alumnosgruporefuerzo As ICollection(Of alumnosgruporefuerzo) = New List(Of alumnosgruporefuerzo)
End Class

<Table("gruposalumnos")> Partial Public Class gruposalumnos
    <Key> Public Property idGrupo As Integer
    Public Property Descripcion As String
    Public Property ImporteActividad As Decimal?
    Public Property FechaInicio As Date
    Public Property FechaFin As Date
    <InverseProperty("gruposalumnos")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos) = New List(Of alumnosdegrupos)
    <InverseProperty("gruposalumnos")> Public Overridable Property documentosgruposalumnos As ICollection(Of documentosgruposalumnos) = New List(Of documentosgruposalumnos)
    <InverseProperty("gruposalumnos")> Public Overridable Property documentosporalumno As ICollection(Of documentosporalumno) = New List(Of documentosporalumno)
    <InverseProperty("gruposalumnos")> Public Overridable Property programacionpedagogica_ce As ICollection(Of programacionpedagogica_ce) = New List(Of programacionpedagogica_ce)
    <InverseProperty("gruposalumnos")> Public Overridable Property documentacioninternaviajes As ICollection(Of documentacioninternaviajes) = New List(Of documentacioninternaviajes)
    <InverseProperty("gruposalumnos")> Public Overridable Property informaciongeneralviajes As ICollection(Of informaciongeneralviajes) = New List(Of informaciongeneralviajes)
    <InverseProperty("gruposalumnos")> Public Overridable Property lugaresdeinteresgrupos As ICollection(Of lugaresdeinteresgrupos) = New List(Of lugaresdeinteresgrupos)
    <InverseProperty("gruposalumnos")> Public Overridable Property programaciondiaria_ce As ICollection(Of programaciondiaria_ce) = New List(Of programaciondiaria_ce)
    <InverseProperty("gruposalumnos")> Public Overridable Property mensajesagrupos As ICollection(Of mensajesagrupos) = New List(Of mensajesagrupos)
    <InverseProperty("gruposalumnos")> Public Overridable Property agendagruposalumnos As ICollection(Of agendagruposalumnos) = New List(Of agendagruposalumnos)
End Class

<Table("gruposenumeraciones")> Partial Public Class gruposenumeraciones
    <Key> Public Property idGrupo As Integer
    Public Property Grupo As String
    Public Property Descripcion As String
End Class

<Table("grupostransportes")> Partial Public Class grupostransportes
    <Key> Public Property idGrupo As Integer
    Public Property Descripcion As String
    Public Property idTipo As Integer
    Public Property Lunes As Boolean
    Public Property Martes As Boolean
    Public Property Miercoles As Boolean
    Public Property Jueves As Boolean
    Public Property Viernes As Boolean
    Public Property HoraInicio As TimeSpan
    Public Property HoraFin As TimeSpan
    Public Property FechaInicio As Date?
    Public Property FechaFin As Date?
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
    <InverseProperty("grupostransportes")> Public Overridable Property transportes As ICollection(Of transportes) = New List(Of transportes)
End Class

<Table("gruposusuarios")> Partial Public Class gruposusuarios
    <Key> Public Property idGrupo As Integer
    Public Property Descripcion As String
End Class

<Table("informaciongeneralviajes")> Partial Public Class informaciongeneralviajes
    <Key> Public Property idInformacionGeneralViaje As Integer
    Public Property idGrupo As Integer
    Public Property Fecha As Date
    Public Property Descripcion As String
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("informesacademicos")> Partial Public Class informesacademicos
    <Key> Public Property idInformeAcademico As Integer
    Public Property idAlumno As Integer
    Public Property idPlantilla As Integer?
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    Public Property FechaCreacion As Date
    Public Property idUsuario As Integer
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
End Class

<Table("libros")> Partial Public Class libros
    <Key> Public Property idLibro As Integer
    Public Property Titulo As String
    Public Property Editorial As String
    Public Property FechaBaja As Date?
    Public Property idTipoLibro As Integer?
    <ForeignKey("idTipoLibro")> Public Overridable Property enumeraciones As enumeraciones
    <InverseProperty("libros")> Public Overridable Property unidades As ICollection(Of unidades) = New List(Of unidades)
End Class

<Table("lugaresdeinteresgrupos")> Partial Public Class lugaresdeinteresgrupos
    <Key> Public Property idLugarDeInteres As Integer
    Public Property idGrupo As Integer
    Public Property Descripcion As String
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("materialentregado")> Partial Public Class materialentregado
    <Key> Public Property idMaterialEntregado As Integer
    Public Property idProfesor As Integer
    Public Property Fecha As Date
    Public Property Descripcion As String
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
End Class

<Table("matriculas")> Partial Public Class matriculas
    <Key> Public Property idmatricula As Integer
    Public Property idAlumno As Integer?
    Public Property idCurso As Integer?
    Public Property Fecha As Date?
    Public Property FechaBaja As Date?
    Public Property idCausaBaja As Integer?
    Public Property idCentroAcademico As Integer?
    Public Property idCentroEstudios As Integer?
    Public Property CursoEscolar As String
    Public Property LetraCursoEscolar As String
    Public Property Observaciones As String
    Public Property ProfesionPadre As String
    Public Property ProfesionMadre As String
    Public Property CalificacionColegioTrimestre1 As String
    Public Property CalificacionColegioTrimestre2 As String
    Public Property CalificacionColegioTrimestre3 As String
    Public Property HorarioNoDisponible As String
    Public Property RequiereTransporte As Boolean
    Public Property RequiereComedor As Boolean?
    Public Property idLugar As Integer?
    Public Property RealizaExamenEscrito As Boolean
    Public Property RealizaExamenOral As Boolean
    Public Property idNivelTrinity As Integer?
    Public Property idConvocatoriaTrinity As Integer?
    Public Property ReferenciaTrinity As String
    Public Property PrecioTrinity As Decimal?
    Public Property idNotaWritingAndReading As Integer?
    Public Property idNotaListeningAndSpeaking As Integer?
    Public Property idLibroEscolar As Integer?
    Public Property idFacturaMatricula As Integer?
    Public Property idFacturaTasasTrinity As Integer?
    Public Property ImporteMatriculaEspecial As Decimal?
    Public Property PrecioCursoEspecial As Decimal?
    Public Property ImporteReciboDomiciliado As Decimal?
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
    <ForeignKey("idCurso")> Public Overridable Property cursos As cursos
    <ForeignKey("idCentroEstudios")> Public Overridable Property centrosescolares As centrosescolares
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
    <ForeignKey("idConvocatoriaTrinity")> Public Overridable Property convocatoriastrinity As convocatoriastrinity
    <ForeignKey("idFacturaMatricula")> Public Overridable Property facturas1 As facturas
    <InverseProperty("matriculas")> Public Overridable Property facturas As ICollection(Of facturas) = New List(Of facturas)
    <InverseProperty("matriculas")> Public Overridable Property alumnosclases As ICollection(Of alumnosclases) = New List(Of alumnosclases)
End Class

<Table("mensajes")> Partial Public Class mensajes
    <Key> Public Property idMensaje As Integer
    Public Property Remitente As String
    Public Property Destinatario As String
    Public Property Mensaje As String
    Public Property Cuenta As String
    Public Property FechaCreacion As Date
    Public Property idAlumno As Integer?
    Public Property Aplicacion As String
    Public Property idAplicacion As Integer?
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
End Class

<Table("mensajesagrupos")> Partial Public Class mensajesagrupos
    <Key> Public Property idMensajeAGrupo As Integer
    Public Property idGrupo As Integer
    Public Property Asunto As String
    Public Property Cuerpo As String
    Public Property FechaCreacion As Date
    Public Property idTipo As Integer
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
End Class

<Table("movimientoscaja")> Partial Public Class movimientoscaja
    <Key> Public Property idMovimiento As Integer
    Public Property idCaja As Integer
    Public Property Tipo As Integer
    Public Property Fecha As Date?
    Public Property Descripcion As String
    Public Property ImporteEntrada As Decimal?
    Public Property ImporteSalida As Decimal?
    Public Property Supervisado As Boolean
    Public Property FechaSupervision As Date?
    Public Property idUsuario As Integer
    Public Property idCentroAcademico As Integer?
    Public Property idMovimientoCierre As Integer?
    <ForeignKey("idCaja")> Public Overridable Property cajas As cajas
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
End Class

<Table("movimientosproductos")> Partial Public Class movimientosproductos
    <Key> Public Property idMovimiento As Integer
    Public Property idProducto As Integer
    Public Property idProfesor As Integer?
    Public Property idCentroAcademico As Integer
    Public Property Cantidad As Decimal
    Public Property Descripcion As String
    Public Property Fecha As Date
    <ForeignKey("idProducto")> Public Overridable Property productos As productos
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
End Class

<Table("municipios")> Partial Public Class municipios
    <Key, DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property CodigoMunicipio As String
    Public Property Nombre As String
    Public Property idProvincia As Integer?
    <ForeignKey("idProvincia")> Public Overridable Property provincias As provincias
    <InverseProperty("municipios")> Public Overridable Property codigospostales As ICollection(Of codigospostales) = New List(Of codigospostales)
End Class

<Table("nivelestrinity")> Partial Public Class nivelestrinity
    <Key> Public Property idNivel As Integer
    Public Property Descripcion As String
    Public Property PrecioVenta As Decimal?
    Public Property PrecioVentaConjunto As Decimal?
    Public Property PrecioVentaReading As Decimal?
    Public Property PrecioVentaSpeaking As Decimal?
    Public Property PrecioTrinity As Decimal?
    Public Property PrecioTrinityReading As Decimal?
    Public Property PrecioTrinitySpeaking As Decimal?
    <InverseProperty("nivelestrinity")> Public Overridable Property clases As ICollection(Of clases) = New List(Of clases)
    <InverseProperty("nivelestrinity")> Public Overridable Property unidades As ICollection(Of unidades) = New List(Of unidades)
End Class

<Table("objetivosdiarios")> Partial Public Class objetivosdiarios
    <Key> Public Property idObjetivoDiario As Integer
    Public Property idAgenda As Integer
    Public Property idObjetivoUnidad As Integer?
    Public Property Descripcion As String
    Public Property Actividades As String
    <ForeignKey("idObjetivoUnidad")> Public Overridable Property objetivosunidades As objetivosunidades
    <ForeignKey("idAgenda")> Public Overridable Property agenda As agenda
End Class

<Table("objetivosporalumnoclaserefuerzo")> Partial Public Class objetivosporalumnoclaserefuerzo
    <Key> Public Property idObjetivoPorAlumnoClaseRefuerzo As Integer
    Public Property idAlumnoRefuerzo As Integer
    Public Property Descripcion As String
    Public Property idNota As Integer?
    <ForeignKey("idAlumnoRefuerzo")> Public Overridable Property alumnosrefuerzos As alumnosrefuerzos
    <ForeignKey("idNota")> Public Overridable Property enumeraciones As enumeraciones
End Class

<Table("objetivosunidades")> Partial Public Class objetivosunidades
    <Key> Public Property idObjetivoUnidad As Integer
    Public Property idUnidad As Integer
    Public Property Descripcion As String
    Public Property Actividades As String
    Public Property Orden As Integer
    <ForeignKey("idUnidad")> Public Overridable Property unidades As unidades
End Class

<Table("observacionesevaluacionespersonalizadas")> Partial Public Class observacionesevaluacionespersonalizadas
    <Key> Public Property idObservacion As Integer
    Public Property idAlumnoClase As Integer
    Public Property idEvaluacion As Integer
    Public Property Observaciones As String
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluacionespersonalizadas As evaluacionespersonalizadas
End Class

''' <summary>Fila de la tabla (y del conjunto) permisos. El tipo no se llama "permisos" para no
''' chocar con tsWPF.Permisos en los ficheros que importan los dos espacios de nombres.</summary>
<Table("permisos")> Partial Public Class permiso
    <Key> Public Property idPermiso As Integer
    Public Property CodigoPermiso As String
    Public Property Descripcion As String
    Public Property idTipo As Integer?
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
End Class

<Table("plantillas")> Partial Public Class plantillas
    <Key> Public Property idPlantilla As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property Observaciones As String
    Public Property idGrupo As Integer?
    Public Property idFichero As Integer?
    Public Property idPermiso As Integer?
    Public Property Oculta As Boolean
    Public Property TipoListado As Boolean
    <ForeignKey("idGrupo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
End Class

<Table("precalificaciones")> Partial Public Class precalificaciones
    <Key> Public Property idPreCalificacion As Integer
    Public Property idAlumnosClases As Integer
    Public Property idPreEvaluacion As Integer
    Public Property idFichero As Integer?
    Public Property PuntuacionListening As Decimal?
    Public Property PuntuacionSpeaking As Decimal?
    Public Property PuntuacionWriting As Decimal?
    Public Property PuntuacionReading As Decimal?
    Public Property PuntuacionGrammar As Decimal?
    Public Property PuntuacionVocabulary As Decimal?
    Public Property Total As Double?
    Public Property Porcentaje As Double?
    Public Property Fecha As Date?
    Public Property Observaciones As String
    <ForeignKey("idAlumnosClases")> Public Overridable Property alumnosclases As alumnosclases
    <ForeignKey("idPreEvaluacion")> Public Overridable Property preevaluaciones As preevaluaciones
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
End Class

<Table("preevaluaciones")> Partial Public Class preevaluaciones
    <Key> Public Property idPreEvaluacion As Integer
    Public Property idClase As Integer?
    Public Property idTipo As Integer?
    Public Property idProfesor As Integer?
    Public Property idProfesorAsistente As Integer?
    Public Property Fecha As Date?
    Public Property NumeroPruebasListening As Integer
    Public Property NumeroPruebasReading As Integer
    Public Property NumeroPruebasSpeaking As Integer
    Public Property NumeroPruebasWriting As Integer
    Public Property NumeroPruebasGrammar As Integer
    Public Property NumeroPruebasVocabulary As Integer
    Public Property NumeroTotalPruebas As Integer
    <ForeignKey("idClase")> Public Overridable Property clases As clases
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <ForeignKey("idProfesorAsistente")> Public Overridable Property profesores1 As profesores
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
    <InverseProperty("preevaluaciones")> Public Overridable Property precalificaciones As ICollection(Of precalificaciones) = New List(Of precalificaciones)
End Class

<Table("preparacionesexamenes")> Partial Public Class preparacionesexamenes
    <Key> Public Property idPreparacionExamen As Integer
    Public Property idProfesor As Integer?
    Public Property idCentroAcademico As Integer?
    Public Property idCentroEstudios As Integer?
    Public Property idAula As Integer?
    Public Property Fecha As Date?
    Public Property HoraInicio As TimeSpan?
    Public Property HoraFin As TimeSpan?
    Public Property FechaExamen As Date?
    Public Property TemasAReforzar As String
    Public Property CursoEscolar As String
    Public Property LetraCursoEscolar As String
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
    <ForeignKey("idCentroEstudios")> Public Overridable Property centrosescolares As centrosescolares
    <ForeignKey("idAula")> Public Overridable Property aulas As aulas
    <InverseProperty("preparacionesexamenes")> Public Overridable Property alumnospreparacionesexamenes As ICollection(Of alumnospreparacionesexamenes) = New List(Of alumnospreparacionesexamenes)
    <InverseProperty("preparacionesexamenes")> Public Overridable Property documentospreparacionesexamenes As ICollection(Of documentospreparacionesexamenes) = New List(Of documentospreparacionesexamenes)
End Class

<Table("productos")> Partial Public Class productos
    <Key> Public Property idProducto As Integer
    Public Property Codigo As String
    Public Property Descripcion As String
    Public Property Precio As Decimal?
    Public Property idLibro As Integer?
    Public Property idFamilia As Integer
    Public Property idTipoIva As Integer?
    Public Property Stock As Decimal?
    Public Property TotalStocks As Decimal
    Public Property FechaBaja As Date?
    <ForeignKey("idFamilia")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idTipoIva")> Public Overridable Property enumeraciones1 As enumeraciones
    <ForeignKey("idLibro")> Public Overridable Property libros As libros
    <InverseProperty("productos")> Public Overridable Property movimientosproductos As ICollection(Of movimientosproductos) = New List(Of movimientosproductos)
    <InverseProperty("productos")> Public Overridable Property stocks As ICollection(Of stocks) = New List(Of stocks)
End Class

<Table("profesores")> Partial Public Class profesores
    <Key> Public Property idProfesor As Integer
    Public Property Nombre As String
    Public Property Apellidos As String
    Public Property DocumentoIdentidad As String
    Public Property CodigoMunicipio As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property Tlf1 As String
    Public Property Tlf2 As String
    Public Property Sexo As String
    Public Property FechaBaja As Date?
    Public Property idCentroAcademico As Integer?
    Public Property idFicheroFoto As Integer?
    Public Property idUsuario As Integer?
    Public Property idCuentaCorreo As Integer?
    Public Property PermisoConexionesRemotas As Boolean
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
    <ForeignKey("idFicheroFoto")> Public Overridable Property ficheros As ficheros
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idCuentaCorreo")> Public Overridable Property cuentascorreo As cuentascorreo
    <InverseProperty("profesores")> Public Overridable Property clases As ICollection(Of clases) = New List(Of clases)
    <InverseProperty("profesores")> Public Overridable Property expedientesprofesores As ICollection(Of expedientesprofesores) = New List(Of expedientesprofesores)
    <InverseProperty("profesores")> Public Overridable Property faltasasistenciaprofesores As ICollection(Of faltasasistenciaprofesores) = New List(Of faltasasistenciaprofesores)
    <InverseProperty("profesores")> Public Overridable Property materialentregado As ICollection(Of materialentregado) = New List(Of materialentregado)
    <InverseProperty("profesores")> Public Overridable Property movimientosproductos As ICollection(Of movimientosproductos) = New List(Of movimientosproductos)
End Class

<Table("profesoresclases")> Partial Public Class profesoresclases
    <Key> Public Property idProfesorClase As Integer
    Public Property idProfesor As Integer
    Public Property idClase As Integer
    Public Property FechaInicio As Date
    Public Property FechaFin As Date?
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
    <ForeignKey("idClase")> Public Overridable Property clases As clases
End Class

<Table("programacion")> Partial Public Class programacion
    <Key> Public Property idProgramacion As Integer
    Public Property idClase As Integer
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    <ForeignKey("idClase")> Public Overridable Property clases As clases
End Class

<Table("programacionpedagogica_ce")> Partial Public Class programacionpedagogica_ce
    <Key> Public Property idProgramacionPedagogica As Integer
    Public Property idGrupo As Integer
    Public Property idTipo As Integer?
    Public Property Descripcion As String
    Public Property NombreFichero As String
    Public Property Fichero As Byte()
    Public Property Fecha As Date
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("programaciondiaria_ce")> Partial Public Class programaciondiaria_ce
    <Key> Public Property idProgramacionDiaria As Integer
    Public Property idGrupo As Integer
    Public Property Fecha As Date?
    Public Property Descripcion As String
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
End Class

<Table("provincias")> Partial Public Class provincias
    <Key> Public Property idProvincia As Integer
    Public Property Nombre As String
End Class

<Table("recibos")> Partial Public Class recibos
    <Key> Public Property idrecibo As Integer
    Public Property idFactura As Integer
    Public Property idCaja As Integer
    Public Property Importe As Decimal
    Public Property FechaPago As Date
    Public Property FechaDevolucion As Date?
    Public Property FechaGeneracion As Date
    Public Property FechaCreacion As Date?
    Public Property Observaciones As String
    Public Property IBAN As String
    Public Property idMotivoDevolucion As Integer?
    Public Property idUsuarioCreador As Integer?
    Public Property idUsuarioModificador As Integer?
    Public Property idMovimientoCierre As Integer?
    Public Property idMovimientoCierreDevolucion As Integer?
    Public Property idFicheroRemesa As Integer?
    Public Property Supervisado As Boolean
    Public Property DevolucionSupervisada As Boolean
    Public Property FechaSupervision As Date?
    Public Property FechaSupervisionDevolucion As Date?
    <ForeignKey("idFactura")> Public Overridable Property facturas As facturas
    <ForeignKey("idCaja")> Public Overridable Property cajas As cajas
    <ForeignKey("idMotivoDevolucion")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idUsuarioCreador")> Public Overridable Property usuarios As usuarios
    <ForeignKey("idUsuarioModificador")> Public Overridable Property usuarios1 As usuarios
    <ForeignKey("idFicheroRemesa")> Public Overridable Property ficheros As ficheros
End Class

<Table("seriesfacturas")> Partial Public Class seriesfacturas
    <Key> Public Property idSerieFactura As Integer
    Public Property Serie As String
    Public Property Descripcion As String
    Public Property AnnoActual As Integer
    Public Property Contador As Integer
    Public Property FechaBaja As Date?
    Public Property IVA_Incluido As Boolean
End Class

<Table("stocks")> Partial Public Class stocks
    <Key> Public Property idStock As Integer
    Public Property idProducto As Integer
    Public Property idCentroAcademico As Integer
    Public Property Unidades As Decimal
    <ForeignKey("idProducto")> Public Overridable Property productos As productos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
End Class

<Table("transportes")> Partial Public Class transportes
    <Key> Public Property idTransporte As Integer
    Public Property idGrupo As Integer
    Public Property idTipo As Integer
    Public Property Lunes As Boolean
    Public Property Martes As Boolean
    Public Property Miercoles As Boolean
    Public Property Jueves As Boolean
    Public Property Viernes As Boolean
    Public Property Hora As TimeSpan
    Public Property FechaInicio As Date?
    Public Property FechaFin As Date?
    Public Property FechaBaja As Date?
    Public Property idLugar As Integer?
    <ForeignKey("idGrupo")> Public Overridable Property grupostransportes As grupostransportes
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
    <ForeignKey("idLugar")> Public Overridable Property enumeraciones1 As enumeraciones
End Class

<Table("unidades")> Partial Public Class unidades
    <Key> Public Property idUnidad As Integer
    Public Property idLibro As Integer?
    Public Property idNivelTrinity As Integer?
    Public Property Descripcion As String
    Public Property Orden As Integer
    <ForeignKey("idLibro")> Public Overridable Property libros As libros
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
    <InverseProperty("unidades")> Public Overridable Property objetivosunidades As ICollection(Of objetivosunidades) = New List(Of objetivosunidades)
End Class

<Table("usuarios")> Partial Public Class usuarios
    <Key> Public Property idUsuario As Integer
    Public Property Usuario As String
    Public Property Nombre As String
    Public Property SHA1Passwd As String
    Public Property idGrupo As Integer?
    Public Property idGrupobd As Integer
    Public Property idCuentaCorreo As Integer?
    Public Property idCajaPredeterminada As Integer?
    Public Property TipoFiltrado As Integer?
    Public Property PermisoConexionesRemotas As Boolean
    Public Property FechaBaja As Date?
    <ForeignKey("idGrupo")> Public Overridable Property gruposusuarios As gruposusuarios
    <ForeignKey("idCuentaCorreo")> Public Overridable Property cuentascorreo As cuentascorreo
    <InverseProperty("usuarios")> Public Overridable Property centrosacademicosautorizados As ICollection(Of centrosacademicosautorizados) = New List(Of centrosacademicosautorizados)
    <InverseProperty("usuarios")> Public Overridable Property profesores As ICollection(Of profesores) = New List(Of profesores)
End Class

''' <summary>Vista de alumnos con su matrícula y sus clases actual y anterior (db/garlavan.sql).</summary>
<Table("vf_alumnosextendidos")> Partial Public Class vf_alumnosextendidos
    <Key, DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property idAlumno As Integer
    Public Property NombreCompleto As String
    Public Property Codigo As String
    Public Property Codigo2 As String
    Public Property Observaciones As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property EmailAlumno As String
    Public Property FechaAlta As Date?
    Public Property FechaBaja As Date?
    Public Property FechaMatricula As Date?
    Public Property FechaFinCurso As Date?
    Public Property idCentroAcademico As Integer?
    Public Property idClaseActual As Integer?
    Public Property idClaseAnterior As Integer?
    Public Property idMatricula As Integer?
    Public Property DescripcionClase As String
    Public Property ClaseAnterior As String
    Public Property ProfesionPadre As String
    Public Property ProfesionMadre As String
    Public Property CalificacionColegioTrimestre1 As String
    Public Property CalificacionColegioTrimestre2 As String
    Public Property CalificacionColegioTrimestre3 As String
    Public Property HorarioNoDisponible As String
End Class
