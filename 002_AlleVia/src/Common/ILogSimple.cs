/*
 * Minimal disposable sink that accepts one line of text at a time.
 */
using System;

namespace AlleVia.Common
{
    internal interface ILogSimple : IDisposable
    {
        void WriteLine(string text);
    }
}
