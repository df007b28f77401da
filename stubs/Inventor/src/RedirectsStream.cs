// Stands in for the host's native redirect-stream helper (redirection XML kept inside model files of releases before 12).
namespace InvRedirectsStreamUtil
{
    /// <summary>The stream is kept in a file beside the model ("&lt;file&gt;.redirects").</summary>
    public static class InvRedirectsStreamHelper
    {
        public static string ReadRedirectsStream(string fullFileName)
        {
            string path = fullFileName + ".redirects";
            return System.IO.File.Exists(path) ? System.IO.File.ReadAllText(path) : string.Empty;
        }

        public static void WriteRedirectsStream(string fullFileName, string value)
        {
            System.IO.File.WriteAllText(fullFileName + ".redirects", value ?? string.Empty);
        }
    }
}
