// Stand-in for DevExpress.Utils: the plain value types that the forms set on grids and editors.
namespace DevExpress.Utils
{
    public enum DefaultBoolean
    {
        Default,
        True,
        False
    }
}
