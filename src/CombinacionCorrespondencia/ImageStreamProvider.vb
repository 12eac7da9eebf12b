Imports System.Drawing
Imports DevExpress.Office.Services
Imports bdGarlaVan


Namespace CombinacionCorrespondencia
Public Class ImageStreamProvider
    Implements IUriStreamProvider

    Private bd As m3academiaEntities
    Shared ReadOnly prefix As String = "dbimg://"

    Public Sub New()
        bd = bdGarlaVan.Utilidades.NuevaConexion(bdGarlaVan.Utilidades.bbdd, False, False)
    End Sub

    Public Function GetStream(uri As String) As IO.Stream Implements IUriStreamProvider.GetStream
        uri = uri.Trim
        ' Any URI without the prefix, an unparsable id or a missing file yields Nothing.
        If Not uri.StartsWith(prefix) Then
            Return Nothing
        End If

        ' The student number is the text before the first "|".
        Dim id = uri.Substring(prefix.Length).Trim.Split("|"c)(0)
        Dim idAlumno As Integer
        If Not Integer.TryParse(id, idAlumno) Then
            Return Nothing
        End If

        ' Default box is 150 wide by 90 high.
        Dim tamY = 90
        Dim tamX = 150
        If uri.ToLower.Contains("size=") Then
            tamX = Integer.Parse(uri.Substring(uri.IndexOf("size=") + 5).Split(","c)(0))
            tamY = Integer.Parse(uri.Substring(uri.IndexOf("size=") + 6).Split(","c)(1).Split("|"c)(0))
        End If

        ' Throws if no student has this number.
        Dim fic = bd.alumnos.First(Function(x) x.idAlumno = idAlumno).ficheros
        Dim img = If(fic Is Nothing, Nothing, fic.Fichero)
        If img Is Nothing Then
            Return Nothing
        End If

        Dim im = Image.FromStream(New IO.MemoryStream(img))
        Dim ji = tsl5.Imagen.ResizeImage(im, New Size(tamX, tamY), True)

        Dim mstream As New IO.MemoryStream
        ji.Save(mstream, Imaging.ImageFormat.Jpeg)
        img = mstream.ToArray
        ' Both bitmaps can be disposed because the JPEG bytes have already been copied into img.
        ji.Dispose()
        im.Dispose()

        ' A new stream starts at position zero. The saved stream is left at its end.
        Return New IO.MemoryStream(img)
    End Function

End Class

End Namespace
