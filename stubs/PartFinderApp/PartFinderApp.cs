// Stands in for the PartFinder application (COM server, ProgId "PartFinder.Application"), which PFCOM
// starts, shows and quits for outside programs. Here it is a plain object: it keeps whether it runs
// and is shown; no window opens.
using System.Runtime.InteropServices;

namespace PartFinderAppLib
{
    [ComVisible(true)]
    [ProgId("PartFinder.Application")]
    public class PartFinderApp
    {
        /// <summary>Start was called and Quit not since.</summary>
        public bool Running { get; private set; }

        /// <summary>The main window would be shown.</summary>
        public bool Visible { get; private set; }

        public void Start()
        {
            Running = true;
            Visible = true;
        }

        public void Show()
        {
            Visible = true;
        }

        public void Quit()
        {
            Running = false;
            Visible = false;
        }
    }
}
