Imports System.IO
Imports DevExpress.XtraReports.UserDesigner

''' <summary>
''' Save command of the report designer that ucPlantillas opens for the GRUPLA.AV- groups: the
''' template row is stored first (its idPlantilla names the file), then the report layout goes into
''' the template's ficheros record (TIPFIC.PLANTILLA) as "idPlantilla.repx".
''' </summary>
Public Class SaveCommandHandler
    Implements ICommandHandler

    Private ReadOnly apCL As tsWPF.ApCabLin
    Private ReadOnly Plantilla As plantillas
    Private ReadOnly Panel As XRDesignPanel
    Private ReadOnly bd As calnoriaEntities

    Public Sub New(apCL As tsWPF.ApCabLin, Plantilla As plantillas, Panel As XRDesignPanel, bd As calnoriaEntities)
        Me.apCL = apCL
        Me.Plantilla = Plantilla
        Me.Panel = Panel
        Me.bd = bd
    End Sub

    Public Sub HandleCommand(command As ReportCommand, args() As Object) Implements ICommandHandler.HandleCommand
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub
        If Not Plantilla.idFichero.HasValue Then
            Dim idtipofic = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.PLANTILLA").idEnumeracion
            Plantilla.ficheros = New ficheros With {.idTipo = idtipofic}
        End If
        Using ms As New MemoryStream
            Panel.Report.SaveLayout(ms)
            Plantilla.ficheros.Fichero = ms.ToArray
        End Using
        Plantilla.ficheros.Fecha = Now
        Plantilla.ficheros.Descripcion = Plantilla.Descripcion
        Plantilla.ficheros.NombreFichero = Plantilla.idPlantilla.ToString & ".repx"
        bd.SaveChanges()
    End Sub

    ''' <summary>Only the save commands are taken; the designer handles the rest itself.</summary>
    Public Function CanHandleCommand(command As ReportCommand, ByRef useNextHandler As Boolean) As Boolean Implements ICommandHandler.CanHandleCommand
        useNextHandler = Not (command = ReportCommand.SaveFile OrElse command = ReportCommand.SaveFileAs OrElse command = ReportCommand.SaveAll)
        Return Not useNextHandler
    End Function
End Class
