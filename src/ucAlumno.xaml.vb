Imports System.Data.Entity
Imports WebEye
Imports bd = bdGarlaVan.calnoriaEntities
Imports System.ComponentModel

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin

    ''' <summary>
    ''' Fields of this part of the partial class. Every Friend WithEvents field below can be the
    ''' target of a Handles clause in any other part of ucAlumno. Friend also makes each one
    ''' reachable from anywhere in the same assembly, not only from inside this control. inf holds
    ''' one informesacademicos entity and stays Nothing until something assigns it.
    ''' </summary>
    Private inf As bdGarlaVan.informesacademicos

    ''' <summary>
    ''' Inside this class the name bd resolves to this field, not to the file's Imports alias bd for
    ''' calnoriaEntities, because type members take precedence over import aliases in name lookup.
    ''' Code here that needs the context type must write bdGarlaVan.calnoriaEntities in full, as this
    ''' declaration does. Renaming either the field or the alias changes what bd binds to in every
    ''' member.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities

    ''' <summary>
    ''' Private and not WithEvents, so no Handles clause can bind to expActual. It is Nothing until
    ''' assigned.
    ''' </summary>
    Private expActual As bdGarlaVan.expedientes


End Class
