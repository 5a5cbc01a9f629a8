using System.IO;

namespace Microsoft.Expression.Encoder.ScreenCapture
{
    /// <summary>
    /// Stand-in for the screen recorder of Microsoft Expression Encoder, which generated test
    /// fixtures start and stop in debug runs. It records nothing: Stop leaves an empty recording
    /// at the output file name.
    /// </summary>
    public class ScreenCaptureJob
    {
        public string OutputScreenCaptureFileName { get; set; }

        public void Start()
        {
        }

        public void Stop()
        {
            File.WriteAllBytes(OutputScreenCaptureFileName, new byte[0]);
        }
    }
}
