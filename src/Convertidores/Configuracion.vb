' Gathers the value converters and a shared role flag used by WPF bindings. They handle images
' stored as byte arrays, numeric and time conversions, and display text for teachers, year-month
' codes and a student's latest class. Several converters read data through the shared Comun class,
' so Comun.Profesores and Comun.AhoraMysql must be usable when these bindings are evaluated.
' Display converters catch their failures and return an empty or placeholder value instead.
Namespace Convertidores

    Public Class Configuracion
        ''' <summary>
        ''' Role flag for the current user, read by OcultarAProfesores.
        ''' </summary>
        Public Shared Property EsProfesor As Boolean

        ''' <summary>
        ''' Returns Hidden rather than Collapsed, so hidden controls keep their place in the layout.
        ''' Nothing here raises a change notification when EsProfesor changes later.
        ''' </summary>
        Public Shared ReadOnly Property OcultarAProfesores As Windows.Visibility
            Get
                If EsProfesor Then
                    Return Windows.Visibility.Hidden
                Else
                    Return Windows.Visibility.Visible
                End If
            End Get
        End Property

    End Class


    ' Convertidor de byte array en imagen
    Public Class ImagenConverter
        Implements Windows.Data.IValueConverter
        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
            Try
                If value Is Nothing Then Return Nothing


                Dim ms As New System.IO.MemoryStream(CType(value, Byte()))
                Dim biImage As New System.Windows.Media.Imaging.BitmapImage

                biImage.BeginInit()
                biImage.StreamSource = ms
                ' OnLoad makes EndInit decode the whole stream at once, and Freeze then makes the
                ' bitmap immutable and usable from other threads. The MemoryStream stays reachable
                ' through StreamSource, which ConvertBack relies on.
                biImage.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
                biImage.EndInit()
                biImage.Freeze()

                Return biImage
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
            Try
                If value Is Nothing Then Return Nothing

                Dim sImage As Windows.Media.Imaging.BitmapImage
                sImage = CType(value, Windows.Media.Imaging.BitmapImage)

                ' Only a BitmapImage built from a MemoryStream, like the ones Convert returns,
                ' yields bytes here. Any other source makes the cast or ToArray fail, and the
                ' error is rethrown wrapped with the same message.
                Dim imgStream As System.IO.MemoryStream = sImage.StreamSource
                Dim imgBuffer As Byte() = imgStream.ToArray
                Return imgBuffer
            Catch ex As Exception
                Throw New Exception(ex.Message, ex)
            End Try
        End Function
    End Class



    ' Convertidor de double a decimal
    Public Class DoubleToDecimalConverter
        Implements Windows.Data.IValueConverter
        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
            ' Null becomes an integer 0. Otherwise the value goes through its string form and is
            ' parsed with the current culture, so the decimal separator depends on machine
            ' settings; ConvertBack does the same with Double.
            If value Is Nothing Then
                Return 0
            Else
                Return Decimal.Parse(CType(value, String))
            End If
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
            If value Is Nothing Then
                Return 0
            Else
                Return Double.Parse(CType(value, String))
            End If
        End Function
    End Class

    ' Convertidor de datetime a timespan
    Public Class DateTimeToTimeSpanConverter
        Implements Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            If value Is Nothing Then
                Return Nothing
            Else
                ' Only the hours, minutes, seconds and milliseconds of the TimeSpan are kept,
                ' placed on the date returned by Comun.AhoraMysql. For 1.02:30:00 the day part is
                ' dropped and the result is that date at 02:30.
                Dim ts As TimeSpan = CType(value, TimeSpan)

                Dim AhoraMysql As DateTime = Comun.AhoraMysql(Nothing)


                Return New DateTime(AhoraMysql.Year, AhoraMysql.Month, AhoraMysql.Day, ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)

            End If
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            If value Is Nothing Then
                Return Nothing
            Else
                ' Going back keeps only the time of day, so the date set in Convert never reaches
                ' the source.
                Return CDate(value).TimeOfDay
            End If
        End Function
    End Class


    Public Class ProfesorConverter
        Implements Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
            Try
                ' A null or zero id shows an empty string. Otherwise the teacher is looked up in
                ' Comun.Profesores. An id that is not found makes First throw, which shows an
                ' error box and returns an empty string.
                If value Is Nothing OrElse value = 0 Then Return ""

                Dim idProfesor As Integer = CInt(value)
                Dim profesor As bdGarlaVan.profesores = (From p In Comun.Profesores Select p Where p.idProfesor = idProfesor).First

                Return profesor.Nombre & " " & profesor.Apellidos
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error convert-ProfesorConverter")
                Return ""
            End Try
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class


    Public Class AnnoMesConverter
        Implements Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
            Try
                If value Is Nothing OrElse value = 0 Then Return ""

                ' The value is read as year times 100 plus month. For example, 1207 gives month 7
                ' through Mod 100 and year 12 through integer division, shown as the month text
                ' from MesCastellano followed by de 12.
                Dim mes As Integer = Integer.Parse(CStr(value)) Mod 100
                Return tsl5.Utilidades.MesCastellano(mes) & " de " & (Integer.Parse(CStr(value)) \ 100).ToString
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Error convert-AnnoMes-Converter")
                Return ""
            End Try
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class


    Public Class UltimaClaseConverter
        Implements Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
            Try
                Dim alumnoClases As IEnumerable(Of bdGarlaVan.alumnosclases) = CType(value, IEnumerable(Of bdGarlaVan.alumnosclases))

                ' Keeps classes with no leaving date that are not booked as reinforcement, ordered
                ' by enrolment date, so Last is the most recent regular class. If none are left,
                ' Last throws and the catch returns the unassigned text. The same text is returned
                ' for a null value or a class with no teacher.
                Dim ordenadas = alumnoClases.Where(Function(clase) Not clase.FechaBaja.HasValue And Not clase.ComoRefuerzo).OrderBy(Function(clase) clase.FechaInscripcion)

                If ordenadas Is Nothing Then Return "Aún sin asignar"

                Return ordenadas.Last.clases.Descripcion & " (" & ordenadas.Last.clases.profesores.Nombre & " " & ordenadas.Last.clases.profesores.Apellidos & ")"
            Catch ex As Exception
                Return "Aún sin asignar"
            End Try
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
            Return value
        End Function
    End Class


    Public Class ExisteMatriculaConverter
        Implements Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
            ' Returns True when the bound value is null, so a binding can react to a missing
            ' record.
            Return value Is Nothing
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
            Return value
        End Function
    End Class

End Namespace
