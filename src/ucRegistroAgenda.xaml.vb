' Provides the scheduler's edit form for agenda entries, plus a controller subclass that exposes
' two custom appointment fields. The form takes the scheduler, the appointment and a callback, and
' builds a CustomAppointmentFormController over them. On accept it applies the edits inside a
' storage update and moves the end onto the start's day. It then applies the edits again, runs the
' callback with the appointment and closes. Cancel only closes, so edits made on the controller's
' copy are dropped. The Modificable custom field decides whether accepting is possible at all.
Imports DevExpress.Data.Async
Imports DevExpress.Xpf.Scheduler
Imports DevExpress.Xpf.Scheduler.UI
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.iCalendar.Components
Imports DevExpress.XtraScheduler.UI
Imports GarlaVan.AgendaAcademia

''' <summary>
''' ucRegistroAgenda: se usa como formulario de edición de Eventos/Citas del calendario
''' </summary>
Partial Public Class ucRegistroAgenda : Inherits System.Windows.Controls.UserControl
  ''' <summary>
  ''' Optional callback that receives the appointment after its changes are stored; it may be
  ''' Nothing.
  ''' </summary>
  Private FuncionDelegadoDespuesEditar As DelegadoDespuesEditar

  ''' <summary>
  ''' Controller, Control and Appointment have private setters and are assigned only in the
  ''' constructor.
  ''' </summary>
  Public Property Controller() As CustomAppointmentFormController
    Get
      Return Me.privateController
    End Get
    Private Set(ByVal value As CustomAppointmentFormController)
      Me.privateController = value
    End Set
  End Property
  Private privateController As CustomAppointmentFormController
  Public Property Control() As SchedulerControl
    Get
      Return Me.privateControl
    End Get
    Private Set(ByVal value As SchedulerControl)
      Me.privateControl = value
    End Set
  End Property
  Private privateControl As SchedulerControl
  Public Property Appointment() As Appointment
    Get
      Return Me.privateAppointment
    End Get
    Private Set(ByVal value As Appointment)
      Me.privateAppointment = value
    End Set
  End Property
  Private privateAppointment As Appointment
  ''' <summary>
  ''' Uses the long time pattern of the current culture, so the mask follows the user's regional
  ''' settings.
  ''' </summary>
  Public ReadOnly Property TimeEditMask() As String
    Get
      Return System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern
    End Get
  End Property


  ''' <summary>
  ''' Throws ArgumentNullException when either the scheduler or the appointment is Nothing, before
  ''' any state is assigned.
  ''' </summary>
  Public Sub New(ByVal control As SchedulerControl, ByVal apt As Appointment, ByVal DelegadoDespuesEditar As DelegadoDespuesEditar)

    InitializeComponent()

    If control Is Nothing OrElse apt Is Nothing Then _
      Throw New ArgumentNullException("control")
    If control Is Nothing OrElse apt Is Nothing Then _
      Throw New ArgumentNullException("apt")

    Me.Control = control

    ' The controller edits a copy of apt; the appointment itself changes only when ApplyChanges
    ' runs.
    Me.Controller = New CustomAppointmentFormController(control, apt)
    Appointment = apt
    FuncionDelegadoDespuesEditar = DelegadoDespuesEditar
    ' The form's editors bind to Controller, so the form is their DataContext once Controller exists.
    DataContext = Me

  End Sub

  Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    ' Only existing appointments show their subject in the title; new ones get a fixed title.
    If Controller.IsNewAppointment Then
      SchedulerFormBehavior.SetTitle(Me, "Nuevo Registro de Agenda")
    Else
      SchedulerFormBehavior.SetTitle(Me, "Registro de Agenda - [" & Appointment.Subject & "]")
    End If

    ' Accept stays disabled unless Modificable is True, so read-only entries can only be
    ' cancelled.
    btAceptar.IsEnabled = Controller.Modificable

  End Sub

  Private Sub Ok_button_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btAceptar.Click

    ' BeginUpdate and EndUpdate bracket both ApplyChanges calls, so the storage receives them as
    ' one batch.
    Me.Controller.Control.Storage.BeginUpdate()
    Me.Controller.ApplyChanges()

    ' el día y la hora de fin queda mal, porque solo cambia la hora
    Controller.End = New DateTime(Appointment.Start.Date.Year, Appointment.Start.Date.Month, Appointment.Start.Date.Day, Controller.DisplayEndTime.Hours, Controller.DisplayEndTime.Minutes, 0)
    ' If the appointment starts at 10:00 and the end time editor shows 11:30, End becomes 11:30:00
    ' on the start's day with the seconds dropped; the display end and end date are then set to
    ' the same value.
    Controller.DisplayEnd = Controller.End
    Controller.DisplayEndDate = Controller.End
    ' The rebuilt end is on the edited copy, so it is applied to the appointment too.
    Me.Controller.ApplyChanges()
    Me.Controller.Control.Storage.EndUpdate()

    ' Runs after EndUpdate, so the callback sees the stored appointment with its rebuilt end.
    If Not FuncionDelegadoDespuesEditar Is Nothing Then
      FuncionDelegadoDespuesEditar.Invoke(Appointment)
    End If

    ' Closing with True marks the form as accepted, whereas Cancel closes with False without
    ' applying anything.
    SchedulerFormBehavior.Close(Me, True)

  End Sub

  Private Sub Cancel_button_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    SchedulerFormBehavior.Close(Me, False)
  End Sub

End Class

''' <summary>
''' Exposes the Modificable and Profesor custom fields of the edited copy as properties the form can
''' bind to.
''' </summary>
Public Class CustomAppointmentFormController : Inherits AppointmentFormController

  Public Sub New(ByVal control As SchedulerControl, ByVal apt As Appointment)
    MyBase.New(control, apt)
  End Sub

  ''' <summary>
  ''' Reads and writes go to EditedAppointmentCopy, so a value reaches the appointment only through
  ''' ApplyChanges.
  ''' </summary>
  Public Property Modificable() As Boolean
    Get
      Return GetModificable(EditedAppointmentCopy)
    End Get
    Set(ByVal value As Boolean)
      DirectCast(EditedAppointmentCopy, IPersistentObject).CustomFields("Modificable") = value
    End Set
  End Property

  Public Property Profesor() As String
    Get
      Return GetProfesor(EditedAppointmentCopy)
    End Get
    Set(ByVal value As String)
      DirectCast(EditedAppointmentCopy, IPersistentObject).CustomFields("Profesor") = value
    End Set
  End Property

  ''' <summary>
  ''' Both branches return True, so the form treats the appointment as changed even when the base
  ''' class finds no edits.
  ''' </summary>
  Public Overrides Function IsAppointmentChanged() As Boolean
    If MyBase.IsAppointmentChanged() Then
      Return True
    End If
    Return True
  End Function

  Protected Function GetModificable(ByVal apt As Appointment) As Boolean
    ' Convert.ToBoolean turns a missing field into False, so an appointment without Modificable
    ' cannot be accepted.
    Return Convert.ToBoolean(DirectCast(apt, IPersistentObject).CustomFields("Modificable"))

  End Function

  Protected Function GetProfesor(ByVal apt As Appointment) As String
    Return Convert.ToString(DirectCast(apt, IPersistentObject).CustomFields("Profesor"))
  End Function

End Class
