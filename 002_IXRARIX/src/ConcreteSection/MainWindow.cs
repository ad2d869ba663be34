namespace IXRARIX.ConcreteSection
{
    public partial class MainWindow
    {

    }
}
