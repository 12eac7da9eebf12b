' Entidades de GarlaVan: una clase por tabla (y la vista vf_alumnosextendidos), con las claves,
' columnas y navegaciones que usa el programa. Las navegaciones son Overridable para que EF cree
' proxies con carga diferida; las colecciones son ICollection que empiezan como ObservableCollection
' (EF carga en ellas), y avisan a las rejillas de las filas añadidas o quitadas.
' Clave y clave ajena por atributo; el nombre de la tabla es el de la clase (<Table>).
' Cada propiedad mapeada se escribe igual: un campo privado y un Set que llama a Entidad.Asignar,
' que avisa del cambio (PropertyChanged) a las pantallas enlazadas.
' Los miembros calculados (no mapeados) están en EntidadesParciales.vb.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Runtime.CompilerServices

''' <summary>Base de las entidades: avisa de cada cambio de valor de sus propiedades, para que los
''' enlaces de las pantallas muestren lo que el código asigna (también un objeto de navegación
''' nuevo). No es parte del modelo: Contexto la excluye (Ignore).</summary>
Public MustInherit Class Entidad
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>Guarda valor en campo y, si ha cambiado, lanza PropertyChanged con el nombre de la
    ''' propiedad que llama.</summary>
    Protected Sub Asignar(Of T)(ByRef campo As T, valor As T, <CallerMemberName> Optional propiedad As String = Nothing)
        If Object.Equals(campo, valor) Then Return
        campo = valor
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propiedad))
    End Sub
End Class

