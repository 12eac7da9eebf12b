-- Esquema de la base de datos de GarlaVan (MariaDB / MySQL, InnoDB, utf8mb4): una tabla por
-- entidad de bdGarlaVan (bdGarlaVan/Entidades.vb: mismas tablas y columnas), la vista
-- vf_alumnosextendidos y los datos iniciales que el programa busca por código.
-- Se carga en una base de datos vacía:  mariadb -u USUARIO -p BASEDATOS < db/garlavan.sql
-- El programa escribe PRODUCTOS/IDPRODUCTO en mayúsculas en una orden SQL directa (ucProducto):
-- en Linux el servidor necesita lower_case_table_names=1.
SET NAMES utf8mb4;

CREATE TABLE `agenda` (
  `idAgenda` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NOT NULL,
  `Fecha` DATETIME NOT NULL,
  `DiaNoLectivo` TINYINT(1) NOT NULL,
  `Observaciones` TEXT NULL,
  `Objetivos` TEXT NULL,
  PRIMARY KEY (`idAgenda`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `agendagruposalumnos` (
  `idAgendaGrupoAlumnos` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Fecha` DATETIME NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idAgendaGrupoAlumnos`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `albaranestrabajo` (
  `idAlbaran` INT NOT NULL AUTO_INCREMENT,
  `FechaCreacion` DATETIME NOT NULL,
  `FechaTrabajo` DATETIME NULL,
  `HoraInicio` TIME NULL,
  `HoraFin` TIME NULL,
  `NumeroHoras` DECIMAL(12,2) NULL,
  `Precio` DECIMAL(12,2) NULL,
  `Importe` DECIMAL(12,2) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Observaciones` TEXT NULL,
  `ImpartidaEn` VARCHAR(255) NULL,
  `idCliente` INT NULL,
  `idProfesor` INT NULL,
  PRIMARY KEY (`idAlbaran`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnos` (
  `idAlumno` INT NOT NULL AUTO_INCREMENT,
  `Nombre` VARCHAR(255) NULL,
  `Apellidos` VARCHAR(255) NULL,
  `Codigo` VARCHAR(255) NULL,
  `Codigo2` VARCHAR(255) NULL,
  `DocumentoIdentidad` VARCHAR(255) NULL,
  `Sexo` VARCHAR(255) NULL,
  `FechaNacimiento` DATETIME NULL,
  `Direccion` VARCHAR(255) NULL,
  `CodigoPostal` VARCHAR(255) NULL,
  `CodigoMunicipio` VARCHAR(255) NULL,
  `Tlf1` VARCHAR(255) NULL,
  `Tlf2` VARCHAR(255) NULL,
  `Tlf3` VARCHAR(255) NULL,
  `email1` VARCHAR(255) NULL,
  `email2` VARCHAR(255) NULL,
  `EmailAlumno` VARCHAR(255) NULL,
  `FechaAlta` DATETIME NULL,
  `FechaBaja` DATETIME NULL,
  `FechaPrimeraMatricula` DATETIME NULL,
  `idCausaBaja` INT NULL,
  `idCentroAcademico` INT NULL,
  `idCentroEstudiosActual` INT NULL,
  `CursoActual` VARCHAR(255) NULL,
  `LetraCursoActual` VARCHAR(255) NULL,
  `idFormaPago` INT NULL,
  `idTipoIRPF` INT NULL,
  `IBAN` VARCHAR(255) NULL,
  `TitularCuentaBancaria` VARCHAR(255) NULL,
  `FechaMandato` DATETIME NULL,
  `idSerieFacturaEspecifica` INT NULL,
  `RazonSocialFacturacion` VARCHAR(255) NULL,
  `DocumentoIdentidadFacturacion` VARCHAR(255) NULL,
  `DireccionFacturacion` VARCHAR(255) NULL,
  `CodigoPostalFacturacion` VARCHAR(255) NULL,
  `CodigoMunicipioFacturacion` VARCHAR(255) NULL,
  `NombreMadre` VARCHAR(255) NULL,
  `NombrePadre` VARCHAR(255) NULL,
  `idFicheroFoto` INT NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  `Observaciones` TEXT NULL,
  PRIMARY KEY (`idAlumno`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnosclases` (
  `idalumnoclase` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `idClase` INT NOT NULL,
  `idMatricula` INT NULL,
  `FechaInscripcion` DATETIME NOT NULL,
  `FechaBaja` DATETIME NULL,
  `idCausa` INT NULL,
  `ComoRefuerzo` TINYINT(1) NOT NULL,
  `Online` TINYINT(1) NOT NULL,
  `idTransporteRecogidaLunes` INT NULL,
  `idTransporteRecogidaMartes` INT NULL,
  `idTransporteRecogidaMiercoles` INT NULL,
  `idTransporteRecogidaJueves` INT NULL,
  `idTransporteRecogidaViernes` INT NULL,
  `idTransporteEntregaLunes` INT NULL,
  `idTransporteEntregaMartes` INT NULL,
  `idTransporteEntregaMiercoles` INT NULL,
  `idTransporteEntregaJueves` INT NULL,
  `idTransporteEntregaViernes` INT NULL,
  PRIMARY KEY (`idalumnoclase`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnosdegrupos` (
  `idAlumnoGrupo` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `idGrupo` INT NOT NULL,
  `idFactura` INT NULL,
  `idFamilia` INT NULL,
  `ImporteEspecial` DECIMAL(12,2) NULL,
  `FechaBaja` DATETIME NULL,
  `FechaInscripcion` DATETIME NOT NULL,
  `EsMonitor` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idAlumnoGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnosgruporefuerzo` (
  `idAlumnoGrupoRefuerzo` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `idGrupo` INT NOT NULL,
  `Fecha` DATETIME NOT NULL,
  `FechaRecogida` DATETIME NULL,
  `FechaBaja` DATETIME NULL,
  `idCausaBaja` INT NULL,
  PRIMARY KEY (`idAlumnoGrupoRefuerzo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnoslistaespera` (
  `idAlumnoListaEspera` INT NOT NULL AUTO_INCREMENT,
  `Nombre` VARCHAR(255) NULL,
  `Apellidos` VARCHAR(255) NULL,
  `email1` VARCHAR(255) NULL,
  `email2` VARCHAR(255) NULL,
  `Tlf1` VARCHAR(255) NULL,
  `Tlf2` VARCHAR(255) NULL,
  `CodigoPostal` VARCHAR(255) NULL,
  `CodigoMunicipio` VARCHAR(255) NULL,
  `FechaAlta` DATETIME NOT NULL,
  `FechaBaja` DATETIME NULL,
  `idCausaBaja` INT NULL,
  `idCentroAcademico` INT NULL,
  `idCentroEstudios` INT NULL,
  `idNivelTrinity` INT NULL,
  `Horario` VARCHAR(255) NULL,
  `Modalidad` VARCHAR(255) NULL,
  `Observaciones` TEXT NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  PRIMARY KEY (`idAlumnoListaEspera`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnospreparacionesexamenes` (
  `idAlumnoPreparacionExamen` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `idPreparacionExamen` INT NOT NULL,
  `idMatricula` INT NULL,
  `idClase` INT NULL,
  `HaFaltado` TINYINT(1) NOT NULL,
  `Tlf1` VARCHAR(255) NULL,
  `Tlf2` VARCHAR(255) NULL,
  `FechaAnulacionAvisoFaltaAsistenciaM1` DATETIME NULL,
  PRIMARY KEY (`idAlumnoPreparacionExamen`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `alumnosrefuerzos` (
  `idAlumnoRefuerzo` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `idClaseRefuerzo` INT NOT NULL,
  `idMatricula` INT NULL,
  `idClase` INT NULL,
  `FechaBaja` DATETIME NULL,
  `FechaFin` DATETIME NULL,
  `idCausaBaja` INT NULL,
  `HoraInicio` TIME NULL,
  `HoraFin` TIME NULL,
  `HaFaltado` TINYINT(1) NOT NULL,
  `FueraDeHorario` TINYINT(1) NOT NULL,
  `idTipoRefuerzo` INT NULL,
  `Fecha` DATETIME NULL,
  PRIMARY KEY (`idAlumnoRefuerzo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `asistenciassinmatricula` (
  `idAsistenciaSinMatricula` INT NOT NULL AUTO_INCREMENT,
  `Fecha` DATETIME NOT NULL,
  `idClase` INT NOT NULL,
  PRIMARY KEY (`idAsistenciaSinMatricula`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `aulas` (
  `idAula` INT NOT NULL AUTO_INCREMENT,
  `Identificador` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `idCentroAcademico` INT NOT NULL,
  `NumeroPlazas` INT NOT NULL,
  `Proyector` TINYINT(1) NOT NULL,
  `Ordenador` TINYINT(1) NOT NULL,
  `PantallaElectronica` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idAula`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `autorizacionesgrupos` (
  `idAutorizacionGrupo` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `idPermiso` INT NOT NULL,
  `PermitirConsultas` TINYINT(1) NULL,
  `PermitirEliminaciones` TINYINT(1) NULL,
  `PermitirNuevos` TINYINT(1) NULL,
  `PermitirModificaciones` TINYINT(1) NULL,
  `PermitirImpresiones` TINYINT(1) NULL,
  `PermitirExportar` TINYINT(1) NULL,
  `OtrosPermisos` TINYINT(1) NULL,
  PRIMARY KEY (`idAutorizacionGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `autorizacionesusuarios` (
  `idAutorizacionUsuario` INT NOT NULL AUTO_INCREMENT,
  `idUsuario` INT NOT NULL,
  `idPermiso` INT NOT NULL,
  `PermitirConsultas` TINYINT(1) NULL,
  `PermitirEliminaciones` TINYINT(1) NULL,
  `PermitirNuevos` TINYINT(1) NULL,
  `PermitirModificaciones` TINYINT(1) NULL,
  `PermitirImpresiones` TINYINT(1) NULL,
  `PermitirExportar` TINYINT(1) NULL,
  `OtrosPermisos` TINYINT(1) NULL,
  PRIMARY KEY (`idAutorizacionUsuario`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `avisos` (
  `idAviso` INT NOT NULL AUTO_INCREMENT,
  `idUsuario` INT NULL,
  `FechaProgramada` DATETIME NULL,
  `Asunto` VARCHAR(255) NULL,
  `Mensaje` TEXT NULL,
  `DestinatarioSMS` VARCHAR(255) NULL,
  `email1` VARCHAR(255) NULL,
  `email2` VARCHAR(255) NULL,
  PRIMARY KEY (`idAviso`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `bancos` (
  `idBanco` INT NOT NULL AUTO_INCREMENT,
  `Codigo` VARCHAR(255) NULL,
  `BIC` VARCHAR(255) NULL,
  PRIMARY KEY (`idBanco`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cajas` (
  `idCaja` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `idTipo` INT NOT NULL,
  `idCentroAcademico` INT NULL,
  `idSerieFactura` INT NULL,
  `idPermiso` INT NULL,
  `FechaBaja` DATETIME NULL,
  `IBAN` VARCHAR(255) NULL,
  `SufijoBancario` VARCHAR(255) NULL,
  PRIMARY KEY (`idCaja`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `calificaciones` (
  `idCalificacion` INT NOT NULL AUTO_INCREMENT,
  `idAlumnosClases` INT NOT NULL,
  `idEvaluacion` INT NOT NULL,
  `Fecha` DATETIME NULL,
  `FechaEvaluacionAsistente` DATETIME NULL,
  `Observaciones` TEXT NULL,
  `ObservacionesAsistente` TEXT NULL,
  `FaltasTrimestrales` INT NULL,
  `NotaAttitude` TEXT NULL,
  `NotaGrammar` TEXT NULL,
  `NotaListening` TEXT NULL,
  `NotaReading` TEXT NULL,
  `NotaSpeaking` TEXT NULL,
  `NotaWriting` TEXT NULL,
  `NotaLanguageFunctions` TEXT NULL,
  `NotaVocavulary` TEXT NULL,
  `NotaPronunciation` TEXT NULL,
  `NotaConversation` TEXT NULL,
  `NotaTopic` TEXT NULL,
  `NotaPortfolio` TEXT NULL,
  `NotaCommands` TEXT NULL,
  `NotaSongs` TEXT NULL,
  `NotaDrama` TEXT NULL,
  `NotaPoems` TEXT NULL,
  `NotaInteractiveTasks` TEXT NULL,
  `NotaAttitudeAsistente` TEXT NULL,
  `NotaGrammarAsistente` TEXT NULL,
  `NotaListeningAsistente` TEXT NULL,
  `NotaReadingAsistente` TEXT NULL,
  `NotaSpeakingAsistente` TEXT NULL,
  `NotaWritingAsistente` TEXT NULL,
  `NotaLanguageFunctionsAsistente` TEXT NULL,
  `NotaVocavularyAsistente` TEXT NULL,
  `NotaPronunciationAsistente` TEXT NULL,
  `NotaConversationAsistente` TEXT NULL,
  `NotaTopicAsistente` TEXT NULL,
  `NotaPortfolioAsistente` TEXT NULL,
  `NotaCommandsAsistente` TEXT NULL,
  `NotaSongsAsistente` TEXT NULL,
  `NotaDramaAsistente` TEXT NULL,
  `NotaPoemsAsistente` TEXT NULL,
  `NotaInteractiveTasksAsistente` TEXT NULL,
  `ExVocabularyPronunciation` TEXT NULL,
  `ExVocavularySpelling` TEXT NULL,
  `ExVocavularyMemory` TEXT NULL,
  `ExGrammarRule` TEXT NULL,
  `ExGrammarUseOfRule` TEXT NULL,
  `ExPhonicsSound` TEXT NULL,
  `ExSkillsListening` TEXT NULL,
  `ExSkillsSpeaking` TEXT NULL,
  `ExSkillsReading` TEXT NULL,
  `ExSkillsWriting` TEXT NULL,
  `ExStoryPronunciation` TEXT NULL,
  `ExStoryNewVocabulary` TEXT NULL,
  `ExStoryUseOfStructures` TEXT NULL,
  `ExSongPronunciation` TEXT NULL,
  `ExSongMemory` TEXT NULL,
  `ExChantPronunciation` TEXT NULL,
  `ExChantMemory` TEXT NULL,
  `ExUnderstandingDVDBook` TEXT NULL,
  `ExUseLanguageRealisticSituation` TEXT NULL,
  `ExReadingBooks` TEXT NULL,
  `ExNewVocabulary` TEXT NULL,
  `ExPronunciation` TEXT NULL,
  `ExUseOfGrammar` TEXT NULL,
  `ExComprehension` TEXT NULL,
  `ExLanguageFunction` TEXT NULL,
  `ExLexi` TEXT NULL,
  `ExIntonation` TEXT NULL,
  `ExUndestanding` TEXT NULL,
  `ExVocabularyPronunciationAsistente` TEXT NULL,
  `ExVocavularySpellingAsistente` TEXT NULL,
  `ExVocavularyMemoryAsistente` TEXT NULL,
  `ExGrammarRuleAsistente` TEXT NULL,
  `ExGrammarUseOfRuleAsistente` TEXT NULL,
  `ExPhonicsSoundAsistente` TEXT NULL,
  `ExSkillsListeningAsistente` TEXT NULL,
  `ExSkillsSpeakingAsistente` TEXT NULL,
  `ExSkillsReadingAsistente` TEXT NULL,
  `ExSkillsWritingAsistente` TEXT NULL,
  `ExStoryPronunciationAsistente` TEXT NULL,
  `ExStoryNewVocabularyAsistente` TEXT NULL,
  `ExStoryUseOfStructuresAsistente` TEXT NULL,
  `ExSongPronunciationAsistente` TEXT NULL,
  `ExSongMemoryAsistente` TEXT NULL,
  `ExChantPronunciationAsistente` TEXT NULL,
  `ExChantMemoryAsistente` TEXT NULL,
  `ExUnderstandingDVDBookAsistente` TEXT NULL,
  `ExUseLanguageRealisticSituationAsistente` TEXT NULL,
  `ExReadingBooksAsistente` TEXT NULL,
  `ExNewVocabularyAsistente` TEXT NULL,
  `ExPronunciationAsistente` TEXT NULL,
  `ExUseOfGrammarAsistente` TEXT NULL,
  `ExComprehensionAsistente` TEXT NULL,
  `ExLanguageFunctionAsistente` TEXT NULL,
  `ExLexiAsistente` TEXT NULL,
  `ExIntonationAsistente` TEXT NULL,
  `ExUndestandingAsistente` TEXT NULL,
  `ExTopicTask` TEXT NULL,
  `ExSubjectTask` TEXT NULL,
  `ExListening1` TEXT NULL,
  `ExListening2` TEXT NULL,
  `ExReading1` TEXT NULL,
  `ExReading2` TEXT NULL,
  `ExReadingIntoWriting` TEXT NULL,
  `ExExtendedWriting` TEXT NULL,
  `ExUseOfVocabulary` TEXT NULL,
  `ExGrammarUnderstandingOfTheRule` TEXT NULL,
  `ExSpeakingPronunciation` TEXT NULL,
  `ExSpeakingFluency` TEXT NULL,
  `ExSpeakingGrammar` TEXT NULL,
  `ExSpeakingUnderstanding` TEXT NULL,
  `ExWritingTaskFulfillment` TEXT NULL,
  `ExWritingOrganisationAndStructure` TEXT NULL,
  `ExCollaborativeTask` TEXT NULL,
  PRIMARY KEY (`idCalificacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `calificacionesobjetivosporalumno` (
  `idCalificacionObjetivoPorAlumno` INT NOT NULL AUTO_INCREMENT,
  `idCalificacion` INT NOT NULL,
  `idAlumno` INT NOT NULL,
  `idObjetivo` INT NOT NULL,
  `idNota` INT NULL,
  PRIMARY KEY (`idCalificacionObjetivoPorAlumno`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `calificacionesporalumnoyconcepto` (
  `idCalificacionPorAlumnoYConcepto` INT NOT NULL AUTO_INCREMENT,
  `idAlumnoClase` INT NOT NULL,
  `idConceptoAEvaluar` INT NOT NULL,
  `idEvaluacion` INT NOT NULL,
  `PruebasCorrectas` DOUBLE NULL,
  PRIMARY KEY (`idCalificacionPorAlumnoYConcepto`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `calificacionesporunidad` (
  `idCalificacion` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NOT NULL,
  `idUnidad` INT NULL,
  `Fecha` DATETIME NULL,
  PRIMARY KEY (`idCalificacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `centrosacademicos` (
  `idCentroAcademico` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `Nombre` VARCHAR(255) NULL,
  `FechaBaja` DATETIME NULL,
  `idCentroAcademicoCentral` INT NULL,
  `TrinityCenterNumber` VARCHAR(255) NULL,
  PRIMARY KEY (`idCentroAcademico`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `centrosacademicosautorizados` (
  `idCentroAcademicoAutorizado` INT NOT NULL AUTO_INCREMENT,
  `idUsuario` INT NOT NULL,
  `idCentroAcademico` INT NOT NULL,
  PRIMARY KEY (`idCentroAcademicoAutorizado`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `centrosescolares` (
  `idCentrosEscolar` INT NOT NULL AUTO_INCREMENT,
  `Nombre` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `idCentroAcademico` INT NULL,
  PRIMARY KEY (`idCentrosEscolar`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `clases` (
  `idClase` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `Grupo` VARCHAR(255) NULL,
  `Observaciones` TEXT NULL,
  `idCurso` INT NULL,
  `idCentroAcademico` INT NOT NULL,
  `idAula` INT NULL,
  `idProfesor` INT NULL,
  `idSerieFactura` INT NULL,
  `idLibroTexto` INT NULL,
  `idLibroLectura1` INT NULL,
  `idLibroLectura2` INT NULL,
  `idLibroLectura3` INT NULL,
  `idNivelTrinity` INT NULL,
  `idTipo` INT NULL,
  `idModalidad` INT NULL,
  `HoraInicioLunes` TIME NULL,
  `HoraInicioMartes` TIME NULL,
  `HoraInicioMiercoles` TIME NULL,
  `HoraInicioJueves` TIME NULL,
  `HoraInicioViernes` TIME NULL,
  `HoraFinLunes` TIME NULL,
  `HoraFinMartes` TIME NULL,
  `HoraFinMiercoles` TIME NULL,
  `HoraFinJueves` TIME NULL,
  `HoraFinViernes` TIME NULL,
  `FechaInicioClase` DATETIME NOT NULL,
  `FechaBaja` DATETIME NULL,
  `FechaUltimaCopia` DATETIME NOT NULL,
  `idClaseCursoAnterior` INT NULL,
  `idClaseInicialCopiada` INT NULL,
  `AnnosConMismoLibro` INT NOT NULL,
  `TipoNota` INT NOT NULL,
  `Revisada` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idClase`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `clasesrefuerzo` (
  `idClaseRefuerzo` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `Tipo` VARCHAR(255) NULL,
  `Fecha` DATETIME NULL,
  `HoraInicio` TIME NULL,
  `HoraFin` TIME NULL,
  `idTipoRefuerzo` INT NULL,
  `idGrupo` INT NULL,
  `idProfesor` INT NULL,
  `idCentroAcademico` INT NULL,
  `idAula` INT NULL,
  `idLibro` INT NULL,
  `idFicheroAnotaciones` INT NULL,
  PRIMARY KEY (`idClaseRefuerzo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `clientes` (
  `idCliente` INT NOT NULL AUTO_INCREMENT,
  `RazonSocial` VARCHAR(255) NULL,
  `CIF` VARCHAR(255) NULL,
  `Direccion` VARCHAR(255) NULL,
  `CodigoPostal` VARCHAR(255) NULL,
  `CodigoMunicipio` VARCHAR(255) NULL,
  `email1` VARCHAR(255) NULL,
  `email2` VARCHAR(255) NULL,
  `idCentroAcademico` INT NULL,
  `idSerieFactura` INT NULL,
  `FechaAlta` DATETIME NOT NULL,
  `FechaBaja` DATETIME NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  PRIMARY KEY (`idCliente`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `codigospostales` (
  `idCodigoPostal` INT NOT NULL AUTO_INCREMENT,
  `CodigoPostal` VARCHAR(255) NULL,
  `CodigoMunicipio` VARCHAR(255) NULL,
  PRIMARY KEY (`idCodigoPostal`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `conceptosaevaluar` (
  `idConceptoAEvaluar` INT NOT NULL AUTO_INCREMENT,
  `idEvaluacion` INT NOT NULL,
  `Concepto` VARCHAR(255) NULL,
  `NumeroPruebas` INT NOT NULL,
  PRIMARY KEY (`idConceptoAEvaluar`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `convocatoriastrinity` (
  `idConvocatoria` INT NOT NULL AUTO_INCREMENT,
  `Anno` INT NOT NULL,
  `Mes` INT NOT NULL,
  `Tipo` INT NOT NULL,
  `FechaExamenEscrito` DATETIME NULL,
  `FechaExamenOral` DATETIME NULL,
  `FechaBaja` DATETIME NULL,
  `idCentroAcademico` INT NOT NULL,
  PRIMARY KEY (`idConvocatoria`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `correos` (
  `idCorreo` INT NOT NULL AUTO_INCREMENT,
  `Remitente` VARCHAR(255) NULL,
  `Destinatario` TEXT NULL,
  `Asunto` VARCHAR(255) NULL,
  `Cuerpo` TEXT NULL,
  `DireccionRespuesta` VARCHAR(255) NULL,
  `FechaCreacion` DATETIME NOT NULL,
  `idFicheroAdjunto` INT NULL,
  `idcuenta` INT NOT NULL,
  `Aplicacion` VARCHAR(255) NULL,
  `idAplicacion` INT NULL,
  `idAlumno` INT NULL,
  PRIMARY KEY (`idCorreo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cuentascorreo` (
  `idCuenta` INT NOT NULL AUTO_INCREMENT,
  `Codigo` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Remitente` VARCHAR(255) NULL,
  `CuentaCorreo` VARCHAR(255) NULL,
  `Password` VARCHAR(255) NULL,
  `SSL` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idCuenta`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `cursos` (
  `idCurso` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `CursoAcademico` VARCHAR(255) NULL,
  `FechaInicio` DATETIME NULL,
  `FechaFin` DATETIME NULL,
  `idCentroAcademico` INT NOT NULL,
  `idFormaCobro` INT NULL,
  `ImporteMatricula` DECIMAL(12,2) NULL,
  `Precio` DECIMAL(12,2) NULL,
  `Importe` DECIMAL(12,2) NULL,
  `Observaciones` TEXT NULL,
  `IncluyeExamenTrinity` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idCurso`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `detallesfacturas` (
  `idDetalleFactura` INT NOT NULL AUTO_INCREMENT,
  `idFactura` INT NOT NULL,
  `idProducto` INT NULL,
  `idAlbaranTrabajo` INT NULL,
  `Concepto` VARCHAR(255) NULL,
  `Cantidad` DECIMAL(12,2) NOT NULL,
  `Precio` DECIMAL(12,2) NOT NULL,
  `Importe` DECIMAL(12,2) NOT NULL,
  PRIMARY KEY (`idDetalleFactura`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `documentacioninternaviajes` (
  `idDocumentacionInternaViaje` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  PRIMARY KEY (`idDocumentacionInternaViaje`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `documentosgruposalumnos` (
  `idDocumentoGrupoAlumnos` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idDocumentoGrupoAlumnos`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `documentoslistaespera` (
  `idDocumentoListaEspera` INT NOT NULL AUTO_INCREMENT,
  `idAlumnoListaEspera` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NULL,
  PRIMARY KEY (`idDocumentoListaEspera`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `documentosporalumno` (
  `idDocumentoPorAlumno` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NULL,
  `idAlumnoGrupo` INT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NULL,
  PRIMARY KEY (`idDocumentoPorAlumno`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `documentospreparacionesexamenes` (
  `idDocumentoPreparacionExamen` INT NOT NULL AUTO_INCREMENT,
  `idPreparacionExamen` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NULL,
  PRIMARY KEY (`idDocumentoPreparacionExamen`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `enumeraciones` (
  `idEnumeracion` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Codigo` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `ValorAlfabetico1` VARCHAR(255) NULL,
  `ValorAlfabetico2` VARCHAR(255) NULL,
  `ValorNumerico1` DECIMAL(12,2) NULL,
  PRIMARY KEY (`idEnumeracion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `evaluaciones` (
  `idEvaluacion` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NULL,
  `idTipo` INT NULL,
  `idProfesor` INT NULL,
  `idProfesorAsistente` INT NULL,
  `Fecha` DATETIME NULL,
  `UnidadAEvaluar` VARCHAR(255) NULL,
  PRIMARY KEY (`idEvaluacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `evaluacionespersonalizadas` (
  `idEvaluacion` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NULL,
  `idProfesor` INT NULL,
  `Fecha` DATETIME NULL,
  PRIMARY KEY (`idEvaluacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `expedientes` (
  `idExpediente` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  `Confidencial` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idExpediente`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `expedientesclases` (
  `idExpedienteClase` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  `Confidencial` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idExpedienteClase`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `expedientesconvocatorias` (
  `idExpedienteConvocatoria` INT NOT NULL AUTO_INCREMENT,
  `idConvocatoria` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  PRIMARY KEY (`idExpedienteConvocatoria`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `expedientesfamilias` (
  `idExpedienteFamilia` INT NOT NULL AUTO_INCREMENT,
  `idFamilia` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  PRIMARY KEY (`idExpedienteFamilia`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `expedientesprofesores` (
  `idExpedienteProfesor` INT NOT NULL AUTO_INCREMENT,
  `idProfesor` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  `Confidencial` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idExpedienteProfesor`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `facturas` (
  `idFactura` INT NOT NULL AUTO_INCREMENT,
  `NumeroFactura` VARCHAR(255) NULL,
  `idSerieFactura` INT NULL,
  `FechaFactura` DATETIME NULL,
  `FechaEmision` DATETIME NULL,
  `FechaPago` DATETIME NULL,
  `Mes` INT NULL,
  `idAlumno` INT NULL,
  `idCliente` INT NULL,
  `idMatricula` INT NULL,
  `idCentroAcademico` INT NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  `RazonSocial` VARCHAR(255) NULL,
  `DocumentoIdentidad` VARCHAR(255) NULL,
  `Direccion` VARCHAR(255) NULL,
  `CodigoPostal` VARCHAR(255) NULL,
  `Municipio` VARCHAR(255) NULL,
  `Provincia` VARCHAR(255) NULL,
  `Observaciones` TEXT NULL,
  `Detalle` TEXT NULL,
  `BaseImponible` DECIMAL(12,2) NOT NULL,
  `PorcentajeIVA` DECIMAL(12,2) NOT NULL,
  `ImporteIVA` DECIMAL(12,2) NOT NULL,
  `PorcentajeIRPF` DECIMAL(12,2) NOT NULL,
  `IRPF` DECIMAL(12,2) NOT NULL,
  `Importe` DECIMAL(12,2) NOT NULL,
  `ImportePendiente` DECIMAL(12,2) NOT NULL,
  PRIMARY KEY (`idFactura`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `faltasasistenciaprofesores` (
  `idFaltaAsistenciaProfesor` INT NOT NULL AUTO_INCREMENT,
  `idProfesor` INT NOT NULL,
  `Fecha` DATETIME NOT NULL,
  `idProfesorSustituto` INT NULL,
  `Observaciones` TEXT NULL,
  PRIMARY KEY (`idFaltaAsistenciaProfesor`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `faltasasistencias` (
  `idfaltasasistencia` INT NOT NULL AUTO_INCREMENT,
  `idAlumnoClase` INT NOT NULL,
  `Fecha` DATETIME NULL,
  `HaFaltado` TINYINT(1) NOT NULL,
  `Observaciones` TEXT NULL,
  `FechaCreacion` DATETIME NOT NULL,
  `FechaAvisoEmail1` DATETIME NULL,
  `FechaAvisoEmail2` DATETIME NULL,
  `FechaAvisoMensaje1` DATETIME NULL,
  `FechaAvisoMensaje2` DATETIME NULL,
  `Email1` VARCHAR(255) NULL,
  `Email2` VARCHAR(255) NULL,
  `Tlf1` VARCHAR(255) NULL,
  `Tlf2` VARCHAR(255) NULL,
  PRIMARY KEY (`idfaltasasistencia`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `familias` (
  `idFamilia` INT NOT NULL AUTO_INCREMENT,
  `NombreFamilia` VARCHAR(255) NULL,
  `email1` VARCHAR(255) NULL,
  `email2` VARCHAR(255) NULL,
  `FechaAlta` DATETIME NOT NULL,
  `FechaBaja` DATETIME NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  PRIMARY KEY (`idFamilia`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `ficheros` (
  `idFichero` INT NOT NULL AUTO_INCREMENT,
  `Fichero` LONGBLOB NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Fecha` DATETIME NOT NULL,
  `idTipo` INT NOT NULL,
  PRIMARY KEY (`idFichero`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `ficherosconfiguracion` (
  `idFicheroConfiguracion` INT NOT NULL AUTO_INCREMENT,
  `idUsuario` INT NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  PRIMARY KEY (`idFicheroConfiguracion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `grupobd` (
  `idGrupoBD` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idGrupoBD`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `gruporefuerzo` (
  `idGrupo` INT NOT NULL AUTO_INCREMENT,
  `Nombre` VARCHAR(255) NULL,
  `idTipo` INT NULL,
  `FechaCreacion` DATETIME NOT NULL,
  `FechaBaja` DATETIME NULL,
  PRIMARY KEY (`idGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `gruposalumnos` (
  `idGrupo` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `ImporteActividad` DECIMAL(12,2) NULL,
  `FechaInicio` DATETIME NOT NULL,
  `FechaFin` DATETIME NOT NULL,
  PRIMARY KEY (`idGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `gruposenumeraciones` (
  `idGrupo` INT NOT NULL AUTO_INCREMENT,
  `Grupo` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `grupostransportes` (
  `idGrupo` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `idTipo` INT NOT NULL,
  `Lunes` TINYINT(1) NOT NULL,
  `Martes` TINYINT(1) NOT NULL,
  `Miercoles` TINYINT(1) NOT NULL,
  `Jueves` TINYINT(1) NOT NULL,
  `Viernes` TINYINT(1) NOT NULL,
  `HoraInicio` TIME NOT NULL,
  `HoraFin` TIME NOT NULL,
  `FechaInicio` DATETIME NULL,
  `FechaFin` DATETIME NULL,
  PRIMARY KEY (`idGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `gruposusuarios` (
  `idGrupo` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `informaciongeneralviajes` (
  `idInformacionGeneralViaje` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Fecha` DATETIME NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idInformacionGeneralViaje`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `informesacademicos` (
  `idInformeAcademico` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NOT NULL,
  `idPlantilla` INT NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  `FechaCreacion` DATETIME NOT NULL,
  `idUsuario` INT NOT NULL,
  PRIMARY KEY (`idInformeAcademico`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `libros` (
  `idLibro` INT NOT NULL AUTO_INCREMENT,
  `Titulo` VARCHAR(255) NULL,
  `Editorial` VARCHAR(255) NULL,
  `FechaBaja` DATETIME NULL,
  `idTipoLibro` INT NULL,
  PRIMARY KEY (`idLibro`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `lugaresdeinteresgrupos` (
  `idLugarDeInteres` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idLugarDeInteres`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `materialentregado` (
  `idMaterialEntregado` INT NOT NULL AUTO_INCREMENT,
  `idProfesor` INT NOT NULL,
  `Fecha` DATETIME NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idMaterialEntregado`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `matriculas` (
  `idmatricula` INT NOT NULL AUTO_INCREMENT,
  `idAlumno` INT NULL,
  `idCurso` INT NULL,
  `Fecha` DATETIME NULL,
  `FechaBaja` DATETIME NULL,
  `idCausaBaja` INT NULL,
  `idCentroAcademico` INT NULL,
  `idCentroEstudios` INT NULL,
  `CursoEscolar` VARCHAR(255) NULL,
  `LetraCursoEscolar` VARCHAR(255) NULL,
  `Observaciones` TEXT NULL,
  `ProfesionPadre` VARCHAR(255) NULL,
  `ProfesionMadre` VARCHAR(255) NULL,
  `CalificacionColegioTrimestre1` VARCHAR(255) NULL,
  `CalificacionColegioTrimestre2` VARCHAR(255) NULL,
  `CalificacionColegioTrimestre3` VARCHAR(255) NULL,
  `HorarioNoDisponible` TEXT NULL,
  `RequiereTransporte` TINYINT(1) NOT NULL,
  `RequiereComedor` TINYINT(1) NULL,
  `idLugar` INT NULL,
  `RealizaExamenEscrito` TINYINT(1) NOT NULL,
  `RealizaExamenOral` TINYINT(1) NOT NULL,
  `idNivelTrinity` INT NULL,
  `idConvocatoriaTrinity` INT NULL,
  `ReferenciaTrinity` VARCHAR(255) NULL,
  `PrecioTrinity` DECIMAL(12,2) NULL,
  `idNotaWritingAndReading` INT NULL,
  `idNotaListeningAndSpeaking` INT NULL,
  `idNotaListening` INT NULL,
  `idNotaSpeaking` INT NULL,
  `idNotaWriting` INT NULL,
  `idNotaReading` INT NULL,
  `idLibroEscolar` INT NULL,
  `idFacturaMatricula` INT NULL,
  `idFacturaTasasTrinity` INT NULL,
  `ImporteMatriculaEspecial` DECIMAL(12,2) NULL,
  `PrecioCursoEspecial` DECIMAL(12,2) NULL,
  `ImporteReciboDomiciliado` DECIMAL(12,2) NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  PRIMARY KEY (`idmatricula`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `mensajes` (
  `idMensaje` INT NOT NULL AUTO_INCREMENT,
  `Remitente` VARCHAR(255) NULL,
  `Destinatario` TEXT NULL,
  `Mensaje` TEXT NULL,
  `Cuenta` VARCHAR(255) NULL,
  `FechaCreacion` DATETIME NOT NULL,
  `idAlumno` INT NULL,
  `Aplicacion` VARCHAR(255) NULL,
  `idAplicacion` INT NULL,
  PRIMARY KEY (`idMensaje`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `mensajesagrupos` (
  `idMensajeAGrupo` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Asunto` VARCHAR(255) NULL,
  `Cuerpo` TEXT NULL,
  `FechaCreacion` DATETIME NOT NULL,
  `idTipo` INT NOT NULL,
  PRIMARY KEY (`idMensajeAGrupo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimientoscaja` (
  `idMovimiento` INT NOT NULL AUTO_INCREMENT,
  `idCaja` INT NOT NULL,
  `Tipo` INT NOT NULL,
  `Fecha` DATETIME NULL,
  `Descripcion` VARCHAR(255) NULL,
  `ImporteEntrada` DECIMAL(12,2) NULL,
  `ImporteSalida` DECIMAL(12,2) NULL,
  `Supervisado` TINYINT(1) NOT NULL,
  `FechaSupervision` DATETIME NULL,
  `idUsuario` INT NOT NULL,
  `idCentroAcademico` INT NULL,
  `idMovimientoCierre` INT NULL,
  PRIMARY KEY (`idMovimiento`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `movimientosproductos` (
  `idMovimiento` INT NOT NULL AUTO_INCREMENT,
  `idProducto` INT NOT NULL,
  `idProfesor` INT NULL,
  `idCentroAcademico` INT NOT NULL,
  `Cantidad` DECIMAL(12,2) NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Fecha` DATETIME NOT NULL,
  PRIMARY KEY (`idMovimiento`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `municipios` (
  `CodigoMunicipio` VARCHAR(255) NOT NULL,
  `Nombre` VARCHAR(255) NULL,
  `idProvincia` INT NULL,
  PRIMARY KEY (`CodigoMunicipio`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `nivelestrinity` (
  `idNivel` INT NOT NULL AUTO_INCREMENT,
  `Descripcion` VARCHAR(255) NULL,
  `PrecioVenta` DECIMAL(12,2) NULL,
  `PrecioVentaConjunto` DECIMAL(12,2) NULL,
  `PrecioVentaReading` DECIMAL(12,2) NULL,
  `PrecioVentaSpeaking` DECIMAL(12,2) NULL,
  `PrecioTrinity` DECIMAL(12,2) NULL,
  `PrecioTrinityReading` DECIMAL(12,2) NULL,
  `PrecioTrinitySpeaking` DECIMAL(12,2) NULL,
  PRIMARY KEY (`idNivel`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `objetivosdiarios` (
  `idObjetivoDiario` INT NOT NULL AUTO_INCREMENT,
  `idAgenda` INT NOT NULL,
  `idObjetivoUnidad` INT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Actividades` TEXT NULL,
  PRIMARY KEY (`idObjetivoDiario`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `objetivosporalumnoclaserefuerzo` (
  `idObjetivoPorAlumnoClaseRefuerzo` INT NOT NULL AUTO_INCREMENT,
  `idAlumnoRefuerzo` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `idNota` INT NULL,
  PRIMARY KEY (`idObjetivoPorAlumnoClaseRefuerzo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `objetivosunidades` (
  `idObjetivoUnidad` INT NOT NULL AUTO_INCREMENT,
  `idUnidad` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Actividades` TEXT NULL,
  `Orden` INT NOT NULL,
  PRIMARY KEY (`idObjetivoUnidad`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `observacionesevaluacionespersonalizadas` (
  `idObservacion` INT NOT NULL AUTO_INCREMENT,
  `idAlumnoClase` INT NOT NULL,
  `idEvaluacion` INT NOT NULL,
  `Observaciones` TEXT NULL,
  PRIMARY KEY (`idObservacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `permisos` (
  `idPermiso` INT NOT NULL AUTO_INCREMENT,
  `CodigoPermiso` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `idTipo` INT NULL,
  PRIMARY KEY (`idPermiso`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `plantillas` (
  `idPlantilla` INT NOT NULL AUTO_INCREMENT,
  `Codigo` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Observaciones` TEXT NULL,
  `idGrupo` INT NULL,
  `idFichero` INT NULL,
  `idPermiso` INT NULL,
  `Oculta` TINYINT(1) NOT NULL,
  `TipoListado` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idPlantilla`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `precalificaciones` (
  `idPreCalificacion` INT NOT NULL AUTO_INCREMENT,
  `idAlumnosClases` INT NOT NULL,
  `idPreEvaluacion` INT NOT NULL,
  `idFichero` INT NULL,
  `PuntuacionListening` DECIMAL(12,2) NULL,
  `PuntuacionSpeaking` DECIMAL(12,2) NULL,
  `PuntuacionWriting` DECIMAL(12,2) NULL,
  `PuntuacionReading` DECIMAL(12,2) NULL,
  `PuntuacionGrammar` DECIMAL(12,2) NULL,
  `PuntuacionVocabulary` DECIMAL(12,2) NULL,
  `Total` DOUBLE NULL,
  `Porcentaje` DOUBLE NULL,
  `Fecha` DATETIME NULL,
  `Observaciones` TEXT NULL,
  PRIMARY KEY (`idPreCalificacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `preevaluaciones` (
  `idPreEvaluacion` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NULL,
  `idTipo` INT NULL,
  `idProfesor` INT NULL,
  `idProfesorAsistente` INT NULL,
  `Fecha` DATETIME NULL,
  `NumeroPruebasListening` INT NOT NULL,
  `NumeroPruebasReading` INT NOT NULL,
  `NumeroPruebasSpeaking` INT NOT NULL,
  `NumeroPruebasWriting` INT NOT NULL,
  `NumeroPruebasGrammar` INT NOT NULL,
  `NumeroPruebasVocabulary` INT NOT NULL,
  `NumeroTotalPruebas` INT NOT NULL,
  PRIMARY KEY (`idPreEvaluacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `preparacionesexamenes` (
  `idPreparacionExamen` INT NOT NULL AUTO_INCREMENT,
  `idProfesor` INT NULL,
  `idCentroAcademico` INT NULL,
  `idCentroEstudios` INT NULL,
  `idAula` INT NULL,
  `Fecha` DATETIME NULL,
  `HoraInicio` TIME NULL,
  `HoraFin` TIME NULL,
  `FechaExamen` DATETIME NULL,
  `TemasAReforzar` TEXT NULL,
  `CursoEscolar` VARCHAR(255) NULL,
  `LetraCursoEscolar` VARCHAR(255) NULL,
  PRIMARY KEY (`idPreparacionExamen`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `productos` (
  `idProducto` INT NOT NULL AUTO_INCREMENT,
  `Codigo` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Precio` DECIMAL(12,2) NULL,
  `idLibro` INT NULL,
  `idFamilia` INT NOT NULL,
  `idTipoIva` INT NULL,
  `Stock` DECIMAL(12,2) NULL,
  `TotalStocks` DECIMAL(12,2) NOT NULL,
  `FechaBaja` DATETIME NULL,
  PRIMARY KEY (`idProducto`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `profesores` (
  `idProfesor` INT NOT NULL AUTO_INCREMENT,
  `Nombre` VARCHAR(255) NULL,
  `Apellidos` VARCHAR(255) NULL,
  `DocumentoIdentidad` VARCHAR(255) NULL,
  `CodigoPostal` VARCHAR(255) NULL,
  `CodigoMunicipio` VARCHAR(255) NULL,
  `email1` VARCHAR(255) NULL,
  `email2` VARCHAR(255) NULL,
  `Tlf1` VARCHAR(255) NULL,
  `Tlf2` VARCHAR(255) NULL,
  `Sexo` VARCHAR(255) NULL,
  `FechaBaja` DATETIME NULL,
  `idCentroAcademico` INT NULL,
  `idFicheroFoto` INT NULL,
  `idUsuario` INT NULL,
  `idCuentaCorreo` INT NULL,
  `PermisoConexionesRemotas` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idProfesor`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `profesoresclases` (
  `idProfesorClase` INT NOT NULL AUTO_INCREMENT,
  `idProfesor` INT NOT NULL,
  `idClase` INT NOT NULL,
  `FechaInicio` DATETIME NOT NULL,
  `FechaFin` DATETIME NULL,
  PRIMARY KEY (`idProfesorClase`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `programacion` (
  `idProgramacion` INT NOT NULL AUTO_INCREMENT,
  `idClase` INT NOT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  PRIMARY KEY (`idProgramacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `programacionpedagogica_ce` (
  `idProgramacionPedagogica` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `idTipo` INT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `NombreFichero` VARCHAR(255) NULL,
  `Fichero` LONGBLOB NULL,
  `Fecha` DATETIME NOT NULL,
  PRIMARY KEY (`idProgramacionPedagogica`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `programaciondiaria_ce` (
  `idProgramacionDiaria` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `Fecha` DATETIME NULL,
  `Descripcion` VARCHAR(255) NULL,
  PRIMARY KEY (`idProgramacionDiaria`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `provincias` (
  `idProvincia` INT NOT NULL AUTO_INCREMENT,
  `Nombre` VARCHAR(255) NULL,
  PRIMARY KEY (`idProvincia`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `recibos` (
  `idrecibo` INT NOT NULL AUTO_INCREMENT,
  `idFactura` INT NOT NULL,
  `idCaja` INT NOT NULL,
  `Importe` DECIMAL(12,2) NOT NULL,
  `FechaPago` DATETIME NOT NULL,
  `FechaDevolucion` DATETIME NULL,
  `FechaGeneracion` DATETIME NOT NULL,
  `FechaCreacion` DATETIME NULL,
  `Observaciones` TEXT NULL,
  `IBAN` VARCHAR(255) NULL,
  `idMotivoDevolucion` INT NULL,
  `idUsuarioCreador` INT NULL,
  `idUsuarioModificador` INT NULL,
  `idMovimientoCierre` INT NULL,
  `idMovimientoCierreDevolucion` INT NULL,
  `idFicheroRemesa` INT NULL,
  `Supervisado` TINYINT(1) NOT NULL,
  `DevolucionSupervisada` TINYINT(1) NOT NULL,
  `FechaSupervision` DATETIME NULL,
  `FechaSupervisionDevolucion` DATETIME NULL,
  PRIMARY KEY (`idrecibo`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `seriesfacturas` (
  `idSerieFactura` INT NOT NULL AUTO_INCREMENT,
  `Serie` VARCHAR(255) NULL,
  `Descripcion` VARCHAR(255) NULL,
  `AnnoActual` INT NOT NULL,
  `Contador` INT NOT NULL,
  `FechaBaja` DATETIME NULL,
  `IVA_Incluido` TINYINT(1) NOT NULL,
  PRIMARY KEY (`idSerieFactura`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `stocks` (
  `idStock` INT NOT NULL AUTO_INCREMENT,
  `idProducto` INT NOT NULL,
  `idCentroAcademico` INT NOT NULL,
  `Unidades` DECIMAL(12,2) NOT NULL,
  PRIMARY KEY (`idStock`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `transportes` (
  `idTransporte` INT NOT NULL AUTO_INCREMENT,
  `idGrupo` INT NOT NULL,
  `idTipo` INT NOT NULL,
  `Lunes` TINYINT(1) NOT NULL,
  `Martes` TINYINT(1) NOT NULL,
  `Miercoles` TINYINT(1) NOT NULL,
  `Jueves` TINYINT(1) NOT NULL,
  `Viernes` TINYINT(1) NOT NULL,
  `Hora` TIME NOT NULL,
  `FechaInicio` DATETIME NULL,
  `FechaFin` DATETIME NULL,
  `FechaBaja` DATETIME NULL,
  `idLugar` INT NULL,
  PRIMARY KEY (`idTransporte`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `unidades` (
  `idUnidad` INT NOT NULL AUTO_INCREMENT,
  `idLibro` INT NULL,
  `idNivelTrinity` INT NULL,
  `Descripcion` VARCHAR(255) NULL,
  `Orden` INT NOT NULL,
  PRIMARY KEY (`idUnidad`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

CREATE TABLE `usuarios` (
  `idUsuario` INT NOT NULL AUTO_INCREMENT,
  `Usuario` VARCHAR(255) NULL,
  `Nombre` VARCHAR(255) NULL,
  `SHA1Passwd` VARCHAR(255) NULL,
  `idGrupo` INT NULL,
  `idGrupobd` INT NOT NULL,
  `idCuentaCorreo` INT NULL,
  `idCajaPredeterminada` INT NULL,
  `TipoFiltrado` INT NULL,
  `PermisoConexionesRemotas` TINYINT(1) NOT NULL,
  `FechaBaja` DATETIME NULL,
  PRIMARY KEY (`idUsuario`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;

-- Alumnos con su matrícula más reciente, su clase actual (inscripción sin baja más reciente) y la
-- anterior (la inscripción más reciente en otra clase). La rejilla de alumnos la edita y guarda los
-- cambios en alumnos y matriculas.
CREATE VIEW `vf_alumnosextendidos` AS
SELECT a.idAlumno,
       TRIM(BOTH ', ' FROM CONCAT_WS(', ', a.Apellidos, a.Nombre)) AS NombreCompleto,
       a.Codigo, a.Codigo2, a.Observaciones, a.email1, a.email2, a.EmailAlumno,
       a.FechaAlta, a.FechaBaja, a.idCentroAcademico,
       m.Fecha AS FechaMatricula, cu.FechaFin AS FechaFinCurso, m.idmatricula AS idMatricula,
       ca.idClase AS idClaseActual, c.Descripcion AS DescripcionClase,
       cp.idClase AS idClaseAnterior, c2.Descripcion AS ClaseAnterior,
       m.ProfesionPadre, m.ProfesionMadre, m.CalificacionColegioTrimestre1,
       m.CalificacionColegioTrimestre2, m.CalificacionColegioTrimestre3, m.HorarioNoDisponible
FROM alumnos a
LEFT JOIN matriculas m ON m.idmatricula =
     (SELECT x.idmatricula FROM matriculas x WHERE x.idAlumno = a.idAlumno
      ORDER BY x.Fecha DESC, x.idmatricula DESC LIMIT 1)
LEFT JOIN cursos cu ON cu.idCurso = m.idCurso
LEFT JOIN alumnosclases ca ON ca.idalumnoclase =
     (SELECT x.idalumnoclase FROM alumnosclases x
      WHERE x.idAlumno = a.idAlumno AND x.FechaBaja IS NULL AND x.ComoRefuerzo = 0
      ORDER BY x.FechaInscripcion DESC, x.idalumnoclase DESC LIMIT 1)
LEFT JOIN clases c ON c.idClase = ca.idClase
LEFT JOIN alumnosclases cp ON cp.idalumnoclase =
     (SELECT x.idalumnoclase FROM alumnosclases x
      WHERE x.idAlumno = a.idAlumno AND x.ComoRefuerzo = 0
        AND (ca.idClase IS NULL OR x.idClase <> ca.idClase)
      ORDER BY x.FechaInscripcion DESC, x.idalumnoclase DESC LIMIT 1)
LEFT JOIN clases c2 ON c2.idClase = cp.idClase;

-- Grupos de enumeraciones, las enumeraciones que el programa busca por código y las notas que
-- ofrecen sus combos (CALIFICACIONES; RESTRI, resultados Trinity): no hay pantalla de enumeraciones.
INSERT INTO `gruposenumeraciones` (`idGrupo`, `Grupo`, `Descripcion`) VALUES
(1, 'CABACR', 'CABACR'),
(2, 'CALIFICACIONES', 'CALIFICACIONES'),
(3, 'CAUBAJ', 'CAUBAJ'),
(4, 'CAUBAJALE', 'CAUBAJALE'),
(5, 'CD', 'CD'),
(6, 'DATEMP', 'DATEMP'),
(7, 'EVALUACIONES', 'EVALUACIONES'),
(8, 'FAMPRO', 'FAMPRO'),
(9, 'FORCOB', 'FORCOB'),
(10, 'FP', 'FP'),
(11, 'GRUPLA', 'GRUPLA'),
(12, 'PARADAS', 'PARADAS'),
(13, 'RESTRI', 'RESTRI'),
(14, 'SEXO', 'SEXO'),
(15, 'TIPCAJ', 'TIPCAJ'),
(16, 'TIPFIC', 'TIPFIC'),
(17, 'TIPIRPF', 'TIPIRPF'),
(18, 'TIPIVA', 'TIPIVA'),
(19, 'TIPLIB', 'TIPLIB'),
(20, 'TIPMENGR', 'TIPMENGR'),
(21, 'TIPPER', 'TIPPER'),
(22, 'TIPPROGCE', 'TIPPROGCE'),
(23, 'TIPREF', 'TIPREF'),
(24, 'TIPTRANS', 'TIPTRANS'),
(25, 'VAR', 'VAR');
INSERT INTO `enumeraciones` (`idEnumeracion`, `idGrupo`, `Codigo`, `Descripcion`, `ValorAlfabetico1`, `ValorAlfabetico2`, `ValorNumerico1`) VALUES
(1, 1, 'CABACR.DESCONOCIDO', 'DESCONOCIDO', NULL, NULL, NULL),
(10, 2, 'CALIFICACIONES.EXCELLENT', 'EXCELLENT', NULL, NULL, NULL),
(11, 2, 'CALIFICACIONES.VERYGOOD', 'VERY GOOD', NULL, NULL, NULL),
(12, 2, 'CALIFICACIONES.GOOD', 'GOOD', NULL, NULL, NULL),
(13, 2, 'CALIFICACIONES.FAIR', 'FAIR', NULL, NULL, NULL),
(14, 2, 'CALIFICACIONES.POOR', 'POOR', NULL, NULL, NULL),
(20, 3, 'CAUBAJ.VOLUNTARIA', 'BAJA VOLUNTARIA', NULL, NULL, NULL),
(21, 3, 'CAUBAJ.FINCURSO', 'FIN DE CURSO', NULL, NULL, NULL),
(22, 3, 'CAUBAJ.CAMBIOCLASE', 'CAMBIO DE CLASE', NULL, NULL, 1),
(25, 4, 'CAUBAJALE.MATRICULADO', 'MATRICULADO', NULL, NULL, NULL),
(26, 4, 'CAUBAJALE.DESISTE', 'DESISTE', NULL, NULL, NULL),
(30, 5, 'CD.MD06', 'DEVOLUCIÓN SOLICITADA POR EL CLIENTE', NULL, NULL, NULL),
(31, 5, 'CD.AC04', 'CUENTA CANCELADA', NULL, NULL, NULL),
(32, 5, 'CD.AM04', 'FONDOS INSUFICIENTES', NULL, NULL, NULL),
(40, 6, 'DATEMP.NOMBRE', 'NOMBRE DE LA EMPRESA', '', NULL, NULL),
(41, 6, 'DATEMP.CIF', 'CIF DE LA EMPRESA', '', NULL, NULL),
(42, 6, 'DATEMP.DIR', 'DIRECCIÓN', '', NULL, NULL),
(43, 6, 'DATEMP.CPO', 'CÓDIGO POSTAL', '', NULL, NULL),
(44, 6, 'DATEMP.MUN', 'MUNICIPIO', '', NULL, NULL),
(45, 6, 'DATEMP.PRO', 'PROVINCIA', '', NULL, NULL),
(50, 7, 'EVALUACIONES.1', 'PRIMERA EVALUACIÓN', NULL, NULL, 1),
(51, 7, 'EVALUACIONES.2', 'SEGUNDA EVALUACIÓN', NULL, NULL, 2),
(52, 7, 'EVALUACIONES.3', 'TERCERA EVALUACIÓN', NULL, NULL, 3),
(53, 7, 'EVALUACIONES.TNO', 'TRINITY NO OFICIAL', NULL, NULL, NULL),
(54, 7, 'EVALUACIONES.EX', 'EXTRAORDINARIA', 'EVALUACIONES.EX', NULL, NULL),
(60, 8, 'FAMPRO.LIBROS', 'LIBROS', NULL, NULL, NULL),
(61, 8, 'FAMPRO.SOLOSTOCKS', 'SOLO STOCKS', NULL, NULL, NULL),
(62, 8, 'FAMPRO.SERVICIOS', 'SERVICIOS', NULL, NULL, NULL),
(70, 9, 'FORCOB.MENSUAL', 'MENSUAL', NULL, NULL, NULL),
(71, 9, 'FORCOB.MENSUALSCA', 'MENSUAL SCA', NULL, NULL, NULL),
(72, 9, 'FORCOB.UNICO', 'ÚNICO', NULL, NULL, NULL),
(80, 10, 'FP.DOMICILIACION', 'DOMICILIACIÓN BANCARIA', NULL, NULL, NULL),
(81, 10, 'FP.CONTADO', 'CONTADO', NULL, NULL, NULL),
(100, 11, 'GRUPLA.INFORMESACADEMICOS', 'DOCUMENTOS INFORMESACADEMICOS', NULL, NULL, NULL),
(101, 11, 'GRUPLA.ALUMNOS', 'DOCUMENTOS ALUMNOS', NULL, NULL, NULL),
(102, 11, 'GRUPLA.MATRICULAS', 'DOCUMENTOS MATRICULAS', NULL, NULL, NULL),
(103, 11, 'GRUPLA.FAMILIAS', 'DOCUMENTOS FAMILIAS', NULL, NULL, NULL),
(104, 11, 'GRUPLA.CLASES', 'DOCUMENTOS CLASES', NULL, NULL, NULL),
(105, 11, 'GRUPLA.CALIFICACIONES', 'DOCUMENTOS CALIFICACIONES', NULL, NULL, NULL),
(106, 11, 'GRUPLA.RECIBOS', 'DOCUMENTOS RECIBOS', NULL, NULL, NULL),
(107, 11, 'GRUPLA.FACTURAS', 'DOCUMENTOS FACTURAS', NULL, NULL, NULL),
(108, 11, 'GRUPLA.ALBARANES', 'DOCUMENTOS ALBARANES', NULL, NULL, NULL),
(109, 11, 'GRUPLA.AV-ALUMNOS', 'INFORMES ALUMNOS', NULL, NULL, NULL),
(110, 11, 'GRUPLA.AV-FACTURAS', 'INFORMES FACTURAS', NULL, NULL, NULL),
(111, 11, 'GRUPLA.AV-RECIBOS', 'INFORMES RECIBOS', NULL, NULL, NULL),
(112, 11, 'GRUPLA.AV-PROFESORES', 'INFORMES PROFESORES', NULL, NULL, NULL),
(113, 11, 'GRUPLA.AV-CLASES', 'INFORMES CLASES', NULL, NULL, NULL),
(114, 11, 'GRUPLA.AV-PREPARACIONEXAMEN', 'INFORMES PREPARACIONEXAMEN', NULL, NULL, NULL),
(115, 11, 'GRUPLA.AV-GRUPOALUMNOS', 'INFORMES GRUPOALUMNOS', NULL, NULL, NULL),
(116, 11, 'GRUPLA.AV-ALUMNOSDEGRUPOS', 'INFORMES ALUMNOSDEGRUPOS', NULL, NULL, NULL),
(117, 11, 'GRUPLA.AV-LIBROS', 'INFORMES LIBROS', NULL, NULL, NULL),
(118, 11, 'GRUPLA.AV-UNIDADES', 'INFORMES UNIDADES', NULL, NULL, NULL),
(119, 11, 'GRUPLA.AV-CALIFICACIONES', 'INFORMES CALIFICACIONES', NULL, NULL, NULL),
(120, 11, 'GRUPLA.AV-CALIFICACIONESPER', 'INFORMES CALIFICACIONESPER', NULL, NULL, NULL),
(121, 11, 'GRUPLA.AV-ALBARANES', 'INFORMES ALBARANES', NULL, NULL, NULL),
(125, 13, 'RESTRI.DISTINCTION', 'DISTINCTION', NULL, NULL, NULL),
(126, 13, 'RESTRI.MERIT', 'MERIT', NULL, NULL, NULL),
(127, 13, 'RESTRI.PASS', 'PASS', NULL, NULL, NULL),
(128, 13, 'RESTRI.FAIL', 'FAIL', NULL, NULL, NULL),
(130, 14, 'SEXO.HOMBRE', 'HOMBRE', NULL, NULL, NULL),
(131, 14, 'SEXO.MUJER', 'MUJER', NULL, NULL, NULL),
(140, 15, 'TIPCAJ.METALICO', 'METÁLICO', NULL, NULL, 1),
(141, 15, 'TIPCAJ.BANCARIA', 'BANCARIA', NULL, NULL, 2),
(142, 15, 'TIPCAJ.TPV', 'TPV', NULL, NULL, 3),
(143, 15, 'TIPCAJ.DIRECTIVOS', 'DIRECTIVOS', NULL, NULL, 4),
(150, 16, 'TIPFIC.ADJUNTO', 'ADJUNTO', NULL, NULL, NULL),
(151, 16, 'TIPFIC.ANOREF', 'ANOREF', NULL, NULL, NULL),
(152, 16, 'TIPFIC.FOTO', 'FOTO', NULL, NULL, NULL),
(153, 16, 'TIPFIC.PLANTILLA', 'PLANTILLA', NULL, NULL, NULL),
(154, 16, 'TIPFIC.PRECAL', 'PRECAL', NULL, NULL, NULL),
(155, 16, 'TIPFIC.SEPA1915', 'SEPA1915', NULL, NULL, NULL),
(160, 17, 'TIPIRPF.0', 'SIN IRPF', NULL, NULL, 0),
(161, 17, 'TIPIRPF.15', 'IRPF 15%', NULL, NULL, 15),
(170, 18, 'TIPIVA.EXENTO', 'EXENTO', NULL, NULL, 0),
(171, 18, 'TIPIVA.SUPERREDUCIDO', 'SUPERREDUCIDO 4%', NULL, NULL, 4),
(172, 18, 'TIPIVA.REDUCIDO', 'REDUCIDO 10%', NULL, NULL, 10),
(173, 18, 'TIPIVA.GENERAL', 'GENERAL 21%', NULL, NULL, 21),
(180, 19, 'TIPLIB.TEXTO', 'TEXTO', NULL, NULL, NULL),
(181, 19, 'TIPLIB.LECTURA', 'LECTURA', NULL, NULL, NULL),
(182, 19, 'TIPLIB.ESCOLAR', 'ESCOLAR', NULL, NULL, NULL),
(190, 20, 'TIPMENGR.EMAILALUMNOS', 'CORREO A LOS ALUMNOS', NULL, NULL, NULL),
(191, 20, 'TIPMENGR.EMAILMONITORES', 'CORREO A LOS MONITORES', NULL, NULL, NULL),
(192, 20, 'TIPMENGR.SMSALUMNOS', 'SMS A LOS ALUMNOS', NULL, NULL, NULL),
(200, 21, 'TIPPER.APLICACION', 'APLICACIÓN', NULL, NULL, NULL),
(201, 21, 'TIPPER.PLANTILLAS', 'PLANTILLAS', NULL, NULL, NULL),
(202, 21, 'TIPPER.CAJAS', 'CAJAS', NULL, NULL, NULL),
(210, 22, 'TIPPROGCE.GENERAL', 'GENERAL', NULL, NULL, NULL),
(220, 23, 'TIPREF.REFUERZO', 'REFUERZO', 'REFUERZO', 'SUPPORT CLASS', NULL),
(230, 24, 'TIPTRANS.R', 'RECOGIDA', NULL, NULL, NULL),
(231, 24, 'TIPTRANS.E', 'ENTREGA', NULL, NULL, NULL),
(240, 25, 'VAR.CTAAFILNET', 'CUENTA DE SMS (AFILNET)', '', '', NULL);

-- Permisos: los códigos que consulta Comun.ObtienePermisos (y los grupos de plantillas).
INSERT INTO `permisos` (`idPermiso`, `CodigoPermiso`, `Descripcion`, `idTipo`) VALUES
(1, 'AP.ADMINISTRATIVOS', 'AP.ADMINISTRATIVOS', 200),
(2, 'AP.ALBARANESTRABAJO', 'AP.ALBARANESTRABAJO', 200),
(3, 'AP.ALUMNOS', 'AP.ALUMNOS', 200),
(4, 'AP.AULAS', 'AP.AULAS', 200),
(5, 'AP.CAJAS', 'AP.CAJAS', 200),
(6, 'AP.CALIFICACIONUNIDAD', 'AP.CALIFICACIONUNIDAD', 200),
(7, 'AP.CAMBIOCLASES', 'AP.CAMBIOCLASES', 200),
(8, 'AP.CENTROSESCOLARES', 'AP.CENTROSESCOLARES', 200),
(9, 'AP.CLASES', 'AP.CLASES', 200),
(10, 'AP.CLASESREFUERZO', 'AP.CLASESREFUERZO', 200),
(11, 'AP.CLIENTES', 'AP.CLIENTES', 200),
(12, 'AP.CONCILIACIONBANCARIA', 'AP.CONCILIACIONBANCARIA', 200),
(13, 'AP.CONVOCATORIASTRINITY', 'AP.CONVOCATORIASTRINITY', 200),
(14, 'AP.CUENTASCORREO', 'AP.CUENTASCORREO', 200),
(15, 'AP.CURSOS', 'AP.CURSOS', 200),
(16, 'AP.DATOSECONOMICOS', 'AP.DATOSECONOMICOS', 200),
(17, 'AP.EVALUACIONES', 'AP.EVALUACIONES', 200),
(18, 'AP.FACTURAS', 'AP.FACTURAS', 200),
(19, 'AP.FALTASASISTENCIA', 'AP.FALTASASISTENCIA', 200),
(20, 'AP.FAMILIAS', 'AP.FAMILIAS', 200),
(21, 'AP.GENERARFACTURAS', 'AP.GENERARFACTURAS', 200),
(22, 'AP.GRUPOSALUMNOS', 'AP.GRUPOSALUMNOS', 200),
(23, 'AP.LIBROS', 'AP.LIBROS', 200),
(24, 'AP.LISTAESPERA', 'AP.LISTAESPERA', 200),
(25, 'AP.MODMOVIMIENTOSCAJA', 'AP.MODMOVIMIENTOSCAJA', 200),
(26, 'AP.MOVIMIENTOSCAJA', 'AP.MOVIMIENTOSCAJA', 200),
(27, 'AP.NIVELES', 'AP.NIVELES', 200),
(28, 'AP.PEDAGOGIA', 'AP.PEDAGOGIA', 200),
(29, 'AP.PERMISOS', 'AP.PERMISOS', 200),
(30, 'AP.PLANTILLAS', 'AP.PLANTILLAS', 200),
(31, 'AP.PRODUCTOS', 'AP.PRODUCTOS', 200),
(32, 'AP.PROFESORES', 'AP.PROFESORES', 200),
(33, 'AP.RECIBOS', 'AP.RECIBOS', 200),
(34, 'AP.seriesfacturas', 'AP.seriesfacturas', 200),
(35, 'AP.USUARIOS', 'AP.USUARIOS', 200),
(36, 'CONFIDENCIALIDAD', 'CONFIDENCIALIDAD', 200),
(37, 'DATECOGLOB', 'DATECOGLOB', 200),
(38, 'DEVOLUCIONES', 'DEVOLUCIONES', 200),
(39, 'ENVIOS.CORREOS', 'ENVIOS.CORREOS', 200),
(40, 'ENVIOS.MENSAJES', 'ENVIOS.MENSAJES', 200),
(41, 'PL.ADMINISTRADORES', 'PL.ADMINISTRADORES', 200),
(42, 'PROFESOR-AV', 'PROFESOR-AV', 200),
(43, 'PROFESORES', 'PROFESORES', 200),
(44, 'GRUPLA.INFORMESACADEMICOS', 'PLANTILLAS INFORMESACADEMICOS', 201),
(45, 'GRUPLA.ALUMNOS', 'PLANTILLAS ALUMNOS', 201),
(46, 'GRUPLA.MATRICULAS', 'PLANTILLAS MATRICULAS', 201),
(47, 'GRUPLA.FAMILIAS', 'PLANTILLAS FAMILIAS', 201),
(48, 'GRUPLA.CLASES', 'PLANTILLAS CLASES', 201),
(49, 'GRUPLA.CALIFICACIONES', 'PLANTILLAS CALIFICACIONES', 201),
(50, 'GRUPLA.RECIBOS', 'PLANTILLAS RECIBOS', 201),
(51, 'GRUPLA.FACTURAS', 'PLANTILLAS FACTURAS', 201),
(52, 'GRUPLA.ALBARANES', 'PLANTILLAS ALBARANES', 201),
(53, 'GRUPLA.AV-ALUMNOS', 'PLANTILLAS AV-ALUMNOS', 201),
(54, 'GRUPLA.AV-FACTURAS', 'PLANTILLAS AV-FACTURAS', 201),
(55, 'GRUPLA.AV-RECIBOS', 'PLANTILLAS AV-RECIBOS', 201),
(56, 'GRUPLA.AV-PROFESORES', 'PLANTILLAS AV-PROFESORES', 201),
(57, 'GRUPLA.AV-CLASES', 'PLANTILLAS AV-CLASES', 201),
(58, 'GRUPLA.AV-PREPARACIONEXAMEN', 'PLANTILLAS AV-PREPARACIONEXAMEN', 201),
(59, 'GRUPLA.AV-GRUPOALUMNOS', 'PLANTILLAS AV-GRUPOALUMNOS', 201),
(60, 'GRUPLA.AV-ALUMNOSDEGRUPOS', 'PLANTILLAS AV-ALUMNOSDEGRUPOS', 201),
(61, 'GRUPLA.AV-LIBROS', 'PLANTILLAS AV-LIBROS', 201),
(62, 'GRUPLA.AV-UNIDADES', 'PLANTILLAS AV-UNIDADES', 201),
(63, 'GRUPLA.AV-CALIFICACIONES', 'PLANTILLAS AV-CALIFICACIONES', 201),
(64, 'GRUPLA.AV-CALIFICACIONESPER', 'PLANTILLAS AV-CALIFICACIONESPER', 201),
(65, 'GRUPLA.AV-ALBARANES', 'PLANTILLAS AV-ALBARANES', 201),
(66, 'CAJAS.TODAS', 'USO DE TODAS LAS CAJAS', 202);

-- Grupos de usuarios y de base de datos; el grupo ADMINISTRADORES tiene todos los permisos.
INSERT INTO `gruposusuarios` (`idGrupo`, `Descripcion`) VALUES (1, 'ADMINISTRADORES'), (2, 'PROFESORES');
INSERT INTO `grupobd` (`idGrupoBD`, `Descripcion`) VALUES (1, 'LECTURA/ESCRITURA'), (2, 'LECTURA');
INSERT INTO `autorizacionesgrupos` (`idGrupo`, `idPermiso`, `PermitirConsultas`, `PermitirEliminaciones`, `PermitirNuevos`,
    `PermitirModificaciones`, `PermitirImpresiones`, `PermitirExportar`, `OtrosPermisos`)
  SELECT 1, `idPermiso`, 1, 1, 1, 1, 1, 1, 1 FROM `permisos`;
INSERT INTO `autorizacionesgrupos` (`idGrupo`, `idPermiso`, `PermitirConsultas`, `PermitirEliminaciones`, `PermitirNuevos`,
    `PermitirModificaciones`, `PermitirImpresiones`, `PermitirExportar`, `OtrosPermisos`)
  SELECT 2, `idPermiso`, 1, 0, 1, 1, 1, 0, 0 FROM `permisos` WHERE `CodigoPermiso` = 'PROFESORES';

-- Centro, serie de facturas, caja y cuentas de correo iniciales.
INSERT INTO `centrosacademicos` (`idCentroAcademico`, `Descripcion`, `Nombre`) VALUES (1, 'LOS PALACIOS', 'LOS PALACIOS');
INSERT INTO `seriesfacturas` (`idSerieFactura`, `Serie`, `Descripcion`, `AnnoActual`, `Contador`, `IVA_Incluido`)
  VALUES (1, 'CO', 'GENERAL', YEAR(NOW()), (YEAR(NOW()) MOD 100) * 100000, 0);
INSERT INTO `cajas` (`idCaja`, `Descripcion`, `idTipo`, `idCentroAcademico`, `idSerieFactura`, `idPermiso`)
  VALUES (1, 'METÁLICO', 140, 1, 1, 66);
INSERT INTO `cuentascorreo` (`idCuenta`, `Codigo`, `Descripcion`, `Remitente`, `CuentaCorreo`, `Password`, `SSL`) VALUES
  (1, 'INFO', 'INFORMACIÓN', 'info@academia.invalid', 'info@academia.invalid', '', 1),
  (2, 'LOGS', 'REGISTRO DE ERRORES', 'logs@academia.invalid', 'logs@academia.invalid', '', 1);

-- Administrador: usuario supervisor, contraseña inicial supervisor
-- (SHA1Passwd = SHA-1 en hexadecimal de 'GarsaNor.' & contraseña, como en ucUsuario).
INSERT INTO `usuarios` (`idUsuario`, `Usuario`, `Nombre`, `SHA1Passwd`, `idGrupo`, `idGrupobd`, `idCuentaCorreo`,
    `idCajaPredeterminada`, `TipoFiltrado`, `PermisoConexionesRemotas`)
  VALUES (1, 'supervisor', 'SUPERVISOR', 'cf502af6ef46200e2b2ffd14ba590d6ead71b1c9', 1, 1, 1, 1, 3, 1);
INSERT INTO `centrosacademicosautorizados` (`idUsuario`, `idCentroAcademico`) VALUES (1, 1);

-- Productos que la facturación busca por código.
INSERT INTO `productos` (`Codigo`, `Descripcion`, `Precio`, `idFamilia`, `idTipoIva`, `TotalStocks`) VALUES
('MATRICULACI', 'MATRÍCULA (CON IVA)', 0, 62, 173, 0),
('MATRICULASI', 'MATRÍCULA (SIN IVA)', 0, 62, 170, 0),
('TASASTRINITY', 'TASAS EXAMEN TRINITY', 0, 62, 170, 0),
('ALBTRA', 'ALBARÁN DE TRABAJO', 0, 62, 173, 0),
('CURMENCI', 'CURSO MENSUALIDAD (CON IVA)', 0, 62, 173, 0),
('CURMENSI', 'CURSO MENSUALIDAD (SIN IVA)', 0, 62, 170, 0),
('CURTREE', 'CURSO TRIMESTRAL', 0, 62, 170, 0),
('VARIOS', 'VARIOS', 0, 62, 173, 0);

-- Plantillas que el programa busca por código (el documento, ficheros, se carga desde Plantillas).
INSERT INTO `plantillas` (`Codigo`, `Descripcion`, `idGrupo`, `Oculta`, `TipoListado`) VALUES
('RECIBO', 'RECIBO', 106, 0, 0),
('RECIBOSI', 'RECIBO SIN IVA', 106, 0, 0),
('RECIBO.1', 'RECIBO LOS PALACIOS', 106, 0, 0),
('FACTURA', 'FACTURA', 107, 0, 0),
('AVIFRAPEN', 'AVISO DE FACTURAS PENDIENTES', 101, 0, 0),
('CALIF', 'CALIFICACIONES ABC', 105, 0, 0),
('CALIFR', 'CALIFICACIONES TEXTO / RUBRIC YLE', 105, 0, 0),
('CALIFRCG', 'CALIFICACIONES ABCDE / RUBRIC CG', 105, 0, 0),
('CALIFSG', 'CALIFICACIONES RUBRIC SS', 105, 0, 0),
('CALIFPER', 'EVALUACIÓN PERSONALIZADA', 120, 0, 0),
('FAM', 'FAMILIAS', 104, 0, 0),
('PRCLRE', 'PREPARACIÓN / CLASE DE REFUERZO', 109, 0, 0),
('PROF.ME', 'MATERIAL ENTREGADO AL PROFESOR', 112, 0, 0),
('PROF.RM', 'RECOGIDA DE MATERIAL DEL PROFESOR', 112, 0, 0);
