' Builds and shows a warning summary for the teacher's classes once a given evaluation date is
' more than three days old. Semaforo runs a series of independent Entity Framework queries against
' Comun.db, each filling one text section. The sections cover overdue evaluations, pending
' personalised evaluations, unpaid invoices, record counts by type and level, students without
' records, and students without recent enrolment. Each list is cut short after a few names. When
' Comun.Ventana is set, the texts go into an avisog dialog, and the layout items of empty sections
' are collapsed before it is shown.
Imports tsWPF
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraRichEdit.Layout
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Editors.Settings
Imports Microsoft.Win32
Imports DevExpress.Xpf.RichEdit
Imports System.Data.Entity.Validation
Imports System.Windows

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Friend WithEvents gcCalificacionesUnidades As tsGridControl
    Friend WithEvents tiExpediente As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents tvExpediente As TableView
    Friend WithEvents gcConfidencial As tsGridColumn
    Friend WithEvents btFicheroExpediente As ButtonEditSettings
    Friend WithEvents gcfacturas As tsGridControl
    Friend WithEvents tvfacturas As TableView

    Private Sub Semaforo(FechaEval As Date?)
        If Not FechaEval.HasValue Then
            Exit Sub
        End If
        ' Continues only when FechaEval lies more than three days in the past: if today is day 20
        ' of a month, a FechaEval of day 18 returns here, while day 15 goes on.
        If Not FechaEval.Value < Date.Now.AddDays(-3) Then
            Exit Sub
        End If
        Dim msg As String = "Alumnos que no se han evaluado o preevaluado desde el " & FechaEval.Value.ToShortDateString & ": " & vbCrLf + vbCrLf
        Dim cuenta As Integer = 0
        ' Shared cap for every list: a counter is compared with "> recuerda", so three names are
        ' written before the "... + n" suffix.
        Dim recuerda As Integer = 2
        Dim fechaLimiteMatricula As Date = Comun.Hoy.AddMonths(-2)
        Dim fechaLimiteTutor As Date = Comun.Hoy.AddYears(-1)
        ' The query is not materialised: .Count and .ToList each run their own database query over
        ' the same active enrolments, in name order.
        With Comun.db.alumnosclases.Where(Function(e) e.FechaBaja Is Nothing AndAlso e.clases.idProfesor = idProfesor).OrderBy(Function(e) e.alumnoscaracteristicas.nombre + " " + e.alumnoscaracteristicas.apellidos1 + " " + e.alumnoscaracteristicas.apellidos2)
            Dim totalAlumnos As Integer = .Count
            For Each ac As alumnosclases In .ToList
                With ac.alumnos.evaluaciones.OrderByDescending(Function(e) e.Fecha)
                    ' A student is listed only when both the latest evaluation and the latest
                    ' pre-evaluation are missing or dated before FechaEval; a recent record of
                    ' either kind keeps the student off the list.
                    If (.Count = 0 OrElse .First.Fecha < FechaEval) AndAlso
                        (ac.alumnos.preevaluaciones.Count = 0 OrElse ac.alumnos.preevaluaciones.OrderByDescending(Function(e) e.Fecha).First.Fecha < FechaEval) Then
                        msg += ac.alumnosnombre + vbCrLf
                        cuenta += 1
                        If cuenta > recuerda Then
                            ' The suffix subtracts from totalAlumnos, the count of all active
                            ' enrolments. For example, with 10 enrolments and the third listed
                            ' name, it writes "... + 7".
                            msg += "... + " & totalAlumnos - cuenta
                            Exit For
                        End If
                    End If
                End With
            Next
        End With
        ' Alumnos con evaluación personalizada pendiente
        Dim msgPersonalizada As String = ""
        ' A false or default first value skips this block, leaving msgPersonalizada empty so that
        ' its layout item is collapsed later.
        If Comun.db.SePuedePrevaluarPersonalizada(idProfesor).FirstOrDefault Then
            Dim cuentaPersonalizada As Integer = 0
            msgPersonalizada = vbCrLf + "Alumnos con evaluación personalizada pendiente:" & vbCrLf
            With Comun.db.alumnosclases.Where(Function(e) e.FechaBaja Is Nothing AndAlso e.clases.idProfesor = idProfesor).OrderBy(Function(e) e.alumnoscaracteristicas.nombre + " " + e.alumnoscaracteristicas.apellidos1 + " " + e.alumnoscaracteristicas.apellidos2)
                Dim totalAlumnosPersonalizada As Integer = .Count
                For Each ac As alumnosclases In .ToList
                    With ac.alumnos.evaluacionespersonalizadas.OrderByDescending(Function(e) e.Fecha)
                        ' Only the latest personalised evaluation is checked; having none at all
                        ' also counts as pending.
                        If .Count = 0 OrElse .First.Fecha < FechaEval Then
                            msgPersonalizada += ac.alumnosnombre + vbCrLf
                            cuentaPersonalizada += 1
                            If cuentaPersonalizada > recuerda Then
                                msgPersonalizada += "... + " & totalAlumnosPersonalizada - cuentaPersonalizada
                                Exit For
                            End If
                        End If
                    End With
                Next
            End With
        End If

        ' Contamos las facturas pendientes
        Dim msgFacturas As String = ""
        Dim cuentaFacturas As Integer = 0
        ' The header is always set, so this section is never empty and its layout item stays
        ' visible even with no invoices.
        msgFacturas = vbCrLf + "Facturas pendientes de pago:" & vbCrLf
        ' Yields one row per unpaid invoice, so a student with several unpaid invoices appears
        ' once per invoice.
        With Comun.db.alumnosclases _
            .Where(Function(e) e.FechaBaja Is Nothing AndAlso e.clases.idProfesor = idProfesor) _
            .Select(Function(ac) ac.alumnos).SelectMany(Function(e) e.facturas).Where(Function(e) e.FechaPago Is Nothing)
            For Each ac As facturas In .ToList
                msgFacturas += ac.alumnos.alumno & vbCrLf
                cuentaFacturas += 1
                If cuentaFacturas > recuerda Then
                    ' .Count re-runs the query to count all unpaid invoices, not just the ones
                    ' listed.
                    msgFacturas += "... + " & .Count - cuentaFacturas
                    Exit For
                End If
            Next
        End With

        ' Resumen de expedientes de alumnos por tipo y nivel
        Dim msgTipoNivel As String = ""
        Dim numTipoNivel As Integer = 0
        ' Non-confidential records of the teacher's classes are grouped by Nivel and Tipo, and
        ' each group carries its own count.
        With Comun.db.expedientesclases _
            .Where(Function(e) e.clases.idProfesor = idProfesor And e.Confidencial = False) _
            .GroupBy(Function(e) New With {Key e.Nivel, Key e.Tipo}) _
            .Select(Function(e) New With {Key .cuenta = e.Count, Key .nivel = e.Key.Nivel, Key .tipo = e.Key.Tipo})
            For Each exp In .OrderBy(Function(e) e.tipo + " " + e.nivel)
                Dim cuentaNivel As Integer = exp.cuenta
                ' In January and February each group counts one more. A group of 4 shows 5, and
                ' the total grows by one per group.
                If Date.Now.Month <= 2 Then
                    cuentaNivel += 1
                End If
                ' These two types are left out of the listed lines but still added to the total on
                ' the next step.
                If exp.tipo <> "Guardar copia" AndAlso exp.tipo <> "Sin clasificar" Then
                    msgTipoNivel += exp.tipo + " " + exp.nivel + ": " + cuentaNivel.ToString & vbCrLf
                End If
                numTipoNivel += cuentaNivel
            Next
        End With
        ' The total line is always appended, so this section always has text.
        msgTipoNivel += "Total expedientes: " + numTipoNivel.ToString

        ' Alumnos de las clases que no se les ha hecho un expediente
        Dim msgExpediente As String = ""
        Dim cuentaExpediente As Integer = 0
        ' Enrolments still active, or ended after the start of the current term, are included.
        Dim inicioCurso As Date = Comun.InicioTrimestreActual
        ' Grouping by idAlumno and taking First keeps a student enrolled in several classes to a
        ' single entry.
        With Comun.db.alumnosclases _
            .Where(Function(e) e.clases.idProfesor = Comun.idProfesor _
                               AndAlso (e.FechaBaja Is Nothing OrElse e.FechaBaja.Value > inicioCurso)) _
            .Where(Function(ac) Not Comun.db.expedientes.Any(Function(exp) exp.idAlumno = ac.idAlumno)).GroupBy(Function(ac) ac.idAlumno) _
            .Select(Function(ac) ac.First)
            For Each ac As alumnosclases In .OrderBy(Function(e) e.alumnoscaracteristicas.nombre).ThenBy(Function(e) e.alumnoscaracteristicas.apellidos1).ThenBy(Function(e) e.alumnoscaracteristicas.apellidos2).ToList
                msgExpediente += ac.alumnosnombre + vbCrLf
                cuentaExpediente += 1
                If cuentaExpediente > recuerda Then
                    msgExpediente += "... + " & .Count - cuentaExpediente
                    Exit For
                End If
            Next
        End With

        ' Alumnos a la última clase sin Matricula
        Dim msgMatricula As String = ""
        ' The query above takes active enrolments whose student has no enrolment record after
        ' fechaLimiteMatricula (two months back) or none that is non-confidential. Any student
        ' seen in a confidential class is gathered into an array first, so Contains can be sent to
        ' the database, and is then removed. Names come from a join with alumnos, sorted by
        ' surnames. A student in two classes yields two lines, each showing its class.
        Dim cuentaMatricula As Integer = 0
        ' Buscamos alumnos activos que no se han matriculado en los últimos dos meses
        Dim qact = Comun.db.alumnosclases.Where(Function(e) e.FechaBaja Is Nothing AndAlso
                    (Not e.alumnos.matriculas.Any(Function(a) a.FechaMatricula > fechaLimiteMatricula) OrElse
                    Not e.alumnos.matriculas.Any(Function(a) a.FechaMatricula > fechaLimiteMatricula AndAlso Not a.Confidencial))).Select(Function(ac) New With {Key .alumno = ac.idAlumno, Key .clase = ac.clases.Nombre, Key .confidencial = ac.clases.Confidencial}).Distinct
        ' Eliminamos los alumnos a confidencial
        Dim alumnosConfidencial = qact _
            .Where(Function(e) e.confidencial).Select(Function(e) e.alumno).Distinct.ToArray
        ' Completamos la consulta
        Dim q = qact _
            .Where(Function(e) Not alumnosConfidencial.Contains(e.alumno)) _
            .Select(Function(ac) New With {Key .alumno = ac.alumno, Key .clase = ac.clase}) _
            .Join(Comun.db.alumnos, Function(uc) uc.alumno, Function(a) a.idAlumno, Function(uc, a) New With {.apellidos1 = a.apellidos1, .apellidos2 = a.apellidos2, .nombre = a.nombre, .clase = uc.clase}).OrderBy(Function(e) e.apellidos1 & " " & e.apellidos2 & " " & e.nombre).Select(Function(e) e.nombre & " " & e.apellidos1 & " " & e.apellidos2 & " - Clase:" & e.clase)
        ' Recorremos la consulta para mostrar los alumnos
        With q
            For Each A As String In .ToList
                msgMatricula += A + vbCrLf
                cuentaMatricula += 1
                If cuentaMatricula > recuerda Then
                    ' .Count re-evaluates q to get the full number of lines.
                    msgMatricula += "... + " & .Count - cuentaMatricula
                    Exit For
                End If
            Next
        End With

        ' When Comun.Ventana is off, every message is still built but nothing is shown.
        If Comun.Ventana Then
            ' Alumnos de la última clase sin ficha y desde hace más de un año
            Try
                ' Called inside the Try, so a failure here reaches Comun.MsgError instead of the
                ' caller.
                Dim msgFicha As String = Ficharfaltante()

                Dim aviso As New avisog With {
                .Title = "Avisos: Faltan las Evaluaciones anteriores a " & FechaEval.Value.ToShortDateString,
                .textBox1 = msg,
                .textBox2 = msgPersonalizada,
                .textBox3 = msgFacturas,
                .textBox4 = msgTipoNivel,
                .textBox5 = msgExpediente,
                .textBox6 = msgMatricula,
                .textBox7 = msgFicha
            }
                Dim l As LayoutItem
                ' The order must match the item names li1 to li7 and textBox1 to textBox7.
                Dim textos() As String = {msg, msgPersonalizada, msgFacturas, msgTipoNivel, msgExpediente, msgMatricula, msgFicha}
                Dim cont As Integer = 0
                ' cont is raised before use, so the names run from li1 to li7 while the array
                ' indices run from 0 to 6.
                While cont < 7
                    cont += 1
                    l = aviso.FindName("li" + cont.ToString)
                    ' Only null or empty texts are hidden, which in practice affects the
                    ' personalised, record, enrolment and missing-file sections.
                    If String.IsNullOrEmpty(textos(cont - 1)) Then
                        l.Visibility = Visibility.Collapsed
                    End If
                End While
                aviso.ShowDialog()
            Catch ex As Exception
                ' On error only the message is shown, and the dialog does not open.
                Comun.MsgError(ex.Message)
            End Try
        End If
    End Sub

End Class
