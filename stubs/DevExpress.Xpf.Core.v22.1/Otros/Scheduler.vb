' Stand-in for DevExpress.XtraScheduler (appointments, labels, event arguments) and DevExpress.Xpf.Scheduler
' (SchedulerControl, SchedulerStorage, the appointment form controller and commands). Appointments are
' read from the storage's DataSource through its mappings; nothing is drawn.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace DevExpress.XtraScheduler

    ''' <summary>
    ''' Only Day and WorkWeek exist here; the DevExpress enum also has other views, such as Week,
    ''' Month and Timeline.
    ''' </summary>
    Public Enum SchedulerViewType
        Day
        WorkWeek
    End Enum

    Public Class CustomFieldCollection
        Private ReadOnly _campos As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(name As String) As Object
            Get
                Dim v As Object = Nothing
                Return If(_campos.TryGetValue(name, v), v, Nothing)
            End Get
            Set(value As Object)
                _campos(name) = value
            End Set
        End Property

        Friend Sub CopiaDe(otra As CustomFieldCollection)
            _campos.Clear()
            For Each par In otra._campos
                _campos(par.Key) = par.Value
            Next
        End Sub
    End Class

    Public Interface IPersistentObject
        ReadOnly Property Id As Object
        ReadOnly Property CustomFields As CustomFieldCollection
        Function GetSourceObject(storage As Object) As Object
    End Interface

    Public Interface Appointment
        Inherits IPersistentObject
        Property Start As DateTime
        Property [End] As DateTime
        Property Subject As String
    End Interface

    Public Interface IAppointmentLabel
    End Interface

    Public Class AppointmentOperationEventArgs
        Inherits EventArgs

        Public Sub New(apt As Appointment)
            Appointment = apt
        End Sub

        Public ReadOnly Property Appointment As Appointment
        Public Property Allow As Boolean = True
    End Class

    Public Class AppointmentResizeEventArgs
        Inherits EventArgs

        Public Sub New(editedAppointment As Appointment)
            Me.EditedAppointment = editedAppointment
        End Sub

        Public ReadOnly Property EditedAppointment As Appointment
        Public Property Allow As Boolean = True
        Public Property Handled As Boolean
    End Class

    Public Class AppointmentDragEventArgs
        Inherits EventArgs

        Public Sub New(editedAppointment As Appointment)
            Me.EditedAppointment = editedAppointment
        End Sub

        Public ReadOnly Property EditedAppointment As Appointment
    End Class

    Public Delegate Sub AppointmentOperationEventHandler(sender As Object, e As AppointmentOperationEventArgs)
    Public Delegate Sub AppointmentResizeEventHandler(sender As Object, e As AppointmentResizeEventArgs)
    Public Delegate Sub AppointmentDragEventHandler(sender As Object, e As AppointmentDragEventArgs)

End Namespace

