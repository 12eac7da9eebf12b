' Stand-in for the XAML namespaces of the other DevExpress products (scheduler) mapped onto this
' assembly.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/scheduler", "DevExpress.Xpf.Scheduler")>