<Table("agenda")> Partial Public Class agenda
    Inherits Entidad

    Private _idAgenda As Integer
    <Key> Public Property idAgenda As Integer
        Get
            Return _idAgenda
        End Get
        Set(value As Integer)
            Asignar(_idAgenda, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _DiaNoLectivo As Boolean
    Public Property DiaNoLectivo As Boolean
        Get
            Return _DiaNoLectivo
        End Get
        Set(value As Boolean)
            Asignar(_DiaNoLectivo, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _Objetivos As String
    Public Property Objetivos As String
        Get
            Return _Objetivos
        End Get
        Set(value As String)
            Asignar(_Objetivos, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _objetivosdiarios As ICollection(Of objetivosdiarios) = New ObservableCollection(Of objetivosdiarios)
    <InverseProperty("agenda")> Public Overridable Property objetivosdiarios As ICollection(Of objetivosdiarios)
        Get
            Return _objetivosdiarios
        End Get
        Set(value As ICollection(Of objetivosdiarios))
            Asignar(_objetivosdiarios, value)
        End Set
    End Property
End Class

<Table("agendagruposalumnos")> Partial Public Class agendagruposalumnos
    Inherits Entidad

    Private _idAgendaGrupoAlumnos As Integer
    <Key> Public Property idAgendaGrupoAlumnos As Integer
        Get
            Return _idAgendaGrupoAlumnos
        End Get
        Set(value As Integer)
            Asignar(_idAgendaGrupoAlumnos, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("albaranestrabajo")> Partial Public Class albaranestrabajo
    Inherits Entidad

    Private _idAlbaran As Integer
    <Key> Public Property idAlbaran As Integer
        Get
            Return _idAlbaran
        End Get
        Set(value As Integer)
            Asignar(_idAlbaran, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _FechaTrabajo As Date?
    Public Property FechaTrabajo As Date?
        Get
            Return _FechaTrabajo
        End Get
        Set(value As Date?)
            Asignar(_FechaTrabajo, value)
        End Set
    End Property

    Private _HoraInicio As TimeSpan?
    Public Property HoraInicio As TimeSpan?
        Get
            Return _HoraInicio
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicio, value)
        End Set
    End Property

    Private _HoraFin As TimeSpan?
    Public Property HoraFin As TimeSpan?
        Get
            Return _HoraFin
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFin, value)
        End Set
    End Property

    Private _NumeroHoras As Decimal?
    Public Property NumeroHoras As Decimal?
        Get
            Return _NumeroHoras
        End Get
        Set(value As Decimal?)
            Asignar(_NumeroHoras, value)
        End Set
    End Property

    Private _Precio As Decimal?
    Public Property Precio As Decimal?
        Get
            Return _Precio
        End Get
        Set(value As Decimal?)
            Asignar(_Precio, value)
        End Set
    End Property

    Private _Importe As Decimal?
    Public Property Importe As Decimal?
        Get
            Return _Importe
        End Get
        Set(value As Decimal?)
            Asignar(_Importe, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _ImpartidaEn As String
    Public Property ImpartidaEn As String
        Get
            Return _ImpartidaEn
        End Get
        Set(value As String)
            Asignar(_ImpartidaEn, value)
        End Set
    End Property

    Private _idCliente As Integer?
    Public Property idCliente As Integer?
        Get
            Return _idCliente
        End Get
        Set(value As Integer?)
            Asignar(_idCliente, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _clientes As clientes
    <ForeignKey("idCliente")> Public Overridable Property clientes As clientes
        Get
            Return _clientes
        End Get
        Set(value As clientes)
            Asignar(_clientes, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _detallesfacturas As ICollection(Of detallesfacturas) = New ObservableCollection(Of detallesfacturas)
    <InverseProperty("albaranestrabajo")> Public Overridable Property detallesfacturas As ICollection(Of detallesfacturas)
        Get
            Return _detallesfacturas
        End Get
        Set(value As ICollection(Of detallesfacturas))
            Asignar(_detallesfacturas, value)
        End Set
    End Property
End Class

<Table("alumnos")> Partial Public Class alumnos
    Inherits Entidad

    Private _idAlumno As Integer
    <Key> Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _Apellidos As String
    Public Property Apellidos As String
        Get
            Return _Apellidos
        End Get
        Set(value As String)
            Asignar(_Apellidos, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _Codigo2 As String
    Public Property Codigo2 As String
        Get
            Return _Codigo2
        End Get
        Set(value As String)
            Asignar(_Codigo2, value)
        End Set
    End Property

    Private _DocumentoIdentidad As String
    Public Property DocumentoIdentidad As String
        Get
            Return _DocumentoIdentidad
        End Get
        Set(value As String)
            Asignar(_DocumentoIdentidad, value)
        End Set
    End Property

    Private _Sexo As String
    Public Property Sexo As String
        Get
            Return _Sexo
        End Get
        Set(value As String)
            Asignar(_Sexo, value)
        End Set
    End Property

    Private _FechaNacimiento As Date?
    Public Property FechaNacimiento As Date?
        Get
            Return _FechaNacimiento
        End Get
        Set(value As Date?)
            Asignar(_FechaNacimiento, value)
        End Set
    End Property

    Private _Direccion As String
    Public Property Direccion As String
        Get
            Return _Direccion
        End Get
        Set(value As String)
            Asignar(_Direccion, value)
        End Set
    End Property

    Private _CodigoPostal As String
    Public Property CodigoPostal As String
        Get
            Return _CodigoPostal
        End Get
        Set(value As String)
            Asignar(_CodigoPostal, value)
        End Set
    End Property

    Private _CodigoMunicipio As String
    Public Property CodigoMunicipio As String
        Get
            Return _CodigoMunicipio
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipio, value)
        End Set
    End Property

    Private _Tlf1 As String
    Public Property Tlf1 As String
        Get
            Return _Tlf1
        End Get
        Set(value As String)
            Asignar(_Tlf1, value)
        End Set
    End Property

    Private _Tlf2 As String
    Public Property Tlf2 As String
        Get
            Return _Tlf2
        End Get
        Set(value As String)
            Asignar(_Tlf2, value)
        End Set
    End Property

    Private _Tlf3 As String
    Public Property Tlf3 As String
        Get
            Return _Tlf3
        End Get
        Set(value As String)
            Asignar(_Tlf3, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _EmailAlumno As String
    Public Property EmailAlumno As String
        Get
            Return _EmailAlumno
        End Get
        Set(value As String)
            Asignar(_EmailAlumno, value)
        End Set
    End Property

    Private _FechaAlta As Date?
    Public Property FechaAlta As Date?
        Get
            Return _FechaAlta
        End Get
        Set(value As Date?)
            Asignar(_FechaAlta, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _FechaPrimeraMatricula As Date?
    Public Property FechaPrimeraMatricula As Date?
        Get
            Return _FechaPrimeraMatricula
        End Get
        Set(value As Date?)
            Asignar(_FechaPrimeraMatricula, value)
        End Set
    End Property

    Private _idCausaBaja As Integer?
    Public Property idCausaBaja As Integer?
        Get
            Return _idCausaBaja
        End Get
        Set(value As Integer?)
            Asignar(_idCausaBaja, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idCentroEstudiosActual As Integer?
    Public Property idCentroEstudiosActual As Integer?
        Get
            Return _idCentroEstudiosActual
        End Get
        Set(value As Integer?)
            Asignar(_idCentroEstudiosActual, value)
        End Set
    End Property

    Private _CursoActual As String
    Public Property CursoActual As String
        Get
            Return _CursoActual
        End Get
        Set(value As String)
            Asignar(_CursoActual, value)
        End Set
    End Property

    Private _LetraCursoActual As String
    Public Property LetraCursoActual As String
        Get
            Return _LetraCursoActual
        End Get
        Set(value As String)
            Asignar(_LetraCursoActual, value)
        End Set
    End Property

    Private _idFormaPago As Integer?
    Public Property idFormaPago As Integer?
        Get
            Return _idFormaPago
        End Get
        Set(value As Integer?)
            Asignar(_idFormaPago, value)
        End Set
    End Property

    Private _idTipoIRPF As Integer?
    Public Property idTipoIRPF As Integer?
        Get
            Return _idTipoIRPF
        End Get
        Set(value As Integer?)
            Asignar(_idTipoIRPF, value)
        End Set
    End Property

    Private _IBAN As String
    Public Property IBAN As String
        Get
            Return _IBAN
        End Get
        Set(value As String)
            Asignar(_IBAN, value)
        End Set
    End Property

    Private _TitularCuentaBancaria As String
    Public Property TitularCuentaBancaria As String
        Get
            Return _TitularCuentaBancaria
        End Get
        Set(value As String)
            Asignar(_TitularCuentaBancaria, value)
        End Set
    End Property

    Private _FechaMandato As Date?
    Public Property FechaMandato As Date?
        Get
            Return _FechaMandato
        End Get
        Set(value As Date?)
            Asignar(_FechaMandato, value)
        End Set
    End Property

    Private _idSerieFacturaEspecifica As Integer?
    Public Property idSerieFacturaEspecifica As Integer?
        Get
            Return _idSerieFacturaEspecifica
        End Get
        Set(value As Integer?)
            Asignar(_idSerieFacturaEspecifica, value)
        End Set
    End Property

    Private _RazonSocialFacturacion As String
    Public Property RazonSocialFacturacion As String
        Get
            Return _RazonSocialFacturacion
        End Get
        Set(value As String)
            Asignar(_RazonSocialFacturacion, value)
        End Set
    End Property

    Private _DocumentoIdentidadFacturacion As String
    Public Property DocumentoIdentidadFacturacion As String
        Get
            Return _DocumentoIdentidadFacturacion
        End Get
        Set(value As String)
            Asignar(_DocumentoIdentidadFacturacion, value)
        End Set
    End Property

    Private _DireccionFacturacion As String
    Public Property DireccionFacturacion As String
        Get
            Return _DireccionFacturacion
        End Get
        Set(value As String)
            Asignar(_DireccionFacturacion, value)
        End Set
    End Property

    Private _CodigoPostalFacturacion As String
    Public Property CodigoPostalFacturacion As String
        Get
            Return _CodigoPostalFacturacion
        End Get
        Set(value As String)
            Asignar(_CodigoPostalFacturacion, value)
        End Set
    End Property

    Private _CodigoMunicipioFacturacion As String
    Public Property CodigoMunicipioFacturacion As String
        Get
            Return _CodigoMunicipioFacturacion
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipioFacturacion, value)
        End Set
    End Property

    Private _NombreMadre As String
    Public Property NombreMadre As String
        Get
            Return _NombreMadre
        End Get
        Set(value As String)
            Asignar(_NombreMadre, value)
        End Set
    End Property

    Private _NombrePadre As String
    Public Property NombrePadre As String
        Get
            Return _NombrePadre
        End Get
        Set(value As String)
            Asignar(_NombrePadre, value)
        End Set
    End Property

    Private _idFicheroFoto As Integer?
    Public Property idFicheroFoto As Integer?
        Get
            Return _idFicheroFoto
        End Get
        Set(value As Integer?)
            Asignar(_idFicheroFoto, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _centrosescolares As centrosescolares
    <ForeignKey("idCentroEstudiosActual")> Public Overridable Property centrosescolares As centrosescolares
        Get
            Return _centrosescolares
        End Get
        Set(value As centrosescolares)
            Asignar(_centrosescolares, value)
        End Set
    End Property

    Private _municipios As municipios
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
        Get
            Return _municipios
        End Get
        Set(value As municipios)
            Asignar(_municipios, value)
        End Set
    End Property

    Private _municipios1 As municipios
    <ForeignKey("CodigoMunicipioFacturacion")> Public Overridable Property municipios1 As municipios
        Get
            Return _municipios1
        End Get
        Set(value As municipios)
            Asignar(_municipios1, value)
        End Set
    End Property

    Private _enumeraciones1 As enumeraciones
    <ForeignKey("idFormaPago")> Public Overridable Property enumeraciones1 As enumeraciones
        Get
            Return _enumeraciones1
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones1, value)
        End Set
    End Property

    Private _enumeraciones2 As enumeraciones
    <ForeignKey("idTipoIRPF")> Public Overridable Property enumeraciones2 As enumeraciones
        Get
            Return _enumeraciones2
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones2, value)
        End Set
    End Property

    Private _ficheros As ficheros
    <ForeignKey("idFicheroFoto")> Public Overridable Property ficheros As ficheros
        Get
            Return _ficheros
        End Get
        Set(value As ficheros)
            Asignar(_ficheros, value)
        End Set
    End Property

    Private _alumnosclases As ICollection(Of alumnosclases) = New ObservableCollection(Of alumnosclases)
    <InverseProperty("alumnos")> Public Overridable Property alumnosclases As ICollection(Of alumnosclases)
        Get
            Return _alumnosclases
        End Get
        Set(value As ICollection(Of alumnosclases))
            Asignar(_alumnosclases, value)
        End Set
    End Property

    Private _matriculas As ICollection(Of matriculas) = New ObservableCollection(Of matriculas)
    <InverseProperty("alumnos")> Public Overridable Property matriculas As ICollection(Of matriculas)
        Get
            Return _matriculas
        End Get
        Set(value As ICollection(Of matriculas))
            Asignar(_matriculas, value)
        End Set
    End Property

    Private _facturas As ICollection(Of facturas) = New ObservableCollection(Of facturas)
    <InverseProperty("alumnos")> Public Overridable Property facturas As ICollection(Of facturas)
        Get
            Return _facturas
        End Get
        Set(value As ICollection(Of facturas))
            Asignar(_facturas, value)
        End Set
    End Property

    Private _alumnosdegrupos As ICollection(Of alumnosdegrupos) = New ObservableCollection(Of alumnosdegrupos)
    <InverseProperty("alumnos")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos)
        Get
            Return _alumnosdegrupos
        End Get
        Set(value As ICollection(Of alumnosdegrupos))
            Asignar(_alumnosdegrupos, value)
        End Set
    End Property

    Private _alumnosrefuerzos As ICollection(Of alumnosrefuerzos) = New ObservableCollection(Of alumnosrefuerzos)
    <InverseProperty("alumnos")> Public Overridable Property alumnosrefuerzos As ICollection(Of alumnosrefuerzos)
        Get
            Return _alumnosrefuerzos
        End Get
        Set(value As ICollection(Of alumnosrefuerzos))
            Asignar(_alumnosrefuerzos, value)
        End Set
    End Property

    Private _alumnosgruporefuerzo As ICollection(Of alumnosgruporefuerzo) = New ObservableCollection(Of alumnosgruporefuerzo)
    <InverseProperty("alumnos")> Public Overridable Property alumnosgruporefuerzo As ICollection(Of alumnosgruporefuerzo)
        Get
            Return _alumnosgruporefuerzo
        End Get
        Set(value As ICollection(Of alumnosgruporefuerzo))
            Asignar(_alumnosgruporefuerzo, value)
        End Set
    End Property

    Private _alumnospreparacionesexamenes As ICollection(Of alumnospreparacionesexamenes) = New ObservableCollection(Of alumnospreparacionesexamenes)
    <InverseProperty("alumnos")> Public Overridable Property alumnospreparacionesexamenes As ICollection(Of alumnospreparacionesexamenes)
        Get
            Return _alumnospreparacionesexamenes
        End Get
        Set(value As ICollection(Of alumnospreparacionesexamenes))
            Asignar(_alumnospreparacionesexamenes, value)
        End Set
    End Property

    Private _correos As ICollection(Of correos) = New ObservableCollection(Of correos)
    <InverseProperty("alumnos")> Public Overridable Property correos As ICollection(Of correos)
        Get
            Return _correos
        End Get
        Set(value As ICollection(Of correos))
            Asignar(_correos, value)
        End Set
    End Property

    Private _mensajes As ICollection(Of mensajes) = New ObservableCollection(Of mensajes)
    <InverseProperty("alumnos")> Public Overridable Property mensajes As ICollection(Of mensajes)
        Get
            Return _mensajes
        End Get
        Set(value As ICollection(Of mensajes))
            Asignar(_mensajes, value)
        End Set
    End Property

    Private _informesacademicos As ICollection(Of informesacademicos) = New ObservableCollection(Of informesacademicos)
    <InverseProperty("alumnos")> Public Overridable Property informesacademicos As ICollection(Of informesacademicos)
        Get
            Return _informesacademicos
        End Get
        Set(value As ICollection(Of informesacademicos))
            Asignar(_informesacademicos, value)
        End Set
    End Property

    Private _expedientes As ICollection(Of expedientes) = New ObservableCollection(Of expedientes)
    <InverseProperty("alumnos")> Public Overridable Property expedientes As ICollection(Of expedientes)
        Get
            Return _expedientes
        End Get
        Set(value As ICollection(Of expedientes))
            Asignar(_expedientes, value)
        End Set
    End Property
End Class

<Table("alumnosclases")> Partial Public Class alumnosclases
    Inherits Entidad

    Private _idalumnoclase As Integer
    <Key> Public Property idalumnoclase As Integer
        Get
            Return _idalumnoclase
        End Get
        Set(value As Integer)
            Asignar(_idalumnoclase, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _idMatricula As Integer?
    Public Property idMatricula As Integer?
        Get
            Return _idMatricula
        End Get
        Set(value As Integer?)
            Asignar(_idMatricula, value)
        End Set
    End Property

    Private _FechaInscripcion As Date
    Public Property FechaInscripcion As Date
        Get
            Return _FechaInscripcion
        End Get
        Set(value As Date)
            Asignar(_FechaInscripcion, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCausa As Integer?
    Public Property idCausa As Integer?
        Get
            Return _idCausa
        End Get
        Set(value As Integer?)
            Asignar(_idCausa, value)
        End Set
    End Property

    Private _ComoRefuerzo As Boolean
    Public Property ComoRefuerzo As Boolean
        Get
            Return _ComoRefuerzo
        End Get
        Set(value As Boolean)
            Asignar(_ComoRefuerzo, value)
        End Set
    End Property

    Private _Online As Boolean
    Public Property Online As Boolean
        Get
            Return _Online
        End Get
        Set(value As Boolean)
            Asignar(_Online, value)
        End Set
    End Property

    Private _idTransporteRecogidaLunes As Integer?
    Public Property idTransporteRecogidaLunes As Integer?
        Get
            Return _idTransporteRecogidaLunes
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteRecogidaLunes, value)
        End Set
    End Property

    Private _idTransporteRecogidaMartes As Integer?
    Public Property idTransporteRecogidaMartes As Integer?
        Get
            Return _idTransporteRecogidaMartes
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteRecogidaMartes, value)
        End Set
    End Property

    Private _idTransporteRecogidaMiercoles As Integer?
    Public Property idTransporteRecogidaMiercoles As Integer?
        Get
            Return _idTransporteRecogidaMiercoles
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteRecogidaMiercoles, value)
        End Set
    End Property

    Private _idTransporteRecogidaJueves As Integer?
    Public Property idTransporteRecogidaJueves As Integer?
        Get
            Return _idTransporteRecogidaJueves
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteRecogidaJueves, value)
        End Set
    End Property

    Private _idTransporteRecogidaViernes As Integer?
    Public Property idTransporteRecogidaViernes As Integer?
        Get
            Return _idTransporteRecogidaViernes
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteRecogidaViernes, value)
        End Set
    End Property

    Private _idTransporteEntregaLunes As Integer?
    Public Property idTransporteEntregaLunes As Integer?
        Get
            Return _idTransporteEntregaLunes
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteEntregaLunes, value)
        End Set
    End Property

    Private _idTransporteEntregaMartes As Integer?
    Public Property idTransporteEntregaMartes As Integer?
        Get
            Return _idTransporteEntregaMartes
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteEntregaMartes, value)
        End Set
    End Property

    Private _idTransporteEntregaMiercoles As Integer?
    Public Property idTransporteEntregaMiercoles As Integer?
        Get
            Return _idTransporteEntregaMiercoles
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteEntregaMiercoles, value)
        End Set
    End Property

    Private _idTransporteEntregaJueves As Integer?
    Public Property idTransporteEntregaJueves As Integer?
        Get
            Return _idTransporteEntregaJueves
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteEntregaJueves, value)
        End Set
    End Property

    Private _idTransporteEntregaViernes As Integer?
    Public Property idTransporteEntregaViernes As Integer?
        Get
            Return _idTransporteEntregaViernes
        End Get
        Set(value As Integer?)
            Asignar(_idTransporteEntregaViernes, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _matriculas As matriculas
    <ForeignKey("idMatricula")> Public Overridable Property matriculas As matriculas
        Get
            Return _matriculas
        End Get
        Set(value As matriculas)
            Asignar(_matriculas, value)
        End Set
    End Property

    Private _faltasasistencias As ICollection(Of faltasasistencias) = New ObservableCollection(Of faltasasistencias)
    <InverseProperty("alumnosclases")> Public Overridable Property faltasasistencias As ICollection(Of faltasasistencias)
        Get
            Return _faltasasistencias
        End Get
        Set(value As ICollection(Of faltasasistencias))
            Asignar(_faltasasistencias, value)
        End Set
    End Property

    Private _calificaciones As ICollection(Of calificaciones) = New ObservableCollection(Of calificaciones)
    <InverseProperty("alumnosclases")> Public Overridable Property calificaciones As ICollection(Of calificaciones)
        Get
            Return _calificaciones
        End Get
        Set(value As ICollection(Of calificaciones))
            Asignar(_calificaciones, value)
        End Set
    End Property

    Private _precalificaciones As ICollection(Of precalificaciones) = New ObservableCollection(Of precalificaciones)
    <InverseProperty("alumnosclases")> Public Overridable Property precalificaciones As ICollection(Of precalificaciones)
        Get
            Return _precalificaciones
        End Get
        Set(value As ICollection(Of precalificaciones))
            Asignar(_precalificaciones, value)
        End Set
    End Property
End Class

<Table("alumnosdegrupos")> Partial Public Class alumnosdegrupos
    Inherits Entidad

    Private _idAlumnoGrupo As Integer
    <Key> Public Property idAlumnoGrupo As Integer
        Get
            Return _idAlumnoGrupo
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoGrupo, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idFactura As Integer?
    Public Property idFactura As Integer?
        Get
            Return _idFactura
        End Get
        Set(value As Integer?)
            Asignar(_idFactura, value)
        End Set
    End Property

    Private _idFamilia As Integer?
    Public Property idFamilia As Integer?
        Get
            Return _idFamilia
        End Get
        Set(value As Integer?)
            Asignar(_idFamilia, value)
        End Set
    End Property

    Private _ImporteEspecial As Decimal?
    Public Property ImporteEspecial As Decimal?
        Get
            Return _ImporteEspecial
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteEspecial, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _FechaInscripcion As Date
    Public Property FechaInscripcion As Date
        Get
            Return _FechaInscripcion
        End Get
        Set(value As Date)
            Asignar(_FechaInscripcion, value)
        End Set
    End Property

    Private _EsMonitor As Boolean
    Public Property EsMonitor As Boolean
        Get
            Return _EsMonitor
        End Get
        Set(value As Boolean)
            Asignar(_EsMonitor, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property

    Private _facturas As facturas
    <ForeignKey("idFactura")> Public Overridable Property facturas As facturas
        Get
            Return _facturas
        End Get
        Set(value As facturas)
            Asignar(_facturas, value)
        End Set
    End Property

    Private _familias As familias
    <ForeignKey("idFamilia")> Public Overridable Property familias As familias
        Get
            Return _familias
        End Get
        Set(value As familias)
            Asignar(_familias, value)
        End Set
    End Property

    Private _documentosporalumno As ICollection(Of documentosporalumno) = New ObservableCollection(Of documentosporalumno)
    <InverseProperty("alumnosdegrupos")> Public Overridable Property documentosporalumno As ICollection(Of documentosporalumno)
        Get
            Return _documentosporalumno
        End Get
        Set(value As ICollection(Of documentosporalumno))
            Asignar(_documentosporalumno, value)
        End Set
    End Property
End Class

<Table("alumnosgruporefuerzo")> Partial Public Class alumnosgruporefuerzo
    Inherits Entidad

    Private _idAlumnoGrupoRefuerzo As Integer
    <Key> Public Property idAlumnoGrupoRefuerzo As Integer
        Get
            Return _idAlumnoGrupoRefuerzo
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoGrupoRefuerzo, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _FechaRecogida As Date?
    Public Property FechaRecogida As Date?
        Get
            Return _FechaRecogida
        End Get
        Set(value As Date?)
            Asignar(_FechaRecogida, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCausaBaja As Integer?
    Public Property idCausaBaja As Integer?
        Get
            Return _idCausaBaja
        End Get
        Set(value As Integer?)
            Asignar(_idCausaBaja, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _gruporefuerzo As gruporefuerzo
    <ForeignKey("idGrupo")> Public Overridable Property gruporefuerzo As gruporefuerzo
        Get
            Return _gruporefuerzo
        End Get
        Set(value As gruporefuerzo)
            Asignar(_gruporefuerzo, value)
        End Set
    End Property
End Class

<Table("alumnoslistaespera")> Partial Public Class alumnoslistaespera
    Inherits Entidad

    Private _idAlumnoListaEspera As Integer
    <Key> Public Property idAlumnoListaEspera As Integer
        Get
            Return _idAlumnoListaEspera
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoListaEspera, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _Apellidos As String
    Public Property Apellidos As String
        Get
            Return _Apellidos
        End Get
        Set(value As String)
            Asignar(_Apellidos, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _Tlf1 As String
    Public Property Tlf1 As String
        Get
            Return _Tlf1
        End Get
        Set(value As String)
            Asignar(_Tlf1, value)
        End Set
    End Property

    Private _Tlf2 As String
    Public Property Tlf2 As String
        Get
            Return _Tlf2
        End Get
        Set(value As String)
            Asignar(_Tlf2, value)
        End Set
    End Property

    Private _CodigoPostal As String
    Public Property CodigoPostal As String
        Get
            Return _CodigoPostal
        End Get
        Set(value As String)
            Asignar(_CodigoPostal, value)
        End Set
    End Property

    Private _CodigoMunicipio As String
    Public Property CodigoMunicipio As String
        Get
            Return _CodigoMunicipio
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipio, value)
        End Set
    End Property

    Private _FechaAlta As Date
    Public Property FechaAlta As Date
        Get
            Return _FechaAlta
        End Get
        Set(value As Date)
            Asignar(_FechaAlta, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCausaBaja As Integer?
    Public Property idCausaBaja As Integer?
        Get
            Return _idCausaBaja
        End Get
        Set(value As Integer?)
            Asignar(_idCausaBaja, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idCentroEstudios As Integer?
    Public Property idCentroEstudios As Integer?
        Get
            Return _idCentroEstudios
        End Get
        Set(value As Integer?)
            Asignar(_idCentroEstudios, value)
        End Set
    End Property

    Private _idNivelTrinity As Integer?
    Public Property idNivelTrinity As Integer?
        Get
            Return _idNivelTrinity
        End Get
        Set(value As Integer?)
            Asignar(_idNivelTrinity, value)
        End Set
    End Property

    Private _Horario As String
    Public Property Horario As String
        Get
            Return _Horario
        End Get
        Set(value As String)
            Asignar(_Horario, value)
        End Set
    End Property

    Private _Modalidad As String
    Public Property Modalidad As String
        Get
            Return _Modalidad
        End Get
        Set(value As String)
            Asignar(_Modalidad, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _centrosescolares As centrosescolares
    <ForeignKey("idCentroEstudios")> Public Overridable Property centrosescolares As centrosescolares
        Get
            Return _centrosescolares
        End Get
        Set(value As centrosescolares)
            Asignar(_centrosescolares, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _nivelestrinity As nivelestrinity
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
        Get
            Return _nivelestrinity
        End Get
        Set(value As nivelestrinity)
            Asignar(_nivelestrinity, value)
        End Set
    End Property

    Private _documentoslistaespera As ICollection(Of documentoslistaespera) = New ObservableCollection(Of documentoslistaespera)
    <InverseProperty("alumnoslistaespera")> Public Overridable Property documentoslistaespera As ICollection(Of documentoslistaespera)
        Get
            Return _documentoslistaespera
        End Get
        Set(value As ICollection(Of documentoslistaespera))
            Asignar(_documentoslistaespera, value)
        End Set
    End Property
End Class

<Table("alumnospreparacionesexamenes")> Partial Public Class alumnospreparacionesexamenes
    Inherits Entidad

    Private _idAlumnoPreparacionExamen As Integer
    <Key> Public Property idAlumnoPreparacionExamen As Integer
        Get
            Return _idAlumnoPreparacionExamen
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoPreparacionExamen, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idPreparacionExamen As Integer
    Public Property idPreparacionExamen As Integer
        Get
            Return _idPreparacionExamen
        End Get
        Set(value As Integer)
            Asignar(_idPreparacionExamen, value)
        End Set
    End Property

    Private _idMatricula As Integer?
    Public Property idMatricula As Integer?
        Get
            Return _idMatricula
        End Get
        Set(value As Integer?)
            Asignar(_idMatricula, value)
        End Set
    End Property

    Private _idClase As Integer?
    Public Property idClase As Integer?
        Get
            Return _idClase
        End Get
        Set(value As Integer?)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _HaFaltado As Boolean
    Public Property HaFaltado As Boolean
        Get
            Return _HaFaltado
        End Get
        Set(value As Boolean)
            Asignar(_HaFaltado, value)
        End Set
    End Property

    Private _Tlf1 As String
    Public Property Tlf1 As String
        Get
            Return _Tlf1
        End Get
        Set(value As String)
            Asignar(_Tlf1, value)
        End Set
    End Property

    Private _Tlf2 As String
    Public Property Tlf2 As String
        Get
            Return _Tlf2
        End Get
        Set(value As String)
            Asignar(_Tlf2, value)
        End Set
    End Property

    Private _FechaAnulacionAvisoFaltaAsistenciaM1 As Date?
    Public Property FechaAnulacionAvisoFaltaAsistenciaM1 As Date?
        Get
            Return _FechaAnulacionAvisoFaltaAsistenciaM1
        End Get
        Set(value As Date?)
            Asignar(_FechaAnulacionAvisoFaltaAsistenciaM1, value)
        End Set
    End Property

    Private _preparacionesexamenes As preparacionesexamenes
    <ForeignKey("idPreparacionExamen")> Public Overridable Property preparacionesexamenes As preparacionesexamenes
        Get
            Return _preparacionesexamenes
        End Get
        Set(value As preparacionesexamenes)
            Asignar(_preparacionesexamenes, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property
End Class

<Table("alumnosrefuerzos")> Partial Public Class alumnosrefuerzos
    Inherits Entidad

    Private _idAlumnoRefuerzo As Integer
    <Key> Public Property idAlumnoRefuerzo As Integer
        Get
            Return _idAlumnoRefuerzo
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoRefuerzo, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idClaseRefuerzo As Integer
    Public Property idClaseRefuerzo As Integer
        Get
            Return _idClaseRefuerzo
        End Get
        Set(value As Integer)
            Asignar(_idClaseRefuerzo, value)
        End Set
    End Property

    Private _idMatricula As Integer?
    Public Property idMatricula As Integer?
        Get
            Return _idMatricula
        End Get
        Set(value As Integer?)
            Asignar(_idMatricula, value)
        End Set
    End Property

    Private _idClase As Integer?
    Public Property idClase As Integer?
        Get
            Return _idClase
        End Get
        Set(value As Integer?)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _FechaFin As Date?
    Public Property FechaFin As Date?
        Get
            Return _FechaFin
        End Get
        Set(value As Date?)
            Asignar(_FechaFin, value)
        End Set
    End Property

    Private _idCausaBaja As Integer?
    Public Property idCausaBaja As Integer?
        Get
            Return _idCausaBaja
        End Get
        Set(value As Integer?)
            Asignar(_idCausaBaja, value)
        End Set
    End Property

    Private _HoraInicio As TimeSpan?
    Public Property HoraInicio As TimeSpan?
        Get
            Return _HoraInicio
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicio, value)
        End Set
    End Property

    Private _HoraFin As TimeSpan?
    Public Property HoraFin As TimeSpan?
        Get
            Return _HoraFin
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFin, value)
        End Set
    End Property

    Private _HaFaltado As Boolean
    Public Property HaFaltado As Boolean
        Get
            Return _HaFaltado
        End Get
        Set(value As Boolean)
            Asignar(_HaFaltado, value)
        End Set
    End Property

    Private _FueraDeHorario As Boolean
    Public Property FueraDeHorario As Boolean
        Get
            Return _FueraDeHorario
        End Get
        Set(value As Boolean)
            Asignar(_FueraDeHorario, value)
        End Set
    End Property

    Private _idTipoRefuerzo As Integer?
    Public Property idTipoRefuerzo As Integer?
        Get
            Return _idTipoRefuerzo
        End Get
        Set(value As Integer?)
            Asignar(_idTipoRefuerzo, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _clasesrefuerzo As clasesrefuerzo
    <ForeignKey("idClaseRefuerzo")> Public Overridable Property clasesrefuerzo As clasesrefuerzo
        Get
            Return _clasesrefuerzo
        End Get
        Set(value As clasesrefuerzo)
            Asignar(_clasesrefuerzo, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _matriculas As matriculas
    <ForeignKey("idMatricula")> Public Overridable Property matriculas As matriculas
        Get
            Return _matriculas
        End Get
        Set(value As matriculas)
            Asignar(_matriculas, value)
        End Set
    End Property

    Private _objetivosporalumnoclaserefuerzo As ICollection(Of objetivosporalumnoclaserefuerzo) = New ObservableCollection(Of objetivosporalumnoclaserefuerzo)
    <InverseProperty("alumnosrefuerzos")> Public Overridable Property objetivosporalumnoclaserefuerzo As ICollection(Of objetivosporalumnoclaserefuerzo)
        Get
            Return _objetivosporalumnoclaserefuerzo
        End Get
        Set(value As ICollection(Of objetivosporalumnoclaserefuerzo))
            Asignar(_objetivosporalumnoclaserefuerzo, value)
        End Set
    End Property
End Class

<Table("asistenciassinmatricula")> Partial Public Class asistenciassinmatricula
    Inherits Entidad

    Private _idAsistenciaSinMatricula As Integer
    <Key> Public Property idAsistenciaSinMatricula As Integer
        Get
            Return _idAsistenciaSinMatricula
        End Get
        Set(value As Integer)
            Asignar(_idAsistenciaSinMatricula, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property
End Class

<Table("aulas")> Partial Public Class aulas
    Inherits Entidad

    Private _idAula As Integer
    <Key> Public Property idAula As Integer
        Get
            Return _idAula
        End Get
        Set(value As Integer)
            Asignar(_idAula, value)
        End Set
    End Property

    Private _Identificador As String
    Public Property Identificador As String
        Get
            Return _Identificador
        End Get
        Set(value As String)
            Asignar(_Identificador, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _NumeroPlazas As Integer
    Public Property NumeroPlazas As Integer
        Get
            Return _NumeroPlazas
        End Get
        Set(value As Integer)
            Asignar(_NumeroPlazas, value)
        End Set
    End Property

    Private _Proyector As Boolean
    Public Property Proyector As Boolean
        Get
            Return _Proyector
        End Get
        Set(value As Boolean)
            Asignar(_Proyector, value)
        End Set
    End Property

    Private _Ordenador As Boolean
    Public Property Ordenador As Boolean
        Get
            Return _Ordenador
        End Get
        Set(value As Boolean)
            Asignar(_Ordenador, value)
        End Set
    End Property

    Private _PantallaElectronica As Boolean
    Public Property PantallaElectronica As Boolean
        Get
            Return _PantallaElectronica
        End Get
        Set(value As Boolean)
            Asignar(_PantallaElectronica, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property
End Class

<Table("autorizacionesgrupos")> Partial Public Class autorizacionesgrupos
    Inherits Entidad

    Private _idAutorizacionGrupo As Integer
    <Key> Public Property idAutorizacionGrupo As Integer
        Get
            Return _idAutorizacionGrupo
        End Get
        Set(value As Integer)
            Asignar(_idAutorizacionGrupo, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idPermiso As Integer
    Public Property idPermiso As Integer
        Get
            Return _idPermiso
        End Get
        Set(value As Integer)
            Asignar(_idPermiso, value)
        End Set
    End Property

    Private _PermitirConsultas As Boolean?
    Public Property PermitirConsultas As Boolean?
        Get
            Return _PermitirConsultas
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirConsultas, value)
        End Set
    End Property

    Private _PermitirEliminaciones As Boolean?
    Public Property PermitirEliminaciones As Boolean?
        Get
            Return _PermitirEliminaciones
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirEliminaciones, value)
        End Set
    End Property

    Private _PermitirNuevos As Boolean?
    Public Property PermitirNuevos As Boolean?
        Get
            Return _PermitirNuevos
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirNuevos, value)
        End Set
    End Property

    Private _PermitirModificaciones As Boolean?
    Public Property PermitirModificaciones As Boolean?
        Get
            Return _PermitirModificaciones
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirModificaciones, value)
        End Set
    End Property

    Private _PermitirImpresiones As Boolean?
    Public Property PermitirImpresiones As Boolean?
        Get
            Return _PermitirImpresiones
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirImpresiones, value)
        End Set
    End Property

    Private _PermitirExportar As Boolean?
    Public Property PermitirExportar As Boolean?
        Get
            Return _PermitirExportar
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirExportar, value)
        End Set
    End Property

    Private _OtrosPermisos As Boolean?
    Public Property OtrosPermisos As Boolean?
        Get
            Return _OtrosPermisos
        End Get
        Set(value As Boolean?)
            Asignar(_OtrosPermisos, value)
        End Set
    End Property

    Private _permisos As permiso
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permiso
        Get
            Return _permisos
        End Get
        Set(value As permiso)
            Asignar(_permisos, value)
        End Set
    End Property

    Private _gruposusuarios As gruposusuarios
    <ForeignKey("idGrupo")> Public Overridable Property gruposusuarios As gruposusuarios
        Get
            Return _gruposusuarios
        End Get
        Set(value As gruposusuarios)
            Asignar(_gruposusuarios, value)
        End Set
    End Property
End Class

<Table("autorizacionesusuarios")> Partial Public Class autorizacionesusuarios
    Inherits Entidad

    Private _idAutorizacionUsuario As Integer
    <Key> Public Property idAutorizacionUsuario As Integer
        Get
            Return _idAutorizacionUsuario
        End Get
        Set(value As Integer)
            Asignar(_idAutorizacionUsuario, value)
        End Set
    End Property

    Private _idUsuario As Integer
    Public Property idUsuario As Integer
        Get
            Return _idUsuario
        End Get
        Set(value As Integer)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _idPermiso As Integer
    Public Property idPermiso As Integer
        Get
            Return _idPermiso
        End Get
        Set(value As Integer)
            Asignar(_idPermiso, value)
        End Set
    End Property

    Private _PermitirConsultas As Boolean?
    Public Property PermitirConsultas As Boolean?
        Get
            Return _PermitirConsultas
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirConsultas, value)
        End Set
    End Property

    Private _PermitirEliminaciones As Boolean?
    Public Property PermitirEliminaciones As Boolean?
        Get
            Return _PermitirEliminaciones
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirEliminaciones, value)
        End Set
    End Property

    Private _PermitirNuevos As Boolean?
    Public Property PermitirNuevos As Boolean?
        Get
            Return _PermitirNuevos
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirNuevos, value)
        End Set
    End Property

    Private _PermitirModificaciones As Boolean?
    Public Property PermitirModificaciones As Boolean?
        Get
            Return _PermitirModificaciones
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirModificaciones, value)
        End Set
    End Property

    Private _PermitirImpresiones As Boolean?
    Public Property PermitirImpresiones As Boolean?
        Get
            Return _PermitirImpresiones
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirImpresiones, value)
        End Set
    End Property

    Private _PermitirExportar As Boolean?
    Public Property PermitirExportar As Boolean?
        Get
            Return _PermitirExportar
        End Get
        Set(value As Boolean?)
            Asignar(_PermitirExportar, value)
        End Set
    End Property

    Private _OtrosPermisos As Boolean?
    Public Property OtrosPermisos As Boolean?
        Get
            Return _OtrosPermisos
        End Get
        Set(value As Boolean?)
            Asignar(_OtrosPermisos, value)
        End Set
    End Property

    Private _permisos As permiso
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permiso
        Get
            Return _permisos
        End Get
        Set(value As permiso)
            Asignar(_permisos, value)
        End Set
    End Property

    Private _usuarios As usuarios
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
        Get
            Return _usuarios
        End Get
        Set(value As usuarios)
            Asignar(_usuarios, value)
        End Set
    End Property
End Class

<Table("avisos")> Partial Public Class avisos
    Inherits Entidad

    Private _idAviso As Integer
    <Key> Public Property idAviso As Integer
        Get
            Return _idAviso
        End Get
        Set(value As Integer)
            Asignar(_idAviso, value)
        End Set
    End Property

    Private _idUsuario As Integer?
    Public Property idUsuario As Integer?
        Get
            Return _idUsuario
        End Get
        Set(value As Integer?)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _FechaProgramada As Date?
    Public Property FechaProgramada As Date?
        Get
            Return _FechaProgramada
        End Get
        Set(value As Date?)
            Asignar(_FechaProgramada, value)
        End Set
    End Property

    Private _Asunto As String
    Public Property Asunto As String
        Get
            Return _Asunto
        End Get
        Set(value As String)
            Asignar(_Asunto, value)
        End Set
    End Property

    Private _Mensaje As String
    Public Property Mensaje As String
        Get
            Return _Mensaje
        End Get
        Set(value As String)
            Asignar(_Mensaje, value)
        End Set
    End Property

    Private _DestinatarioSMS As String
    Public Property DestinatarioSMS As String
        Get
            Return _DestinatarioSMS
        End Get
        Set(value As String)
            Asignar(_DestinatarioSMS, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _usuarios As usuarios
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
        Get
            Return _usuarios
        End Get
        Set(value As usuarios)
            Asignar(_usuarios, value)
        End Set
    End Property
End Class

<Table("bancos")> Partial Public Class bancos
    Inherits Entidad

    Private _idBanco As Integer
    <Key> Public Property idBanco As Integer
        Get
            Return _idBanco
        End Get
        Set(value As Integer)
            Asignar(_idBanco, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _BIC As String
    Public Property BIC As String
        Get
            Return _BIC
        End Get
        Set(value As String)
            Asignar(_BIC, value)
        End Set
    End Property
End Class

<Table("cajas")> Partial Public Class cajas
    Inherits Entidad

    Private _idCaja As Integer
    <Key> Public Property idCaja As Integer
        Get
            Return _idCaja
        End Get
        Set(value As Integer)
            Asignar(_idCaja, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _idTipo As Integer
    Public Property idTipo As Integer
        Get
            Return _idTipo
        End Get
        Set(value As Integer)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idSerieFactura As Integer?
    Public Property idSerieFactura As Integer?
        Get
            Return _idSerieFactura
        End Get
        Set(value As Integer?)
            Asignar(_idSerieFactura, value)
        End Set
    End Property

    Private _idPermiso As Integer?
    Public Property idPermiso As Integer?
        Get
            Return _idPermiso
        End Get
        Set(value As Integer?)
            Asignar(_idPermiso, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _IBAN As String
    Public Property IBAN As String
        Get
            Return _IBAN
        End Get
        Set(value As String)
            Asignar(_IBAN, value)
        End Set
    End Property

    Private _SufijoBancario As String
    Public Property SufijoBancario As String
        Get
            Return _SufijoBancario
        End Get
        Set(value As String)
            Asignar(_SufijoBancario, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _seriesfacturas As seriesfacturas
    <ForeignKey("idSerieFactura")> Public Overridable Property seriesfacturas As seriesfacturas
        Get
            Return _seriesfacturas
        End Get
        Set(value As seriesfacturas)
            Asignar(_seriesfacturas, value)
        End Set
    End Property

    Private _permisos As permiso
    <ForeignKey("idPermiso")> Public Overridable Property permisos As permiso
        Get
            Return _permisos
        End Get
        Set(value As permiso)
            Asignar(_permisos, value)
        End Set
    End Property

    Private _recibos As ICollection(Of recibos) = New ObservableCollection(Of recibos)
    <InverseProperty("cajas")> Public Overridable Property recibos As ICollection(Of recibos)
        Get
            Return _recibos
        End Get
        Set(value As ICollection(Of recibos))
            Asignar(_recibos, value)
        End Set
    End Property
End Class

<Table("calificaciones")> Partial Public Class calificaciones
    Inherits Entidad

    Private _idCalificacion As Integer
    <Key> Public Property idCalificacion As Integer
        Get
            Return _idCalificacion
        End Get
        Set(value As Integer)
            Asignar(_idCalificacion, value)
        End Set
    End Property

    Private _idAlumnosClases As Integer
    Public Property idAlumnosClases As Integer
        Get
            Return _idAlumnosClases
        End Get
        Set(value As Integer)
            Asignar(_idAlumnosClases, value)
        End Set
    End Property

    Private _idEvaluacion As Integer
    Public Property idEvaluacion As Integer
        Get
            Return _idEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idEvaluacion, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _FechaEvaluacionAsistente As Date?
    Public Property FechaEvaluacionAsistente As Date?
        Get
            Return _FechaEvaluacionAsistente
        End Get
        Set(value As Date?)
            Asignar(_FechaEvaluacionAsistente, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _ObservacionesAsistente As String
    Public Property ObservacionesAsistente As String
        Get
            Return _ObservacionesAsistente
        End Get
        Set(value As String)
            Asignar(_ObservacionesAsistente, value)
        End Set
    End Property

    Private _FaltasTrimestrales As Integer?
    Public Property FaltasTrimestrales As Integer?
        Get
            Return _FaltasTrimestrales
        End Get
        Set(value As Integer?)
            Asignar(_FaltasTrimestrales, value)
        End Set
    End Property

    Private _NotaAttitude As String
    Public Property NotaAttitude As String
        Get
            Return _NotaAttitude
        End Get
        Set(value As String)
            Asignar(_NotaAttitude, value)
        End Set
    End Property

    Private _NotaGrammar As String
    Public Property NotaGrammar As String
        Get
            Return _NotaGrammar
        End Get
        Set(value As String)
            Asignar(_NotaGrammar, value)
        End Set
    End Property

    Private _NotaListening As String
    Public Property NotaListening As String
        Get
            Return _NotaListening
        End Get
        Set(value As String)
            Asignar(_NotaListening, value)
        End Set
    End Property

    Private _NotaReading As String
    Public Property NotaReading As String
        Get
            Return _NotaReading
        End Get
        Set(value As String)
            Asignar(_NotaReading, value)
        End Set
    End Property

    Private _NotaSpeaking As String
    Public Property NotaSpeaking As String
        Get
            Return _NotaSpeaking
        End Get
        Set(value As String)
            Asignar(_NotaSpeaking, value)
        End Set
    End Property

    Private _NotaWriting As String
    Public Property NotaWriting As String
        Get
            Return _NotaWriting
        End Get
        Set(value As String)
            Asignar(_NotaWriting, value)
        End Set
    End Property

    Private _NotaLanguageFunctions As String
    Public Property NotaLanguageFunctions As String
        Get
            Return _NotaLanguageFunctions
        End Get
        Set(value As String)
            Asignar(_NotaLanguageFunctions, value)
        End Set
    End Property

    Private _NotaVocavulary As String
    Public Property NotaVocavulary As String
        Get
            Return _NotaVocavulary
        End Get
        Set(value As String)
            Asignar(_NotaVocavulary, value)
        End Set
    End Property

    Private _NotaPronunciation As String
    Public Property NotaPronunciation As String
        Get
            Return _NotaPronunciation
        End Get
        Set(value As String)
            Asignar(_NotaPronunciation, value)
        End Set
    End Property

    Private _NotaConversation As String
    Public Property NotaConversation As String
        Get
            Return _NotaConversation
        End Get
        Set(value As String)
            Asignar(_NotaConversation, value)
        End Set
    End Property

    Private _NotaTopic As String
    Public Property NotaTopic As String
        Get
            Return _NotaTopic
        End Get
        Set(value As String)
            Asignar(_NotaTopic, value)
        End Set
    End Property

    Private _NotaPortfolio As String
    Public Property NotaPortfolio As String
        Get
            Return _NotaPortfolio
        End Get
        Set(value As String)
            Asignar(_NotaPortfolio, value)
        End Set
    End Property

    Private _NotaCommands As String
    Public Property NotaCommands As String
        Get
            Return _NotaCommands
        End Get
        Set(value As String)
            Asignar(_NotaCommands, value)
        End Set
    End Property

    Private _NotaSongs As String
    Public Property NotaSongs As String
        Get
            Return _NotaSongs
        End Get
        Set(value As String)
            Asignar(_NotaSongs, value)
        End Set
    End Property

    Private _NotaDrama As String
    Public Property NotaDrama As String
        Get
            Return _NotaDrama
        End Get
        Set(value As String)
            Asignar(_NotaDrama, value)
        End Set
    End Property

    Private _NotaPoems As String
    Public Property NotaPoems As String
        Get
            Return _NotaPoems
        End Get
        Set(value As String)
            Asignar(_NotaPoems, value)
        End Set
    End Property

    Private _NotaInteractiveTasks As String
    Public Property NotaInteractiveTasks As String
        Get
            Return _NotaInteractiveTasks
        End Get
        Set(value As String)
            Asignar(_NotaInteractiveTasks, value)
        End Set
    End Property

    Private _NotaAttitudeAsistente As String
    Public Property NotaAttitudeAsistente As String
        Get
            Return _NotaAttitudeAsistente
        End Get
        Set(value As String)
            Asignar(_NotaAttitudeAsistente, value)
        End Set
    End Property

    Private _NotaGrammarAsistente As String
    Public Property NotaGrammarAsistente As String
        Get
            Return _NotaGrammarAsistente
        End Get
        Set(value As String)
            Asignar(_NotaGrammarAsistente, value)
        End Set
    End Property

    Private _NotaListeningAsistente As String
    Public Property NotaListeningAsistente As String
        Get
            Return _NotaListeningAsistente
        End Get
        Set(value As String)
            Asignar(_NotaListeningAsistente, value)
        End Set
    End Property

    Private _NotaReadingAsistente As String
    Public Property NotaReadingAsistente As String
        Get
            Return _NotaReadingAsistente
        End Get
        Set(value As String)
            Asignar(_NotaReadingAsistente, value)
        End Set
    End Property

    Private _NotaSpeakingAsistente As String
    Public Property NotaSpeakingAsistente As String
        Get
            Return _NotaSpeakingAsistente
        End Get
        Set(value As String)
            Asignar(_NotaSpeakingAsistente, value)
        End Set
    End Property

    Private _NotaWritingAsistente As String
    Public Property NotaWritingAsistente As String
        Get
            Return _NotaWritingAsistente
        End Get
        Set(value As String)
            Asignar(_NotaWritingAsistente, value)
        End Set
    End Property

    Private _NotaLanguageFunctionsAsistente As String
    Public Property NotaLanguageFunctionsAsistente As String
        Get
            Return _NotaLanguageFunctionsAsistente
        End Get
        Set(value As String)
            Asignar(_NotaLanguageFunctionsAsistente, value)
        End Set
    End Property

    Private _NotaVocavularyAsistente As String
    Public Property NotaVocavularyAsistente As String
        Get
            Return _NotaVocavularyAsistente
        End Get
        Set(value As String)
            Asignar(_NotaVocavularyAsistente, value)
        End Set
    End Property

    Private _NotaPronunciationAsistente As String
    Public Property NotaPronunciationAsistente As String
        Get
            Return _NotaPronunciationAsistente
        End Get
        Set(value As String)
            Asignar(_NotaPronunciationAsistente, value)
        End Set
    End Property

    Private _NotaConversationAsistente As String
    Public Property NotaConversationAsistente As String
        Get
            Return _NotaConversationAsistente
        End Get
        Set(value As String)
            Asignar(_NotaConversationAsistente, value)
        End Set
    End Property

    Private _NotaTopicAsistente As String
    Public Property NotaTopicAsistente As String
        Get
            Return _NotaTopicAsistente
        End Get
        Set(value As String)
            Asignar(_NotaTopicAsistente, value)
        End Set
    End Property

    Private _NotaPortfolioAsistente As String
    Public Property NotaPortfolioAsistente As String
        Get
            Return _NotaPortfolioAsistente
        End Get
        Set(value As String)
            Asignar(_NotaPortfolioAsistente, value)
        End Set
    End Property

    Private _NotaCommandsAsistente As String
    Public Property NotaCommandsAsistente As String
        Get
            Return _NotaCommandsAsistente
        End Get
        Set(value As String)
            Asignar(_NotaCommandsAsistente, value)
        End Set
    End Property

    Private _NotaSongsAsistente As String
    Public Property NotaSongsAsistente As String
        Get
            Return _NotaSongsAsistente
        End Get
        Set(value As String)
            Asignar(_NotaSongsAsistente, value)
        End Set
    End Property

    Private _NotaDramaAsistente As String
    Public Property NotaDramaAsistente As String
        Get
            Return _NotaDramaAsistente
        End Get
        Set(value As String)
            Asignar(_NotaDramaAsistente, value)
        End Set
    End Property

    Private _NotaPoemsAsistente As String
    Public Property NotaPoemsAsistente As String
        Get
            Return _NotaPoemsAsistente
        End Get
        Set(value As String)
            Asignar(_NotaPoemsAsistente, value)
        End Set
    End Property

    Private _NotaInteractiveTasksAsistente As String
    Public Property NotaInteractiveTasksAsistente As String
        Get
            Return _NotaInteractiveTasksAsistente
        End Get
        Set(value As String)
            Asignar(_NotaInteractiveTasksAsistente, value)
        End Set
    End Property

    Private _ExVocabularyPronunciation As String
    Public Property ExVocabularyPronunciation As String
        Get
            Return _ExVocabularyPronunciation
        End Get
        Set(value As String)
            Asignar(_ExVocabularyPronunciation, value)
        End Set
    End Property

    Private _ExVocavularySpelling As String
    Public Property ExVocavularySpelling As String
        Get
            Return _ExVocavularySpelling
        End Get
        Set(value As String)
            Asignar(_ExVocavularySpelling, value)
        End Set
    End Property

    Private _ExVocavularyMemory As String
    Public Property ExVocavularyMemory As String
        Get
            Return _ExVocavularyMemory
        End Get
        Set(value As String)
            Asignar(_ExVocavularyMemory, value)
        End Set
    End Property

    Private _ExGrammarRule As String
    Public Property ExGrammarRule As String
        Get
            Return _ExGrammarRule
        End Get
        Set(value As String)
            Asignar(_ExGrammarRule, value)
        End Set
    End Property

    Private _ExGrammarUseOfRule As String
    Public Property ExGrammarUseOfRule As String
        Get
            Return _ExGrammarUseOfRule
        End Get
        Set(value As String)
            Asignar(_ExGrammarUseOfRule, value)
        End Set
    End Property

    Private _ExPhonicsSound As String
    Public Property ExPhonicsSound As String
        Get
            Return _ExPhonicsSound
        End Get
        Set(value As String)
            Asignar(_ExPhonicsSound, value)
        End Set
    End Property

    Private _ExSkillsListening As String
    Public Property ExSkillsListening As String
        Get
            Return _ExSkillsListening
        End Get
        Set(value As String)
            Asignar(_ExSkillsListening, value)
        End Set
    End Property

    Private _ExSkillsSpeaking As String
    Public Property ExSkillsSpeaking As String
        Get
            Return _ExSkillsSpeaking
        End Get
        Set(value As String)
            Asignar(_ExSkillsSpeaking, value)
        End Set
    End Property

    Private _ExSkillsReading As String
    Public Property ExSkillsReading As String
        Get
            Return _ExSkillsReading
        End Get
        Set(value As String)
            Asignar(_ExSkillsReading, value)
        End Set
    End Property

    Private _ExSkillsWriting As String
    Public Property ExSkillsWriting As String
        Get
            Return _ExSkillsWriting
        End Get
        Set(value As String)
            Asignar(_ExSkillsWriting, value)
        End Set
    End Property

    Private _ExStoryPronunciation As String
    Public Property ExStoryPronunciation As String
        Get
            Return _ExStoryPronunciation
        End Get
        Set(value As String)
            Asignar(_ExStoryPronunciation, value)
        End Set
    End Property

    Private _ExStoryNewVocabulary As String
    Public Property ExStoryNewVocabulary As String
        Get
            Return _ExStoryNewVocabulary
        End Get
        Set(value As String)
            Asignar(_ExStoryNewVocabulary, value)
        End Set
    End Property

    Private _ExStoryUseOfStructures As String
    Public Property ExStoryUseOfStructures As String
        Get
            Return _ExStoryUseOfStructures
        End Get
        Set(value As String)
            Asignar(_ExStoryUseOfStructures, value)
        End Set
    End Property

    Private _ExSongPronunciation As String
    Public Property ExSongPronunciation As String
        Get
            Return _ExSongPronunciation
        End Get
        Set(value As String)
            Asignar(_ExSongPronunciation, value)
        End Set
    End Property

    Private _ExSongMemory As String
    Public Property ExSongMemory As String
        Get
            Return _ExSongMemory
        End Get
        Set(value As String)
            Asignar(_ExSongMemory, value)
        End Set
    End Property

    Private _ExChantPronunciation As String
    Public Property ExChantPronunciation As String
        Get
            Return _ExChantPronunciation
        End Get
        Set(value As String)
            Asignar(_ExChantPronunciation, value)
        End Set
    End Property

    Private _ExChantMemory As String
    Public Property ExChantMemory As String
        Get
            Return _ExChantMemory
        End Get
        Set(value As String)
            Asignar(_ExChantMemory, value)
        End Set
    End Property

    Private _ExUnderstandingDVDBook As String
    Public Property ExUnderstandingDVDBook As String
        Get
            Return _ExUnderstandingDVDBook
        End Get
        Set(value As String)
            Asignar(_ExUnderstandingDVDBook, value)
        End Set
    End Property

    Private _ExUseLanguageRealisticSituation As String
    Public Property ExUseLanguageRealisticSituation As String
        Get
            Return _ExUseLanguageRealisticSituation
        End Get
        Set(value As String)
            Asignar(_ExUseLanguageRealisticSituation, value)
        End Set
    End Property

    Private _ExReadingBooks As String
    Public Property ExReadingBooks As String
        Get
            Return _ExReadingBooks
        End Get
        Set(value As String)
            Asignar(_ExReadingBooks, value)
        End Set
    End Property

    Private _ExNewVocabulary As String
    Public Property ExNewVocabulary As String
        Get
            Return _ExNewVocabulary
        End Get
        Set(value As String)
            Asignar(_ExNewVocabulary, value)
        End Set
    End Property

    Private _ExPronunciation As String
    Public Property ExPronunciation As String
        Get
            Return _ExPronunciation
        End Get
        Set(value As String)
            Asignar(_ExPronunciation, value)
        End Set
    End Property

    Private _ExUseOfGrammar As String
    Public Property ExUseOfGrammar As String
        Get
            Return _ExUseOfGrammar
        End Get
        Set(value As String)
            Asignar(_ExUseOfGrammar, value)
        End Set
    End Property

    Private _ExComprehension As String
    Public Property ExComprehension As String
        Get
            Return _ExComprehension
        End Get
        Set(value As String)
            Asignar(_ExComprehension, value)
        End Set
    End Property

    Private _ExLanguageFunction As String
    Public Property ExLanguageFunction As String
        Get
            Return _ExLanguageFunction
        End Get
        Set(value As String)
            Asignar(_ExLanguageFunction, value)
        End Set
    End Property

    Private _ExLexi As String
    Public Property ExLexi As String
        Get
            Return _ExLexi
        End Get
        Set(value As String)
            Asignar(_ExLexi, value)
        End Set
    End Property

    Private _ExIntonation As String
    Public Property ExIntonation As String
        Get
            Return _ExIntonation
        End Get
        Set(value As String)
            Asignar(_ExIntonation, value)
        End Set
    End Property

    Private _ExUndestanding As String
    Public Property ExUndestanding As String
        Get
            Return _ExUndestanding
        End Get
        Set(value As String)
            Asignar(_ExUndestanding, value)
        End Set
    End Property

    Private _ExVocabularyPronunciationAsistente As String
    Public Property ExVocabularyPronunciationAsistente As String
        Get
            Return _ExVocabularyPronunciationAsistente
        End Get
        Set(value As String)
            Asignar(_ExVocabularyPronunciationAsistente, value)
        End Set
    End Property

    Private _ExVocavularySpellingAsistente As String
    Public Property ExVocavularySpellingAsistente As String
        Get
            Return _ExVocavularySpellingAsistente
        End Get
        Set(value As String)
            Asignar(_ExVocavularySpellingAsistente, value)
        End Set
    End Property

    Private _ExVocavularyMemoryAsistente As String
    Public Property ExVocavularyMemoryAsistente As String
        Get
            Return _ExVocavularyMemoryAsistente
        End Get
        Set(value As String)
            Asignar(_ExVocavularyMemoryAsistente, value)
        End Set
    End Property

    Private _ExGrammarRuleAsistente As String
    Public Property ExGrammarRuleAsistente As String
        Get
            Return _ExGrammarRuleAsistente
        End Get
        Set(value As String)
            Asignar(_ExGrammarRuleAsistente, value)
        End Set
    End Property

    Private _ExGrammarUseOfRuleAsistente As String
    Public Property ExGrammarUseOfRuleAsistente As String
        Get
            Return _ExGrammarUseOfRuleAsistente
        End Get
        Set(value As String)
            Asignar(_ExGrammarUseOfRuleAsistente, value)
        End Set
    End Property

    Private _ExPhonicsSoundAsistente As String
    Public Property ExPhonicsSoundAsistente As String
        Get
            Return _ExPhonicsSoundAsistente
        End Get
        Set(value As String)
            Asignar(_ExPhonicsSoundAsistente, value)
        End Set
    End Property

    Private _ExSkillsListeningAsistente As String
    Public Property ExSkillsListeningAsistente As String
        Get
            Return _ExSkillsListeningAsistente
        End Get
        Set(value As String)
            Asignar(_ExSkillsListeningAsistente, value)
        End Set
    End Property

    Private _ExSkillsSpeakingAsistente As String
    Public Property ExSkillsSpeakingAsistente As String
        Get
            Return _ExSkillsSpeakingAsistente
        End Get
        Set(value As String)
            Asignar(_ExSkillsSpeakingAsistente, value)
        End Set
    End Property

    Private _ExSkillsReadingAsistente As String
    Public Property ExSkillsReadingAsistente As String
        Get
            Return _ExSkillsReadingAsistente
        End Get
        Set(value As String)
            Asignar(_ExSkillsReadingAsistente, value)
        End Set
    End Property

    Private _ExSkillsWritingAsistente As String
    Public Property ExSkillsWritingAsistente As String
        Get
            Return _ExSkillsWritingAsistente
        End Get
        Set(value As String)
            Asignar(_ExSkillsWritingAsistente, value)
        End Set
    End Property

    Private _ExStoryPronunciationAsistente As String
    Public Property ExStoryPronunciationAsistente As String
        Get
            Return _ExStoryPronunciationAsistente
        End Get
        Set(value As String)
            Asignar(_ExStoryPronunciationAsistente, value)
        End Set
    End Property

    Private _ExStoryNewVocabularyAsistente As String
    Public Property ExStoryNewVocabularyAsistente As String
        Get
            Return _ExStoryNewVocabularyAsistente
        End Get
        Set(value As String)
            Asignar(_ExStoryNewVocabularyAsistente, value)
        End Set
    End Property

    Private _ExStoryUseOfStructuresAsistente As String
    Public Property ExStoryUseOfStructuresAsistente As String
        Get
            Return _ExStoryUseOfStructuresAsistente
        End Get
        Set(value As String)
            Asignar(_ExStoryUseOfStructuresAsistente, value)
        End Set
    End Property

    Private _ExSongPronunciationAsistente As String
    Public Property ExSongPronunciationAsistente As String
        Get
            Return _ExSongPronunciationAsistente
        End Get
        Set(value As String)
            Asignar(_ExSongPronunciationAsistente, value)
        End Set
    End Property

    Private _ExSongMemoryAsistente As String
    Public Property ExSongMemoryAsistente As String
        Get
            Return _ExSongMemoryAsistente
        End Get
        Set(value As String)
            Asignar(_ExSongMemoryAsistente, value)
        End Set
    End Property

    Private _ExChantPronunciationAsistente As String
    Public Property ExChantPronunciationAsistente As String
        Get
            Return _ExChantPronunciationAsistente
        End Get
        Set(value As String)
            Asignar(_ExChantPronunciationAsistente, value)
        End Set
    End Property

    Private _ExChantMemoryAsistente As String
    Public Property ExChantMemoryAsistente As String
        Get
            Return _ExChantMemoryAsistente
        End Get
        Set(value As String)
            Asignar(_ExChantMemoryAsistente, value)
        End Set
    End Property

    Private _ExUnderstandingDVDBookAsistente As String
    Public Property ExUnderstandingDVDBookAsistente As String
        Get
            Return _ExUnderstandingDVDBookAsistente
        End Get
        Set(value As String)
            Asignar(_ExUnderstandingDVDBookAsistente, value)
        End Set
    End Property

    Private _ExUseLanguageRealisticSituationAsistente As String
    Public Property ExUseLanguageRealisticSituationAsistente As String
        Get
            Return _ExUseLanguageRealisticSituationAsistente
        End Get
        Set(value As String)
            Asignar(_ExUseLanguageRealisticSituationAsistente, value)
        End Set
    End Property

    Private _ExReadingBooksAsistente As String
    Public Property ExReadingBooksAsistente As String
        Get
            Return _ExReadingBooksAsistente
        End Get
        Set(value As String)
            Asignar(_ExReadingBooksAsistente, value)
        End Set
    End Property

    Private _ExNewVocabularyAsistente As String
    Public Property ExNewVocabularyAsistente As String
        Get
            Return _ExNewVocabularyAsistente
        End Get
        Set(value As String)
            Asignar(_ExNewVocabularyAsistente, value)
        End Set
    End Property

    Private _ExPronunciationAsistente As String
    Public Property ExPronunciationAsistente As String
        Get
            Return _ExPronunciationAsistente
        End Get
        Set(value As String)
            Asignar(_ExPronunciationAsistente, value)
        End Set
    End Property

    Private _ExUseOfGrammarAsistente As String
    Public Property ExUseOfGrammarAsistente As String
        Get
            Return _ExUseOfGrammarAsistente
        End Get
        Set(value As String)
            Asignar(_ExUseOfGrammarAsistente, value)
        End Set
    End Property

    Private _ExComprehensionAsistente As String
    Public Property ExComprehensionAsistente As String
        Get
            Return _ExComprehensionAsistente
        End Get
        Set(value As String)
            Asignar(_ExComprehensionAsistente, value)
        End Set
    End Property

    Private _ExLanguageFunctionAsistente As String
    Public Property ExLanguageFunctionAsistente As String
        Get
            Return _ExLanguageFunctionAsistente
        End Get
        Set(value As String)
            Asignar(_ExLanguageFunctionAsistente, value)
        End Set
    End Property

    Private _ExLexiAsistente As String
    Public Property ExLexiAsistente As String
        Get
            Return _ExLexiAsistente
        End Get
        Set(value As String)
            Asignar(_ExLexiAsistente, value)
        End Set
    End Property

    Private _ExIntonationAsistente As String
    Public Property ExIntonationAsistente As String
        Get
            Return _ExIntonationAsistente
        End Get
        Set(value As String)
            Asignar(_ExIntonationAsistente, value)
        End Set
    End Property

    Private _ExUndestandingAsistente As String
    Public Property ExUndestandingAsistente As String
        Get
            Return _ExUndestandingAsistente
        End Get
        Set(value As String)
            Asignar(_ExUndestandingAsistente, value)
        End Set
    End Property

    Private _ExTopicTask As String
    Public Property ExTopicTask As String
        Get
            Return _ExTopicTask
        End Get
        Set(value As String)
            Asignar(_ExTopicTask, value)
        End Set
    End Property

    Private _ExSubjectTask As String
    Public Property ExSubjectTask As String
        Get
            Return _ExSubjectTask
        End Get
        Set(value As String)
            Asignar(_ExSubjectTask, value)
        End Set
    End Property

    Private _ExListening1 As String
    Public Property ExListening1 As String
        Get
            Return _ExListening1
        End Get
        Set(value As String)
            Asignar(_ExListening1, value)
        End Set
    End Property

    Private _ExListening2 As String
    Public Property ExListening2 As String
        Get
            Return _ExListening2
        End Get
        Set(value As String)
            Asignar(_ExListening2, value)
        End Set
    End Property

    Private _ExReading1 As String
    Public Property ExReading1 As String
        Get
            Return _ExReading1
        End Get
        Set(value As String)
            Asignar(_ExReading1, value)
        End Set
    End Property

    Private _ExReading2 As String
    Public Property ExReading2 As String
        Get
            Return _ExReading2
        End Get
        Set(value As String)
            Asignar(_ExReading2, value)
        End Set
    End Property

    Private _ExReadingIntoWriting As String
    Public Property ExReadingIntoWriting As String
        Get
            Return _ExReadingIntoWriting
        End Get
        Set(value As String)
            Asignar(_ExReadingIntoWriting, value)
        End Set
    End Property

    Private _ExExtendedWriting As String
    Public Property ExExtendedWriting As String
        Get
            Return _ExExtendedWriting
        End Get
        Set(value As String)
            Asignar(_ExExtendedWriting, value)
        End Set
    End Property

    Private _ExUseOfVocabulary As String
    Public Property ExUseOfVocabulary As String
        Get
            Return _ExUseOfVocabulary
        End Get
        Set(value As String)
            Asignar(_ExUseOfVocabulary, value)
        End Set
    End Property

    Private _ExGrammarUnderstandingOfTheRule As String
    Public Property ExGrammarUnderstandingOfTheRule As String
        Get
            Return _ExGrammarUnderstandingOfTheRule
        End Get
        Set(value As String)
            Asignar(_ExGrammarUnderstandingOfTheRule, value)
        End Set
    End Property

    Private _ExSpeakingPronunciation As String
    Public Property ExSpeakingPronunciation As String
        Get
            Return _ExSpeakingPronunciation
        End Get
        Set(value As String)
            Asignar(_ExSpeakingPronunciation, value)
        End Set
    End Property

    Private _ExSpeakingFluency As String
    Public Property ExSpeakingFluency As String
        Get
            Return _ExSpeakingFluency
        End Get
        Set(value As String)
            Asignar(_ExSpeakingFluency, value)
        End Set
    End Property

    Private _ExSpeakingGrammar As String
    Public Property ExSpeakingGrammar As String
        Get
            Return _ExSpeakingGrammar
        End Get
        Set(value As String)
            Asignar(_ExSpeakingGrammar, value)
        End Set
    End Property

    Private _ExSpeakingUnderstanding As String
    Public Property ExSpeakingUnderstanding As String
        Get
            Return _ExSpeakingUnderstanding
        End Get
        Set(value As String)
            Asignar(_ExSpeakingUnderstanding, value)
        End Set
    End Property

    Private _ExWritingTaskFulfillment As String
    Public Property ExWritingTaskFulfillment As String
        Get
            Return _ExWritingTaskFulfillment
        End Get
        Set(value As String)
            Asignar(_ExWritingTaskFulfillment, value)
        End Set
    End Property

    Private _ExWritingOrganisationAndStructure As String
    Public Property ExWritingOrganisationAndStructure As String
        Get
            Return _ExWritingOrganisationAndStructure
        End Get
        Set(value As String)
            Asignar(_ExWritingOrganisationAndStructure, value)
        End Set
    End Property

    Private _ExCollaborativeTask As String
    Public Property ExCollaborativeTask As String
        Get
            Return _ExCollaborativeTask
        End Get
        Set(value As String)
            Asignar(_ExCollaborativeTask, value)
        End Set
    End Property

    Private _alumnosclases As alumnosclases
    <ForeignKey("idAlumnosClases")> Public Overridable Property alumnosclases As alumnosclases
        Get
            Return _alumnosclases
        End Get
        Set(value As alumnosclases)
            Asignar(_alumnosclases, value)
        End Set
    End Property

    Private _evaluaciones As evaluaciones
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluaciones As evaluaciones
        Get
            Return _evaluaciones
        End Get
        Set(value As evaluaciones)
            Asignar(_evaluaciones, value)
        End Set
    End Property
End Class

<Table("calificacionesobjetivosporalumno")> Partial Public Class calificacionesobjetivosporalumno
    Inherits Entidad

    Private _idCalificacionObjetivoPorAlumno As Integer
    <Key> Public Property idCalificacionObjetivoPorAlumno As Integer
        Get
            Return _idCalificacionObjetivoPorAlumno
        End Get
        Set(value As Integer)
            Asignar(_idCalificacionObjetivoPorAlumno, value)
        End Set
    End Property

    Private _idCalificacion As Integer
    Public Property idCalificacion As Integer
        Get
            Return _idCalificacion
        End Get
        Set(value As Integer)
            Asignar(_idCalificacion, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idObjetivo As Integer
    Public Property idObjetivo As Integer
        Get
            Return _idObjetivo
        End Get
        Set(value As Integer)
            Asignar(_idObjetivo, value)
        End Set
    End Property

    Private _idNota As Integer?
    Public Property idNota As Integer?
        Get
            Return _idNota
        End Get
        Set(value As Integer?)
            Asignar(_idNota, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _calificacionesporunidad As calificacionesporunidad
    <ForeignKey("idCalificacion")> Public Overridable Property calificacionesporunidad As calificacionesporunidad
        Get
            Return _calificacionesporunidad
        End Get
        Set(value As calificacionesporunidad)
            Asignar(_calificacionesporunidad, value)
        End Set
    End Property
End Class

<Table("calificacionesporalumnoyconcepto")> Partial Public Class calificacionesporalumnoyconcepto
    Inherits Entidad

    Private _idCalificacionPorAlumnoYConcepto As Integer
    <Key> Public Property idCalificacionPorAlumnoYConcepto As Integer
        Get
            Return _idCalificacionPorAlumnoYConcepto
        End Get
        Set(value As Integer)
            Asignar(_idCalificacionPorAlumnoYConcepto, value)
        End Set
    End Property

    Private _idAlumnoClase As Integer
    Public Property idAlumnoClase As Integer
        Get
            Return _idAlumnoClase
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoClase, value)
        End Set
    End Property

    Private _idConceptoAEvaluar As Integer
    Public Property idConceptoAEvaluar As Integer
        Get
            Return _idConceptoAEvaluar
        End Get
        Set(value As Integer)
            Asignar(_idConceptoAEvaluar, value)
        End Set
    End Property

    Private _idEvaluacion As Integer
    Public Property idEvaluacion As Integer
        Get
            Return _idEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idEvaluacion, value)
        End Set
    End Property

    Private _PruebasCorrectas As Double?
    Public Property PruebasCorrectas As Double?
        Get
            Return _PruebasCorrectas
        End Get
        Set(value As Double?)
            Asignar(_PruebasCorrectas, value)
        End Set
    End Property

    Private _conceptosaevaluar As conceptosaevaluar
    <ForeignKey("idConceptoAEvaluar")> Public Overridable Property conceptosaevaluar As conceptosaevaluar
        Get
            Return _conceptosaevaluar
        End Get
        Set(value As conceptosaevaluar)
            Asignar(_conceptosaevaluar, value)
        End Set
    End Property

    Private _evaluacionespersonalizadas As evaluacionespersonalizadas
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluacionespersonalizadas As evaluacionespersonalizadas
        Get
            Return _evaluacionespersonalizadas
        End Get
        Set(value As evaluacionespersonalizadas)
            Asignar(_evaluacionespersonalizadas, value)
        End Set
    End Property
End Class

<Table("calificacionesporunidad")> Partial Public Class calificacionesporunidad
    Inherits Entidad

    Private _idCalificacion As Integer
    <Key> Public Property idCalificacion As Integer
        Get
            Return _idCalificacion
        End Get
        Set(value As Integer)
            Asignar(_idCalificacion, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _idUnidad As Integer?
    Public Property idUnidad As Integer?
        Get
            Return _idUnidad
        End Get
        Set(value As Integer?)
            Asignar(_idUnidad, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _unidades As unidades
    <ForeignKey("idUnidad")> Public Overridable Property unidades As unidades
        Get
            Return _unidades
        End Get
        Set(value As unidades)
            Asignar(_unidades, value)
        End Set
    End Property

    Private _calificacionesobjetivosporalumno As ICollection(Of calificacionesobjetivosporalumno) = New ObservableCollection(Of calificacionesobjetivosporalumno)
    <InverseProperty("calificacionesporunidad")> Public Overridable Property calificacionesobjetivosporalumno As ICollection(Of calificacionesobjetivosporalumno)
        Get
            Return _calificacionesobjetivosporalumno
        End Get
        Set(value As ICollection(Of calificacionesobjetivosporalumno))
            Asignar(_calificacionesobjetivosporalumno, value)
        End Set
    End Property
End Class

<Table("centrosacademicos")> Partial Public Class centrosacademicos
    Inherits Entidad

    Private _idCentroAcademico As Integer
    <Key> Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCentroAcademicoCentral As Integer?
    Public Property idCentroAcademicoCentral As Integer?
        Get
            Return _idCentroAcademicoCentral
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademicoCentral, value)
        End Set
    End Property

    Private _TrinityCenterNumber As String
    Public Property TrinityCenterNumber As String
        Get
            Return _TrinityCenterNumber
        End Get
        Set(value As String)
            Asignar(_TrinityCenterNumber, value)
        End Set
    End Property

    Private _cajas As ICollection(Of cajas) = New ObservableCollection(Of cajas)
    <InverseProperty("centrosacademicos")> Public Overridable Property cajas As ICollection(Of cajas)
        Get
            Return _cajas
        End Get
        Set(value As ICollection(Of cajas))
            Asignar(_cajas, value)
        End Set
    End Property
End Class

<Table("centrosacademicosautorizados")> Partial Public Class centrosacademicosautorizados
    Inherits Entidad

    Private _idCentroAcademicoAutorizado As Integer
    <Key> Public Property idCentroAcademicoAutorizado As Integer
        Get
            Return _idCentroAcademicoAutorizado
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademicoAutorizado, value)
        End Set
    End Property

    Private _idUsuario As Integer
    Public Property idUsuario As Integer
        Get
            Return _idUsuario
        End Get
        Set(value As Integer)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _usuarios As usuarios
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
        Get
            Return _usuarios
        End Get
        Set(value As usuarios)
            Asignar(_usuarios, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property
End Class

<Table("centrosescolares")> Partial Public Class centrosescolares
    Inherits Entidad

    Private _idCentrosEscolar As Integer
    <Key> Public Property idCentrosEscolar As Integer
        Get
            Return _idCentrosEscolar
        End Get
        Set(value As Integer)
            Asignar(_idCentrosEscolar, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _alumnos As ICollection(Of alumnos) = New ObservableCollection(Of alumnos)
    <InverseProperty("centrosescolares")> Public Overridable Property alumnos As ICollection(Of alumnos)
        Get
            Return _alumnos
        End Get
        Set(value As ICollection(Of alumnos))
            Asignar(_alumnos, value)
        End Set
    End Property
End Class

<Table("clases")> Partial Public Class clases
    Inherits Entidad

    Private _idClase As Integer
    <Key> Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Grupo As String
    Public Property Grupo As String
        Get
            Return _Grupo
        End Get
        Set(value As String)
            Asignar(_Grupo, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _idCurso As Integer?
    Public Property idCurso As Integer?
        Get
            Return _idCurso
        End Get
        Set(value As Integer?)
            Asignar(_idCurso, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idAula As Integer?
    Public Property idAula As Integer?
        Get
            Return _idAula
        End Get
        Set(value As Integer?)
            Asignar(_idAula, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idSerieFactura As Integer?
    Public Property idSerieFactura As Integer?
        Get
            Return _idSerieFactura
        End Get
        Set(value As Integer?)
            Asignar(_idSerieFactura, value)
        End Set
    End Property

    Private _idLibroTexto As Integer?
    Public Property idLibroTexto As Integer?
        Get
            Return _idLibroTexto
        End Get
        Set(value As Integer?)
            Asignar(_idLibroTexto, value)
        End Set
    End Property

    Private _idLibroLectura1 As Integer?
    Public Property idLibroLectura1 As Integer?
        Get
            Return _idLibroLectura1
        End Get
        Set(value As Integer?)
            Asignar(_idLibroLectura1, value)
        End Set
    End Property

    Private _idLibroLectura2 As Integer?
    Public Property idLibroLectura2 As Integer?
        Get
            Return _idLibroLectura2
        End Get
        Set(value As Integer?)
            Asignar(_idLibroLectura2, value)
        End Set
    End Property

    Private _idLibroLectura3 As Integer?
    Public Property idLibroLectura3 As Integer?
        Get
            Return _idLibroLectura3
        End Get
        Set(value As Integer?)
            Asignar(_idLibroLectura3, value)
        End Set
    End Property

    Private _idNivelTrinity As Integer?
    Public Property idNivelTrinity As Integer?
        Get
            Return _idNivelTrinity
        End Get
        Set(value As Integer?)
            Asignar(_idNivelTrinity, value)
        End Set
    End Property

    Private _idTipo As Integer?
    Public Property idTipo As Integer?
        Get
            Return _idTipo
        End Get
        Set(value As Integer?)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _idModalidad As Integer?
    Public Property idModalidad As Integer?
        Get
            Return _idModalidad
        End Get
        Set(value As Integer?)
            Asignar(_idModalidad, value)
        End Set
    End Property

    Private _HoraInicioLunes As TimeSpan?
    Public Property HoraInicioLunes As TimeSpan?
        Get
            Return _HoraInicioLunes
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicioLunes, value)
        End Set
    End Property

    Private _HoraInicioMartes As TimeSpan?
    Public Property HoraInicioMartes As TimeSpan?
        Get
            Return _HoraInicioMartes
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicioMartes, value)
        End Set
    End Property

    Private _HoraInicioMiercoles As TimeSpan?
    Public Property HoraInicioMiercoles As TimeSpan?
        Get
            Return _HoraInicioMiercoles
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicioMiercoles, value)
        End Set
    End Property

    Private _HoraInicioJueves As TimeSpan?
    Public Property HoraInicioJueves As TimeSpan?
        Get
            Return _HoraInicioJueves
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicioJueves, value)
        End Set
    End Property

    Private _HoraInicioViernes As TimeSpan?
    Public Property HoraInicioViernes As TimeSpan?
        Get
            Return _HoraInicioViernes
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicioViernes, value)
        End Set
    End Property

    Private _HoraFinLunes As TimeSpan?
    Public Property HoraFinLunes As TimeSpan?
        Get
            Return _HoraFinLunes
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFinLunes, value)
        End Set
    End Property

    Private _HoraFinMartes As TimeSpan?
    Public Property HoraFinMartes As TimeSpan?
        Get
            Return _HoraFinMartes
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFinMartes, value)
        End Set
    End Property

    Private _HoraFinMiercoles As TimeSpan?
    Public Property HoraFinMiercoles As TimeSpan?
        Get
            Return _HoraFinMiercoles
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFinMiercoles, value)
        End Set
    End Property

    Private _HoraFinJueves As TimeSpan?
    Public Property HoraFinJueves As TimeSpan?
        Get
            Return _HoraFinJueves
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFinJueves, value)
        End Set
    End Property

    Private _HoraFinViernes As TimeSpan?
    Public Property HoraFinViernes As TimeSpan?
        Get
            Return _HoraFinViernes
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFinViernes, value)
        End Set
    End Property

    Private _FechaInicioClase As Date
    Public Property FechaInicioClase As Date
        Get
            Return _FechaInicioClase
        End Get
        Set(value As Date)
            Asignar(_FechaInicioClase, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _FechaUltimaCopia As Date
    Public Property FechaUltimaCopia As Date
        Get
            Return _FechaUltimaCopia
        End Get
        Set(value As Date)
            Asignar(_FechaUltimaCopia, value)
        End Set
    End Property

    Private _idClaseCursoAnterior As Integer?
    Public Property idClaseCursoAnterior As Integer?
        Get
            Return _idClaseCursoAnterior
        End Get
        Set(value As Integer?)
            Asignar(_idClaseCursoAnterior, value)
        End Set
    End Property

    Private _idClaseInicialCopiada As Integer?
    Public Property idClaseInicialCopiada As Integer?
        Get
            Return _idClaseInicialCopiada
        End Get
        Set(value As Integer?)
            Asignar(_idClaseInicialCopiada, value)
        End Set
    End Property

    Private _AnnosConMismoLibro As Integer
    Public Property AnnosConMismoLibro As Integer
        Get
            Return _AnnosConMismoLibro
        End Get
        Set(value As Integer)
            Asignar(_AnnosConMismoLibro, value)
        End Set
    End Property

    Private _TipoNota As Integer
    Public Property TipoNota As Integer
        Get
            Return _TipoNota
        End Get
        Set(value As Integer)
            Asignar(_TipoNota, value)
        End Set
    End Property

    Private _Revisada As Boolean
    Public Property Revisada As Boolean
        Get
            Return _Revisada
        End Get
        Set(value As Boolean)
            Asignar(_Revisada, value)
        End Set
    End Property

    Private _cursos As cursos
    <ForeignKey("idCurso")> Public Overridable Property cursos As cursos
        Get
            Return _cursos
        End Get
        Set(value As cursos)
            Asignar(_cursos, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _aulas As aulas
    <ForeignKey("idAula")> Public Overridable Property aulas As aulas
        Get
            Return _aulas
        End Get
        Set(value As aulas)
            Asignar(_aulas, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _nivelestrinity As nivelestrinity
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
        Get
            Return _nivelestrinity
        End Get
        Set(value As nivelestrinity)
            Asignar(_nivelestrinity, value)
        End Set
    End Property

    Private _libros As libros
    <ForeignKey("idLibroTexto")> Public Overridable Property libros As libros
        Get
            Return _libros
        End Get
        Set(value As libros)
            Asignar(_libros, value)
        End Set
    End Property

    Private _libros1 As libros
    <ForeignKey("idLibroLectura1")> Public Overridable Property libros1 As libros
        Get
            Return _libros1
        End Get
        Set(value As libros)
            Asignar(_libros1, value)
        End Set
    End Property

    Private _libros2 As libros
    <ForeignKey("idLibroLectura2")> Public Overridable Property libros2 As libros
        Get
            Return _libros2
        End Get
        Set(value As libros)
            Asignar(_libros2, value)
        End Set
    End Property

    Private _libros3 As libros
    <ForeignKey("idLibroLectura3")> Public Overridable Property libros3 As libros
        Get
            Return _libros3
        End Get
        Set(value As libros)
            Asignar(_libros3, value)
        End Set
    End Property

    Private _clases1 As clases
    <ForeignKey("idClaseCursoAnterior")> Public Overridable Property clases1 As clases
        Get
            Return _clases1
        End Get
        Set(value As clases)
            Asignar(_clases1, value)
        End Set
    End Property

    Private _clases2 As clases
    <ForeignKey("idClaseInicialCopiada")> Public Overridable Property clases2 As clases
        Get
            Return _clases2
        End Get
        Set(value As clases)
            Asignar(_clases2, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _enumeraciones1 As enumeraciones
    <ForeignKey("idModalidad")> Public Overridable Property enumeraciones1 As enumeraciones
        Get
            Return _enumeraciones1
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones1, value)
        End Set
    End Property

    Private _alumnosclases As ICollection(Of alumnosclases) = New ObservableCollection(Of alumnosclases)
    <InverseProperty("clases")> Public Overridable Property alumnosclases As ICollection(Of alumnosclases)
        Get
            Return _alumnosclases
        End Get
        Set(value As ICollection(Of alumnosclases))
            Asignar(_alumnosclases, value)
        End Set
    End Property

    Private _profesoresclases As ICollection(Of profesoresclases) = New ObservableCollection(Of profesoresclases)
    <InverseProperty("clases")> Public Overridable Property profesoresclases As ICollection(Of profesoresclases)
        Get
            Return _profesoresclases
        End Get
        Set(value As ICollection(Of profesoresclases))
            Asignar(_profesoresclases, value)
        End Set
    End Property

    Private _expedientesclases As ICollection(Of expedientesclases) = New ObservableCollection(Of expedientesclases)
    <InverseProperty("clases")> Public Overridable Property expedientesclases As ICollection(Of expedientesclases)
        Get
            Return _expedientesclases
        End Get
        Set(value As ICollection(Of expedientesclases))
            Asignar(_expedientesclases, value)
        End Set
    End Property

    Private _evaluaciones As ICollection(Of evaluaciones) = New ObservableCollection(Of evaluaciones)
    <InverseProperty("clases")> Public Overridable Property evaluaciones As ICollection(Of evaluaciones)
        Get
            Return _evaluaciones
        End Get
        Set(value As ICollection(Of evaluaciones))
            Asignar(_evaluaciones, value)
        End Set
    End Property

    Private _preevaluaciones As ICollection(Of preevaluaciones) = New ObservableCollection(Of preevaluaciones)
    <InverseProperty("clases")> Public Overridable Property preevaluaciones As ICollection(Of preevaluaciones)
        Get
            Return _preevaluaciones
        End Get
        Set(value As ICollection(Of preevaluaciones))
            Asignar(_preevaluaciones, value)
        End Set
    End Property

    Private _evaluacionespersonalizadas As ICollection(Of evaluacionespersonalizadas) = New ObservableCollection(Of evaluacionespersonalizadas)
    <InverseProperty("clases")> Public Overridable Property evaluacionespersonalizadas As ICollection(Of evaluacionespersonalizadas)
        Get
            Return _evaluacionespersonalizadas
        End Get
        Set(value As ICollection(Of evaluacionespersonalizadas))
            Asignar(_evaluacionespersonalizadas, value)
        End Set
    End Property

    Private _programacion As ICollection(Of programacion) = New ObservableCollection(Of programacion)
    <InverseProperty("clases")> Public Overridable Property programacion As ICollection(Of programacion)
        Get
            Return _programacion
        End Get
        Set(value As ICollection(Of programacion))
            Asignar(_programacion, value)
        End Set
    End Property

    Private _calificacionesporunidad As ICollection(Of calificacionesporunidad) = New ObservableCollection(Of calificacionesporunidad)
    <InverseProperty("clases")> Public Overridable Property calificacionesporunidad As ICollection(Of calificacionesporunidad)
        Get
            Return _calificacionesporunidad
        End Get
        Set(value As ICollection(Of calificacionesporunidad))
            Asignar(_calificacionesporunidad, value)
        End Set
    End Property

    Private _agenda As ICollection(Of agenda) = New ObservableCollection(Of agenda)
    <InverseProperty("clases")> Public Overridable Property agenda As ICollection(Of agenda)
        Get
            Return _agenda
        End Get
        Set(value As ICollection(Of agenda))
            Asignar(_agenda, value)
        End Set
    End Property
End Class

<Table("clasesrefuerzo")> Partial Public Class clasesrefuerzo
    Inherits Entidad

    Private _idClaseRefuerzo As Integer
    <Key> Public Property idClaseRefuerzo As Integer
        Get
            Return _idClaseRefuerzo
        End Get
        Set(value As Integer)
            Asignar(_idClaseRefuerzo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            Asignar(_Tipo, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _HoraInicio As TimeSpan?
    Public Property HoraInicio As TimeSpan?
        Get
            Return _HoraInicio
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicio, value)
        End Set
    End Property

    Private _HoraFin As TimeSpan?
    Public Property HoraFin As TimeSpan?
        Get
            Return _HoraFin
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFin, value)
        End Set
    End Property

    Private _idTipoRefuerzo As Integer?
    Public Property idTipoRefuerzo As Integer?
        Get
            Return _idTipoRefuerzo
        End Get
        Set(value As Integer?)
            Asignar(_idTipoRefuerzo, value)
        End Set
    End Property

    Private _idGrupo As Integer?
    Public Property idGrupo As Integer?
        Get
            Return _idGrupo
        End Get
        Set(value As Integer?)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idAula As Integer?
    Public Property idAula As Integer?
        Get
            Return _idAula
        End Get
        Set(value As Integer?)
            Asignar(_idAula, value)
        End Set
    End Property

    Private _idLibro As Integer?
    Public Property idLibro As Integer?
        Get
            Return _idLibro
        End Get
        Set(value As Integer?)
            Asignar(_idLibro, value)
        End Set
    End Property

    Private _idFicheroAnotaciones As Integer?
    Public Property idFicheroAnotaciones As Integer?
        Get
            Return _idFicheroAnotaciones
        End Get
        Set(value As Integer?)
            Asignar(_idFicheroAnotaciones, value)
        End Set
    End Property

    Private _gruporefuerzo As gruporefuerzo
    <ForeignKey("idGrupo")> Public Overridable Property gruporefuerzo As gruporefuerzo
        Get
            Return _gruporefuerzo
        End Get
        Set(value As gruporefuerzo)
            Asignar(_gruporefuerzo, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipoRefuerzo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _aulas As aulas
    <ForeignKey("idAula")> Public Overridable Property aulas As aulas
        Get
            Return _aulas
        End Get
        Set(value As aulas)
            Asignar(_aulas, value)
        End Set
    End Property

    Private _libros As libros
    <ForeignKey("idLibro")> Public Overridable Property libros As libros
        Get
            Return _libros
        End Get
        Set(value As libros)
            Asignar(_libros, value)
        End Set
    End Property

    Private _ficheros As ficheros
    <ForeignKey("idFicheroAnotaciones")> Public Overridable Property ficheros As ficheros
        Get
            Return _ficheros
        End Get
        Set(value As ficheros)
            Asignar(_ficheros, value)
        End Set
    End Property

    Private _alumnosrefuerzos As ICollection(Of alumnosrefuerzos) = New ObservableCollection(Of alumnosrefuerzos)
    <InverseProperty("clasesrefuerzo")> Public Overridable Property alumnosrefuerzos As ICollection(Of alumnosrefuerzos)
        Get
            Return _alumnosrefuerzos
        End Get
        Set(value As ICollection(Of alumnosrefuerzos))
            Asignar(_alumnosrefuerzos, value)
        End Set
    End Property
End Class

<Table("clientes")> Partial Public Class clientes
    Inherits Entidad

    Private _idCliente As Integer
    <Key> Public Property idCliente As Integer
        Get
            Return _idCliente
        End Get
        Set(value As Integer)
            Asignar(_idCliente, value)
        End Set
    End Property

    Private _RazonSocial As String
    Public Property RazonSocial As String
        Get
            Return _RazonSocial
        End Get
        Set(value As String)
            Asignar(_RazonSocial, value)
        End Set
    End Property

    Private _CIF As String
    Public Property CIF As String
        Get
            Return _CIF
        End Get
        Set(value As String)
            Asignar(_CIF, value)
        End Set
    End Property

    Private _Direccion As String
    Public Property Direccion As String
        Get
            Return _Direccion
        End Get
        Set(value As String)
            Asignar(_Direccion, value)
        End Set
    End Property

    Private _CodigoPostal As String
    Public Property CodigoPostal As String
        Get
            Return _CodigoPostal
        End Get
        Set(value As String)
            Asignar(_CodigoPostal, value)
        End Set
    End Property

    Private _CodigoMunicipio As String
    Public Property CodigoMunicipio As String
        Get
            Return _CodigoMunicipio
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipio, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idSerieFactura As Integer?
    Public Property idSerieFactura As Integer?
        Get
            Return _idSerieFactura
        End Get
        Set(value As Integer?)
            Asignar(_idSerieFactura, value)
        End Set
    End Property

    Private _FechaAlta As Date
    Public Property FechaAlta As Date
        Get
            Return _FechaAlta
        End Get
        Set(value As Date)
            Asignar(_FechaAlta, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _municipios As municipios
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
        Get
            Return _municipios
        End Get
        Set(value As municipios)
            Asignar(_municipios, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _facturas As ICollection(Of facturas) = New ObservableCollection(Of facturas)
    <InverseProperty("clientes")> Public Overridable Property facturas As ICollection(Of facturas)
        Get
            Return _facturas
        End Get
        Set(value As ICollection(Of facturas))
            Asignar(_facturas, value)
        End Set
    End Property

    Private _albaranestrabajo As ICollection(Of albaranestrabajo) = New ObservableCollection(Of albaranestrabajo)
    <InverseProperty("clientes")> Public Overridable Property albaranestrabajo As ICollection(Of albaranestrabajo)
        Get
            Return _albaranestrabajo
        End Get
        Set(value As ICollection(Of albaranestrabajo))
            Asignar(_albaranestrabajo, value)
        End Set
    End Property
End Class

<Table("codigospostales")> Partial Public Class codigospostales
    Inherits Entidad

    Private _idCodigoPostal As Integer
    <Key> Public Property idCodigoPostal As Integer
        Get
            Return _idCodigoPostal
        End Get
        Set(value As Integer)
            Asignar(_idCodigoPostal, value)
        End Set
    End Property

    Private _CodigoPostal As String
    Public Property CodigoPostal As String
        Get
            Return _CodigoPostal
        End Get
        Set(value As String)
            Asignar(_CodigoPostal, value)
        End Set
    End Property

    Private _CodigoMunicipio As String
    Public Property CodigoMunicipio As String
        Get
            Return _CodigoMunicipio
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipio, value)
        End Set
    End Property

    Private _municipios As municipios
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
        Get
            Return _municipios
        End Get
        Set(value As municipios)
            Asignar(_municipios, value)
        End Set
    End Property
End Class

<Table("conceptosaevaluar")> Partial Public Class conceptosaevaluar
    Inherits Entidad

    Private _idConceptoAEvaluar As Integer
    <Key> Public Property idConceptoAEvaluar As Integer
        Get
            Return _idConceptoAEvaluar
        End Get
        Set(value As Integer)
            Asignar(_idConceptoAEvaluar, value)
        End Set
    End Property

    Private _idEvaluacion As Integer
    Public Property idEvaluacion As Integer
        Get
            Return _idEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idEvaluacion, value)
        End Set
    End Property

    Private _Concepto As String
    Public Property Concepto As String
        Get
            Return _Concepto
        End Get
        Set(value As String)
            Asignar(_Concepto, value)
        End Set
    End Property

    Private _NumeroPruebas As Integer
    Public Property NumeroPruebas As Integer
        Get
            Return _NumeroPruebas
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebas, value)
        End Set
    End Property

    Private _evaluacionespersonalizadas As evaluacionespersonalizadas
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluacionespersonalizadas As evaluacionespersonalizadas
        Get
            Return _evaluacionespersonalizadas
        End Get
        Set(value As evaluacionespersonalizadas)
            Asignar(_evaluacionespersonalizadas, value)
        End Set
    End Property
End Class

<Table("convocatoriastrinity")> Partial Public Class convocatoriastrinity
    Inherits Entidad

    Private _idConvocatoria As Integer
    <Key> Public Property idConvocatoria As Integer
        Get
            Return _idConvocatoria
        End Get
        Set(value As Integer)
            Asignar(_idConvocatoria, value)
        End Set
    End Property

    Private _Anno As Integer
    Public Property Anno As Integer
        Get
            Return _Anno
        End Get
        Set(value As Integer)
            Asignar(_Anno, value)
        End Set
    End Property

    Private _Mes As Integer
    Public Property Mes As Integer
        Get
            Return _Mes
        End Get
        Set(value As Integer)
            Asignar(_Mes, value)
        End Set
    End Property

    Private _Tipo As Integer
    Public Property Tipo As Integer
        Get
            Return _Tipo
        End Get
        Set(value As Integer)
            Asignar(_Tipo, value)
        End Set
    End Property

    Private _FechaExamenEscrito As Date?
    Public Property FechaExamenEscrito As Date?
        Get
            Return _FechaExamenEscrito
        End Get
        Set(value As Date?)
            Asignar(_FechaExamenEscrito, value)
        End Set
    End Property

    Private _FechaExamenOral As Date?
    Public Property FechaExamenOral As Date?
        Get
            Return _FechaExamenOral
        End Get
        Set(value As Date?)
            Asignar(_FechaExamenOral, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _matriculas As ICollection(Of matriculas) = New ObservableCollection(Of matriculas)
    <InverseProperty("convocatoriastrinity")> Public Overridable Property matriculas As ICollection(Of matriculas)
        Get
            Return _matriculas
        End Get
        Set(value As ICollection(Of matriculas))
            Asignar(_matriculas, value)
        End Set
    End Property

    Private _expedientesconvocatorias As ICollection(Of expedientesconvocatorias) = New ObservableCollection(Of expedientesconvocatorias)
    <InverseProperty("convocatoriastrinity")> Public Overridable Property expedientesconvocatorias As ICollection(Of expedientesconvocatorias)
        Get
            Return _expedientesconvocatorias
        End Get
        Set(value As ICollection(Of expedientesconvocatorias))
            Asignar(_expedientesconvocatorias, value)
        End Set
    End Property
End Class

<Table("correos")> Partial Public Class correos
    Inherits Entidad

    Private _idCorreo As Integer
    <Key> Public Property idCorreo As Integer
        Get
            Return _idCorreo
        End Get
        Set(value As Integer)
            Asignar(_idCorreo, value)
        End Set
    End Property

    Private _Remitente As String
    Public Property Remitente As String
        Get
            Return _Remitente
        End Get
        Set(value As String)
            Asignar(_Remitente, value)
        End Set
    End Property

    Private _Destinatario As String
    Public Property Destinatario As String
        Get
            Return _Destinatario
        End Get
        Set(value As String)
            Asignar(_Destinatario, value)
        End Set
    End Property

    Private _Asunto As String
    Public Property Asunto As String
        Get
            Return _Asunto
        End Get
        Set(value As String)
            Asignar(_Asunto, value)
        End Set
    End Property

    Private _Cuerpo As String
    Public Property Cuerpo As String
        Get
            Return _Cuerpo
        End Get
        Set(value As String)
            Asignar(_Cuerpo, value)
        End Set
    End Property

    Private _DireccionRespuesta As String
    Public Property DireccionRespuesta As String
        Get
            Return _DireccionRespuesta
        End Get
        Set(value As String)
            Asignar(_DireccionRespuesta, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _idFicheroAdjunto As Integer?
    Public Property idFicheroAdjunto As Integer?
        Get
            Return _idFicheroAdjunto
        End Get
        Set(value As Integer?)
            Asignar(_idFicheroAdjunto, value)
        End Set
    End Property

    Private _idcuenta As Integer
    Public Property idcuenta As Integer
        Get
            Return _idcuenta
        End Get
        Set(value As Integer)
            Asignar(_idcuenta, value)
        End Set
    End Property

    Private _Aplicacion As String
    Public Property Aplicacion As String
        Get
            Return _Aplicacion
        End Get
        Set(value As String)
            Asignar(_Aplicacion, value)
        End Set
    End Property

    Private _idAplicacion As Integer?
    Public Property idAplicacion As Integer?
        Get
            Return _idAplicacion
        End Get
        Set(value As Integer?)
            Asignar(_idAplicacion, value)
        End Set
    End Property

    Private _idAlumno As Integer?
    Public Property idAlumno As Integer?
        Get
            Return _idAlumno
        End Get
        Set(value As Integer?)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property
End Class

<Table("cuentascorreo")> Partial Public Class cuentascorreo
    Inherits Entidad

    Private _idCuenta As Integer
    <Key> Public Property idCuenta As Integer
        Get
            Return _idCuenta
        End Get
        Set(value As Integer)
            Asignar(_idCuenta, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Remitente As String
    Public Property Remitente As String
        Get
            Return _Remitente
        End Get
        Set(value As String)
            Asignar(_Remitente, value)
        End Set
    End Property

    Private _CuentaCorreo As String
    Public Property CuentaCorreo As String
        Get
            Return _CuentaCorreo
        End Get
        Set(value As String)
            Asignar(_CuentaCorreo, value)
        End Set
    End Property

    Private _Password As String
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            Asignar(_Password, value)
        End Set
    End Property

    Private _SSL As Boolean
    Public Property SSL As Boolean
        Get
            Return _SSL
        End Get
        Set(value As Boolean)
            Asignar(_SSL, value)
        End Set
    End Property
End Class

<Table("cursos")> Partial Public Class cursos
    Inherits Entidad

    Private _idCurso As Integer
    <Key> Public Property idCurso As Integer
        Get
            Return _idCurso
        End Get
        Set(value As Integer)
            Asignar(_idCurso, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _CursoAcademico As String
    Public Property CursoAcademico As String
        Get
            Return _CursoAcademico
        End Get
        Set(value As String)
            Asignar(_CursoAcademico, value)
        End Set
    End Property

    Private _FechaInicio As Date?
    Public Property FechaInicio As Date?
        Get
            Return _FechaInicio
        End Get
        Set(value As Date?)
            Asignar(_FechaInicio, value)
        End Set
    End Property

    Private _FechaFin As Date?
    Public Property FechaFin As Date?
        Get
            Return _FechaFin
        End Get
        Set(value As Date?)
            Asignar(_FechaFin, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idFormaCobro As Integer?
    Public Property idFormaCobro As Integer?
        Get
            Return _idFormaCobro
        End Get
        Set(value As Integer?)
            Asignar(_idFormaCobro, value)
        End Set
    End Property

    Private _ImporteMatricula As Decimal?
    Public Property ImporteMatricula As Decimal?
        Get
            Return _ImporteMatricula
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteMatricula, value)
        End Set
    End Property

    Private _Precio As Decimal?
    Public Property Precio As Decimal?
        Get
            Return _Precio
        End Get
        Set(value As Decimal?)
            Asignar(_Precio, value)
        End Set
    End Property

    Private _Importe As Decimal?
    Public Property Importe As Decimal?
        Get
            Return _Importe
        End Get
        Set(value As Decimal?)
            Asignar(_Importe, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _IncluyeExamenTrinity As Boolean
    Public Property IncluyeExamenTrinity As Boolean
        Get
            Return _IncluyeExamenTrinity
        End Get
        Set(value As Boolean)
            Asignar(_IncluyeExamenTrinity, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idFormaCobro")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _matriculas As ICollection(Of matriculas) = New ObservableCollection(Of matriculas)
    <InverseProperty("cursos")> Public Overridable Property matriculas As ICollection(Of matriculas)
        Get
            Return _matriculas
        End Get
        Set(value As ICollection(Of matriculas))
            Asignar(_matriculas, value)
        End Set
    End Property

    Private _clases As ICollection(Of clases) = New ObservableCollection(Of clases)
    <InverseProperty("cursos")> Public Overridable Property clases As ICollection(Of clases)
        Get
            Return _clases
        End Get
        Set(value As ICollection(Of clases))
            Asignar(_clases, value)
        End Set
    End Property
End Class

<Table("detallesfacturas")> Partial Public Class detallesfacturas
    Inherits Entidad

    Private _idDetalleFactura As Integer
    <Key> Public Property idDetalleFactura As Integer
        Get
            Return _idDetalleFactura
        End Get
        Set(value As Integer)
            Asignar(_idDetalleFactura, value)
        End Set
    End Property

    Private _idFactura As Integer
    Public Property idFactura As Integer
        Get
            Return _idFactura
        End Get
        Set(value As Integer)
            Asignar(_idFactura, value)
        End Set
    End Property

    Private _idProducto As Integer?
    Public Property idProducto As Integer?
        Get
            Return _idProducto
        End Get
        Set(value As Integer?)
            Asignar(_idProducto, value)
        End Set
    End Property

    Private _idAlbaranTrabajo As Integer?
    Public Property idAlbaranTrabajo As Integer?
        Get
            Return _idAlbaranTrabajo
        End Get
        Set(value As Integer?)
            Asignar(_idAlbaranTrabajo, value)
        End Set
    End Property

    Private _Concepto As String
    Public Property Concepto As String
        Get
            Return _Concepto
        End Get
        Set(value As String)
            Asignar(_Concepto, value)
        End Set
    End Property

    Private _Cantidad As Decimal
    Public Property Cantidad As Decimal
        Get
            Return _Cantidad
        End Get
        Set(value As Decimal)
            Asignar(_Cantidad, value)
        End Set
    End Property

    Private _Precio As Decimal
    Public Property Precio As Decimal
        Get
            Return _Precio
        End Get
        Set(value As Decimal)
            Asignar(_Precio, value)
        End Set
    End Property

    Private _Importe As Decimal
    Public Property Importe As Decimal
        Get
            Return _Importe
        End Get
        Set(value As Decimal)
            Asignar(_Importe, value)
        End Set
    End Property

    Private _facturas As facturas
    <ForeignKey("idFactura")> Public Overridable Property facturas As facturas
        Get
            Return _facturas
        End Get
        Set(value As facturas)
            Asignar(_facturas, value)
        End Set
    End Property

    Private _productos As productos
    <ForeignKey("idProducto")> Public Overridable Property productos As productos
        Get
            Return _productos
        End Get
        Set(value As productos)
            Asignar(_productos, value)
        End Set
    End Property

    Private _albaranestrabajo As albaranestrabajo
    <ForeignKey("idAlbaranTrabajo")> Public Overridable Property albaranestrabajo As albaranestrabajo
        Get
            Return _albaranestrabajo
        End Get
        Set(value As albaranestrabajo)
            Asignar(_albaranestrabajo, value)
        End Set
    End Property
End Class

<Table("documentacioninternaviajes")> Partial Public Class documentacioninternaviajes
    Inherits Entidad

    Private _idDocumentacionInternaViaje As Integer
    <Key> Public Property idDocumentacionInternaViaje As Integer
        Get
            Return _idDocumentacionInternaViaje
        End Get
        Set(value As Integer)
            Asignar(_idDocumentacionInternaViaje, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("documentosgruposalumnos")> Partial Public Class documentosgruposalumnos
    Inherits Entidad

    Private _idDocumentoGrupoAlumnos As Integer
    <Key> Public Property idDocumentoGrupoAlumnos As Integer
        Get
            Return _idDocumentoGrupoAlumnos
        End Get
        Set(value As Integer)
            Asignar(_idDocumentoGrupoAlumnos, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("documentoslistaespera")> Partial Public Class documentoslistaespera
    Inherits Entidad

    Private _idDocumentoListaEspera As Integer
    <Key> Public Property idDocumentoListaEspera As Integer
        Get
            Return _idDocumentoListaEspera
        End Get
        Set(value As Integer)
            Asignar(_idDocumentoListaEspera, value)
        End Set
    End Property

    Private _idAlumnoListaEspera As Integer
    Public Property idAlumnoListaEspera As Integer
        Get
            Return _idAlumnoListaEspera
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoListaEspera, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _alumnoslistaespera As alumnoslistaespera
    <ForeignKey("idAlumnoListaEspera")> Public Overridable Property alumnoslistaespera As alumnoslistaespera
        Get
            Return _alumnoslistaespera
        End Get
        Set(value As alumnoslistaespera)
            Asignar(_alumnoslistaespera, value)
        End Set
    End Property
End Class

<Table("documentosporalumno")> Partial Public Class documentosporalumno
    Inherits Entidad

    Private _idDocumentoPorAlumno As Integer
    <Key> Public Property idDocumentoPorAlumno As Integer
        Get
            Return _idDocumentoPorAlumno
        End Get
        Set(value As Integer)
            Asignar(_idDocumentoPorAlumno, value)
        End Set
    End Property

    Private _idGrupo As Integer?
    Public Property idGrupo As Integer?
        Get
            Return _idGrupo
        End Get
        Set(value As Integer?)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idAlumnoGrupo As Integer?
    Public Property idAlumnoGrupo As Integer?
        Get
            Return _idAlumnoGrupo
        End Get
        Set(value As Integer?)
            Asignar(_idAlumnoGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property

    Private _alumnosdegrupos As alumnosdegrupos
    <ForeignKey("idAlumnoGrupo")> Public Overridable Property alumnosdegrupos As alumnosdegrupos
        Get
            Return _alumnosdegrupos
        End Get
        Set(value As alumnosdegrupos)
            Asignar(_alumnosdegrupos, value)
        End Set
    End Property
End Class

<Table("documentospreparacionesexamenes")> Partial Public Class documentospreparacionesexamenes
    Inherits Entidad

    Private _idDocumentoPreparacionExamen As Integer
    <Key> Public Property idDocumentoPreparacionExamen As Integer
        Get
            Return _idDocumentoPreparacionExamen
        End Get
        Set(value As Integer)
            Asignar(_idDocumentoPreparacionExamen, value)
        End Set
    End Property

    Private _idPreparacionExamen As Integer
    Public Property idPreparacionExamen As Integer
        Get
            Return _idPreparacionExamen
        End Get
        Set(value As Integer)
            Asignar(_idPreparacionExamen, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _preparacionesexamenes As preparacionesexamenes
    <ForeignKey("idPreparacionExamen")> Public Overridable Property preparacionesexamenes As preparacionesexamenes
        Get
            Return _preparacionesexamenes
        End Get
        Set(value As preparacionesexamenes)
            Asignar(_preparacionesexamenes, value)
        End Set
    End Property
End Class

<Table("enumeraciones")> Partial Public Class enumeraciones
    Inherits Entidad

    Private _idEnumeracion As Integer
    <Key> Public Property idEnumeracion As Integer
        Get
            Return _idEnumeracion
        End Get
        Set(value As Integer)
            Asignar(_idEnumeracion, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _ValorAlfabetico1 As String
    Public Property ValorAlfabetico1 As String
        Get
            Return _ValorAlfabetico1
        End Get
        Set(value As String)
            Asignar(_ValorAlfabetico1, value)
        End Set
    End Property

    Private _ValorAlfabetico2 As String
    Public Property ValorAlfabetico2 As String
        Get
            Return _ValorAlfabetico2
        End Get
        Set(value As String)
            Asignar(_ValorAlfabetico2, value)
        End Set
    End Property

    Private _ValorNumerico1 As Decimal?
    Public Property ValorNumerico1 As Decimal?
        Get
            Return _ValorNumerico1
        End Get
        Set(value As Decimal?)
            Asignar(_ValorNumerico1, value)
        End Set
    End Property

    Private _gruposenumeraciones As gruposenumeraciones
    <ForeignKey("idGrupo")> Public Overridable Property gruposenumeraciones As gruposenumeraciones
        Get
            Return _gruposenumeraciones
        End Get
        Set(value As gruposenumeraciones)
            Asignar(_gruposenumeraciones, value)
        End Set
    End Property
End Class

<Table("evaluaciones")> Partial Public Class evaluaciones
    Inherits Entidad

    Private _idEvaluacion As Integer
    <Key> Public Property idEvaluacion As Integer
        Get
            Return _idEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idEvaluacion, value)
        End Set
    End Property

    Private _idClase As Integer?
    Public Property idClase As Integer?
        Get
            Return _idClase
        End Get
        Set(value As Integer?)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _idTipo As Integer?
    Public Property idTipo As Integer?
        Get
            Return _idTipo
        End Get
        Set(value As Integer?)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idProfesorAsistente As Integer?
    Public Property idProfesorAsistente As Integer?
        Get
            Return _idProfesorAsistente
        End Get
        Set(value As Integer?)
            Asignar(_idProfesorAsistente, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _UnidadAEvaluar As String
    Public Property UnidadAEvaluar As String
        Get
            Return _UnidadAEvaluar
        End Get
        Set(value As String)
            Asignar(_UnidadAEvaluar, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _profesores1 As profesores
    <ForeignKey("idProfesorAsistente")> Public Overridable Property profesores1 As profesores
        Get
            Return _profesores1
        End Get
        Set(value As profesores)
            Asignar(_profesores1, value)
        End Set
    End Property

    Private _calificaciones As ICollection(Of calificaciones) = New ObservableCollection(Of calificaciones)
    <InverseProperty("evaluaciones")> Public Overridable Property calificaciones As ICollection(Of calificaciones)
        Get
            Return _calificaciones
        End Get
        Set(value As ICollection(Of calificaciones))
            Asignar(_calificaciones, value)
        End Set
    End Property
End Class

<Table("evaluacionespersonalizadas")> Partial Public Class evaluacionespersonalizadas
    Inherits Entidad

    Private _idEvaluacion As Integer
    <Key> Public Property idEvaluacion As Integer
        Get
            Return _idEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idEvaluacion, value)
        End Set
    End Property

    Private _idClase As Integer?
    Public Property idClase As Integer?
        Get
            Return _idClase
        End Get
        Set(value As Integer?)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _conceptosaevaluar As ICollection(Of conceptosaevaluar) = New ObservableCollection(Of conceptosaevaluar)
    <InverseProperty("evaluacionespersonalizadas")> Public Overridable Property conceptosaevaluar As ICollection(Of conceptosaevaluar)
        Get
            Return _conceptosaevaluar
        End Get
        Set(value As ICollection(Of conceptosaevaluar))
            Asignar(_conceptosaevaluar, value)
        End Set
    End Property

    Private _calificacionesporalumnoyconcepto As ICollection(Of calificacionesporalumnoyconcepto) = New ObservableCollection(Of calificacionesporalumnoyconcepto)
    <InverseProperty("evaluacionespersonalizadas")> Public Overridable Property calificacionesporalumnoyconcepto As ICollection(Of calificacionesporalumnoyconcepto)
        Get
            Return _calificacionesporalumnoyconcepto
        End Get
        Set(value As ICollection(Of calificacionesporalumnoyconcepto))
            Asignar(_calificacionesporalumnoyconcepto, value)
        End Set
    End Property

    Private _observacionesevaluacionespersonalizadas As ICollection(Of observacionesevaluacionespersonalizadas) = New ObservableCollection(Of observacionesevaluacionespersonalizadas)
    <InverseProperty("evaluacionespersonalizadas")> Public Overridable Property observacionesevaluacionespersonalizadas As ICollection(Of observacionesevaluacionespersonalizadas)
        Get
            Return _observacionesevaluacionespersonalizadas
        End Get
        Set(value As ICollection(Of observacionesevaluacionespersonalizadas))
            Asignar(_observacionesevaluacionespersonalizadas, value)
        End Set
    End Property
End Class

<Table("expedientes")> Partial Public Class expedientes
    Inherits Entidad

    Private _idExpediente As Integer
    <Key> Public Property idExpediente As Integer
        Get
            Return _idExpediente
        End Get
        Set(value As Integer)
            Asignar(_idExpediente, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Confidencial As Boolean
    Public Property Confidencial As Boolean
        Get
            Return _Confidencial
        End Get
        Set(value As Boolean)
            Asignar(_Confidencial, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property
End Class

<Table("expedientesclases")> Partial Public Class expedientesclases
    Inherits Entidad

    Private _idExpedienteClase As Integer
    <Key> Public Property idExpedienteClase As Integer
        Get
            Return _idExpedienteClase
        End Get
        Set(value As Integer)
            Asignar(_idExpedienteClase, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Confidencial As Boolean
    Public Property Confidencial As Boolean
        Get
            Return _Confidencial
        End Get
        Set(value As Boolean)
            Asignar(_Confidencial, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property
End Class

<Table("expedientesconvocatorias")> Partial Public Class expedientesconvocatorias
    Inherits Entidad

    Private _idExpedienteConvocatoria As Integer
    <Key> Public Property idExpedienteConvocatoria As Integer
        Get
            Return _idExpedienteConvocatoria
        End Get
        Set(value As Integer)
            Asignar(_idExpedienteConvocatoria, value)
        End Set
    End Property

    Private _idConvocatoria As Integer
    Public Property idConvocatoria As Integer
        Get
            Return _idConvocatoria
        End Get
        Set(value As Integer)
            Asignar(_idConvocatoria, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _convocatoriastrinity As convocatoriastrinity
    <ForeignKey("idConvocatoria")> Public Overridable Property convocatoriastrinity As convocatoriastrinity
        Get
            Return _convocatoriastrinity
        End Get
        Set(value As convocatoriastrinity)
            Asignar(_convocatoriastrinity, value)
        End Set
    End Property
End Class

<Table("expedientesfamilias")> Partial Public Class expedientesfamilias
    Inherits Entidad

    Private _idExpedienteFamilia As Integer
    <Key> Public Property idExpedienteFamilia As Integer
        Get
            Return _idExpedienteFamilia
        End Get
        Set(value As Integer)
            Asignar(_idExpedienteFamilia, value)
        End Set
    End Property

    Private _idFamilia As Integer
    Public Property idFamilia As Integer
        Get
            Return _idFamilia
        End Get
        Set(value As Integer)
            Asignar(_idFamilia, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _familias As familias
    <ForeignKey("idFamilia")> Public Overridable Property familias As familias
        Get
            Return _familias
        End Get
        Set(value As familias)
            Asignar(_familias, value)
        End Set
    End Property
End Class

<Table("expedientesprofesores")> Partial Public Class expedientesprofesores
    Inherits Entidad

    Private _idExpedienteProfesor As Integer
    <Key> Public Property idExpedienteProfesor As Integer
        Get
            Return _idExpedienteProfesor
        End Get
        Set(value As Integer)
            Asignar(_idExpedienteProfesor, value)
        End Set
    End Property

    Private _idProfesor As Integer
    Public Property idProfesor As Integer
        Get
            Return _idProfesor
        End Get
        Set(value As Integer)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Confidencial As Boolean
    Public Property Confidencial As Boolean
        Get
            Return _Confidencial
        End Get
        Set(value As Boolean)
            Asignar(_Confidencial, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property
End Class

<Table("facturas")> Partial Public Class facturas
    Inherits Entidad

    Private _idFactura As Integer
    <Key> Public Property idFactura As Integer
        Get
            Return _idFactura
        End Get
        Set(value As Integer)
            Asignar(_idFactura, value)
        End Set
    End Property

    Private _NumeroFactura As String
    Public Property NumeroFactura As String
        Get
            Return _NumeroFactura
        End Get
        Set(value As String)
            Asignar(_NumeroFactura, value)
        End Set
    End Property

    Private _idSerieFactura As Integer?
    Public Property idSerieFactura As Integer?
        Get
            Return _idSerieFactura
        End Get
        Set(value As Integer?)
            Asignar(_idSerieFactura, value)
        End Set
    End Property

    Private _FechaFactura As Date?
    Public Property FechaFactura As Date?
        Get
            Return _FechaFactura
        End Get
        Set(value As Date?)
            Asignar(_FechaFactura, value)
        End Set
    End Property

    Private _FechaEmision As Date?
    Public Property FechaEmision As Date?
        Get
            Return _FechaEmision
        End Get
        Set(value As Date?)
            Asignar(_FechaEmision, value)
        End Set
    End Property

    Private _FechaPago As Date?
    Public Property FechaPago As Date?
        Get
            Return _FechaPago
        End Get
        Set(value As Date?)
            Asignar(_FechaPago, value)
        End Set
    End Property

    Private _Mes As Integer?
    Public Property Mes As Integer?
        Get
            Return _Mes
        End Get
        Set(value As Integer?)
            Asignar(_Mes, value)
        End Set
    End Property

    Private _idAlumno As Integer?
    Public Property idAlumno As Integer?
        Get
            Return _idAlumno
        End Get
        Set(value As Integer?)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idCliente As Integer?
    Public Property idCliente As Integer?
        Get
            Return _idCliente
        End Get
        Set(value As Integer?)
            Asignar(_idCliente, value)
        End Set
    End Property

    Private _idMatricula As Integer?
    Public Property idMatricula As Integer?
        Get
            Return _idMatricula
        End Get
        Set(value As Integer?)
            Asignar(_idMatricula, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _RazonSocial As String
    Public Property RazonSocial As String
        Get
            Return _RazonSocial
        End Get
        Set(value As String)
            Asignar(_RazonSocial, value)
        End Set
    End Property

    Private _DocumentoIdentidad As String
    Public Property DocumentoIdentidad As String
        Get
            Return _DocumentoIdentidad
        End Get
        Set(value As String)
            Asignar(_DocumentoIdentidad, value)
        End Set
    End Property

    Private _Direccion As String
    Public Property Direccion As String
        Get
            Return _Direccion
        End Get
        Set(value As String)
            Asignar(_Direccion, value)
        End Set
    End Property

    Private _CodigoPostal As String
    Public Property CodigoPostal As String
        Get
            Return _CodigoPostal
        End Get
        Set(value As String)
            Asignar(_CodigoPostal, value)
        End Set
    End Property

    Private _Municipio As String
    Public Property Municipio As String
        Get
            Return _Municipio
        End Get
        Set(value As String)
            Asignar(_Municipio, value)
        End Set
    End Property

    Private _Provincia As String
    Public Property Provincia As String
        Get
            Return _Provincia
        End Get
        Set(value As String)
            Asignar(_Provincia, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _Detalle As String
    Public Property Detalle As String
        Get
            Return _Detalle
        End Get
        Set(value As String)
            Asignar(_Detalle, value)
        End Set
    End Property

    Private _BaseImponible As Decimal
    Public Property BaseImponible As Decimal
        Get
            Return _BaseImponible
        End Get
        Set(value As Decimal)
            Asignar(_BaseImponible, value)
        End Set
    End Property

    Private _PorcentajeIVA As Decimal
    Public Property PorcentajeIVA As Decimal
        Get
            Return _PorcentajeIVA
        End Get
        Set(value As Decimal)
            Asignar(_PorcentajeIVA, value)
        End Set
    End Property

    Private _ImporteIVA As Decimal
    Public Property ImporteIVA As Decimal
        Get
            Return _ImporteIVA
        End Get
        Set(value As Decimal)
            Asignar(_ImporteIVA, value)
        End Set
    End Property

    Private _PorcentajeIRPF As Decimal
    Public Property PorcentajeIRPF As Decimal
        Get
            Return _PorcentajeIRPF
        End Get
        Set(value As Decimal)
            Asignar(_PorcentajeIRPF, value)
        End Set
    End Property

    Private _IRPF As Decimal
    Public Property IRPF As Decimal
        Get
            Return _IRPF
        End Get
        Set(value As Decimal)
            Asignar(_IRPF, value)
        End Set
    End Property

    Private _Importe As Decimal
    Public Property Importe As Decimal
        Get
            Return _Importe
        End Get
        Set(value As Decimal)
            Asignar(_Importe, value)
        End Set
    End Property

    Private _ImportePendiente As Decimal
    Public Property ImportePendiente As Decimal
        Get
            Return _ImportePendiente
        End Get
        Set(value As Decimal)
            Asignar(_ImportePendiente, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _clientes As clientes
    <ForeignKey("idCliente")> Public Overridable Property clientes As clientes
        Get
            Return _clientes
        End Get
        Set(value As clientes)
            Asignar(_clientes, value)
        End Set
    End Property

    Private _matriculas As matriculas
    <ForeignKey("idMatricula")> Public Overridable Property matriculas As matriculas
        Get
            Return _matriculas
        End Get
        Set(value As matriculas)
            Asignar(_matriculas, value)
        End Set
    End Property

    Private _seriesfacturas As seriesfacturas
    <ForeignKey("idSerieFactura")> Public Overridable Property seriesfacturas As seriesfacturas
        Get
            Return _seriesfacturas
        End Get
        Set(value As seriesfacturas)
            Asignar(_seriesfacturas, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _matriculas1 As ICollection(Of matriculas) = New ObservableCollection(Of matriculas)
    <InverseProperty("facturas1")> Public Overridable Property matriculas1 As ICollection(Of matriculas)
        Get
            Return _matriculas1
        End Get
        Set(value As ICollection(Of matriculas))
            Asignar(_matriculas1, value)
        End Set
    End Property

    Private _detallesfacturas As ICollection(Of detallesfacturas) = New ObservableCollection(Of detallesfacturas)
    <InverseProperty("facturas")> Public Overridable Property detallesfacturas As ICollection(Of detallesfacturas)
        Get
            Return _detallesfacturas
        End Get
        Set(value As ICollection(Of detallesfacturas))
            Asignar(_detallesfacturas, value)
        End Set
    End Property

    Private _recibos As ICollection(Of recibos) = New ObservableCollection(Of recibos)
    <InverseProperty("facturas")> Public Overridable Property recibos As ICollection(Of recibos)
        Get
            Return _recibos
        End Get
        Set(value As ICollection(Of recibos))
            Asignar(_recibos, value)
        End Set
    End Property

    Private _alumnosdegrupos As ICollection(Of alumnosdegrupos) = New ObservableCollection(Of alumnosdegrupos)
    <InverseProperty("facturas")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos)
        Get
            Return _alumnosdegrupos
        End Get
        Set(value As ICollection(Of alumnosdegrupos))
            Asignar(_alumnosdegrupos, value)
        End Set
    End Property
End Class

<Table("faltasasistenciaprofesores")> Partial Public Class faltasasistenciaprofesores
    Inherits Entidad

    Private _idFaltaAsistenciaProfesor As Integer
    <Key> Public Property idFaltaAsistenciaProfesor As Integer
        Get
            Return _idFaltaAsistenciaProfesor
        End Get
        Set(value As Integer)
            Asignar(_idFaltaAsistenciaProfesor, value)
        End Set
    End Property

    Private _idProfesor As Integer
    Public Property idProfesor As Integer
        Get
            Return _idProfesor
        End Get
        Set(value As Integer)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _idProfesorSustituto As Integer?
    Public Property idProfesorSustituto As Integer?
        Get
            Return _idProfesorSustituto
        End Get
        Set(value As Integer?)
            Asignar(_idProfesorSustituto, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property
End Class

<Table("faltasasistencias")> Partial Public Class faltasasistencias
    Inherits Entidad

    Private _idfaltasasistencia As Integer
    <Key> Public Property idfaltasasistencia As Integer
        Get
            Return _idfaltasasistencia
        End Get
        Set(value As Integer)
            Asignar(_idfaltasasistencia, value)
        End Set
    End Property

    Private _idAlumnoClase As Integer
    Public Property idAlumnoClase As Integer
        Get
            Return _idAlumnoClase
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoClase, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _HaFaltado As Boolean
    Public Property HaFaltado As Boolean
        Get
            Return _HaFaltado
        End Get
        Set(value As Boolean)
            Asignar(_HaFaltado, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _FechaAvisoEmail1 As Date?
    Public Property FechaAvisoEmail1 As Date?
        Get
            Return _FechaAvisoEmail1
        End Get
        Set(value As Date?)
            Asignar(_FechaAvisoEmail1, value)
        End Set
    End Property

    Private _FechaAvisoEmail2 As Date?
    Public Property FechaAvisoEmail2 As Date?
        Get
            Return _FechaAvisoEmail2
        End Get
        Set(value As Date?)
            Asignar(_FechaAvisoEmail2, value)
        End Set
    End Property

    Private _FechaAvisoMensaje1 As Date?
    Public Property FechaAvisoMensaje1 As Date?
        Get
            Return _FechaAvisoMensaje1
        End Get
        Set(value As Date?)
            Asignar(_FechaAvisoMensaje1, value)
        End Set
    End Property

    Private _FechaAvisoMensaje2 As Date?
    Public Property FechaAvisoMensaje2 As Date?
        Get
            Return _FechaAvisoMensaje2
        End Get
        Set(value As Date?)
            Asignar(_FechaAvisoMensaje2, value)
        End Set
    End Property

    Private _Email1 As String
    Public Property Email1 As String
        Get
            Return _Email1
        End Get
        Set(value As String)
            Asignar(_Email1, value)
        End Set
    End Property

    Private _Email2 As String
    Public Property Email2 As String
        Get
            Return _Email2
        End Get
        Set(value As String)
            Asignar(_Email2, value)
        End Set
    End Property

    Private _Tlf1 As String
    Public Property Tlf1 As String
        Get
            Return _Tlf1
        End Get
        Set(value As String)
            Asignar(_Tlf1, value)
        End Set
    End Property

    Private _Tlf2 As String
    Public Property Tlf2 As String
        Get
            Return _Tlf2
        End Get
        Set(value As String)
            Asignar(_Tlf2, value)
        End Set
    End Property

    Private _alumnosclases As alumnosclases
    <ForeignKey("idAlumnoClase")> Public Overridable Property alumnosclases As alumnosclases
        Get
            Return _alumnosclases
        End Get
        Set(value As alumnosclases)
            Asignar(_alumnosclases, value)
        End Set
    End Property
End Class

<Table("familias")> Partial Public Class familias
    Inherits Entidad

    Private _idFamilia As Integer
    <Key> Public Property idFamilia As Integer
        Get
            Return _idFamilia
        End Get
        Set(value As Integer)
            Asignar(_idFamilia, value)
        End Set
    End Property

    Private _NombreFamilia As String
    Public Property NombreFamilia As String
        Get
            Return _NombreFamilia
        End Get
        Set(value As String)
            Asignar(_NombreFamilia, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _FechaAlta As Date
    Public Property FechaAlta As Date
        Get
            Return _FechaAlta
        End Get
        Set(value As Date)
            Asignar(_FechaAlta, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _alumnosdegrupos As ICollection(Of alumnosdegrupos) = New ObservableCollection(Of alumnosdegrupos)
    <InverseProperty("familias")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos)
        Get
            Return _alumnosdegrupos
        End Get
        Set(value As ICollection(Of alumnosdegrupos))
            Asignar(_alumnosdegrupos, value)
        End Set
    End Property

    Private _expedientesfamilias As ICollection(Of expedientesfamilias) = New ObservableCollection(Of expedientesfamilias)
    <InverseProperty("familias")> Public Overridable Property expedientesfamilias As ICollection(Of expedientesfamilias)
        Get
            Return _expedientesfamilias
        End Get
        Set(value As ICollection(Of expedientesfamilias))
            Asignar(_expedientesfamilias, value)
        End Set
    End Property
End Class

<Table("ficheros")> Partial Public Class ficheros
    Inherits Entidad

    Private _idFichero As Integer
    <Key> Public Property idFichero As Integer
        Get
            Return _idFichero
        End Get
        Set(value As Integer)
            Asignar(_idFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _idTipo As Integer
    Public Property idTipo As Integer
        Get
            Return _idTipo
        End Get
        Set(value As Integer)
            Asignar(_idTipo, value)
        End Set
    End Property
End Class

<Table("ficherosconfiguracion")> Partial Public Class ficherosconfiguracion
    Inherits Entidad

    Private _idFicheroConfiguracion As Integer
    <Key> Public Property idFicheroConfiguracion As Integer
        Get
            Return _idFicheroConfiguracion
        End Get
        Set(value As Integer)
            Asignar(_idFicheroConfiguracion, value)
        End Set
    End Property

    Private _idUsuario As Integer?
    Public Property idUsuario As Integer?
        Get
            Return _idUsuario
        End Get
        Set(value As Integer?)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property
End Class

<Table("grupobd")> Partial Public Class grupobd
    Inherits Entidad

    Private _idGrupoBD As Integer
    <Key> Public Property idGrupoBD As Integer
        Get
            Return _idGrupoBD
        End Get
        Set(value As Integer)
            Asignar(_idGrupoBD, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property
End Class

<Table("gruporefuerzo")> Partial Public Class gruporefuerzo
    Inherits Entidad

    Private _idGrupo As Integer
    <Key> Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _idTipo As Integer?
    Public Property idTipo As Integer?
        Get
            Return _idTipo
        End Get
        Set(value As Integer?)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _clasesrefuerzo As ICollection(Of clasesrefuerzo) = New ObservableCollection(Of clasesrefuerzo)
    <InverseProperty("gruporefuerzo")> Public Overridable Property clasesrefuerzo As ICollection(Of clasesrefuerzo)
        Get
            Return _clasesrefuerzo
        End Get
        Set(value As ICollection(Of clasesrefuerzo))
            Asignar(_clasesrefuerzo, value)
        End Set
    End Property

    Private _alumnosgruporefuerzo As ICollection(Of alumnosgruporefuerzo) = New ObservableCollection(Of alumnosgruporefuerzo)
    <InverseProperty("gruporefuerzo")> Public Overridable Property alumnosgruporefuerzo As ICollection(Of alumnosgruporefuerzo)
        Get
            Return _alumnosgruporefuerzo
        End Get
        Set(value As ICollection(Of alumnosgruporefuerzo))
            Asignar(_alumnosgruporefuerzo, value)
        End Set
    End Property
End Class

<Table("gruposalumnos")> Partial Public Class gruposalumnos
    Inherits Entidad

    Private _idGrupo As Integer
    <Key> Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _ImporteActividad As Decimal?
    Public Property ImporteActividad As Decimal?
        Get
            Return _ImporteActividad
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteActividad, value)
        End Set
    End Property

    Private _FechaInicio As Date
    Public Property FechaInicio As Date
        Get
            Return _FechaInicio
        End Get
        Set(value As Date)
            Asignar(_FechaInicio, value)
        End Set
    End Property

    Private _FechaFin As Date
    Public Property FechaFin As Date
        Get
            Return _FechaFin
        End Get
        Set(value As Date)
            Asignar(_FechaFin, value)
        End Set
    End Property

    Private _alumnosdegrupos As ICollection(Of alumnosdegrupos) = New ObservableCollection(Of alumnosdegrupos)
    <InverseProperty("gruposalumnos")> Public Overridable Property alumnosdegrupos As ICollection(Of alumnosdegrupos)
        Get
            Return _alumnosdegrupos
        End Get
        Set(value As ICollection(Of alumnosdegrupos))
            Asignar(_alumnosdegrupos, value)
        End Set
    End Property

    Private _documentosgruposalumnos As ICollection(Of documentosgruposalumnos) = New ObservableCollection(Of documentosgruposalumnos)
    <InverseProperty("gruposalumnos")> Public Overridable Property documentosgruposalumnos As ICollection(Of documentosgruposalumnos)
        Get
            Return _documentosgruposalumnos
        End Get
        Set(value As ICollection(Of documentosgruposalumnos))
            Asignar(_documentosgruposalumnos, value)
        End Set
    End Property

    Private _documentosporalumno As ICollection(Of documentosporalumno) = New ObservableCollection(Of documentosporalumno)
    <InverseProperty("gruposalumnos")> Public Overridable Property documentosporalumno As ICollection(Of documentosporalumno)
        Get
            Return _documentosporalumno
        End Get
        Set(value As ICollection(Of documentosporalumno))
            Asignar(_documentosporalumno, value)
        End Set
    End Property

    Private _programacionpedagogica_ce As ICollection(Of programacionpedagogica_ce) = New ObservableCollection(Of programacionpedagogica_ce)
    <InverseProperty("gruposalumnos")> Public Overridable Property programacionpedagogica_ce As ICollection(Of programacionpedagogica_ce)
        Get
            Return _programacionpedagogica_ce
        End Get
        Set(value As ICollection(Of programacionpedagogica_ce))
            Asignar(_programacionpedagogica_ce, value)
        End Set
    End Property

    Private _documentacioninternaviajes As ICollection(Of documentacioninternaviajes) = New ObservableCollection(Of documentacioninternaviajes)
    <InverseProperty("gruposalumnos")> Public Overridable Property documentacioninternaviajes As ICollection(Of documentacioninternaviajes)
        Get
            Return _documentacioninternaviajes
        End Get
        Set(value As ICollection(Of documentacioninternaviajes))
            Asignar(_documentacioninternaviajes, value)
        End Set
    End Property

    Private _informaciongeneralviajes As ICollection(Of informaciongeneralviajes) = New ObservableCollection(Of informaciongeneralviajes)
    <InverseProperty("gruposalumnos")> Public Overridable Property informaciongeneralviajes As ICollection(Of informaciongeneralviajes)
        Get
            Return _informaciongeneralviajes
        End Get
        Set(value As ICollection(Of informaciongeneralviajes))
            Asignar(_informaciongeneralviajes, value)
        End Set
    End Property

    Private _lugaresdeinteresgrupos As ICollection(Of lugaresdeinteresgrupos) = New ObservableCollection(Of lugaresdeinteresgrupos)
    <InverseProperty("gruposalumnos")> Public Overridable Property lugaresdeinteresgrupos As ICollection(Of lugaresdeinteresgrupos)
        Get
            Return _lugaresdeinteresgrupos
        End Get
        Set(value As ICollection(Of lugaresdeinteresgrupos))
            Asignar(_lugaresdeinteresgrupos, value)
        End Set
    End Property

    Private _programaciondiaria_ce As ICollection(Of programaciondiaria_ce) = New ObservableCollection(Of programaciondiaria_ce)
    <InverseProperty("gruposalumnos")> Public Overridable Property programaciondiaria_ce As ICollection(Of programaciondiaria_ce)
        Get
            Return _programaciondiaria_ce
        End Get
        Set(value As ICollection(Of programaciondiaria_ce))
            Asignar(_programaciondiaria_ce, value)
        End Set
    End Property

    Private _mensajesagrupos As ICollection(Of mensajesagrupos) = New ObservableCollection(Of mensajesagrupos)
    <InverseProperty("gruposalumnos")> Public Overridable Property mensajesagrupos As ICollection(Of mensajesagrupos)
        Get
            Return _mensajesagrupos
        End Get
        Set(value As ICollection(Of mensajesagrupos))
            Asignar(_mensajesagrupos, value)
        End Set
    End Property

    Private _agendagruposalumnos As ICollection(Of agendagruposalumnos) = New ObservableCollection(Of agendagruposalumnos)
    <InverseProperty("gruposalumnos")> Public Overridable Property agendagruposalumnos As ICollection(Of agendagruposalumnos)
        Get
            Return _agendagruposalumnos
        End Get
        Set(value As ICollection(Of agendagruposalumnos))
            Asignar(_agendagruposalumnos, value)
        End Set
    End Property
End Class

<Table("gruposenumeraciones")> Partial Public Class gruposenumeraciones
    Inherits Entidad

    Private _idGrupo As Integer
    <Key> Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Grupo As String
    Public Property Grupo As String
        Get
            Return _Grupo
        End Get
        Set(value As String)
            Asignar(_Grupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property
End Class

<Table("grupostransportes")> Partial Public Class grupostransportes
    Inherits Entidad

    Private _idGrupo As Integer
    <Key> Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _idTipo As Integer
    Public Property idTipo As Integer
        Get
            Return _idTipo
        End Get
        Set(value As Integer)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _Lunes As Boolean
    Public Property Lunes As Boolean
        Get
            Return _Lunes
        End Get
        Set(value As Boolean)
            Asignar(_Lunes, value)
        End Set
    End Property

    Private _Martes As Boolean
    Public Property Martes As Boolean
        Get
            Return _Martes
        End Get
        Set(value As Boolean)
            Asignar(_Martes, value)
        End Set
    End Property

    Private _Miercoles As Boolean
    Public Property Miercoles As Boolean
        Get
            Return _Miercoles
        End Get
        Set(value As Boolean)
            Asignar(_Miercoles, value)
        End Set
    End Property

    Private _Jueves As Boolean
    Public Property Jueves As Boolean
        Get
            Return _Jueves
        End Get
        Set(value As Boolean)
            Asignar(_Jueves, value)
        End Set
    End Property

    Private _Viernes As Boolean
    Public Property Viernes As Boolean
        Get
            Return _Viernes
        End Get
        Set(value As Boolean)
            Asignar(_Viernes, value)
        End Set
    End Property

    Private _HoraInicio As TimeSpan
    Public Property HoraInicio As TimeSpan
        Get
            Return _HoraInicio
        End Get
        Set(value As TimeSpan)
            Asignar(_HoraInicio, value)
        End Set
    End Property

    Private _HoraFin As TimeSpan
    Public Property HoraFin As TimeSpan
        Get
            Return _HoraFin
        End Get
        Set(value As TimeSpan)
            Asignar(_HoraFin, value)
        End Set
    End Property

    Private _FechaInicio As Date?
    Public Property FechaInicio As Date?
        Get
            Return _FechaInicio
        End Get
        Set(value As Date?)
            Asignar(_FechaInicio, value)
        End Set
    End Property

    Private _FechaFin As Date?
    Public Property FechaFin As Date?
        Get
            Return _FechaFin
        End Get
        Set(value As Date?)
            Asignar(_FechaFin, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _transportes As ICollection(Of transportes) = New ObservableCollection(Of transportes)
    <InverseProperty("grupostransportes")> Public Overridable Property transportes As ICollection(Of transportes)
        Get
            Return _transportes
        End Get
        Set(value As ICollection(Of transportes))
            Asignar(_transportes, value)
        End Set
    End Property
End Class

<Table("gruposusuarios")> Partial Public Class gruposusuarios
    Inherits Entidad

    Private _idGrupo As Integer
    <Key> Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property
End Class

<Table("informaciongeneralviajes")> Partial Public Class informaciongeneralviajes
    Inherits Entidad

    Private _idInformacionGeneralViaje As Integer
    <Key> Public Property idInformacionGeneralViaje As Integer
        Get
            Return _idInformacionGeneralViaje
        End Get
        Set(value As Integer)
            Asignar(_idInformacionGeneralViaje, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("informesacademicos")> Partial Public Class informesacademicos
    Inherits Entidad

    Private _idInformeAcademico As Integer
    <Key> Public Property idInformeAcademico As Integer
        Get
            Return _idInformeAcademico
        End Get
        Set(value As Integer)
            Asignar(_idInformeAcademico, value)
        End Set
    End Property

    Private _idAlumno As Integer
    Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idPlantilla As Integer?
    Public Property idPlantilla As Integer?
        Get
            Return _idPlantilla
        End Get
        Set(value As Integer?)
            Asignar(_idPlantilla, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _idUsuario As Integer
    Public Property idUsuario As Integer
        Get
            Return _idUsuario
        End Get
        Set(value As Integer)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property
End Class

<Table("libros")> Partial Public Class libros
    Inherits Entidad

    Private _idLibro As Integer
    <Key> Public Property idLibro As Integer
        Get
            Return _idLibro
        End Get
        Set(value As Integer)
            Asignar(_idLibro, value)
        End Set
    End Property

    Private _Titulo As String
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            Asignar(_Titulo, value)
        End Set
    End Property

    Private _Editorial As String
    Public Property Editorial As String
        Get
            Return _Editorial
        End Get
        Set(value As String)
            Asignar(_Editorial, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idTipoLibro As Integer?
    Public Property idTipoLibro As Integer?
        Get
            Return _idTipoLibro
        End Get
        Set(value As Integer?)
            Asignar(_idTipoLibro, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipoLibro")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _unidades As ICollection(Of unidades) = New ObservableCollection(Of unidades)
    <InverseProperty("libros")> Public Overridable Property unidades As ICollection(Of unidades)
        Get
            Return _unidades
        End Get
        Set(value As ICollection(Of unidades))
            Asignar(_unidades, value)
        End Set
    End Property
End Class

<Table("lugaresdeinteresgrupos")> Partial Public Class lugaresdeinteresgrupos
    Inherits Entidad

    Private _idLugarDeInteres As Integer
    <Key> Public Property idLugarDeInteres As Integer
        Get
            Return _idLugarDeInteres
        End Get
        Set(value As Integer)
            Asignar(_idLugarDeInteres, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("materialentregado")> Partial Public Class materialentregado
    Inherits Entidad

    Private _idMaterialEntregado As Integer
    <Key> Public Property idMaterialEntregado As Integer
        Get
            Return _idMaterialEntregado
        End Get
        Set(value As Integer)
            Asignar(_idMaterialEntregado, value)
        End Set
    End Property

    Private _idProfesor As Integer
    Public Property idProfesor As Integer
        Get
            Return _idProfesor
        End Get
        Set(value As Integer)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property
End Class

<Table("matriculas")> Partial Public Class matriculas
    Inherits Entidad

    Private _idmatricula As Integer
    <Key> Public Property idmatricula As Integer
        Get
            Return _idmatricula
        End Get
        Set(value As Integer)
            Asignar(_idmatricula, value)
        End Set
    End Property

    Private _idAlumno As Integer?
    Public Property idAlumno As Integer?
        Get
            Return _idAlumno
        End Get
        Set(value As Integer?)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _idCurso As Integer?
    Public Property idCurso As Integer?
        Get
            Return _idCurso
        End Get
        Set(value As Integer?)
            Asignar(_idCurso, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCausaBaja As Integer?
    Public Property idCausaBaja As Integer?
        Get
            Return _idCausaBaja
        End Get
        Set(value As Integer?)
            Asignar(_idCausaBaja, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idCentroEstudios As Integer?
    Public Property idCentroEstudios As Integer?
        Get
            Return _idCentroEstudios
        End Get
        Set(value As Integer?)
            Asignar(_idCentroEstudios, value)
        End Set
    End Property

    Private _CursoEscolar As String
    Public Property CursoEscolar As String
        Get
            Return _CursoEscolar
        End Get
        Set(value As String)
            Asignar(_CursoEscolar, value)
        End Set
    End Property

    Private _LetraCursoEscolar As String
    Public Property LetraCursoEscolar As String
        Get
            Return _LetraCursoEscolar
        End Get
        Set(value As String)
            Asignar(_LetraCursoEscolar, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _ProfesionPadre As String
    Public Property ProfesionPadre As String
        Get
            Return _ProfesionPadre
        End Get
        Set(value As String)
            Asignar(_ProfesionPadre, value)
        End Set
    End Property

    Private _ProfesionMadre As String
    Public Property ProfesionMadre As String
        Get
            Return _ProfesionMadre
        End Get
        Set(value As String)
            Asignar(_ProfesionMadre, value)
        End Set
    End Property

    Private _CalificacionColegioTrimestre1 As String
    Public Property CalificacionColegioTrimestre1 As String
        Get
            Return _CalificacionColegioTrimestre1
        End Get
        Set(value As String)
            Asignar(_CalificacionColegioTrimestre1, value)
        End Set
    End Property

    Private _CalificacionColegioTrimestre2 As String
    Public Property CalificacionColegioTrimestre2 As String
        Get
            Return _CalificacionColegioTrimestre2
        End Get
        Set(value As String)
            Asignar(_CalificacionColegioTrimestre2, value)
        End Set
    End Property

    Private _CalificacionColegioTrimestre3 As String
    Public Property CalificacionColegioTrimestre3 As String
        Get
            Return _CalificacionColegioTrimestre3
        End Get
        Set(value As String)
            Asignar(_CalificacionColegioTrimestre3, value)
        End Set
    End Property

    Private _HorarioNoDisponible As String
    Public Property HorarioNoDisponible As String
        Get
            Return _HorarioNoDisponible
        End Get
        Set(value As String)
            Asignar(_HorarioNoDisponible, value)
        End Set
    End Property

    Private _RequiereTransporte As Boolean
    Public Property RequiereTransporte As Boolean
        Get
            Return _RequiereTransporte
        End Get
        Set(value As Boolean)
            Asignar(_RequiereTransporte, value)
        End Set
    End Property

    Private _RequiereComedor As Boolean?
    Public Property RequiereComedor As Boolean?
        Get
            Return _RequiereComedor
        End Get
        Set(value As Boolean?)
            Asignar(_RequiereComedor, value)
        End Set
    End Property

    Private _idLugar As Integer?
    Public Property idLugar As Integer?
        Get
            Return _idLugar
        End Get
        Set(value As Integer?)
            Asignar(_idLugar, value)
        End Set
    End Property

    Private _RealizaExamenEscrito As Boolean
    Public Property RealizaExamenEscrito As Boolean
        Get
            Return _RealizaExamenEscrito
        End Get
        Set(value As Boolean)
            Asignar(_RealizaExamenEscrito, value)
        End Set
    End Property

    Private _RealizaExamenOral As Boolean
    Public Property RealizaExamenOral As Boolean
        Get
            Return _RealizaExamenOral
        End Get
        Set(value As Boolean)
            Asignar(_RealizaExamenOral, value)
        End Set
    End Property

    Private _idNivelTrinity As Integer?
    Public Property idNivelTrinity As Integer?
        Get
            Return _idNivelTrinity
        End Get
        Set(value As Integer?)
            Asignar(_idNivelTrinity, value)
        End Set
    End Property

    Private _idConvocatoriaTrinity As Integer?
    Public Property idConvocatoriaTrinity As Integer?
        Get
            Return _idConvocatoriaTrinity
        End Get
        Set(value As Integer?)
            Asignar(_idConvocatoriaTrinity, value)
        End Set
    End Property

    Private _ReferenciaTrinity As String
    Public Property ReferenciaTrinity As String
        Get
            Return _ReferenciaTrinity
        End Get
        Set(value As String)
            Asignar(_ReferenciaTrinity, value)
        End Set
    End Property

    Private _PrecioTrinity As Decimal?
    Public Property PrecioTrinity As Decimal?
        Get
            Return _PrecioTrinity
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioTrinity, value)
        End Set
    End Property

    Private _idNotaWritingAndReading As Integer?
    Public Property idNotaWritingAndReading As Integer?
        Get
            Return _idNotaWritingAndReading
        End Get
        Set(value As Integer?)
            Asignar(_idNotaWritingAndReading, value)
        End Set
    End Property

    Private _idNotaListeningAndSpeaking As Integer?
    Public Property idNotaListeningAndSpeaking As Integer?
        Get
            Return _idNotaListeningAndSpeaking
        End Get
        Set(value As Integer?)
            Asignar(_idNotaListeningAndSpeaking, value)
        End Set
    End Property

    Private _idNotaListening As Integer?
    Public Property idNotaListening As Integer?
        Get
            Return _idNotaListening
        End Get
        Set(value As Integer?)
            Asignar(_idNotaListening, value)
        End Set
    End Property

    Private _idNotaSpeaking As Integer?
    Public Property idNotaSpeaking As Integer?
        Get
            Return _idNotaSpeaking
        End Get
        Set(value As Integer?)
            Asignar(_idNotaSpeaking, value)
        End Set
    End Property

    Private _idNotaWriting As Integer?
    Public Property idNotaWriting As Integer?
        Get
            Return _idNotaWriting
        End Get
        Set(value As Integer?)
            Asignar(_idNotaWriting, value)
        End Set
    End Property

    Private _idNotaReading As Integer?
    Public Property idNotaReading As Integer?
        Get
            Return _idNotaReading
        End Get
        Set(value As Integer?)
            Asignar(_idNotaReading, value)
        End Set
    End Property

    Private _idLibroEscolar As Integer?
    Public Property idLibroEscolar As Integer?
        Get
            Return _idLibroEscolar
        End Get
        Set(value As Integer?)
            Asignar(_idLibroEscolar, value)
        End Set
    End Property

    Private _idFacturaMatricula As Integer?
    Public Property idFacturaMatricula As Integer?
        Get
            Return _idFacturaMatricula
        End Get
        Set(value As Integer?)
            Asignar(_idFacturaMatricula, value)
        End Set
    End Property

    Private _idFacturaTasasTrinity As Integer?
    Public Property idFacturaTasasTrinity As Integer?
        Get
            Return _idFacturaTasasTrinity
        End Get
        Set(value As Integer?)
            Asignar(_idFacturaTasasTrinity, value)
        End Set
    End Property

    Private _ImporteMatriculaEspecial As Decimal?
    Public Property ImporteMatriculaEspecial As Decimal?
        Get
            Return _ImporteMatriculaEspecial
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteMatriculaEspecial, value)
        End Set
    End Property

    Private _PrecioCursoEspecial As Decimal?
    Public Property PrecioCursoEspecial As Decimal?
        Get
            Return _PrecioCursoEspecial
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioCursoEspecial, value)
        End Set
    End Property

    Private _ImporteReciboDomiciliado As Decimal?
    Public Property ImporteReciboDomiciliado As Decimal?
        Get
            Return _ImporteReciboDomiciliado
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteReciboDomiciliado, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property

    Private _cursos As cursos
    <ForeignKey("idCurso")> Public Overridable Property cursos As cursos
        Get
            Return _cursos
        End Get
        Set(value As cursos)
            Asignar(_cursos, value)
        End Set
    End Property

    Private _centrosescolares As centrosescolares
    <ForeignKey("idCentroEstudios")> Public Overridable Property centrosescolares As centrosescolares
        Get
            Return _centrosescolares
        End Get
        Set(value As centrosescolares)
            Asignar(_centrosescolares, value)
        End Set
    End Property

    Private _nivelestrinity As nivelestrinity
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
        Get
            Return _nivelestrinity
        End Get
        Set(value As nivelestrinity)
            Asignar(_nivelestrinity, value)
        End Set
    End Property

    Private _convocatoriastrinity As convocatoriastrinity
    <ForeignKey("idConvocatoriaTrinity")> Public Overridable Property convocatoriastrinity As convocatoriastrinity
        Get
            Return _convocatoriastrinity
        End Get
        Set(value As convocatoriastrinity)
            Asignar(_convocatoriastrinity, value)
        End Set
    End Property

    Private _facturas1 As facturas
    <ForeignKey("idFacturaMatricula")> Public Overridable Property facturas1 As facturas
        Get
            Return _facturas1
        End Get
        Set(value As facturas)
            Asignar(_facturas1, value)
        End Set
    End Property

    Private _facturas As ICollection(Of facturas) = New ObservableCollection(Of facturas)
    <InverseProperty("matriculas")> Public Overridable Property facturas As ICollection(Of facturas)
        Get
            Return _facturas
        End Get
        Set(value As ICollection(Of facturas))
            Asignar(_facturas, value)
        End Set
    End Property

    Private _alumnosclases As ICollection(Of alumnosclases) = New ObservableCollection(Of alumnosclases)
    <InverseProperty("matriculas")> Public Overridable Property alumnosclases As ICollection(Of alumnosclases)
        Get
            Return _alumnosclases
        End Get
        Set(value As ICollection(Of alumnosclases))
            Asignar(_alumnosclases, value)
        End Set
    End Property
End Class

<Table("mensajes")> Partial Public Class mensajes
    Inherits Entidad

    Private _idMensaje As Integer
    <Key> Public Property idMensaje As Integer
        Get
            Return _idMensaje
        End Get
        Set(value As Integer)
            Asignar(_idMensaje, value)
        End Set
    End Property

    Private _Remitente As String
    Public Property Remitente As String
        Get
            Return _Remitente
        End Get
        Set(value As String)
            Asignar(_Remitente, value)
        End Set
    End Property

    Private _Destinatario As String
    Public Property Destinatario As String
        Get
            Return _Destinatario
        End Get
        Set(value As String)
            Asignar(_Destinatario, value)
        End Set
    End Property

    Private _Mensaje As String
    Public Property Mensaje As String
        Get
            Return _Mensaje
        End Get
        Set(value As String)
            Asignar(_Mensaje, value)
        End Set
    End Property

    Private _Cuenta As String
    Public Property Cuenta As String
        Get
            Return _Cuenta
        End Get
        Set(value As String)
            Asignar(_Cuenta, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _idAlumno As Integer?
    Public Property idAlumno As Integer?
        Get
            Return _idAlumno
        End Get
        Set(value As Integer?)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _Aplicacion As String
    Public Property Aplicacion As String
        Get
            Return _Aplicacion
        End Get
        Set(value As String)
            Asignar(_Aplicacion, value)
        End Set
    End Property

    Private _idAplicacion As Integer?
    Public Property idAplicacion As Integer?
        Get
            Return _idAplicacion
        End Get
        Set(value As Integer?)
            Asignar(_idAplicacion, value)
        End Set
    End Property

    Private _alumnos As alumnos
    <ForeignKey("idAlumno")> Public Overridable Property alumnos As alumnos
        Get
            Return _alumnos
        End Get
        Set(value As alumnos)
            Asignar(_alumnos, value)
        End Set
    End Property
End Class

<Table("mensajesagrupos")> Partial Public Class mensajesagrupos
    Inherits Entidad

    Private _idMensajeAGrupo As Integer
    <Key> Public Property idMensajeAGrupo As Integer
        Get
            Return _idMensajeAGrupo
        End Get
        Set(value As Integer)
            Asignar(_idMensajeAGrupo, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Asunto As String
    Public Property Asunto As String
        Get
            Return _Asunto
        End Get
        Set(value As String)
            Asignar(_Asunto, value)
        End Set
    End Property

    Private _Cuerpo As String
    Public Property Cuerpo As String
        Get
            Return _Cuerpo
        End Get
        Set(value As String)
            Asignar(_Cuerpo, value)
        End Set
    End Property

    Private _FechaCreacion As Date
    Public Property FechaCreacion As Date
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _idTipo As Integer
    Public Property idTipo As Integer
        Get
            Return _idTipo
        End Get
        Set(value As Integer)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property
End Class

<Table("movimientoscaja")> Partial Public Class movimientoscaja
    Inherits Entidad

    Private _idMovimiento As Integer
    <Key> Public Property idMovimiento As Integer
        Get
            Return _idMovimiento
        End Get
        Set(value As Integer)
            Asignar(_idMovimiento, value)
        End Set
    End Property

    Private _idCaja As Integer
    Public Property idCaja As Integer
        Get
            Return _idCaja
        End Get
        Set(value As Integer)
            Asignar(_idCaja, value)
        End Set
    End Property

    Private _Tipo As Integer
    Public Property Tipo As Integer
        Get
            Return _Tipo
        End Get
        Set(value As Integer)
            Asignar(_Tipo, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _ImporteEntrada As Decimal?
    Public Property ImporteEntrada As Decimal?
        Get
            Return _ImporteEntrada
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteEntrada, value)
        End Set
    End Property

    Private _ImporteSalida As Decimal?
    Public Property ImporteSalida As Decimal?
        Get
            Return _ImporteSalida
        End Get
        Set(value As Decimal?)
            Asignar(_ImporteSalida, value)
        End Set
    End Property

    Private _Supervisado As Boolean
    Public Property Supervisado As Boolean
        Get
            Return _Supervisado
        End Get
        Set(value As Boolean)
            Asignar(_Supervisado, value)
        End Set
    End Property

    Private _FechaSupervision As Date?
    Public Property FechaSupervision As Date?
        Get
            Return _FechaSupervision
        End Get
        Set(value As Date?)
            Asignar(_FechaSupervision, value)
        End Set
    End Property

    Private _idUsuario As Integer
    Public Property idUsuario As Integer
        Get
            Return _idUsuario
        End Get
        Set(value As Integer)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idMovimientoCierre As Integer?
    Public Property idMovimientoCierre As Integer?
        Get
            Return _idMovimientoCierre
        End Get
        Set(value As Integer?)
            Asignar(_idMovimientoCierre, value)
        End Set
    End Property

    Private _cajas As cajas
    <ForeignKey("idCaja")> Public Overridable Property cajas As cajas
        Get
            Return _cajas
        End Get
        Set(value As cajas)
            Asignar(_cajas, value)
        End Set
    End Property

    Private _usuarios As usuarios
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
        Get
            Return _usuarios
        End Get
        Set(value As usuarios)
            Asignar(_usuarios, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property
End Class

<Table("movimientosproductos")> Partial Public Class movimientosproductos
    Inherits Entidad

    Private _idMovimiento As Integer
    <Key> Public Property idMovimiento As Integer
        Get
            Return _idMovimiento
        End Get
        Set(value As Integer)
            Asignar(_idMovimiento, value)
        End Set
    End Property

    Private _idProducto As Integer
    Public Property idProducto As Integer
        Get
            Return _idProducto
        End Get
        Set(value As Integer)
            Asignar(_idProducto, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _Cantidad As Decimal
    Public Property Cantidad As Decimal
        Get
            Return _Cantidad
        End Get
        Set(value As Decimal)
            Asignar(_Cantidad, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _productos As productos
    <ForeignKey("idProducto")> Public Overridable Property productos As productos
        Get
            Return _productos
        End Get
        Set(value As productos)
            Asignar(_productos, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property
End Class

<Table("municipios")> Partial Public Class municipios
    Inherits Entidad

    Private _CodigoMunicipio As String
    <Key, DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property CodigoMunicipio As String
        Get
            Return _CodigoMunicipio
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipio, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _idProvincia As Integer?
    Public Property idProvincia As Integer?
        Get
            Return _idProvincia
        End Get
        Set(value As Integer?)
            Asignar(_idProvincia, value)
        End Set
    End Property

    Private _provincias As provincias
    <ForeignKey("idProvincia")> Public Overridable Property provincias As provincias
        Get
            Return _provincias
        End Get
        Set(value As provincias)
            Asignar(_provincias, value)
        End Set
    End Property

    Private _codigospostales As ICollection(Of codigospostales) = New ObservableCollection(Of codigospostales)
    <InverseProperty("municipios")> Public Overridable Property codigospostales As ICollection(Of codigospostales)
        Get
            Return _codigospostales
        End Get
        Set(value As ICollection(Of codigospostales))
            Asignar(_codigospostales, value)
        End Set
    End Property
End Class

<Table("nivelestrinity")> Partial Public Class nivelestrinity
    Inherits Entidad

    Private _idNivel As Integer
    <Key> Public Property idNivel As Integer
        Get
            Return _idNivel
        End Get
        Set(value As Integer)
            Asignar(_idNivel, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _PrecioVenta As Decimal?
    Public Property PrecioVenta As Decimal?
        Get
            Return _PrecioVenta
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioVenta, value)
        End Set
    End Property

    Private _PrecioVentaConjunto As Decimal?
    Public Property PrecioVentaConjunto As Decimal?
        Get
            Return _PrecioVentaConjunto
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioVentaConjunto, value)
        End Set
    End Property

    Private _PrecioVentaReading As Decimal?
    Public Property PrecioVentaReading As Decimal?
        Get
            Return _PrecioVentaReading
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioVentaReading, value)
        End Set
    End Property

    Private _PrecioVentaSpeaking As Decimal?
    Public Property PrecioVentaSpeaking As Decimal?
        Get
            Return _PrecioVentaSpeaking
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioVentaSpeaking, value)
        End Set
    End Property

    Private _PrecioTrinity As Decimal?
    Public Property PrecioTrinity As Decimal?
        Get
            Return _PrecioTrinity
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioTrinity, value)
        End Set
    End Property

    Private _PrecioTrinityReading As Decimal?
    Public Property PrecioTrinityReading As Decimal?
        Get
            Return _PrecioTrinityReading
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioTrinityReading, value)
        End Set
    End Property

    Private _PrecioTrinitySpeaking As Decimal?
    Public Property PrecioTrinitySpeaking As Decimal?
        Get
            Return _PrecioTrinitySpeaking
        End Get
        Set(value As Decimal?)
            Asignar(_PrecioTrinitySpeaking, value)
        End Set
    End Property

    Private _clases As ICollection(Of clases) = New ObservableCollection(Of clases)
    <InverseProperty("nivelestrinity")> Public Overridable Property clases As ICollection(Of clases)
        Get
            Return _clases
        End Get
        Set(value As ICollection(Of clases))
            Asignar(_clases, value)
        End Set
    End Property

    Private _unidades As ICollection(Of unidades) = New ObservableCollection(Of unidades)
    <InverseProperty("nivelestrinity")> Public Overridable Property unidades As ICollection(Of unidades)
        Get
            Return _unidades
        End Get
        Set(value As ICollection(Of unidades))
            Asignar(_unidades, value)
        End Set
    End Property
End Class

<Table("objetivosdiarios")> Partial Public Class objetivosdiarios
    Inherits Entidad

    Private _idObjetivoDiario As Integer
    <Key> Public Property idObjetivoDiario As Integer
        Get
            Return _idObjetivoDiario
        End Get
        Set(value As Integer)
            Asignar(_idObjetivoDiario, value)
        End Set
    End Property

    Private _idAgenda As Integer
    Public Property idAgenda As Integer
        Get
            Return _idAgenda
        End Get
        Set(value As Integer)
            Asignar(_idAgenda, value)
        End Set
    End Property

    Private _idObjetivoUnidad As Integer?
    Public Property idObjetivoUnidad As Integer?
        Get
            Return _idObjetivoUnidad
        End Get
        Set(value As Integer?)
            Asignar(_idObjetivoUnidad, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Actividades As String
    Public Property Actividades As String
        Get
            Return _Actividades
        End Get
        Set(value As String)
            Asignar(_Actividades, value)
        End Set
    End Property

    Private _objetivosunidades As objetivosunidades
    <ForeignKey("idObjetivoUnidad")> Public Overridable Property objetivosunidades As objetivosunidades
        Get
            Return _objetivosunidades
        End Get
        Set(value As objetivosunidades)
            Asignar(_objetivosunidades, value)
        End Set
    End Property

    Private _agenda As agenda
    <ForeignKey("idAgenda")> Public Overridable Property agenda As agenda
        Get
            Return _agenda
        End Get
        Set(value As agenda)
            Asignar(_agenda, value)
        End Set
    End Property
End Class

<Table("objetivosporalumnoclaserefuerzo")> Partial Public Class objetivosporalumnoclaserefuerzo
    Inherits Entidad

    Private _idObjetivoPorAlumnoClaseRefuerzo As Integer
    <Key> Public Property idObjetivoPorAlumnoClaseRefuerzo As Integer
        Get
            Return _idObjetivoPorAlumnoClaseRefuerzo
        End Get
        Set(value As Integer)
            Asignar(_idObjetivoPorAlumnoClaseRefuerzo, value)
        End Set
    End Property

    Private _idAlumnoRefuerzo As Integer
    Public Property idAlumnoRefuerzo As Integer
        Get
            Return _idAlumnoRefuerzo
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoRefuerzo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _idNota As Integer?
    Public Property idNota As Integer?
        Get
            Return _idNota
        End Get
        Set(value As Integer?)
            Asignar(_idNota, value)
        End Set
    End Property

    Private _alumnosrefuerzos As alumnosrefuerzos
    <ForeignKey("idAlumnoRefuerzo")> Public Overridable Property alumnosrefuerzos As alumnosrefuerzos
        Get
            Return _alumnosrefuerzos
        End Get
        Set(value As alumnosrefuerzos)
            Asignar(_alumnosrefuerzos, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idNota")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property
End Class

<Table("objetivosunidades")> Partial Public Class objetivosunidades
    Inherits Entidad

    Private _idObjetivoUnidad As Integer
    <Key> Public Property idObjetivoUnidad As Integer
        Get
            Return _idObjetivoUnidad
        End Get
        Set(value As Integer)
            Asignar(_idObjetivoUnidad, value)
        End Set
    End Property

    Private _idUnidad As Integer
    Public Property idUnidad As Integer
        Get
            Return _idUnidad
        End Get
        Set(value As Integer)
            Asignar(_idUnidad, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Actividades As String
    Public Property Actividades As String
        Get
            Return _Actividades
        End Get
        Set(value As String)
            Asignar(_Actividades, value)
        End Set
    End Property

    Private _Orden As Integer
    Public Property Orden As Integer
        Get
            Return _Orden
        End Get
        Set(value As Integer)
            Asignar(_Orden, value)
        End Set
    End Property

    Private _unidades As unidades
    <ForeignKey("idUnidad")> Public Overridable Property unidades As unidades
        Get
            Return _unidades
        End Get
        Set(value As unidades)
            Asignar(_unidades, value)
        End Set
    End Property
End Class

<Table("observacionesevaluacionespersonalizadas")> Partial Public Class observacionesevaluacionespersonalizadas
    Inherits Entidad

    Private _idObservacion As Integer
    <Key> Public Property idObservacion As Integer
        Get
            Return _idObservacion
        End Get
        Set(value As Integer)
            Asignar(_idObservacion, value)
        End Set
    End Property

    Private _idAlumnoClase As Integer
    Public Property idAlumnoClase As Integer
        Get
            Return _idAlumnoClase
        End Get
        Set(value As Integer)
            Asignar(_idAlumnoClase, value)
        End Set
    End Property

    Private _idEvaluacion As Integer
    Public Property idEvaluacion As Integer
        Get
            Return _idEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idEvaluacion, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _evaluacionespersonalizadas As evaluacionespersonalizadas
    <ForeignKey("idEvaluacion")> Public Overridable Property evaluacionespersonalizadas As evaluacionespersonalizadas
        Get
            Return _evaluacionespersonalizadas
        End Get
        Set(value As evaluacionespersonalizadas)
            Asignar(_evaluacionespersonalizadas, value)
        End Set
    End Property
End Class

''' <summary>Fila de la tabla (y del conjunto) permisos. El tipo no se llama "permisos" para no
''' chocar con tsWPF.Permisos en los ficheros que importan los dos espacios de nombres.</summary>
<Table("permisos")> Partial Public Class permiso
    Inherits Entidad

    Private _idPermiso As Integer
    <Key> Public Property idPermiso As Integer
        Get
            Return _idPermiso
        End Get
        Set(value As Integer)
            Asignar(_idPermiso, value)
        End Set
    End Property

    Private _CodigoPermiso As String
    Public Property CodigoPermiso As String
        Get
            Return _CodigoPermiso
        End Get
        Set(value As String)
            Asignar(_CodigoPermiso, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _idTipo As Integer?
    Public Property idTipo As Integer?
        Get
            Return _idTipo
        End Get
        Set(value As Integer?)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property
End Class

<Table("plantillas")> Partial Public Class plantillas
    Inherits Entidad

    Private _idPlantilla As Integer
    <Key> Public Property idPlantilla As Integer
        Get
            Return _idPlantilla
        End Get
        Set(value As Integer)
            Asignar(_idPlantilla, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _idGrupo As Integer?
    Public Property idGrupo As Integer?
        Get
            Return _idGrupo
        End Get
        Set(value As Integer?)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idFichero As Integer?
    Public Property idFichero As Integer?
        Get
            Return _idFichero
        End Get
        Set(value As Integer?)
            Asignar(_idFichero, value)
        End Set
    End Property

    Private _idPermiso As Integer?
    Public Property idPermiso As Integer?
        Get
            Return _idPermiso
        End Get
        Set(value As Integer?)
            Asignar(_idPermiso, value)
        End Set
    End Property

    Private _Oculta As Boolean
    Public Property Oculta As Boolean
        Get
            Return _Oculta
        End Get
        Set(value As Boolean)
            Asignar(_Oculta, value)
        End Set
    End Property

    Private _TipoListado As Boolean
    Public Property TipoListado As Boolean
        Get
            Return _TipoListado
        End Get
        Set(value As Boolean)
            Asignar(_TipoListado, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idGrupo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _ficheros As ficheros
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
        Get
            Return _ficheros
        End Get
        Set(value As ficheros)
            Asignar(_ficheros, value)
        End Set
    End Property
End Class

<Table("precalificaciones")> Partial Public Class precalificaciones
    Inherits Entidad

    Private _idPreCalificacion As Integer
    <Key> Public Property idPreCalificacion As Integer
        Get
            Return _idPreCalificacion
        End Get
        Set(value As Integer)
            Asignar(_idPreCalificacion, value)
        End Set
    End Property

    Private _idAlumnosClases As Integer
    Public Property idAlumnosClases As Integer
        Get
            Return _idAlumnosClases
        End Get
        Set(value As Integer)
            Asignar(_idAlumnosClases, value)
        End Set
    End Property

    Private _idPreEvaluacion As Integer
    Public Property idPreEvaluacion As Integer
        Get
            Return _idPreEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idPreEvaluacion, value)
        End Set
    End Property

    Private _idFichero As Integer?
    Public Property idFichero As Integer?
        Get
            Return _idFichero
        End Get
        Set(value As Integer?)
            Asignar(_idFichero, value)
        End Set
    End Property

    Private _PuntuacionListening As Decimal?
    Public Property PuntuacionListening As Decimal?
        Get
            Return _PuntuacionListening
        End Get
        Set(value As Decimal?)
            Asignar(_PuntuacionListening, value)
        End Set
    End Property

    Private _PuntuacionSpeaking As Decimal?
    Public Property PuntuacionSpeaking As Decimal?
        Get
            Return _PuntuacionSpeaking
        End Get
        Set(value As Decimal?)
            Asignar(_PuntuacionSpeaking, value)
        End Set
    End Property

    Private _PuntuacionWriting As Decimal?
    Public Property PuntuacionWriting As Decimal?
        Get
            Return _PuntuacionWriting
        End Get
        Set(value As Decimal?)
            Asignar(_PuntuacionWriting, value)
        End Set
    End Property

    Private _PuntuacionReading As Decimal?
    Public Property PuntuacionReading As Decimal?
        Get
            Return _PuntuacionReading
        End Get
        Set(value As Decimal?)
            Asignar(_PuntuacionReading, value)
        End Set
    End Property

    Private _PuntuacionGrammar As Decimal?
    Public Property PuntuacionGrammar As Decimal?
        Get
            Return _PuntuacionGrammar
        End Get
        Set(value As Decimal?)
            Asignar(_PuntuacionGrammar, value)
        End Set
    End Property

    Private _PuntuacionVocabulary As Decimal?
    Public Property PuntuacionVocabulary As Decimal?
        Get
            Return _PuntuacionVocabulary
        End Get
        Set(value As Decimal?)
            Asignar(_PuntuacionVocabulary, value)
        End Set
    End Property

    Private _Total As Double?
    Public Property Total As Double?
        Get
            Return _Total
        End Get
        Set(value As Double?)
            Asignar(_Total, value)
        End Set
    End Property

    Private _Porcentaje As Double?
    Public Property Porcentaje As Double?
        Get
            Return _Porcentaje
        End Get
        Set(value As Double?)
            Asignar(_Porcentaje, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _alumnosclases As alumnosclases
    <ForeignKey("idAlumnosClases")> Public Overridable Property alumnosclases As alumnosclases
        Get
            Return _alumnosclases
        End Get
        Set(value As alumnosclases)
            Asignar(_alumnosclases, value)
        End Set
    End Property

    Private _preevaluaciones As preevaluaciones
    <ForeignKey("idPreEvaluacion")> Public Overridable Property preevaluaciones As preevaluaciones
        Get
            Return _preevaluaciones
        End Get
        Set(value As preevaluaciones)
            Asignar(_preevaluaciones, value)
        End Set
    End Property

    Private _ficheros As ficheros
    <ForeignKey("idFichero")> Public Overridable Property ficheros As ficheros
        Get
            Return _ficheros
        End Get
        Set(value As ficheros)
            Asignar(_ficheros, value)
        End Set
    End Property
End Class

<Table("preevaluaciones")> Partial Public Class preevaluaciones
    Inherits Entidad

    Private _idPreEvaluacion As Integer
    <Key> Public Property idPreEvaluacion As Integer
        Get
            Return _idPreEvaluacion
        End Get
        Set(value As Integer)
            Asignar(_idPreEvaluacion, value)
        End Set
    End Property

    Private _idClase As Integer?
    Public Property idClase As Integer?
        Get
            Return _idClase
        End Get
        Set(value As Integer?)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _idTipo As Integer?
    Public Property idTipo As Integer?
        Get
            Return _idTipo
        End Get
        Set(value As Integer?)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idProfesorAsistente As Integer?
    Public Property idProfesorAsistente As Integer?
        Get
            Return _idProfesorAsistente
        End Get
        Set(value As Integer?)
            Asignar(_idProfesorAsistente, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _NumeroPruebasListening As Integer
    Public Property NumeroPruebasListening As Integer
        Get
            Return _NumeroPruebasListening
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebasListening, value)
        End Set
    End Property

    Private _NumeroPruebasReading As Integer
    Public Property NumeroPruebasReading As Integer
        Get
            Return _NumeroPruebasReading
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebasReading, value)
        End Set
    End Property

    Private _NumeroPruebasSpeaking As Integer
    Public Property NumeroPruebasSpeaking As Integer
        Get
            Return _NumeroPruebasSpeaking
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebasSpeaking, value)
        End Set
    End Property

    Private _NumeroPruebasWriting As Integer
    Public Property NumeroPruebasWriting As Integer
        Get
            Return _NumeroPruebasWriting
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebasWriting, value)
        End Set
    End Property

    Private _NumeroPruebasGrammar As Integer
    Public Property NumeroPruebasGrammar As Integer
        Get
            Return _NumeroPruebasGrammar
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebasGrammar, value)
        End Set
    End Property

    Private _NumeroPruebasVocabulary As Integer
    Public Property NumeroPruebasVocabulary As Integer
        Get
            Return _NumeroPruebasVocabulary
        End Get
        Set(value As Integer)
            Asignar(_NumeroPruebasVocabulary, value)
        End Set
    End Property

    Private _NumeroTotalPruebas As Integer
    Public Property NumeroTotalPruebas As Integer
        Get
            Return _NumeroTotalPruebas
        End Get
        Set(value As Integer)
            Asignar(_NumeroTotalPruebas, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _profesores1 As profesores
    <ForeignKey("idProfesorAsistente")> Public Overridable Property profesores1 As profesores
        Get
            Return _profesores1
        End Get
        Set(value As profesores)
            Asignar(_profesores1, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _precalificaciones As ICollection(Of precalificaciones) = New ObservableCollection(Of precalificaciones)
    <InverseProperty("preevaluaciones")> Public Overridable Property precalificaciones As ICollection(Of precalificaciones)
        Get
            Return _precalificaciones
        End Get
        Set(value As ICollection(Of precalificaciones))
            Asignar(_precalificaciones, value)
        End Set
    End Property
End Class

<Table("preparacionesexamenes")> Partial Public Class preparacionesexamenes
    Inherits Entidad

    Private _idPreparacionExamen As Integer
    <Key> Public Property idPreparacionExamen As Integer
        Get
            Return _idPreparacionExamen
        End Get
        Set(value As Integer)
            Asignar(_idPreparacionExamen, value)
        End Set
    End Property

    Private _idProfesor As Integer?
    Public Property idProfesor As Integer?
        Get
            Return _idProfesor
        End Get
        Set(value As Integer?)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idCentroEstudios As Integer?
    Public Property idCentroEstudios As Integer?
        Get
            Return _idCentroEstudios
        End Get
        Set(value As Integer?)
            Asignar(_idCentroEstudios, value)
        End Set
    End Property

    Private _idAula As Integer?
    Public Property idAula As Integer?
        Get
            Return _idAula
        End Get
        Set(value As Integer?)
            Asignar(_idAula, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _HoraInicio As TimeSpan?
    Public Property HoraInicio As TimeSpan?
        Get
            Return _HoraInicio
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraInicio, value)
        End Set
    End Property

    Private _HoraFin As TimeSpan?
    Public Property HoraFin As TimeSpan?
        Get
            Return _HoraFin
        End Get
        Set(value As TimeSpan?)
            Asignar(_HoraFin, value)
        End Set
    End Property

    Private _FechaExamen As Date?
    Public Property FechaExamen As Date?
        Get
            Return _FechaExamen
        End Get
        Set(value As Date?)
            Asignar(_FechaExamen, value)
        End Set
    End Property

    Private _TemasAReforzar As String
    Public Property TemasAReforzar As String
        Get
            Return _TemasAReforzar
        End Get
        Set(value As String)
            Asignar(_TemasAReforzar, value)
        End Set
    End Property

    Private _CursoEscolar As String
    Public Property CursoEscolar As String
        Get
            Return _CursoEscolar
        End Get
        Set(value As String)
            Asignar(_CursoEscolar, value)
        End Set
    End Property

    Private _LetraCursoEscolar As String
    Public Property LetraCursoEscolar As String
        Get
            Return _LetraCursoEscolar
        End Get
        Set(value As String)
            Asignar(_LetraCursoEscolar, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property

    Private _centrosescolares As centrosescolares
    <ForeignKey("idCentroEstudios")> Public Overridable Property centrosescolares As centrosescolares
        Get
            Return _centrosescolares
        End Get
        Set(value As centrosescolares)
            Asignar(_centrosescolares, value)
        End Set
    End Property

    Private _aulas As aulas
    <ForeignKey("idAula")> Public Overridable Property aulas As aulas
        Get
            Return _aulas
        End Get
        Set(value As aulas)
            Asignar(_aulas, value)
        End Set
    End Property

    Private _alumnospreparacionesexamenes As ICollection(Of alumnospreparacionesexamenes) = New ObservableCollection(Of alumnospreparacionesexamenes)
    <InverseProperty("preparacionesexamenes")> Public Overridable Property alumnospreparacionesexamenes As ICollection(Of alumnospreparacionesexamenes)
        Get
            Return _alumnospreparacionesexamenes
        End Get
        Set(value As ICollection(Of alumnospreparacionesexamenes))
            Asignar(_alumnospreparacionesexamenes, value)
        End Set
    End Property

    Private _documentospreparacionesexamenes As ICollection(Of documentospreparacionesexamenes) = New ObservableCollection(Of documentospreparacionesexamenes)
    <InverseProperty("preparacionesexamenes")> Public Overridable Property documentospreparacionesexamenes As ICollection(Of documentospreparacionesexamenes)
        Get
            Return _documentospreparacionesexamenes
        End Get
        Set(value As ICollection(Of documentospreparacionesexamenes))
            Asignar(_documentospreparacionesexamenes, value)
        End Set
    End Property
End Class

<Table("productos")> Partial Public Class productos
    Inherits Entidad

    Private _idProducto As Integer
    <Key> Public Property idProducto As Integer
        Get
            Return _idProducto
        End Get
        Set(value As Integer)
            Asignar(_idProducto, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Precio As Decimal?
    Public Property Precio As Decimal?
        Get
            Return _Precio
        End Get
        Set(value As Decimal?)
            Asignar(_Precio, value)
        End Set
    End Property

    Private _idLibro As Integer?
    Public Property idLibro As Integer?
        Get
            Return _idLibro
        End Get
        Set(value As Integer?)
            Asignar(_idLibro, value)
        End Set
    End Property

    Private _idFamilia As Integer
    Public Property idFamilia As Integer
        Get
            Return _idFamilia
        End Get
        Set(value As Integer)
            Asignar(_idFamilia, value)
        End Set
    End Property

    Private _idTipoIva As Integer?
    Public Property idTipoIva As Integer?
        Get
            Return _idTipoIva
        End Get
        Set(value As Integer?)
            Asignar(_idTipoIva, value)
        End Set
    End Property

    Private _Stock As Decimal?
    Public Property Stock As Decimal?
        Get
            Return _Stock
        End Get
        Set(value As Decimal?)
            Asignar(_Stock, value)
        End Set
    End Property

    Private _TotalStocks As Decimal
    Public Property TotalStocks As Decimal
        Get
            Return _TotalStocks
        End Get
        Set(value As Decimal)
            Asignar(_TotalStocks, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idFamilia")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _enumeraciones1 As enumeraciones
    <ForeignKey("idTipoIva")> Public Overridable Property enumeraciones1 As enumeraciones
        Get
            Return _enumeraciones1
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones1, value)
        End Set
    End Property

    Private _libros As libros
    <ForeignKey("idLibro")> Public Overridable Property libros As libros
        Get
            Return _libros
        End Get
        Set(value As libros)
            Asignar(_libros, value)
        End Set
    End Property

    Private _movimientosproductos As ICollection(Of movimientosproductos) = New ObservableCollection(Of movimientosproductos)
    <InverseProperty("productos")> Public Overridable Property movimientosproductos As ICollection(Of movimientosproductos)
        Get
            Return _movimientosproductos
        End Get
        Set(value As ICollection(Of movimientosproductos))
            Asignar(_movimientosproductos, value)
        End Set
    End Property

    Private _stocks As ICollection(Of stocks) = New ObservableCollection(Of stocks)
    <InverseProperty("productos")> Public Overridable Property stocks As ICollection(Of stocks)
        Get
            Return _stocks
        End Get
        Set(value As ICollection(Of stocks))
            Asignar(_stocks, value)
        End Set
    End Property
End Class

<Table("profesores")> Partial Public Class profesores
    Inherits Entidad

    Private _idProfesor As Integer
    <Key> Public Property idProfesor As Integer
        Get
            Return _idProfesor
        End Get
        Set(value As Integer)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _Apellidos As String
    Public Property Apellidos As String
        Get
            Return _Apellidos
        End Get
        Set(value As String)
            Asignar(_Apellidos, value)
        End Set
    End Property

    Private _DocumentoIdentidad As String
    Public Property DocumentoIdentidad As String
        Get
            Return _DocumentoIdentidad
        End Get
        Set(value As String)
            Asignar(_DocumentoIdentidad, value)
        End Set
    End Property

    Private _CodigoPostal As String
    Public Property CodigoPostal As String
        Get
            Return _CodigoPostal
        End Get
        Set(value As String)
            Asignar(_CodigoPostal, value)
        End Set
    End Property

    Private _CodigoMunicipio As String
    Public Property CodigoMunicipio As String
        Get
            Return _CodigoMunicipio
        End Get
        Set(value As String)
            Asignar(_CodigoMunicipio, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _Tlf1 As String
    Public Property Tlf1 As String
        Get
            Return _Tlf1
        End Get
        Set(value As String)
            Asignar(_Tlf1, value)
        End Set
    End Property

    Private _Tlf2 As String
    Public Property Tlf2 As String
        Get
            Return _Tlf2
        End Get
        Set(value As String)
            Asignar(_Tlf2, value)
        End Set
    End Property

    Private _Sexo As String
    Public Property Sexo As String
        Get
            Return _Sexo
        End Get
        Set(value As String)
            Asignar(_Sexo, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idFicheroFoto As Integer?
    Public Property idFicheroFoto As Integer?
        Get
            Return _idFicheroFoto
        End Get
        Set(value As Integer?)
            Asignar(_idFicheroFoto, value)
        End Set
    End Property

    Private _idUsuario As Integer?
    Public Property idUsuario As Integer?
        Get
            Return _idUsuario
        End Get
        Set(value As Integer?)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _idCuentaCorreo As Integer?
    Public Property idCuentaCorreo As Integer?
        Get
            Return _idCuentaCorreo
        End Get
        Set(value As Integer?)
            Asignar(_idCuentaCorreo, value)
        End Set
    End Property

    Private _PermisoConexionesRemotas As Boolean
    Public Property PermisoConexionesRemotas As Boolean
        Get
            Return _PermisoConexionesRemotas
        End Get
        Set(value As Boolean)
            Asignar(_PermisoConexionesRemotas, value)
        End Set
    End Property

    Private _municipios As municipios
    <ForeignKey("CodigoMunicipio")> Public Overridable Property municipios As municipios
        Get
            Return _municipios
        End Get
        Set(value As municipios)
            Asignar(_municipios, value)
        End Set
    End Property

    Private _ficheros As ficheros
    <ForeignKey("idFicheroFoto")> Public Overridable Property ficheros As ficheros
        Get
            Return _ficheros
        End Get
        Set(value As ficheros)
            Asignar(_ficheros, value)
        End Set
    End Property

    Private _usuarios As usuarios
    <ForeignKey("idUsuario")> Public Overridable Property usuarios As usuarios
        Get
            Return _usuarios
        End Get
        Set(value As usuarios)
            Asignar(_usuarios, value)
        End Set
    End Property

    Private _cuentascorreo As cuentascorreo
    <ForeignKey("idCuentaCorreo")> Public Overridable Property cuentascorreo As cuentascorreo
        Get
            Return _cuentascorreo
        End Get
        Set(value As cuentascorreo)
            Asignar(_cuentascorreo, value)
        End Set
    End Property

    Private _clases As ICollection(Of clases) = New ObservableCollection(Of clases)
    <InverseProperty("profesores")> Public Overridable Property clases As ICollection(Of clases)
        Get
            Return _clases
        End Get
        Set(value As ICollection(Of clases))
            Asignar(_clases, value)
        End Set
    End Property

    Private _expedientesprofesores As ICollection(Of expedientesprofesores) = New ObservableCollection(Of expedientesprofesores)
    <InverseProperty("profesores")> Public Overridable Property expedientesprofesores As ICollection(Of expedientesprofesores)
        Get
            Return _expedientesprofesores
        End Get
        Set(value As ICollection(Of expedientesprofesores))
            Asignar(_expedientesprofesores, value)
        End Set
    End Property

    Private _faltasasistenciaprofesores As ICollection(Of faltasasistenciaprofesores) = New ObservableCollection(Of faltasasistenciaprofesores)
    <InverseProperty("profesores")> Public Overridable Property faltasasistenciaprofesores As ICollection(Of faltasasistenciaprofesores)
        Get
            Return _faltasasistenciaprofesores
        End Get
        Set(value As ICollection(Of faltasasistenciaprofesores))
            Asignar(_faltasasistenciaprofesores, value)
        End Set
    End Property

    Private _materialentregado As ICollection(Of materialentregado) = New ObservableCollection(Of materialentregado)
    <InverseProperty("profesores")> Public Overridable Property materialentregado As ICollection(Of materialentregado)
        Get
            Return _materialentregado
        End Get
        Set(value As ICollection(Of materialentregado))
            Asignar(_materialentregado, value)
        End Set
    End Property

    Private _movimientosproductos As ICollection(Of movimientosproductos) = New ObservableCollection(Of movimientosproductos)
    <InverseProperty("profesores")> Public Overridable Property movimientosproductos As ICollection(Of movimientosproductos)
        Get
            Return _movimientosproductos
        End Get
        Set(value As ICollection(Of movimientosproductos))
            Asignar(_movimientosproductos, value)
        End Set
    End Property
End Class

<Table("profesoresclases")> Partial Public Class profesoresclases
    Inherits Entidad

    Private _idProfesorClase As Integer
    <Key> Public Property idProfesorClase As Integer
        Get
            Return _idProfesorClase
        End Get
        Set(value As Integer)
            Asignar(_idProfesorClase, value)
        End Set
    End Property

    Private _idProfesor As Integer
    Public Property idProfesor As Integer
        Get
            Return _idProfesor
        End Get
        Set(value As Integer)
            Asignar(_idProfesor, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _FechaInicio As Date
    Public Property FechaInicio As Date
        Get
            Return _FechaInicio
        End Get
        Set(value As Date)
            Asignar(_FechaInicio, value)
        End Set
    End Property

    Private _FechaFin As Date?
    Public Property FechaFin As Date?
        Get
            Return _FechaFin
        End Get
        Set(value As Date?)
            Asignar(_FechaFin, value)
        End Set
    End Property

    Private _profesores As profesores
    <ForeignKey("idProfesor")> Public Overridable Property profesores As profesores
        Get
            Return _profesores
        End Get
        Set(value As profesores)
            Asignar(_profesores, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property
End Class

<Table("programacion")> Partial Public Class programacion
    Inherits Entidad

    Private _idProgramacion As Integer
    <Key> Public Property idProgramacion As Integer
        Get
            Return _idProgramacion
        End Get
        Set(value As Integer)
            Asignar(_idProgramacion, value)
        End Set
    End Property

    Private _idClase As Integer
    Public Property idClase As Integer
        Get
            Return _idClase
        End Get
        Set(value As Integer)
            Asignar(_idClase, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _clases As clases
    <ForeignKey("idClase")> Public Overridable Property clases As clases
        Get
            Return _clases
        End Get
        Set(value As clases)
            Asignar(_clases, value)
        End Set
    End Property
End Class

<Table("programacionpedagogica_ce")> Partial Public Class programacionpedagogica_ce
    Inherits Entidad

    Private _idProgramacionPedagogica As Integer
    <Key> Public Property idProgramacionPedagogica As Integer
        Get
            Return _idProgramacionPedagogica
        End Get
        Set(value As Integer)
            Asignar(_idProgramacionPedagogica, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idTipo As Integer?
    Public Property idTipo As Integer?
        Get
            Return _idTipo
        End Get
        Set(value As Integer?)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _NombreFichero As String
    Public Property NombreFichero As String
        Get
            Return _NombreFichero
        End Get
        Set(value As String)
            Asignar(_NombreFichero, value)
        End Set
    End Property

    Private _Fichero As Byte()
    Public Property Fichero As Byte()
        Get
            Return _Fichero
        End Get
        Set(value As Byte())
            Asignar(_Fichero, value)
        End Set
    End Property

    Private _Fecha As Date
    Public Property Fecha As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("programaciondiaria_ce")> Partial Public Class programaciondiaria_ce
    Inherits Entidad

    Private _idProgramacionDiaria As Integer
    <Key> Public Property idProgramacionDiaria As Integer
        Get
            Return _idProgramacionDiaria
        End Get
        Set(value As Integer)
            Asignar(_idProgramacionDiaria, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _Fecha As Date?
    Public Property Fecha As Date?
        Get
            Return _Fecha
        End Get
        Set(value As Date?)
            Asignar(_Fecha, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _gruposalumnos As gruposalumnos
    <ForeignKey("idGrupo")> Public Overridable Property gruposalumnos As gruposalumnos
        Get
            Return _gruposalumnos
        End Get
        Set(value As gruposalumnos)
            Asignar(_gruposalumnos, value)
        End Set
    End Property
End Class

<Table("provincias")> Partial Public Class provincias
    Inherits Entidad

    Private _idProvincia As Integer
    <Key> Public Property idProvincia As Integer
        Get
            Return _idProvincia
        End Get
        Set(value As Integer)
            Asignar(_idProvincia, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property
End Class

<Table("recibos")> Partial Public Class recibos
    Inherits Entidad

    Private _idrecibo As Integer
    <Key> Public Property idrecibo As Integer
        Get
            Return _idrecibo
        End Get
        Set(value As Integer)
            Asignar(_idrecibo, value)
        End Set
    End Property

    Private _idFactura As Integer
    Public Property idFactura As Integer
        Get
            Return _idFactura
        End Get
        Set(value As Integer)
            Asignar(_idFactura, value)
        End Set
    End Property

    Private _idCaja As Integer
    Public Property idCaja As Integer
        Get
            Return _idCaja
        End Get
        Set(value As Integer)
            Asignar(_idCaja, value)
        End Set
    End Property

    Private _Importe As Decimal
    Public Property Importe As Decimal
        Get
            Return _Importe
        End Get
        Set(value As Decimal)
            Asignar(_Importe, value)
        End Set
    End Property

    Private _FechaPago As Date
    Public Property FechaPago As Date
        Get
            Return _FechaPago
        End Get
        Set(value As Date)
            Asignar(_FechaPago, value)
        End Set
    End Property

    Private _FechaDevolucion As Date?
    Public Property FechaDevolucion As Date?
        Get
            Return _FechaDevolucion
        End Get
        Set(value As Date?)
            Asignar(_FechaDevolucion, value)
        End Set
    End Property

    Private _FechaGeneracion As Date
    Public Property FechaGeneracion As Date
        Get
            Return _FechaGeneracion
        End Get
        Set(value As Date)
            Asignar(_FechaGeneracion, value)
        End Set
    End Property

    Private _FechaCreacion As Date?
    Public Property FechaCreacion As Date?
        Get
            Return _FechaCreacion
        End Get
        Set(value As Date?)
            Asignar(_FechaCreacion, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _IBAN As String
    Public Property IBAN As String
        Get
            Return _IBAN
        End Get
        Set(value As String)
            Asignar(_IBAN, value)
        End Set
    End Property

    Private _idMotivoDevolucion As Integer?
    Public Property idMotivoDevolucion As Integer?
        Get
            Return _idMotivoDevolucion
        End Get
        Set(value As Integer?)
            Asignar(_idMotivoDevolucion, value)
        End Set
    End Property

    Private _idUsuarioCreador As Integer?
    Public Property idUsuarioCreador As Integer?
        Get
            Return _idUsuarioCreador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioCreador, value)
        End Set
    End Property

    Private _idUsuarioModificador As Integer?
    Public Property idUsuarioModificador As Integer?
        Get
            Return _idUsuarioModificador
        End Get
        Set(value As Integer?)
            Asignar(_idUsuarioModificador, value)
        End Set
    End Property

    Private _idMovimientoCierre As Integer?
    Public Property idMovimientoCierre As Integer?
        Get
            Return _idMovimientoCierre
        End Get
        Set(value As Integer?)
            Asignar(_idMovimientoCierre, value)
        End Set
    End Property

    Private _idMovimientoCierreDevolucion As Integer?
    Public Property idMovimientoCierreDevolucion As Integer?
        Get
            Return _idMovimientoCierreDevolucion
        End Get
        Set(value As Integer?)
            Asignar(_idMovimientoCierreDevolucion, value)
        End Set
    End Property

    Private _idFicheroRemesa As Integer?
    Public Property idFicheroRemesa As Integer?
        Get
            Return _idFicheroRemesa
        End Get
        Set(value As Integer?)
            Asignar(_idFicheroRemesa, value)
        End Set
    End Property

    Private _Supervisado As Boolean
    Public Property Supervisado As Boolean
        Get
            Return _Supervisado
        End Get
        Set(value As Boolean)
            Asignar(_Supervisado, value)
        End Set
    End Property

    Private _DevolucionSupervisada As Boolean
    Public Property DevolucionSupervisada As Boolean
        Get
            Return _DevolucionSupervisada
        End Get
        Set(value As Boolean)
            Asignar(_DevolucionSupervisada, value)
        End Set
    End Property

    Private _FechaSupervision As Date?
    Public Property FechaSupervision As Date?
        Get
            Return _FechaSupervision
        End Get
        Set(value As Date?)
            Asignar(_FechaSupervision, value)
        End Set
    End Property

    Private _FechaSupervisionDevolucion As Date?
    Public Property FechaSupervisionDevolucion As Date?
        Get
            Return _FechaSupervisionDevolucion
        End Get
        Set(value As Date?)
            Asignar(_FechaSupervisionDevolucion, value)
        End Set
    End Property

    Private _facturas As facturas
    <ForeignKey("idFactura")> Public Overridable Property facturas As facturas
        Get
            Return _facturas
        End Get
        Set(value As facturas)
            Asignar(_facturas, value)
        End Set
    End Property

    Private _cajas As cajas
    <ForeignKey("idCaja")> Public Overridable Property cajas As cajas
        Get
            Return _cajas
        End Get
        Set(value As cajas)
            Asignar(_cajas, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idMotivoDevolucion")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _usuarios As usuarios
    <ForeignKey("idUsuarioCreador")> Public Overridable Property usuarios As usuarios
        Get
            Return _usuarios
        End Get
        Set(value As usuarios)
            Asignar(_usuarios, value)
        End Set
    End Property

    Private _usuarios1 As usuarios
    <ForeignKey("idUsuarioModificador")> Public Overridable Property usuarios1 As usuarios
        Get
            Return _usuarios1
        End Get
        Set(value As usuarios)
            Asignar(_usuarios1, value)
        End Set
    End Property

    Private _ficheros As ficheros
    <ForeignKey("idFicheroRemesa")> Public Overridable Property ficheros As ficheros
        Get
            Return _ficheros
        End Get
        Set(value As ficheros)
            Asignar(_ficheros, value)
        End Set
    End Property
End Class

<Table("seriesfacturas")> Partial Public Class seriesfacturas
    Inherits Entidad

    Private _idSerieFactura As Integer
    <Key> Public Property idSerieFactura As Integer
        Get
            Return _idSerieFactura
        End Get
        Set(value As Integer)
            Asignar(_idSerieFactura, value)
        End Set
    End Property

    Private _Serie As String
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            Asignar(_Serie, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _AnnoActual As Integer
    Public Property AnnoActual As Integer
        Get
            Return _AnnoActual
        End Get
        Set(value As Integer)
            Asignar(_AnnoActual, value)
        End Set
    End Property

    Private _Contador As Integer
    Public Property Contador As Integer
        Get
            Return _Contador
        End Get
        Set(value As Integer)
            Asignar(_Contador, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _IVA_Incluido As Boolean
    Public Property IVA_Incluido As Boolean
        Get
            Return _IVA_Incluido
        End Get
        Set(value As Boolean)
            Asignar(_IVA_Incluido, value)
        End Set
    End Property
End Class

<Table("stocks")> Partial Public Class stocks
    Inherits Entidad

    Private _idStock As Integer
    <Key> Public Property idStock As Integer
        Get
            Return _idStock
        End Get
        Set(value As Integer)
            Asignar(_idStock, value)
        End Set
    End Property

    Private _idProducto As Integer
    Public Property idProducto As Integer
        Get
            Return _idProducto
        End Get
        Set(value As Integer)
            Asignar(_idProducto, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer
    Public Property idCentroAcademico As Integer
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _Unidades As Decimal
    Public Property Unidades As Decimal
        Get
            Return _Unidades
        End Get
        Set(value As Decimal)
            Asignar(_Unidades, value)
        End Set
    End Property

    Private _productos As productos
    <ForeignKey("idProducto")> Public Overridable Property productos As productos
        Get
            Return _productos
        End Get
        Set(value As productos)
            Asignar(_productos, value)
        End Set
    End Property

    Private _centrosacademicos As centrosacademicos
    <ForeignKey("idCentroAcademico")> Public Overridable Property centrosacademicos As centrosacademicos
        Get
            Return _centrosacademicos
        End Get
        Set(value As centrosacademicos)
            Asignar(_centrosacademicos, value)
        End Set
    End Property
End Class

<Table("transportes")> Partial Public Class transportes
    Inherits Entidad

    Private _idTransporte As Integer
    <Key> Public Property idTransporte As Integer
        Get
            Return _idTransporte
        End Get
        Set(value As Integer)
            Asignar(_idTransporte, value)
        End Set
    End Property

    Private _idGrupo As Integer
    Public Property idGrupo As Integer
        Get
            Return _idGrupo
        End Get
        Set(value As Integer)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idTipo As Integer
    Public Property idTipo As Integer
        Get
            Return _idTipo
        End Get
        Set(value As Integer)
            Asignar(_idTipo, value)
        End Set
    End Property

    Private _Lunes As Boolean
    Public Property Lunes As Boolean
        Get
            Return _Lunes
        End Get
        Set(value As Boolean)
            Asignar(_Lunes, value)
        End Set
    End Property

    Private _Martes As Boolean
    Public Property Martes As Boolean
        Get
            Return _Martes
        End Get
        Set(value As Boolean)
            Asignar(_Martes, value)
        End Set
    End Property

    Private _Miercoles As Boolean
    Public Property Miercoles As Boolean
        Get
            Return _Miercoles
        End Get
        Set(value As Boolean)
            Asignar(_Miercoles, value)
        End Set
    End Property

    Private _Jueves As Boolean
    Public Property Jueves As Boolean
        Get
            Return _Jueves
        End Get
        Set(value As Boolean)
            Asignar(_Jueves, value)
        End Set
    End Property

    Private _Viernes As Boolean
    Public Property Viernes As Boolean
        Get
            Return _Viernes
        End Get
        Set(value As Boolean)
            Asignar(_Viernes, value)
        End Set
    End Property

    Private _Hora As TimeSpan
    Public Property Hora As TimeSpan
        Get
            Return _Hora
        End Get
        Set(value As TimeSpan)
            Asignar(_Hora, value)
        End Set
    End Property

    Private _FechaInicio As Date?
    Public Property FechaInicio As Date?
        Get
            Return _FechaInicio
        End Get
        Set(value As Date?)
            Asignar(_FechaInicio, value)
        End Set
    End Property

    Private _FechaFin As Date?
    Public Property FechaFin As Date?
        Get
            Return _FechaFin
        End Get
        Set(value As Date?)
            Asignar(_FechaFin, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _idLugar As Integer?
    Public Property idLugar As Integer?
        Get
            Return _idLugar
        End Get
        Set(value As Integer?)
            Asignar(_idLugar, value)
        End Set
    End Property

    Private _grupostransportes As grupostransportes
    <ForeignKey("idGrupo")> Public Overridable Property grupostransportes As grupostransportes
        Get
            Return _grupostransportes
        End Get
        Set(value As grupostransportes)
            Asignar(_grupostransportes, value)
        End Set
    End Property

    Private _enumeraciones As enumeraciones
    <ForeignKey("idTipo")> Public Overridable Property enumeraciones As enumeraciones
        Get
            Return _enumeraciones
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones, value)
        End Set
    End Property

    Private _enumeraciones1 As enumeraciones
    <ForeignKey("idLugar")> Public Overridable Property enumeraciones1 As enumeraciones
        Get
            Return _enumeraciones1
        End Get
        Set(value As enumeraciones)
            Asignar(_enumeraciones1, value)
        End Set
    End Property
End Class

<Table("unidades")> Partial Public Class unidades
    Inherits Entidad

    Private _idUnidad As Integer
    <Key> Public Property idUnidad As Integer
        Get
            Return _idUnidad
        End Get
        Set(value As Integer)
            Asignar(_idUnidad, value)
        End Set
    End Property

    Private _idLibro As Integer?
    Public Property idLibro As Integer?
        Get
            Return _idLibro
        End Get
        Set(value As Integer?)
            Asignar(_idLibro, value)
        End Set
    End Property

    Private _idNivelTrinity As Integer?
    Public Property idNivelTrinity As Integer?
        Get
            Return _idNivelTrinity
        End Get
        Set(value As Integer?)
            Asignar(_idNivelTrinity, value)
        End Set
    End Property

    Private _Descripcion As String
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            Asignar(_Descripcion, value)
        End Set
    End Property

    Private _Orden As Integer
    Public Property Orden As Integer
        Get
            Return _Orden
        End Get
        Set(value As Integer)
            Asignar(_Orden, value)
        End Set
    End Property

    Private _libros As libros
    <ForeignKey("idLibro")> Public Overridable Property libros As libros
        Get
            Return _libros
        End Get
        Set(value As libros)
            Asignar(_libros, value)
        End Set
    End Property

    Private _nivelestrinity As nivelestrinity
    <ForeignKey("idNivelTrinity")> Public Overridable Property nivelestrinity As nivelestrinity
        Get
            Return _nivelestrinity
        End Get
        Set(value As nivelestrinity)
            Asignar(_nivelestrinity, value)
        End Set
    End Property

    Private _objetivosunidades As ICollection(Of objetivosunidades) = New ObservableCollection(Of objetivosunidades)
    <InverseProperty("unidades")> Public Overridable Property objetivosunidades As ICollection(Of objetivosunidades)
        Get
            Return _objetivosunidades
        End Get
        Set(value As ICollection(Of objetivosunidades))
            Asignar(_objetivosunidades, value)
        End Set
    End Property
End Class

<Table("usuarios")> Partial Public Class usuarios
    Inherits Entidad

    Private _idUsuario As Integer
    <Key> Public Property idUsuario As Integer
        Get
            Return _idUsuario
        End Get
        Set(value As Integer)
            Asignar(_idUsuario, value)
        End Set
    End Property

    Private _Usuario As String
    Public Property Usuario As String
        Get
            Return _Usuario
        End Get
        Set(value As String)
            Asignar(_Usuario, value)
        End Set
    End Property

    Private _Nombre As String
    Public Property Nombre As String
        Get
            Return _Nombre
        End Get
        Set(value As String)
            Asignar(_Nombre, value)
        End Set
    End Property

    Private _SHA1Passwd As String
    Public Property SHA1Passwd As String
        Get
            Return _SHA1Passwd
        End Get
        Set(value As String)
            Asignar(_SHA1Passwd, value)
        End Set
    End Property

    Private _idGrupo As Integer?
    Public Property idGrupo As Integer?
        Get
            Return _idGrupo
        End Get
        Set(value As Integer?)
            Asignar(_idGrupo, value)
        End Set
    End Property

    Private _idGrupobd As Integer
    Public Property idGrupobd As Integer
        Get
            Return _idGrupobd
        End Get
        Set(value As Integer)
            Asignar(_idGrupobd, value)
        End Set
    End Property

    Private _idCuentaCorreo As Integer?
    Public Property idCuentaCorreo As Integer?
        Get
            Return _idCuentaCorreo
        End Get
        Set(value As Integer?)
            Asignar(_idCuentaCorreo, value)
        End Set
    End Property

    Private _idCajaPredeterminada As Integer?
    Public Property idCajaPredeterminada As Integer?
        Get
            Return _idCajaPredeterminada
        End Get
        Set(value As Integer?)
            Asignar(_idCajaPredeterminada, value)
        End Set
    End Property

    Private _TipoFiltrado As Integer?
    Public Property TipoFiltrado As Integer?
        Get
            Return _TipoFiltrado
        End Get
        Set(value As Integer?)
            Asignar(_TipoFiltrado, value)
        End Set
    End Property

    Private _PermisoConexionesRemotas As Boolean
    Public Property PermisoConexionesRemotas As Boolean
        Get
            Return _PermisoConexionesRemotas
        End Get
        Set(value As Boolean)
            Asignar(_PermisoConexionesRemotas, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _gruposusuarios As gruposusuarios
    <ForeignKey("idGrupo")> Public Overridable Property gruposusuarios As gruposusuarios
        Get
            Return _gruposusuarios
        End Get
        Set(value As gruposusuarios)
            Asignar(_gruposusuarios, value)
        End Set
    End Property

    Private _cuentascorreo As cuentascorreo
    <ForeignKey("idCuentaCorreo")> Public Overridable Property cuentascorreo As cuentascorreo
        Get
            Return _cuentascorreo
        End Get
        Set(value As cuentascorreo)
            Asignar(_cuentascorreo, value)
        End Set
    End Property

    Private _centrosacademicosautorizados As ICollection(Of centrosacademicosautorizados) = New ObservableCollection(Of centrosacademicosautorizados)
    <InverseProperty("usuarios")> Public Overridable Property centrosacademicosautorizados As ICollection(Of centrosacademicosautorizados)
        Get
            Return _centrosacademicosautorizados
        End Get
        Set(value As ICollection(Of centrosacademicosautorizados))
            Asignar(_centrosacademicosautorizados, value)
        End Set
    End Property

    Private _profesores As ICollection(Of profesores) = New ObservableCollection(Of profesores)
    <InverseProperty("usuarios")> Public Overridable Property profesores As ICollection(Of profesores)
        Get
            Return _profesores
        End Get
        Set(value As ICollection(Of profesores))
            Asignar(_profesores, value)
        End Set
    End Property
End Class

''' <summary>Vista de alumnos con su matrícula y sus clases actual y anterior (db/garlavan.sql).</summary>
<Table("vf_alumnosextendidos")> Partial Public Class vf_alumnosextendidos
    Inherits Entidad

    Private _idAlumno As Integer
    <Key, DatabaseGenerated(DatabaseGeneratedOption.None)> Public Property idAlumno As Integer
        Get
            Return _idAlumno
        End Get
        Set(value As Integer)
            Asignar(_idAlumno, value)
        End Set
    End Property

    Private _NombreCompleto As String
    Public Property NombreCompleto As String
        Get
            Return _NombreCompleto
        End Get
        Set(value As String)
            Asignar(_NombreCompleto, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            Asignar(_Codigo, value)
        End Set
    End Property

    Private _Codigo2 As String
    Public Property Codigo2 As String
        Get
            Return _Codigo2
        End Get
        Set(value As String)
            Asignar(_Codigo2, value)
        End Set
    End Property

    Private _Observaciones As String
    Public Property Observaciones As String
        Get
            Return _Observaciones
        End Get
        Set(value As String)
            Asignar(_Observaciones, value)
        End Set
    End Property

    Private _email1 As String
    Public Property email1 As String
        Get
            Return _email1
        End Get
        Set(value As String)
            Asignar(_email1, value)
        End Set
    End Property

    Private _email2 As String
    Public Property email2 As String
        Get
            Return _email2
        End Get
        Set(value As String)
            Asignar(_email2, value)
        End Set
    End Property

    Private _EmailAlumno As String
    Public Property EmailAlumno As String
        Get
            Return _EmailAlumno
        End Get
        Set(value As String)
            Asignar(_EmailAlumno, value)
        End Set
    End Property

    Private _FechaAlta As Date?
    Public Property FechaAlta As Date?
        Get
            Return _FechaAlta
        End Get
        Set(value As Date?)
            Asignar(_FechaAlta, value)
        End Set
    End Property

    Private _FechaBaja As Date?
    Public Property FechaBaja As Date?
        Get
            Return _FechaBaja
        End Get
        Set(value As Date?)
            Asignar(_FechaBaja, value)
        End Set
    End Property

    Private _FechaMatricula As Date?
    Public Property FechaMatricula As Date?
        Get
            Return _FechaMatricula
        End Get
        Set(value As Date?)
            Asignar(_FechaMatricula, value)
        End Set
    End Property

    Private _FechaFinCurso As Date?
    Public Property FechaFinCurso As Date?
        Get
            Return _FechaFinCurso
        End Get
        Set(value As Date?)
            Asignar(_FechaFinCurso, value)
        End Set
    End Property

    Private _idCentroAcademico As Integer?
    Public Property idCentroAcademico As Integer?
        Get
            Return _idCentroAcademico
        End Get
        Set(value As Integer?)
            Asignar(_idCentroAcademico, value)
        End Set
    End Property

    Private _idClaseActual As Integer?
    Public Property idClaseActual As Integer?
        Get
            Return _idClaseActual
        End Get
        Set(value As Integer?)
            Asignar(_idClaseActual, value)
        End Set
    End Property

    Private _idClaseAnterior As Integer?
    Public Property idClaseAnterior As Integer?
        Get
            Return _idClaseAnterior
        End Get
        Set(value As Integer?)
            Asignar(_idClaseAnterior, value)
        End Set
    End Property

    Private _idMatricula As Integer?
    Public Property idMatricula As Integer?
        Get
            Return _idMatricula
        End Get
        Set(value As Integer?)
            Asignar(_idMatricula, value)
        End Set
    End Property

    Private _DescripcionClase As String
    Public Property DescripcionClase As String
        Get
            Return _DescripcionClase
        End Get
        Set(value As String)
            Asignar(_DescripcionClase, value)
        End Set
    End Property

    Private _ClaseAnterior As String
    Public Property ClaseAnterior As String
        Get
            Return _ClaseAnterior
        End Get
        Set(value As String)
            Asignar(_ClaseAnterior, value)
        End Set
    End Property

    Private _ProfesionPadre As String
    Public Property ProfesionPadre As String
        Get
            Return _ProfesionPadre
        End Get
        Set(value As String)
            Asignar(_ProfesionPadre, value)
        End Set
    End Property

    Private _ProfesionMadre As String
    Public Property ProfesionMadre As String
        Get
            Return _ProfesionMadre
        End Get
        Set(value As String)
            Asignar(_ProfesionMadre, value)
        End Set
    End Property

    Private _CalificacionColegioTrimestre1 As String
    Public Property CalificacionColegioTrimestre1 As String
        Get
            Return _CalificacionColegioTrimestre1
        End Get
        Set(value As String)
            Asignar(_CalificacionColegioTrimestre1, value)
        End Set
    End Property

    Private _CalificacionColegioTrimestre2 As String
    Public Property CalificacionColegioTrimestre2 As String
        Get
            Return _CalificacionColegioTrimestre2
        End Get
        Set(value As String)
            Asignar(_CalificacionColegioTrimestre2, value)
        End Set
    End Property

    Private _CalificacionColegioTrimestre3 As String
    Public Property CalificacionColegioTrimestre3 As String
        Get
            Return _CalificacionColegioTrimestre3
        End Get
        Set(value As String)
            Asignar(_CalificacionColegioTrimestre3, value)
        End Set
    End Property

    Private _HorarioNoDisponible As String
    Public Property HorarioNoDisponible As String
        Get
            Return _HorarioNoDisponible
        End Get
        Set(value As String)
            Asignar(_HorarioNoDisponible, value)
        End Set
    End Property
End Class
