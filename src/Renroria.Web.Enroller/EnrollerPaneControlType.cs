/*
 * Defines four categories a pane control can be classified as.
 */
namespace Renroria.Web.Enroller
{
    public enum EnrollerPaneControlType
    {
        Menu,
        Component,
        Page,
        Ignored
    }
}
