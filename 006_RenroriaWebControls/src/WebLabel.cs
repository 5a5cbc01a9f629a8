namespace Renroria.Web.Controls
{
    public class WebLabel : WebControl
    {
        public override string Value
        {
            get
            {
                // Briefly flashes the label to mark that it was read.
                StartHighlight();
                StopHighlight();
                return Text;
            }
        }
    }
}
