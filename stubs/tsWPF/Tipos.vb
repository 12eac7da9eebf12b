' Stand-in for tsWPF (tsWPF assembly): the plain data types of the hosts: EstadosCablin, Permisos,
' Accion, Plantilla, PropiedadesTS, ErrorValidacion and the host's list of validation errors.
Imports System.Collections.ObjectModel
Imports DevExpress.Xpf.Editors

Namespace tsWPF

    ''' <summary>
    ''' State of the record in an ApCabLin. The screens use several names for each state, so the
    ''' synonyms share one value: 0 nothing loaded, 1 a new record, 2 a stored record, 3 deleted.
    ''' </summary>
    Public Enum EstadosCablin
        Inicial = 0
        EnEspera = 0
        Añadiendo = 1
        Insertar = 1
        Insertando = 1
        Nuevo = 1
        Alta = 1
        AltaEnCurso = 1
        Agregar = 1
        Consultando = 1
        Editando = 2
        Modificar = 2
        Modificando = 2
        Modificado = 2
        Edicion = 2
        Edición = 2
        EnModificacion = 2
        Visualizando = 2
        Consulta = 2
        Mostrando = 2
        Normal = 2
        Correcto = 2
        Navegando = 2
        Cargado = 2
        Lectura = 2
        Buscando = 2
        Borrado = 3
    End Enum

    ''' <summary>What the user may do on a screen.</summary>
    Public Class Permisos
        Public Property Consultar As Boolean
        Public Property Nuevos As Boolean
        Public Property Modificar As Boolean
        Public Property Eliminar As Boolean
        Public Property Impresion As Boolean
        Public Property Exportar As Boolean
        Public Property Otros As Boolean
    End Class

    ''' <summary>An action offered in the host's action picker.</summary>
    Public Class Accion
        Public Property idAccion As Integer
        Public Property Descripcion As String
    End Class

    ''' <summary>A template offered in the host's print picker.</summary>
    Public Class Plantilla
        Public Property idPlantilla As Integer
        Public Property Descripcion As String
    End Class

    ''' <summary>What a tsLayoutItem knows about its editor: the bound field.</summary>
    Public Class PropiedadesTS
        Public Property NombreCampo As String
        Public Property NumeroObjeto As Integer
    End Class

    ''' <summary>A validation error of a field or of the save (keys "almacenar-...").</summary>
    Public Class ErrorValidacion
        Public Sub New(Clave As Object, Control As Object, Mensaje As String, Optional Datos As Object = Nothing,
                       Optional Tipo As DevExpress.XtraEditors.DXErrorProvider.ErrorType = DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Me.Clave = Clave
            Me.Mensaje = Mensaje
        End Sub

        Public Property Clave As Object
        Public Property Mensaje As String

        Public Overrides Function ToString() As String
            Return Mensaje
        End Function
    End Class

    ''' <summary>The validation errors of a host, one per key.</summary>
    Public Class ListaErroresValidacion
        Public ReadOnly Property Errores As New ObservableCollection(Of ErrorValidacion)

        ''' <summary>Adds the error, replacing one with the same key; marks the editor's value invalid.</summary>
        Public Sub AgregaError(ev As ErrorValidacion, Optional e As ValidationEventArgs = Nothing)
            EliminaError(ev.Clave)
            Errores.Add(ev)
            If e IsNot Nothing Then
                e.IsValid = False
                e.ErrorContent = ev.Mensaje
            End If
        End Sub

        Public Sub EliminaError(Clave As Object)
            For Each ev In Errores.Where(Function(x) MismaClave(x.Clave, Clave)).ToList
                Errores.Remove(ev)
            Next
        End Sub

        ''' <summary>Removes the errors whose key starts with the text (the save's own, "almacenar").</summary>
        Friend Sub EliminaErroresQueEmpiezan(Prefijo As String)
            For Each ev In Errores.Where(Function(x) TypeOf x.Clave Is String AndAlso CStr(x.Clave).StartsWith(Prefijo, StringComparison.OrdinalIgnoreCase)).ToList
                Errores.Remove(ev)
            Next
        End Sub

        Private Shared Function MismaClave(a As Object, b As Object) As Boolean
            If TypeOf a Is String AndAlso TypeOf b Is String Then Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
            Return Object.Equals(a, b)
        End Function
    End Class

End Namespace