Namespace DevExpress.Xpf.Scheduler

    ''' <summary>An appointment read from a row of the data source.</summary>
    Public Class AppointmentItem
        Implements DevExpress.XtraScheduler.Appointment

        Private ReadOnly _id As Object
        Private ReadOnly _origen As Object

        Public Sub New(id As Object, origen As Object)
            _id = id
            _origen = origen
        End Sub

        Public ReadOnly Property Id As Object Implements DevExpress.XtraScheduler.IPersistentObject.Id
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property CustomFields As New DevExpress.XtraScheduler.CustomFieldCollection Implements DevExpress.XtraScheduler.IPersistentObject.CustomFields
        Public Property Start As DateTime Implements DevExpress.XtraScheduler.Appointment.Start
        Public Property [End] As DateTime Implements DevExpress.XtraScheduler.Appointment.End
        Public Property Subject As String Implements DevExpress.XtraScheduler.Appointment.Subject

        Public Function GetSourceObject(storage As Object) As Object Implements DevExpress.XtraScheduler.IPersistentObject.GetSourceObject
            Return _origen
        End Function

        Friend Function Copia() As AppointmentItem
            Dim c As New AppointmentItem(_id, _origen) With {.Start = Start, .End = [End], .Subject = Subject}
            c.CustomFields.CopiaDe(CustomFields)
            Return c
        End Function

        Friend Sub CopiaDe(otra As DevExpress.XtraScheduler.Appointment)
            Start = otra.Start
            [End] = otra.End
            Subject = otra.Subject
            CustomFields.CopiaDe(otra.CustomFields)
        End Sub
    End Class

    Public Class AppointmentLabel
        Implements DevExpress.XtraScheduler.IAppointmentLabel
    End Class

    Public Class AppointmentLabelCollection
        Inherits Collection(Of DevExpress.XtraScheduler.IAppointmentLabel)

        ''' <summary>
        ''' Every argument is ignored and an empty label is returned, whereas DevExpress builds the
        ''' label with the given id, display name, caption and color.
        ''' </summary>
        Public Function CreateNewLabel(id As Object, displayName As String, menuCaption As String, color As Color) As DevExpress.XtraScheduler.IAppointmentLabel
            Return New AppointmentLabel
        End Function
    End Class

    Public Class AppointmentStatusCollection
        Inherits Collection(Of Object)
    End Class

    ''' <summary>Which member of a data-source row holds each appointment property.</summary>
    Public Class AppointmentMapping
        Inherits DependencyObject

        Public Property AppointmentId As String
        Public Property Start As String
        Public Property [End] As String
        Public Property Subject As String
        Public Property Description As String
        Public Property Location As String
        Public Property Label As String
        Public Property Status As String
    End Class

    Public Class SchedulerCustomFieldMapping
        Inherits DependencyObject

        Public Property Name As String
        Public Property Member As String
    End Class

    Public Class AppointmentStorage
        Inherits DependencyObject

        Public Property DataSource As Object
        Public Property Mappings As New AppointmentMapping
        Public ReadOnly Property CustomFieldMappings As New ObservableCollection(Of SchedulerCustomFieldMapping)
        Public ReadOnly Property Labels As New AppointmentLabelCollection
        Public ReadOnly Property Statuses As New AppointmentStatusCollection

        ''' <summary>The appointments of the data source's rows, as the mappings read them.</summary>
        Public ReadOnly Property Items As IList(Of DevExpress.XtraScheduler.Appointment)
            Get
                ' The list is rebuilt from DataSource on each read, so changes made to a returned
                ' appointment are lost on the next read; DevExpress storage keeps its appointment
                ' objects.
                Dim lista As New List(Of DevExpress.XtraScheduler.Appointment)
                If TypeOf DataSource IsNot IEnumerable Then Return lista
                For Each fila In CType(DataSource, IEnumerable)
                    lista.Add(LeeCita(fila))
                Next
                Return lista
            End Get
        End Property

        Public Function GetAppointmentById(id As Object) As DevExpress.XtraScheduler.Appointment
            Return Items.FirstOrDefault(Function(a) Object.Equals(a.Id, id) OrElse (a.Id IsNot Nothing AndAlso id IsNot Nothing AndAlso a.Id.ToString() = id.ToString()))
        End Function

        ''' <summary>
        ''' Only the id, Start, End, Subject and custom-field mappings are read; the Description,
        ''' Location, Label and Status mappings are ignored, unlike DevExpress, which fills those
        ''' properties too.
        ''' </summary>
        Private Function LeeCita(fila As Object) As AppointmentItem
            Dim cita As New AppointmentItem(Lee(fila, Mappings.AppointmentId), fila)
            Dim v = Lee(fila, Mappings.Start)
            If TypeOf v Is DateTime Then cita.Start = CDate(v)
            v = Lee(fila, Mappings.End)
            If TypeOf v Is DateTime Then cita.End = CDate(v)
            cita.Subject = Convert.ToString(Lee(fila, Mappings.Subject))
            For Each m In CustomFieldMappings
                cita.CustomFields(m.Name) = Lee(fila, m.Member)
            Next
            Return cita
        End Function

        Private Shared Function Lee(fila As Object, miembro As String) As Object
            If fila Is Nothing OrElse String.IsNullOrEmpty(miembro) Then Return Nothing
            Dim p = TypeDescriptor.GetProperties(fila).Find(miembro, True)
            Return If(p Is Nothing, Nothing, p.GetValue(fila))
        End Function
    End Class

    Public Class ResourceStorage
        Inherits DependencyObject

        Public Property DataSource As Object
    End Class

    Public Class SchedulerStorage
        Inherits DependencyObject

        Private _actualizando As Integer

        Public Property AppointmentStorage As New AppointmentStorage
        Public Property ResourceStorage As New ResourceStorage

        ''' <summary>
        ''' Here the two calls only move a counter that nothing reads; DevExpress holds back change
        ''' notifications until the last EndUpdate.
        ''' </summary>
        Public Sub BeginUpdate()
            _actualizando += 1
        End Sub

        Public Sub EndUpdate()
            If _actualizando > 0 Then _actualizando -= 1
        End Sub
    End Class

    Public Class EditAppointmentFormEventArgs
        Inherits EventArgs

        Public Sub New(apt As DevExpress.XtraScheduler.Appointment)
            Appointment = apt
        End Sub

        Public ReadOnly Property Appointment As DevExpress.XtraScheduler.Appointment
        Public Property Form As Control
    End Class

    Public Class SchedulerMenuEventArgs
        Inherits EventArgs

        Public Sub New(menu As DevExpress.Xpf.Bars.PopupMenu)
            Me.Menu = menu
        End Sub

        Public ReadOnly Property Menu As DevExpress.Xpf.Bars.PopupMenu
    End Class

    Public Delegate Sub EditAppointmentFormEventHandler(sender As Object, e As EditAppointmentFormEventArgs)
    Public Delegate Sub SchedulerMenuEventHandler(sender As Object, e As SchedulerMenuEventArgs)

    ''' <summary>The calendar: its storage, active view and the events the screens handle.</summary>
    Public Class SchedulerControl
        Inherits Control

        Public Property Storage As New SchedulerStorage
        Public Property ActiveViewType As DevExpress.XtraScheduler.SchedulerViewType = DevExpress.XtraScheduler.SchedulerViewType.Day

        ''' <summary>
        ''' No event of this control is ever raised in this stub, whereas DevExpress raises them as
        ''' the user creates, drags or resizes appointments and opens menus or edit forms.
        ''' </summary>
        Public Event AllowAppointmentCreate As DevExpress.XtraScheduler.AppointmentOperationEventHandler
        Public Event AllowAppointmentDrag As DevExpress.XtraScheduler.AppointmentOperationEventHandler
        Public Event AppointmentDrop As DevExpress.XtraScheduler.AppointmentDragEventHandler
        Public Event AppointmentResizing As DevExpress.XtraScheduler.AppointmentResizeEventHandler
        Public Event AppointmentResized As DevExpress.XtraScheduler.AppointmentResizeEventHandler
        Public Event PopupMenuShowing As SchedulerMenuEventHandler
        Public Event EditAppointmentFormShowing As EditAppointmentFormEventHandler
    End Class

    ''' <summary>Commands of the scheduler's bars.</summary>
    Public Class SchedulerUICommand
        ''' <summary>
        ''' The commands have no bindings here, so executing one does nothing; in DevExpress they
        ''' navigate and switch the scheduler's views.
        ''' </summary>
        Private Shared Function Comando(nombre As String) As RoutedUICommand
            Return New RoutedUICommand(nombre, nombre, GetType(SchedulerUICommand))
        End Function

        Public Shared ReadOnly Property NavigateViewBackward As ICommand = Comando("NavigateViewBackward")
        Public Shared ReadOnly Property NavigateViewForward As ICommand = Comando("NavigateViewForward")
        Public Shared ReadOnly Property GotoToday As ICommand = Comando("GotoToday")
        Public Shared ReadOnly Property ViewZoomIn As ICommand = Comando("ViewZoomIn")
        Public Shared ReadOnly Property ViewZoomOut As ICommand = Comando("ViewZoomOut")
        Public Shared ReadOnly Property SwitchToDayView As ICommand = Comando("SwitchToDayView")
        Public Shared ReadOnly Property SwitchToWorkWeekView As ICommand = Comando("SwitchToWorkWeekView")
        Public Shared ReadOnly Property SwitchToWeekView As ICommand = Comando("SwitchToWeekView")
        Public Shared ReadOnly Property SwitchToFullWeekView As ICommand = Comando("SwitchToFullWeekView")
        Public Shared ReadOnly Property SwitchToMonthView As ICommand = Comando("SwitchToMonthView")
        Public Shared ReadOnly Property SwitchToTimelineView As ICommand = Comando("SwitchToTimelineView")
    End Class

