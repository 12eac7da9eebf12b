' Stand-in for the small tsl5 types (tsl5 assembly): FormatoFechasEnum, DescripcionValor, Imagen
' and crypt.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.Text

Namespace tsl5

    Public Enum FormatoFechasEnum
        DiaDeMesDeAño
    End Enum

    ''' <summary>
    ''' An item for combos: shows Descripcion, ValueMember="Valor". It also converts to its Valor, as
    ''' CInt(cbMes.EditValue) needs where the combo has no ValueMember (src/ucgeneracionfacturas.xaml).
    ''' </summary>
    Public Class DescripcionValor
        Implements IConvertible
        Public Property Descripcion As String
        Public Property Valor As Integer

        Public Sub New(descripcion As String, valor As Integer)
            Me.Descripcion = descripcion
            Me.Valor = valor
        End Sub

        Public Overrides Function ToString() As String
            Return Descripcion
        End Function

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return TypeCode.Int32
        End Function
        Public Function ToInt32(p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Valor
        End Function
        Private Function ToString1(p As IFormatProvider) As String Implements IConvertible.ToString
            Return Descripcion
        End Function
        Private Function ToType(t As Type, p As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(Valor, t, p)
        End Function
        Private Function ToBoolean(p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(Valor)
        End Function
        Private Function ToChar(p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(Valor)
        End Function
        Private Function ToSByte(p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Valor)
        End Function
        Private Function ToByte(p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Valor)
        End Function
        Private Function ToInt16(p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Valor)
        End Function
        Private Function ToUInt16(p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Valor)
        End Function
        Private Function ToUInt32(p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Valor)
        End Function
        Private Function ToInt64(p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Valor
        End Function
        Private Function ToUInt64(p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Valor)
        End Function
        Private Function ToSingle(p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Valor
        End Function
        Private Function ToDouble(p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Valor
        End Function
        Private Function ToDecimal(p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Valor
        End Function
        Private Function ToDateTime(p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(Valor)
        End Function

        ''' <summary>
        ''' One item per member of the enum: Valor its number, Descripcion its [Description] or
        ''' else its name with "_" as spaces.
        ''' </summary>
        Public Shared Function EnumADescripcionValor(tipoEnum As Type) As List(Of DescripcionValor)
            Dim lista As New List(Of DescripcionValor)
            For Each campo In tipoEnum.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                Dim atributo = CType(Attribute.GetCustomAttribute(campo, GetType(DescriptionAttribute)), DescriptionAttribute)
                Dim texto As String = If(atributo IsNot Nothing, atributo.Description, campo.Name.Replace("_", " "))
                lista.Add(New DescripcionValor(texto, Convert.ToInt32(campo.GetValue(Nothing))))
            Next
            Return lista
        End Function
    End Class

    Public NotInheritable Class Imagen
        ''' <summary>
        ''' The image redrawn at the given size. MantenerProporcion = True fits it inside the box
        ''' keeping its width/height ratio (600x200 into 300x300 gives 300x100).
        ''' </summary>
        Public Shared Function ResizeImage(imagen As Image, tamaño As Size, mantenerProporcion As Boolean) As Image
            Dim ancho As Integer = tamaño.Width
            Dim alto As Integer = tamaño.Height
            If mantenerProporcion Then
                Dim escala As Double = Math.Min(tamaño.Width / imagen.Width, tamaño.Height / imagen.Height)
                ancho = Math.Max(1, CInt(Math.Round(imagen.Width * escala)))
                alto = Math.Max(1, CInt(Math.Round(imagen.Height * escala)))
            End If
            Dim resultado As New Bitmap(ancho, alto)
            Using g As Graphics = Graphics.FromImage(resultado)
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.DrawImage(imagen, 0, 0, ancho, alto)
            End Using
            Return resultado
        End Function
    End Class

    Public NotInheritable Class crypt
        ''' <summary>SHA-1 of the UTF-8 bytes of the text, as lowercase hexadecimal (40 characters).</summary>
        Public Shared Function SHA1(texto As String) As String
            Using sha As Security.Cryptography.SHA1 = Security.Cryptography.SHA1.Create()
                Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(If(texto, "")))
                Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
            End Using
        End Function
    End Class

End Namespace
