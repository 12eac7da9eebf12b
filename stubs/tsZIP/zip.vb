' Stand-in for the tsZIP assembly: builds a zip file in memory (System.IO.Compression).
' Its namespace is the one src/ucAlumno.Asistentes.xaml.vb names in "Imports tsZIP = tsZIP5.Classes.Zip.Global";
' the other files reach it as tsZIP.zip through the same alias at project level (a root namespace
' tsZIP would clash with that file's alias, error BC31403).
Imports System.IO
Imports System.IO.Compression

Namespace tsZIP5.Classes.Zip.[Global]

    Public NotInheritable Class zip

        ''' <summary>A zip with one entry per item: the key is the entry's file name, the value its content.</summary>
        Public Shared Function ComprimirArchivos(archivos As Dictionary(Of String, Byte())) As Byte()
            Using ms As New MemoryStream
                Using archivo As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    For Each par In archivos
                        Using destino As Stream = archivo.CreateEntry(par.Key, CompressionLevel.Optimal).Open()
                            destino.Write(par.Value, 0, par.Value.Length)
                        End Using
                    Next
                End Using
                Return ms.ToArray
            End Using
        End Function

    End Class

End Namespace
