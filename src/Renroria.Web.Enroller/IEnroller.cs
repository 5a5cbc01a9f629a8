/*
 * Declares a contract for enrolling pages from their URL and HTML, recording captioned references
 * between URLs, a page-enrolled notification and a post-processing step.
 */
namespace Renroria.Web.Enroller
{
    public delegate void OnEnrolledPageEventHandler(string name);

    public interface IEnroller
    {
        void Enroll(string url, string html);

        void EnRollReference(string fromUrl, string toUrl, string caption);

        event OnEnrolledPageEventHandler OnEnrolledPage;
        
        void PostProcessing();
    }
}
