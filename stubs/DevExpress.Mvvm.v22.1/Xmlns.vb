' Stand-in for the XAML namespace map of DevExpress.Mvvm.v22.1: the "mvvm" URI.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/mvvm", "DevExpress.Mvvm.UI.Interactivity")>
