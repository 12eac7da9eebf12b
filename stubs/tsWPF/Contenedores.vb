' Stand-in for tsWPF (tsWPF assembly): the containers of the hosts (ContenedorCL of ApCabLin,
' ContenedorL of ApLineas): a toolbar (BarManager whose first bar holds the buttons, the template
' and action pickers and the buttons the screen's grids bring) above the screen.
Imports System.Windows.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors.Settings

Namespace tsWPF

    ''' <summary>What both containers offer: toolbar, New, Delete, Refresh, print and actions.</summary>
    Public MustInherit Class ContenedorAp
        Inherits DockPanel

        Protected ReadOnly Barra As New Bar With {.Caption = "Herramientas"}

        Public ReadOnly Property BarraBotones As New BarManager
        Public ReadOnly Property btNuevo As New BarButtonItem With {.Name = "btNuevo", .Content = "Nuevo", .Hint = "Nuevo"}
        Public ReadOnly Property btEliminar As New BarButtonItem With {.Name = "btEliminar", .Content = "Eliminar", .Hint = "Eliminar"}
        Public ReadOnly Property btActualizar As New BarButtonItem With {.Name = "btActualizar", .Content = "Actualizar", .Hint = "Actualizar"}
        ''' <summary>Templates to print (List(Of Plantilla)); the chosen one is bePlantilla.EditValue.</summary>
        Public ReadOnly Property cbPlantillaAImprimir As New ComboBoxEditSettings With {.DisplayMember = "Descripcion", .ValueMember = "idPlantilla"}
        Public ReadOnly Property bePlantilla As New BarEditItem With {.Name = "bePlantilla", .Content = "Plantilla", .EditWidth = 250}
        Public ReadOnly Property btImprimir As New BarButtonItem With {.Name = "btImprimir", .Content = "Imprimir", .Hint = "Imprimir la plantilla"}
        ''' <summary>Actions (List(Of Accion)); the chosen one is beAcciones.EditValue.</summary>
        Public ReadOnly Property cbAcciones As New ComboBoxEditSettings With {.DisplayMember = "Descripcion", .ValueMember = "idAccion"}
        Public ReadOnly Property beAcciones As New BarEditItem With {.Name = "beAcciones", .Content = "Acción", .EditWidth = 250}
        Public ReadOnly Property btEjecutar As New BarButtonItem With {.Name = "btEjecutar", .Content = "Ejecutar", .Hint = "Ejecutar la acción"}

        Protected Sub New(Pantalla As UIElement)
            bePlantilla.EditSettings = cbPlantillaAImprimir
            beAcciones.EditSettings = cbAcciones
            BarraBotones.Bars.Add(Barra)
            DockPanel.SetDock(BarraBotones, Dock.Top)
            Children.Add(BarraBotones)
            If Pantalla IsNot Nothing Then Children.Add(Pantalla)
        End Sub

        ''' <summary>Puts on the toolbar the bar items a grid brings (its ApLinBarButtonItems).</summary>
        Friend Sub AgregaBotonesRejilla(Rejilla As tsGridControl)
            Dim botones = Rejilla.ApLinBarButtonItems
            If TypeOf botones Is BarItem Then
                Agrega(CType(botones, BarItem))
            ElseIf TypeOf botones Is IEnumerable Then
                Agrega(CType(botones, IEnumerable).OfType(Of BarItem).ToArray)
            End If
        End Sub

        ''' <summary>Adds the item to the manager and a link to it at the end of the first bar.</summary>
        Protected Sub Agrega(ParamArray Elementos As BarItem())
            For Each elemento In Elementos
                BarraBotones.Items.Add(elemento)
                Dim enlace As BarItemLink
                If TypeOf elemento Is BarCheckItem Then
                    enlace = New BarCheckItemLink
                ElseIf TypeOf elemento Is BarButtonItem Then
                    enlace = New BarButtonItemLink
                Else
                    enlace = New BarItemLink
                End If
                enlace.BarItemName = elemento.Name
                Barra.ItemLinks.Add(enlace)
            Next
        End Sub
    End Class

    ''' <summary>The container of an ApCabLin (its ContenedorCL).</summary>
    Public Class ContenedorApCabLin
        Inherits ContenedorAp

        Public ReadOnly Property btGuardar As New BarButtonItem With {.Name = "btGuardar", .Content = "Guardar", .Hint = "Guardar"}
        ''' <summary>Shows the state of the record.</summary>
        Public ReadOnly Property siEstado As New BarStaticItem With {.Name = "siEstado"}

        Public Sub New(Pantalla As UIElement)
            MyBase.New(Pantalla)
            Agrega(btNuevo, btGuardar, btEliminar, btActualizar, bePlantilla, btImprimir, beAcciones, btEjecutar, siEstado)
        End Sub
    End Class

    ''' <summary>The container of an ApLineas (its ContenedorL).</summary>
    Public Class ContenedorApLineas
        Inherits ContenedorAp

        ''' <summary>Switches the selection column of the main grid on and off.</summary>
        Public ReadOnly Property btSeleccionar As New BarCheckItem With {.Name = "btSeleccionar", .Content = "Seleccionar", .Hint = "Selección múltiple"}
        Public ReadOnly Property btInvertir As New BarButtonItem With {.Name = "btInvertir", .Content = "Invertir", .Hint = "Invertir la selección"}
        Public ReadOnly Property btExportar As New BarButtonItem With {.Name = "btExportar", .Content = "Exportar", .Hint = "Exportar a Excel"}

        Public Sub New(Pantalla As UIElement)
            MyBase.New(Pantalla)
            Agrega(btNuevo, btEliminar, btActualizar, btSeleccionar, btInvertir, bePlantilla, btImprimir, beAcciones, btEjecutar, btExportar)
        End Sub
    End Class

End Namespace
