' Contextos de datos de GarlaVan (API ObjectContext de EF4 con el modelo construido por EF 5 a partir
' de las clases de Entidades.vb, sin .edmx). La conexión la abre Utilidades.NuevaConexion.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.ModelConfiguration.Conventions
Imports System.Data.EntityClient
Imports System.Data.Metadata.Edm
Imports System.Data.Objects

Partial Public Class m3academiaEntities
    Inherits ObjectContext

    Private Shared _Modelo As DbCompiledModel
    Private Shared ReadOnly _Bloqueo As New Object
    Private ReadOnly _Conjuntos As New Dictionary(Of String, Object)

    ''' <summary>Constructor que usa DbCompiledModel.CreateObjectContext.</summary>
    Public Sub New(conexion As EntityConnection)
        MyBase.New(conexion)
        If String.IsNullOrEmpty(DefaultContainerName) Then
            DefaultContainerName = MetadataWorkspace.GetItems(Of EntityContainer)(DataSpace.CSpace).First.Name
        End If
        ContextOptions.LazyLoadingEnabled = True
    End Sub

    ''' <summary>Modelo compilado (uno por proceso): una entidad por clase con atributo Table, tabla y
    ''' conjunto con el nombre de la clase (salvo permiso, cuyo conjunto es permisos). Las relaciones
    ''' obligatorias (clave ajena no anulable) borran en cascada: al borrar un registro se borran con
    ''' él los hijos cargados (las líneas de una factura).</summary>
    Friend Shared Function Modelo(conexion As DbConnection) As DbCompiledModel
        SyncLock _Bloqueo
            If _Modelo Is Nothing Then
                Dim mb As New DbModelBuilder()
                mb.Conventions.Remove(Of PluralizingTableNameConvention)()
                mb.Conventions.Remove(Of PluralizingEntitySetNameConvention)()
                ' La base común de las entidades (avisos de cambio) no es una entidad ni una tabla.
                mb.Ignore(Of Entidad)()
                Dim entidad = GetType(DbModelBuilder).GetMethod("Entity")
                For Each t In TiposEntidad()
                    entidad.MakeGenericMethod(t).Invoke(mb, Nothing)
                Next
                mb.Entity(Of permiso)().HasEntitySetName("permisos")
                ' Las dos referencias de clases a sí misma: sin WithMany, la convención que busca
                ' navegaciones inversas las empareja entre sí (una 1:1 sin extremo principal).
                mb.Entity(Of clases)().HasOptional(Function(c) c.clases1).WithMany().HasForeignKey(Function(c) c.idClaseCursoAnterior)
                mb.Entity(Of clases)().HasOptional(Function(c) c.clases2).WithMany().HasForeignKey(Function(c) c.idClaseInicialCopiada)
                _Modelo = mb.Build(conexion).Compile()
            End If
            Return _Modelo
        End SyncLock
    End Function

    ''' <summary>Las clases del ensamblado que son entidades (las que llevan TableAttribute).</summary>
    Public Shared Function TiposEntidad() As List(Of Type)
        Return GetType(m3academiaEntities).Assembly.GetTypes.Where(Function(t) t.IsDefined(GetType(TableAttribute), False)).ToList
    End Function

    Private Function Conjunto(Of T As Class)(nombre As String) As ObjectSet(Of T)
        Dim c As Object = Nothing
        If Not _Conjuntos.TryGetValue(nombre, c) Then
            c = CreateObjectSet(Of T)(nombre)
            _Conjuntos(nombre) = c
        End If
        Return DirectCast(c, ObjectSet(Of T))
    End Function

    ''' <summary>Con entidades POCO el estado se conoce comparando con la instantánea: se compara
    ''' antes de que nadie lo consulte (también en los manejadores de SavingChanges).</summary>
    Public Shadows ReadOnly Property ObjectStateManager As ObjectStateManager
        Get
            DetectChanges()
            Return MyBase.ObjectStateManager
        End Get
    End Property

    Public Overrides Function SaveChanges(options As SaveOptions) As Integer
        DetectChanges()
        Return MyBase.SaveChanges(options)
    End Function

    Public Sub AddTofacturas(f As facturas)
        AddObject("facturas", f)
    End Sub

    Public Sub AddToclientes(c As clientes)
        AddObject("clientes", c)
    End Sub

    Public Sub AddToficheros(f As ficheros)
        AddObject("ficheros", f)
    End Sub

    Public ReadOnly Property albaranestrabajo As ObjectSet(Of albaranestrabajo)
        Get
            Return Conjunto(Of albaranestrabajo)("albaranestrabajo")
        End Get
    End Property
    Public ReadOnly Property alumnos As ObjectSet(Of alumnos)
        Get
            Return Conjunto(Of alumnos)("alumnos")
        End Get
    End Property
    Public ReadOnly Property alumnosclases As ObjectSet(Of alumnosclases)
        Get
            Return Conjunto(Of alumnosclases)("alumnosclases")
        End Get
    End Property
    Public ReadOnly Property alumnoslistaespera As ObjectSet(Of alumnoslistaespera)
        Get
            Return Conjunto(Of alumnoslistaespera)("alumnoslistaespera")
        End Get
    End Property
    Public ReadOnly Property alumnospreparacionesexamenes As ObjectSet(Of alumnospreparacionesexamenes)
        Get
            Return Conjunto(Of alumnospreparacionesexamenes)("alumnospreparacionesexamenes")
        End Get
    End Property
    Public ReadOnly Property alumnosrefuerzos As ObjectSet(Of alumnosrefuerzos)
        Get
            Return Conjunto(Of alumnosrefuerzos)("alumnosrefuerzos")
        End Get
    End Property
    Public ReadOnly Property asistenciassinmatricula As ObjectSet(Of asistenciassinmatricula)
        Get
            Return Conjunto(Of asistenciassinmatricula)("asistenciassinmatricula")
        End Get
    End Property
    Public ReadOnly Property aulas As ObjectSet(Of aulas)
        Get
            Return Conjunto(Of aulas)("aulas")
        End Get
    End Property
    Public ReadOnly Property autorizacionesgrupos As ObjectSet(Of autorizacionesgrupos)
        Get
            Return Conjunto(Of autorizacionesgrupos)("autorizacionesgrupos")
        End Get
    End Property
    Public ReadOnly Property autorizacionesusuarios As ObjectSet(Of autorizacionesusuarios)
        Get
            Return Conjunto(Of autorizacionesusuarios)("autorizacionesusuarios")
        End Get
    End Property
    Public ReadOnly Property avisos As ObjectSet(Of avisos)
        Get
            Return Conjunto(Of avisos)("avisos")
        End Get
    End Property
    Public ReadOnly Property bancos As ObjectSet(Of bancos)
        Get
            Return Conjunto(Of bancos)("bancos")
        End Get
    End Property
    Public ReadOnly Property cajas As ObjectSet(Of cajas)
        Get
            Return Conjunto(Of cajas)("cajas")
        End Get
    End Property
    Public ReadOnly Property calificaciones As ObjectSet(Of calificaciones)
        Get
            Return Conjunto(Of calificaciones)("calificaciones")
        End Get
    End Property
    Public ReadOnly Property calificacionesobjetivosporalumno As ObjectSet(Of calificacionesobjetivosporalumno)
        Get
            Return Conjunto(Of calificacionesobjetivosporalumno)("calificacionesobjetivosporalumno")
        End Get
    End Property
    Public ReadOnly Property calificacionesporalumnoyconcepto As ObjectSet(Of calificacionesporalumnoyconcepto)
        Get
            Return Conjunto(Of calificacionesporalumnoyconcepto)("calificacionesporalumnoyconcepto")
        End Get
    End Property
    Public ReadOnly Property calificacionesporunidad As ObjectSet(Of calificacionesporunidad)
        Get
            Return Conjunto(Of calificacionesporunidad)("calificacionesporunidad")
        End Get
    End Property
    Public ReadOnly Property centrosacademicos As ObjectSet(Of centrosacademicos)
        Get
            Return Conjunto(Of centrosacademicos)("centrosacademicos")
        End Get
    End Property
    Public ReadOnly Property centrosescolares As ObjectSet(Of centrosescolares)
        Get
            Return Conjunto(Of centrosescolares)("centrosescolares")
        End Get
    End Property
    Public ReadOnly Property clases As ObjectSet(Of clases)
        Get
            Return Conjunto(Of clases)("clases")
        End Get
    End Property
    Public ReadOnly Property clasesrefuerzo As ObjectSet(Of clasesrefuerzo)
        Get
            Return Conjunto(Of clasesrefuerzo)("clasesrefuerzo")
        End Get
    End Property
    Public ReadOnly Property clientes As ObjectSet(Of clientes)
        Get
            Return Conjunto(Of clientes)("clientes")
        End Get
    End Property
    Public ReadOnly Property codigospostales As ObjectSet(Of codigospostales)
        Get
            Return Conjunto(Of codigospostales)("codigospostales")
        End Get
    End Property
    Public ReadOnly Property convocatoriastrinity As ObjectSet(Of convocatoriastrinity)
        Get
            Return Conjunto(Of convocatoriastrinity)("convocatoriastrinity")
        End Get
    End Property
    Public ReadOnly Property correos As ObjectSet(Of correos)
        Get
            Return Conjunto(Of correos)("correos")
        End Get
    End Property
    Public ReadOnly Property cuentascorreo As ObjectSet(Of cuentascorreo)
        Get
            Return Conjunto(Of cuentascorreo)("cuentascorreo")
        End Get
    End Property
    Public ReadOnly Property cursos As ObjectSet(Of cursos)
        Get
            Return Conjunto(Of cursos)("cursos")
        End Get
    End Property
    Public ReadOnly Property detallesfacturas As ObjectSet(Of detallesfacturas)
        Get
            Return Conjunto(Of detallesfacturas)("detallesfacturas")
        End Get
    End Property
    Public ReadOnly Property enumeraciones As ObjectSet(Of enumeraciones)
        Get
            Return Conjunto(Of enumeraciones)("enumeraciones")
        End Get
    End Property
    Public ReadOnly Property evaluaciones As ObjectSet(Of evaluaciones)
        Get
            Return Conjunto(Of evaluaciones)("evaluaciones")
        End Get
    End Property
    Public ReadOnly Property evaluacionespersonalizadas As ObjectSet(Of evaluacionespersonalizadas)
        Get
            Return Conjunto(Of evaluacionespersonalizadas)("evaluacionespersonalizadas")
        End Get
    End Property
    Public ReadOnly Property facturas As ObjectSet(Of facturas)
        Get
            Return Conjunto(Of facturas)("facturas")
        End Get
    End Property
    Public ReadOnly Property faltasasistencias As ObjectSet(Of faltasasistencias)
        Get
            Return Conjunto(Of faltasasistencias)("faltasasistencias")
        End Get
    End Property
    Public ReadOnly Property familias As ObjectSet(Of familias)
        Get
            Return Conjunto(Of familias)("familias")
        End Get
    End Property
    Public ReadOnly Property ficheros As ObjectSet(Of ficheros)
        Get
            Return Conjunto(Of ficheros)("ficheros")
        End Get
    End Property
    Public ReadOnly Property ficherosconfiguracion As ObjectSet(Of ficherosconfiguracion)
        Get
            Return Conjunto(Of ficherosconfiguracion)("ficherosconfiguracion")
        End Get
    End Property
    Public ReadOnly Property grupobd As ObjectSet(Of grupobd)
        Get
            Return Conjunto(Of grupobd)("grupobd")
        End Get
    End Property
    Public ReadOnly Property gruporefuerzo As ObjectSet(Of gruporefuerzo)
        Get
            Return Conjunto(Of gruporefuerzo)("gruporefuerzo")
        End Get
    End Property
    Public ReadOnly Property gruposalumnos As ObjectSet(Of gruposalumnos)
        Get
            Return Conjunto(Of gruposalumnos)("gruposalumnos")
        End Get
    End Property
    Public ReadOnly Property grupostransportes As ObjectSet(Of grupostransportes)
        Get
            Return Conjunto(Of grupostransportes)("grupostransportes")
        End Get
    End Property
    Public ReadOnly Property gruposusuarios As ObjectSet(Of gruposusuarios)
        Get
            Return Conjunto(Of gruposusuarios)("gruposusuarios")
        End Get
    End Property
    Public ReadOnly Property libros As ObjectSet(Of libros)
        Get
            Return Conjunto(Of libros)("libros")
        End Get
    End Property
    Public ReadOnly Property matriculas As ObjectSet(Of matriculas)
        Get
            Return Conjunto(Of matriculas)("matriculas")
        End Get
    End Property
    Public ReadOnly Property mensajes As ObjectSet(Of mensajes)
        Get
            Return Conjunto(Of mensajes)("mensajes")
        End Get
    End Property
    Public ReadOnly Property movimientoscaja As ObjectSet(Of movimientoscaja)
        Get
            Return Conjunto(Of movimientoscaja)("movimientoscaja")
        End Get
    End Property
    Public ReadOnly Property movimientosproductos As ObjectSet(Of movimientosproductos)
        Get
            Return Conjunto(Of movimientosproductos)("movimientosproductos")
        End Get
    End Property
    Public ReadOnly Property municipios As ObjectSet(Of municipios)
        Get
            Return Conjunto(Of municipios)("municipios")
        End Get
    End Property
    Public ReadOnly Property nivelestrinity As ObjectSet(Of nivelestrinity)
        Get
            Return Conjunto(Of nivelestrinity)("nivelestrinity")
        End Get
    End Property
    Public ReadOnly Property objetivosdiarios As ObjectSet(Of objetivosdiarios)
        Get
            Return Conjunto(Of objetivosdiarios)("objetivosdiarios")
        End Get
    End Property
    Public ReadOnly Property objetivosunidades As ObjectSet(Of objetivosunidades)
        Get
            Return Conjunto(Of objetivosunidades)("objetivosunidades")
        End Get
    End Property
    Public ReadOnly Property observacionesevaluacionespersonalizadas As ObjectSet(Of observacionesevaluacionespersonalizadas)
        Get
            Return Conjunto(Of observacionesevaluacionespersonalizadas)("observacionesevaluacionespersonalizadas")
        End Get
    End Property
    Public ReadOnly Property permisos As ObjectSet(Of permiso)
        Get
            Return Conjunto(Of permiso)("permisos")
        End Get
    End Property
    Public ReadOnly Property plantillas As ObjectSet(Of plantillas)
        Get
            Return Conjunto(Of plantillas)("plantillas")
        End Get
    End Property
    Public ReadOnly Property precalificaciones As ObjectSet(Of precalificaciones)
        Get
            Return Conjunto(Of precalificaciones)("precalificaciones")
        End Get
    End Property
    Public ReadOnly Property preevaluaciones As ObjectSet(Of preevaluaciones)
        Get
            Return Conjunto(Of preevaluaciones)("preevaluaciones")
        End Get
    End Property
    Public ReadOnly Property preparacionesexamenes As ObjectSet(Of preparacionesexamenes)
        Get
            Return Conjunto(Of preparacionesexamenes)("preparacionesexamenes")
        End Get
    End Property
    Public ReadOnly Property productos As ObjectSet(Of productos)
        Get
            Return Conjunto(Of productos)("productos")
        End Get
    End Property
    Public ReadOnly Property profesores As ObjectSet(Of profesores)
        Get
            Return Conjunto(Of profesores)("profesores")
        End Get
    End Property
    Public ReadOnly Property profesoresclases As ObjectSet(Of profesoresclases)
        Get
            Return Conjunto(Of profesoresclases)("profesoresclases")
        End Get
    End Property
    Public ReadOnly Property recibos As ObjectSet(Of recibos)
        Get
            Return Conjunto(Of recibos)("recibos")
        End Get
    End Property
    Public ReadOnly Property seriesfacturas As ObjectSet(Of seriesfacturas)
        Get
            Return Conjunto(Of seriesfacturas)("seriesfacturas")
        End Get
    End Property
    Public ReadOnly Property stocks As ObjectSet(Of stocks)
        Get
            Return Conjunto(Of stocks)("stocks")
        End Get
    End Property
    Public ReadOnly Property transportes As ObjectSet(Of transportes)
        Get
            Return Conjunto(Of transportes)("transportes")
        End Get
    End Property
    Public ReadOnly Property unidades As ObjectSet(Of unidades)
        Get
            Return Conjunto(Of unidades)("unidades")
        End Get
    End Property
    Public ReadOnly Property usuarios As ObjectSet(Of usuarios)
        Get
            Return Conjunto(Of usuarios)("usuarios")
        End Get
    End Property
    Public ReadOnly Property vf_alumnosextendidos As ObjectSet(Of vf_alumnosextendidos)
        Get
            Return Conjunto(Of vf_alumnosextendidos)("vf_alumnosextendidos")
        End Get
    End Property
    Public ReadOnly Property expedientes As ObjectSet(Of expedientes)
        Get
            Return Conjunto(Of expedientes)("expedientes")
        End Get
    End Property
    Public ReadOnly Property expedientesclases As ObjectSet(Of expedientesclases)
        Get
            Return Conjunto(Of expedientesclases)("expedientesclases")
        End Get
    End Property
End Class

Partial Public Class calnoriaEntities
    Inherits m3academiaEntities

    Public Sub New(conexion As EntityConnection)
        MyBase.New(conexion)
    End Sub
End Class
