' Fills the lookup lists of a student record form by binding its combo boxes to query results from
' the shared context bd. Every grade box gets the same "CALIFICACIONES" list, while towns,
' withdrawal causes, payment methods, sexes, levels, centres, schools, tax types, courses,
' templates, exam sessions and exam results each get their own query. The schools list depends on
' the record already set as apCL.DataContext, so that record must be assigned before this runs.
' The print template and action selectors on apCL.ContenedorCL get their items and a default
' selection here. A call with BackGround True does nothing.
Imports System.Data.Objects
Imports tsUtilsPDF
Imports tsWPF
Imports tsl5
Imports bdGarlaVan
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports System.Math



Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Implementation of IApCabLin; the whole body sits inside the BackGround test, so passing True
    ''' leaves every ItemsSource and default selection unchanged.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        If Not BackGround Then

            ' The grade query is materialised once with ToList, so all the boxes below are bound
            ' to this one list instance instead of each running its own database query.
            Dim calificaciones = (From en As bdGarlaVan.enumeraciones In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "CALIFICACIONES").ToList()

            ' Grade boxes for the teacher's ongoing assessment; the block from cbSpeakingAsistente
            ' repeats the same criteria for the assistant's marks.
            cbSpeaking.ItemsSource = calificaciones
            cbListening.ItemsSource = calificaciones
            cbReading.ItemsSource = calificaciones
            cbWriting.ItemsSource = calificaciones
            cbGrammar.ItemsSource = calificaciones
            cbAttitude.ItemsSource = calificaciones
            cbLanguageFunctions.ItemsSource = calificaciones
            cbVocabulary.ItemsSource = calificaciones
            cbPronunciation.ItemsSource = calificaciones
            cbConversation.ItemsSource = calificaciones
            cbTopic.ItemsSource = calificaciones
            cbPortfolio.ItemsSource = calificaciones
            cbCommands.ItemsSource = calificaciones
            cbSongs.ItemsSource = calificaciones
            cbDrama.ItemsSource = calificaciones
            cbPoems.ItemsSource = calificaciones
            cbInteractiveTasks.ItemsSource = calificaciones
            cbSpeakingAsistente.ItemsSource = calificaciones
            cbListeningAsistente.ItemsSource = calificaciones
            cbReadingAsistente.ItemsSource = calificaciones
            cbWritingAsistente.ItemsSource = calificaciones
            cbGrammarAsistente.ItemsSource = calificaciones
            cbAttitudeAsistente.ItemsSource = calificaciones
            cbLanguageFunctionsAsistente.ItemsSource = calificaciones
            cbVocabularyAsistente.ItemsSource = calificaciones
            cbPronunciationAsistente.ItemsSource = calificaciones
            cbConversationAsistente.ItemsSource = calificaciones
            cbTopicAsistente.ItemsSource = calificaciones
            cbPortfolioAsistente.ItemsSource = calificaciones
            cbCommandsAsistente.ItemsSource = calificaciones
            cbSongsAsistente.ItemsSource = calificaciones
            cbDramaAsistente.ItemsSource = calificaciones
            cbPoemsAsistente.ItemsSource = calificaciones
            cbInteractiveTasksAsistente.ItemsSource = calificaciones

            ' Exam criteria boxes follow; the Asistente block after them mirrors most of these
            ' names, but not every exam box has an assistant counterpart.
            cbExVocabularyPronunciation.ItemsSource = calificaciones
            cbExVocavularySpelling.ItemsSource = calificaciones
            cbExVocavularyMemory.ItemsSource = calificaciones
            cbExGrammarRule.ItemsSource = calificaciones
            cbExGrammarUseOfRule.ItemsSource = calificaciones
            cbExPhonicsSound.ItemsSource = calificaciones
            cbExSkillsListening.ItemsSource = calificaciones
            cbExSkillsSpeaking.ItemsSource = calificaciones
            cbExSkillsReading.ItemsSource = calificaciones
            cbExSkillsWriting.ItemsSource = calificaciones
            cbExStoryPronunciation.ItemsSource = calificaciones
            cbExStoryNewVocabulary.ItemsSource = calificaciones
            cbExStoryUseOfStructures.ItemsSource = calificaciones
            cbExSongPronunciation.ItemsSource = calificaciones
            cbExSongMemory.ItemsSource = calificaciones
            cbExChantPronunciation.ItemsSource = calificaciones
            cbExChantMemory.ItemsSource = calificaciones
            cbExUnderstandingDVDBook.ItemsSource = calificaciones
            cbExUseLanguageRealisticSituation.ItemsSource = calificaciones
            cbExReadingBooks.ItemsSource = calificaciones
            cbExNewVocabulary.ItemsSource = calificaciones
            cbExPronunciation.ItemsSource = calificaciones
            cbExUseOfGrammar.ItemsSource = calificaciones
            cbExComprehension.ItemsSource = calificaciones
            cbExTopicTask.ItemsSource = calificaciones
            cbExSubjectTask.ItemsSource = calificaciones
            cbExListening1.ItemsSource = calificaciones
            cbExListening2.ItemsSource = calificaciones
            cbExReading1.ItemsSource = calificaciones
            cbExReading2.ItemsSource = calificaciones
            cbExReadingIntoWriting.ItemsSource = calificaciones
            cbExExtendedWriting.ItemsSource = calificaciones
            cbExUseOfVocabulary.ItemsSource = calificaciones
            cbExGrammarUnderstandingOfTheRule.ItemsSource = calificaciones
            cbExSpeakingPronunciation.ItemsSource = calificaciones
            cbExSpeakingFluency.ItemsSource = calificaciones
            cbExSpeakingGrammar.ItemsSource = calificaciones
            cbExSpeakingUnderstanding.ItemsSource = calificaciones
            cbExWritingTaskFulfillment.ItemsSource = calificaciones
            cbExWritingOrganisationAndStructure.ItemsSource = calificaciones
            cbExCollaborativeTask.ItemsSource = calificaciones
            cbExLanguageFunction.ItemsSource = calificaciones
            cbExLexi.ItemsSource = calificaciones
            cbExIntonation.ItemsSource = calificaciones
            cbExUndestanding.ItemsSource = calificaciones

            cbExVocabularyPronunciationAsistente.ItemsSource = calificaciones
            cbExVocavularySpellingAsistente.ItemsSource = calificaciones
            cbExVocavularyMemoryAsistente.ItemsSource = calificaciones
            cbExGrammarRuleAsistente.ItemsSource = calificaciones
            cbExGrammarUseOfRuleAsistente.ItemsSource = calificaciones
            cbExPhonicsSoundAsistente.ItemsSource = calificaciones
            cbExSkillsListeningAsistente.ItemsSource = calificaciones
            cbExSkillsSpeakingAsistente.ItemsSource = calificaciones
            cbExSkillsReadingAsistente.ItemsSource = calificaciones
            cbExSkillsWritingAsistente.ItemsSource = calificaciones
            cbExStoryPronunciationAsistente.ItemsSource = calificaciones
            cbExStoryNewVocabularyAsistente.ItemsSource = calificaciones
            cbExStoryUseOfStructuresAsistente.ItemsSource = calificaciones
            cbExSongPronunciationAsistente.ItemsSource = calificaciones
            cbExSongMemoryAsistente.ItemsSource = calificaciones
            cbExChantPronunciationAsistente.ItemsSource = calificaciones
            cbExChantMemoryAsistente.ItemsSource = calificaciones
            cbExUnderstandingDVDBookAsistente.ItemsSource = calificaciones
            cbExUseLanguageRealisticSituationAsistente.ItemsSource = calificaciones
            cbExReadingBooksAsistente.ItemsSource = calificaciones
            cbExNewVocabularyAsistente.ItemsSource = calificaciones
            cbExPronunciationAsistente.ItemsSource = calificaciones
            cbExUseOfGrammarAsistente.ItemsSource = calificaciones
            cbExComprehensionAsistente.ItemsSource = calificaciones
            cbExLanguageFunctionAsistente.ItemsSource = calificaciones
            cbExLexiAsistente.ItemsSource = calificaciones
            cbExIntonationAsistente.ItemsSource = calificaciones
            cbExUndestandingAsistente.ItemsSource = calificaciones

            ' Official grade boxes share the same list.
            cbWritingOficial.ItemsSource = calificaciones
            cbReadingOficial.ItemsSource = calificaciones
            cbListeningOficial.ItemsSource = calificaciones
            cbSpeakingOficial.ItemsSource = calificaciones
            cbGrammarOficial.ItemsSource = calificaciones
            cbAttitudeOficial.ItemsSource = calificaciones


            ' cbNota runs the same "CALIFICACIONES" query again, so it receives its own list
            ' instance rather than the shared one.
            cbNota.ItemsSource = (From en As bdGarlaVan.enumeraciones In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "CALIFICACIONES").ToList


            ' ObtieneListaPoblaciones is called once per box, so the address town and the billing
            ' town boxes each get the result of a separate call.
            cbPoblacion.ItemsSource = poblaciones.ObtieneListaPoblaciones(bd)
            cbPoblacionFacturacion.ItemsSource = poblaciones.ObtieneListaPoblaciones(bd)

            ' Entries whose ValorNumerico1 is 1 are left out; entries with any other value or with
            ' no value are kept, e.g. 0, 2 and Nothing all stay. The explicit Is Nothing test
            ' keeps the entries that have no number. Both withdrawal cause boxes share this list.
            Dim causasBaja = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "CAUBAJ" And (e.ValorNumerico1 <> 1 Or e.ValorNumerico1 Is Nothing)).ToList

            cbCausaBaja.ItemsSource = causasBaja

            cbCausaBajaMatricula.ItemsSource = causasBaja

            Dim formasPago As List(Of bdGarlaVan.enumeraciones) = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "FP").ToList

            cbFormaPago.ItemsSource = formasPago

            Dim sexos As List(Of bdGarlaVan.enumeraciones) = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "SEXO").ToList

            cbSexo.ItemsSource = sexos

            ' Levels are sorted by Descripcion so the box shows them alphabetically.
            Dim niveles As List(Of nivelestrinity) = (From n In bd.nivelestrinity Order By n.Descripcion).ToList

            cbNivel.ItemsSource = niveles

            Dim cAcad As List(Of centrosacademicos) = (From e In bd.centrosacademicos).ToList()
            cbCentroAcademico.ItemsSource = cAcad

            ' CType requires the DataContext to be an alumnos record; any other type throws an
            ' InvalidCastException. If the DataContext is Nothing, reading idCentroAcademico
            ' throws a NullReferenceException.
            With CType(apCL.DataContext, alumnos)
                Dim cEstudios As List(Of centrosescolares)
                ' With no academic centre on the student, every school is offered. With a centre
                ' set, only schools whose idCentroAcademico equals it are listed, e.g. centre 3
                ' shows only schools of centre 3.
                If .idCentroAcademico Is Nothing Then
                    cEstudios = (From c In bd.centrosescolares).ToList
                Else
                    cEstudios = (From c In bd.centrosescolares Where c.idCentroAcademico = .idCentroAcademico).ToList
                End If
                cbCentroEstudios.ItemsSource = cEstudios
            End With


			' Tax withholding types come from the "TIPIRPF" enumeration group.
			Dim iRPF = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "TIPIRPF").ToList

			Me.cbIRPF.ItemsSource = iRPF


			' Courses are listed with the latest FechaFin first.
			Dim cursos As List(Of cursos) = (From c In bd.cursos Order By c.FechaFin Descending).ToList
			Me.cbCursos.ItemsSource = cursos

			' Only templates whose group enumeration has the code "GRUPLA.INFORMESACADEMICOS" are
			' offered for academic reports.
			cbPlantilla.ItemsSource = (From p In bd.plantillas Where p.enumeraciones.Codigo = "GRUPLA.INFORMESACADEMICOS").ToList

			' Descending applies to Mes only, so years run in ascending order and months run from
			' high to low within each year. For example, Anno 1 Mes 6, Anno 1 Mes 3, then Anno 2
			' Mes 5.
			Dim convocatorias As List(Of convocatoriastrinity) = (From c In bd.convocatoriastrinity Order By c.Anno, c.Mes Descending).ToList
			Dim lConvocatorias As New List(Of Convocatoria)
			' Each session is turned into a display item whose text joins the academic centre
			' description, the year and the month name from Utilidades.MesCastellano with spaces
			' between them.
			For Each c In convocatorias
				Dim con As New Convocatoria
				con.idConvocatoria = c.idConvocatoria
				con.Descripcion = c.centrosacademicos.Descripcion & " " & c.Anno.ToString & " " & Utilidades.MesCastellano(c.Mes)
				lConvocatorias.Add(con)
			Next
			cbConvocatoria.ItemsSource = lConvocatorias

			' Templates from both student groups fill the container's print selector.
			Dim l As List(Of Plantilla) = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
			apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = l

			' A default template is picked only when at least one exists; with an empty list,
			' bePlantilla keeps whatever value it already had.
			If l.Count > 0 Then apCL.ContenedorCL.bePlantilla.EditValue = l.First.idPlantilla

			' The six exam result boxes share the "RESTRI" list.
			Dim rs As List(Of bdGarlaVan.enumeraciones) = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "RESTRI").ToList

			Me.cbResultadoListening.ItemsSource = rs
			Me.cbResultadoSpeaking.ItemsSource = rs
			Me.cbResultadoWriting.ItemsSource = rs
			Me.cbResultadoReading.ItemsSource = rs
			Me.cbResultadoEscrito.ItemsSource = rs
			Me.cbResultadoOral.ItemsSource = rs

			' The actions are fixed in code rather than read from the database; idAccion 1 and 2
			' are the values the container's action selector returns.
			Dim acciones As New List(Of Accion)
			acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR FACTURA LIBRO DE TEXTO ACTUAL"})
			acciones.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERAR FACTURA LIBRO DE LECTURA ACTUAL"})

			apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
			' The list always holds two entries here, so First yields idAccion 1 and the textbook
			' invoice action becomes the default.
			apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion
		End If
	End Sub


End Class
