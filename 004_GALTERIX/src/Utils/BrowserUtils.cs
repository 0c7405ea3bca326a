/*
 * Opens a URL with the system's default handler. A direct Process.Start is tried first; if it
 * throws, a platform-specific launch is used instead.
 */
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace GALTERIX.Utils
{
    public static class BrowserUtils
    {
        public static void OpenUrl(string url)
        {
            try
            {
                Process.Start(url);
            }
            catch
            {
                // hack because of this: https://github.com/dotnet/corefx/issues/10361
                if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
                {
                    // Each & is replaced by ^&, the cmd escape for &, before the URL is passed to
                    // the shell through UseShellExecute.
                    url = url.Replace("&", "^&");
                    Process.Start(new ProcessStartInfo(url) { UseShellExecute = true });
                }
                else if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux))
                {
                    // Linux hands the URL to xdg-open.
                    Process.Start("xdg-open", url);
                }
                else if (RuntimeInformation.IsOSPlatform(OSPlatform.OSX))
                {
                    // macOS hands the URL to open.
                    Process.Start("open", url);
                }
                else
                {
                    // On any other platform the original exception is rethrown unchanged.
                    throw;
                }
            }
        }
    }
}
