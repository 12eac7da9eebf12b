' Fills the lookup lists of the class editing control and its container from the database context
' bd, as the control's IApCabLin setup for auxiliary data. Schools, Trinity levels and filtered
' enumeration groups feed the control's own combos. The actions and print-template menus of the
' container apCL.ContenedorCL get their lists and a default selection. Any failure is rethrown
' wrapped, with the same message.
Imports tsWPF
Imports bdGarlaVan.Utilidades
Imports System.Windows
Imports bdGarlaVan
Imports tsZIP
Imports tsl5
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports System.Windows.Documents
Imports bdGarlaVan.Clases
Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' Each combo gets its own query result materialised with ToList, so the combos hold lists
    ''' rather than live queries against bd.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Try
            Dim centros = bd.centrosacademicos.Select(Function(e) e).ToList
            cbCentro.ItemsSource = centros
            ' The grading-type list is built from the TipoCalificacion enum rather than from the
            ' database.
            cbTipoNotas.ItemsSource = DescripcionValor.EnumADescripcionValor(GetType(TipoCalificacion))

            ' Only enumerations whose group has the code "CAUBAJ" are offered as drop causes; the
            ' filter goes through the gruposenumeraciones navigation of each row.
            Dim enc = (bd.enumeraciones.Select(Function(e) e).Where(Function(e) e.gruposenumeraciones.Grupo = "CAUBAJ")).ToList
            cbCausaBaja.ItemsSource = enc

            Dim trin = bd.nivelestrinity.Select(Function(n) n).ToList
            cbTrinity.ItemsSource = trin

            ' A single list of "RESTRI" enumerations is the source for all six result combos
            ' below, so they all offer the same entries and the same object instances.
            Dim res = (bd.enumeraciones.Select(Function(e) e).Where(Function(e) e.gruposenumeraciones.Grupo = "RESTRI")).ToList

            cbResultadoListening.ItemsSource = res
            cbResultadoSpeaking.ItemsSource = res
            cbResultadoWriting.ItemsSource = res
            cbResultadoReading.ItemsSource = res
            cbResultadoEscrito.ItemsSource = res
            cbResultadoOral.ItemsSource = res

            Dim itTE = bd.enumeraciones.First(Function(x) x.Codigo = "TIPTRANS.R").idEnumeracion
            Dim itTR = bd.enumeraciones.First(Function(x) x.Codigo = "TIPTRANS.E").idEnumeracion

            Dim transportes = bd.transportes.ToList

            Dim cl As bdGarlaVan.clases = apCL.DataContext
            Dim fi As Date
            Dim ff As Date

            If Not cl.idCurso.HasValue Then
                fi = Date.Today
                ff = Date.Today
            Else
                fi = cl.cursos.FechaInicio
                ff = cl.cursos.FechaFin
            End If

            Dim idsTrE As New List(Of Integer)
            Dim idsTrR As New List(Of Integer)

            idsTrE.AddRange((From x In cl.alumnosclases Where x.idTransporteEntregaLunes.HasValue Select x.idTransporteEntregaLunes.Value).ToList)
            idsTrE.AddRange((From x In cl.alumnosclases Where x.idTransporteEntregaMartes.HasValue Select x.idTransporteEntregaMartes.Value).ToList)
            idsTrE.AddRange((From x In cl.alumnosclases Where x.idTransporteEntregaMiercoles.HasValue Select x.idTransporteEntregaMiercoles.Value).ToList)
            idsTrE.AddRange((From x In cl.alumnosclases Where x.idTransporteEntregaJueves.HasValue Select x.idTransporteEntregaJueves.Value).ToList)
            idsTrE.AddRange((From x In cl.alumnosclases Where x.idTransporteEntregaViernes.HasValue Select x.idTransporteEntregaViernes.Value).ToList)

            idsTrR.AddRange((From x In cl.alumnosclases Where x.idTransporteRecogidaLunes.HasValue Select x.idTransporteRecogidaLunes.Value).ToList)
            idsTrR.AddRange((From x In cl.alumnosclases Where x.idTransporteRecogidaMartes.HasValue Select x.idTransporteRecogidaMartes.Value).ToList)
            idsTrR.AddRange((From x In cl.alumnosclases Where x.idTransporteRecogidaMiercoles.HasValue Select x.idTransporteRecogidaMiercoles.Value).ToList)
            idsTrR.AddRange((From x In cl.alumnosclases Where x.idTransporteRecogidaJueves.HasValue Select x.idTransporteRecogidaJueves.Value).ToList)
            idsTrR.AddRange((From x In cl.alumnosclases Where x.idTransporteRecogidaViernes.HasValue Select x.idTransporteRecogidaViernes.Value).ToList)


            ' Display order differs from id order: id 5 is listed second, between ids 1 and 2.
            ' Code that reads the chosen action must therefore use idAccion, not the position in
            ' the list.
            Dim accsC As New List(Of Accion)
            accsC.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADIR ALUMNOS A ESTA CLASE"})
            accsC.Add(New Accion With {.idAccion = 5, .Descripcion = "AÑADIR ALUMNOS A ESTA CLASE (COMO REFUERZO)"})
            accsC.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERAR EXCEL CALIFICACIONES PRIMER TRIMESTRE"})
            accsC.Add(New Accion With {.idAccion = 3, .Descripcion = "GENERAR EXCEL CALIFICACIONES SEGUNDO TRIMESTRE"})
            accsC.Add(New Accion With {.idAccion = 4, .Descripcion = "GENERAR EXCEL CALIFICACIONES TERCER TRIMESTRE"})
            accsC.Add(New Accion With {.idAccion = 6, .Descripcion = "GENERAR CORREO DE CLASE ONLINE DE HOY PARA EL PROFESOR"})
            apCL.ContenedorCL.cbAcciones.ItemsSource = accsC

            ' The default action is the first entry, whose id is 1 ("AÑADIR ALUMNOS A ESTA
            ' CLASE").
            apCL.ContenedorCL.beAcciones.EditValue = accsC.First.idAccion

            ' The container's print menu takes templates from these three group codes. The
            ' control's own cbPlantilla gets a different set from two student-level groups.
            Dim tipsP = {"GRUPLA.AV-CLASES", "GRUPLA.CLASES", "GRUPLA.ALUMNOS"}
            Dim plants = Comun.ObtienePlantillas(bd, tipsP, False)
            apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = plants
            cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
            ' A default template is preselected only when at least one exists, because First would
            ' throw on an empty list.
            If plants.Count > 0 Then
                apCL.ContenedorCL.bePlantilla.EditValue = plants.First.idPlantilla
            End If

        Catch ex As Exception
            ' The wrapper keeps the original exception as InnerException, but callers catch a
            ' plain Exception rather than the specific type that was thrown.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

End Class
