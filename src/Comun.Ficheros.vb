' Holds file helpers for the shared Comun class. One removes a stored configuration-file row
' through a new data context. The other writes a byte array into the temporary folder under a file
' name that is free, then opens that file with its associated program.
Imports System.IO

Partial Public Class Comun

#Region "Funciones generales de la clase"

#Region "Acciones sobre los eventos"

    Private Shared Sub DelegadoEliminarPlantilla(ByVal idDiseño As Integer)
        Using cnx As bdGarlaVan.calnoriaEntities = bdGarlaVan.Utilidades.NuevaConexion(bdGarlaVan.Utilidades.bbdd, False, False)

            cnx.ficherosconfiguracion.DeleteObject((From x In cnx.ficherosconfiguracion Where x.idFicheroConfiguracion = idDiseño).First)
            cnx.SaveChanges()
        End Using
    End Sub

#End Region

#End Region


    Public Shared Sub IniciaFichero(ByVal b() As Byte, ByVal NombreFichero As String)
        ' intentamos copiar el pdf a la carpeta temporal
        ' si el pdf ya existe y está en uso, creamos otro con el número primero disponible
        Dim numPlantilla As Integer = 0
        Dim rutaFinal As String
        Dim ficheroFinal As String
        ' Each pass retries the plain name, and if deleting it throws, the next numbered name is
        ' tried. With informe.pdf locked and informe1.pdf present, the loop ends on informe2.pdf.
        Do
            rutaFinal = RutaTemporal

            ficheroFinal = rutaFinal & "\" & NombreFichero
            Try
                If File.Exists(ficheroFinal) Then
                    File.Delete(ficheroFinal)
                End If
            Catch ex As Exception
                numPlantilla += 1
                ficheroFinal = rutaFinal & "\" & Path.GetFileNameWithoutExtension(NombreFichero) & numPlantilla & Path.GetExtension(NombreFichero)
            End Try
        Loop Until Not File.Exists(ficheroFinal)

        tsl5.Utilidades.ByteArrayAFichero(b, ficheroFinal, True)
        Process.Start(ficheroFinal)
    End Sub



End Class
