// Stand-in for SHDocVw (Internet Explorer's COM type library "Microsoft Internet Controls"),
// with only the members that belneNo's CheckIE calls. There is no shell and no browser on this
// machine, so ShellWindows lists no windows.
using System.Collections;

namespace SHDocVw
{
    /// <summary>
    /// A browser window as the shell lists it.
    /// </summary>
    public interface IWebBrowser2
    {
        string LocationURL { get; }
        void Stop();
        void GoBack();
        void Navigate(string URL);
        void Quit();
    }

    /// <summary>
    /// The shell's open browser and folder windows: none here.
    /// </summary>
    public class ShellWindows : IEnumerable
    {
        private readonly IWebBrowser2[] _windows = new IWebBrowser2[0];

        public IEnumerator GetEnumerator()
        {
            return _windows.GetEnumerator();
        }
    }
}
