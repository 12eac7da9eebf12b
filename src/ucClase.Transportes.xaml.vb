' Flags a clash between a class's weekday hours and the pickup or drop-off transports assigned to
' its enrolled students. It reads the class from apCL.DataContext and each transport's time from
' bd.transportes, and it stops at the first clash found.
Imports System.Linq
Imports DevExpress.Xpf.Docking
Imports System.Windows.Controls
Imports System.Data.Entity
Imports System.Data.Entity.Validation
Imports System.Windows
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Core.Internal
Imports DevExpress.Charts.Native
Imports tsWPF
Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports DevExpress.Spreadsheet
Imports tsUtils
Imports DevExpress.Xpf.Spreadsheet
Imports bdGarlaVan
Imports DevExpress.Utils.Extensions
Imports DevExpress.DXperience.Demos
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Editors

Partial Public Class ucClase
    Inherits UserControl
    Implements IApCabLin





    ''' <summary>
    ''' Returns True at the first clash. If no student and weekday clashes, it returns the False set
    ''' on entry, which includes the case where the class has no students.
    ''' </summary>
    Private Function CompruebaTransportes() As Boolean
        ' The panel's DataContext is treated as a clases record, whose alumnosclases rows hold
        ' each student's per-day transport ids.
        Dim c As clases = apCL.DataContext
        CompruebaTransportes = False
        For Each cag In c.alumnosclases
            ' A pickup clashes when the transport arrives after the class starts: start 09:00 and
            ' pickup 09:15 gives True. A day is skipped when the class has no start time or the
            ' student has no pickup that day. First throws if the id matches no transport, and
            ' each check runs its own lookup.
            If c.HoraInicioLunes IsNot Nothing AndAlso cag.idTransporteRecogidaLunes IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteRecogidaLunes).Hora > c.HoraInicioLunes) Then Return True
            If c.HoraInicioMartes IsNot Nothing AndAlso cag.idTransporteRecogidaMartes IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteRecogidaMartes).Hora > c.HoraInicioMartes) Then Return True
            If c.HoraInicioMiercoles IsNot Nothing AndAlso cag.idTransporteRecogidaMiercoles IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteRecogidaMiercoles).Hora > c.HoraInicioMiercoles) Then Return True
            If c.HoraInicioJueves IsNot Nothing AndAlso cag.idTransporteRecogidaJueves IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteRecogidaJueves).Hora > c.HoraInicioJueves) Then Return True
            If c.HoraInicioViernes IsNot Nothing AndAlso cag.idTransporteRecogidaViernes IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteRecogidaViernes).Hora > c.HoraInicioViernes) Then Return True

            ' Drop-off is the mirror case: a transport leaving before the class ends clashes, so
            ' end 14:00 and drop-off 13:30 gives True.
            If c.HoraFinLunes IsNot Nothing AndAlso cag.idTransporteEntregaLunes IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteEntregaLunes).Hora < c.HoraFinLunes) Then Return True
            If c.HoraFinMartes IsNot Nothing AndAlso cag.idTransporteEntregaMartes IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteEntregaMartes).Hora < c.HoraFinMartes) Then Return True
            If c.HoraFinMiercoles IsNot Nothing AndAlso cag.idTransporteEntregaMiercoles IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteEntregaMiercoles).Hora < c.HoraFinMiercoles) Then Return True
            If c.HoraFinJueves IsNot Nothing AndAlso cag.idTransporteEntregaJueves IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteEntregaJueves).Hora < c.HoraFinJueves) Then Return True
            If c.HoraFinViernes IsNot Nothing AndAlso cag.idTransporteEntregaViernes IsNot Nothing AndAlso (bd.transportes.First(Function(x) x.idTransporte = cag.idTransporteEntregaViernes).Hora < c.HoraFinViernes) Then Return True
        Next
    End Function

End Class
