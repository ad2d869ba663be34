// Stand-in for Actipro docking: maps the docking XAML schema that MainWindow.xaml uses to the
// stand-in's namespace.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/docking", "ActiproSoftware.Windows.Controls.Docking")]
