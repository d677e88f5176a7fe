// Stands in for the CAD application's side of an add-in: the AddIn object it hands to ISolidEdgeAddIn.OnConnection,
// keeping the add-in's commands and buttons and the event sinks it advises (ISEAddInEvents).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices.ComTypes;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class AddIn : ISEAddInEx, IConnectionPointContainer
    {
        private readonly EventSinks _sinks = new EventSinks();

        public bool Visible { get; set; } = true;
        public Dictionary<int, string> Commands { get; } = new Dictionary<int, string>();
        public List<CommandButton> Buttons { get; } = new List<CommandButton>();

        public void SetAddInInfoEx(string ResourceFilename, string EnvironmentCatID, string CategoryName, int IDColorBitmapMedium, int IDColorBitmapLarge, int IDMonochromeBitmapMedium, int IDMonochromeBitmapLarge, int NumberOfCommands, ref Array CommandNames, ref Array CommandIDs)
        {
            for (int i = 0; i < NumberOfCommands; i++)
            {
                Commands[Convert.ToInt32(CommandIDs.GetValue(i))] = Convert.ToString(CommandNames.GetValue(i));
            }
        }

        public CommandBarButton AddCommandBarButton(string EnvCatID, string CommandBarName, int CommandID)
        {
            var button = new CommandButton { CommandID = CommandID };
            Buttons.Add(button);
            return button;
        }

        /// <summary>What a click on the add-in's button does: every advised sink gets OnCommand.</summary>
        public void RunCommand(int CommandID)
        {
            foreach (var sink in _sinks.Sinks.Values.OfType<ISEAddInEvents>().ToList())
            {
                sink.OnCommand(CommandID);
            }
        }

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            // Any other interface gives null here; a COM container fails with
            // CONNECT_E_NOCONNECTION, which .NET raises as a COMException.
            ppCP = riid == typeof(ISEAddInEvents).GUID ? _sinks : null;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            throw new NotSupportedException();
        }

        public class CommandButton : CommandBarButton
        {
            public int CommandID { get; set; }
            public SeButtonStyle Style { get; set; } = SeButtonStyle.seButtonAutomatic;
        }

        private class EventSinks : IConnectionPoint
        {
            public readonly Dictionary<int, object> Sinks = new Dictionary<int, object>();
            private int _lastCookie;

            public void Advise(object pUnkSink, out int pdwCookie)
            {
                pdwCookie = ++_lastCookie;
                // Any object is accepted here, and RunCommand skips sinks without the interface; a
                // COM connection point refuses such a sink.
                Sinks[pdwCookie] = pUnkSink;
            }

            public void Unadvise(int dwCookie)
            {
                Sinks.Remove(dwCookie);
            }

            public void GetConnectionInterface(out Guid pIID)
            {
                pIID = typeof(ISEAddInEvents).GUID;
            }

            public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
            {
                throw new NotSupportedException();
            }

            public void EnumConnections(out IEnumConnections ppEnum)
            {
                throw new NotSupportedException();
            }
        }
    }
}