End Namespace

Namespace DevExpress.Xpf.Scheduler.UI

    ''' <summary>Title and closing of an appointment edit form.</summary>
    Public NotInheritable Class SchedulerFormBehavior
        Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.RegisterAttached("Title", GetType(String), GetType(SchedulerFormBehavior))

        Public Shared Sub SetTitle(element As DependencyObject, value As String)
            element.SetValue(TitleProperty, value)
        End Sub

        ''' <summary>Closes the window that holds the form, if it is shown in one.</summary>
        Public Shared Sub Close(element As DependencyObject, applyChanges As Boolean)
            Dim w = Window.GetWindow(element)
            If w IsNot Nothing Then w.Close()
        End Sub
    End Class

    ''' <summary>Edits a copy of an appointment; ApplyChanges copies it back.</summary>
    Public Class AppointmentFormController
        Private ReadOnly _copia As AppointmentItem

        Public Sub New(control As SchedulerControl, apt As DevExpress.XtraScheduler.Appointment)
            Me.Control = control
            SourceAppointment = apt
            Dim item = TryCast(apt, AppointmentItem)
            _copia = If(item IsNot Nothing, item.Copia(), New AppointmentItem(apt.Id, apt.GetSourceObject(Nothing)))
            If item Is Nothing Then _copia.CopiaDe(apt)
            DisplayEnd = apt.End
            DisplayEndDate = apt.End.Date
            DisplayEndTime = apt.End.TimeOfDay
        End Sub

        Public ReadOnly Property Control As SchedulerControl
        Public ReadOnly Property SourceAppointment As DevExpress.XtraScheduler.Appointment

        Public ReadOnly Property EditedAppointmentCopy As DevExpress.XtraScheduler.Appointment
            Get
                Return _copia
            End Get
        End Property

        Public ReadOnly Property IsNewAppointment As Boolean
            Get
                Return SourceAppointment.Id Is Nothing
            End Get
        End Property

        ''' <summary>End of the edited copy.</summary>
        Public Property [End] As DateTime
            Get
                Return _copia.End
            End Get
            Set(value As DateTime)
                _copia.End = value
            End Set
        End Property

        Public Property DisplayEnd As DateTime
        Public Property DisplayEndDate As DateTime
        Public Property DisplayEndTime As TimeSpan

        Public Overridable Function IsAppointmentChanged() As Boolean
            ' Only End, Start and Subject are compared here; custom fields and other appointment
            ' properties are not checked, unlike DevExpress.
            Return _copia.End <> SourceAppointment.End OrElse _copia.Start <> SourceAppointment.Start OrElse Not Object.Equals(_copia.Subject, SourceAppointment.Subject)
        End Function

        ''' <summary>
        ''' The copy goes back only to a source that is an AppointmentItem; any other appointment is
        ''' left unchanged, while DevExpress applies the edits to the source appointment.
        ''' </summary>
        Public Sub ApplyChanges()
            Dim destino = TryCast(SourceAppointment, AppointmentItem)
            If destino IsNot Nothing Then destino.CopiaDe(_copia)
        End Sub
    End Class

End Namespace
