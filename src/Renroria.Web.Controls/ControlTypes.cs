/*
 * Names the control kinds whose names key WebTable's clickable patterns; only links and buttons
 * start with default patterns.
 */
namespace Renroria.Web.Controls
{

    public enum ControlTypes
    {
        WebButton,
        WebLink,
        WebTextBox,
        WebNumberBox,
        WebEmailBox,
        WebUrlBox,
        WebTimeBox,
        WebDateBox,
        WebLabel,
        WebRangeSlider,
        WebFileBox,
        WebComboBox,
        WebCheckBox,
        WebRadioButton
    }
}
