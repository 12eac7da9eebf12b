' Las pruebas (tests/GarlaVan.Tests) llaman a las funciones Friend del programa, como
' CombinacionCorrespondencia.Utilidades.ObtieneCC*.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GarlaVan.Tests")>
