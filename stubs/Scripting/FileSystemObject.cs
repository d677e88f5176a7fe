// Stand-in for the Scripting runtime's FileSystemObject and TextStream (Scripting.Interop),
// which can't be had here: the members that 007 calls, done over System.IO.
using System;
using System.IO;
using System.Text;

namespace Scripting.Interop
{
    public enum IOMode { ForReading = 1 }

    public enum Tristate { TristateTrue = -1, TristateFalse = 0, TristateUseDefault = -2 }

    public enum SpecialFolderConst { TemporaryFolder = 2 }

    public class Folder
    {
        public Folder(string path) { Path = path; }
        public string Path { get; }
    }

    [System.Runtime.InteropServices.ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        public bool FileExists(string FileSpec) => File.Exists(FileSpec);

        public void DeleteFile(string FileSpec, bool Force = false)
        {
            if (Force && File.Exists(FileSpec))
                File.SetAttributes(FileSpec, FileAttributes.Normal);
            // A missing file passes silently here, and wildcards are not expanded;
            // FileSystemObject raises an error for a missing file and expands wildcards.
            File.Delete(FileSpec);
        }

        public TextStream CreateTextFile(string FileName, bool Overwrite = true, bool Unicode = false)
        {
            if (!Overwrite && File.Exists(FileName))
                throw new IOException("File already exists: " + FileName);
            return new TextStream(new StreamWriter(FileName, false, Unicode ? Encoding.Unicode : Encoding.ASCII));
        }

        public TextStream OpenTextFile(string FileName, IOMode IOMode = IOMode.ForReading, bool Create = false, Tristate Format = Tristate.TristateFalse)
        {
            if (!Create && !File.Exists(FileName))
                throw new FileNotFoundException("File not found", FileName);
            // With Create true, a missing file still throws here, from StreamReader;
            // FileSystemObject creates the file.
            return new TextStream(new StreamReader(FileName, Format == Tristate.TristateTrue ? Encoding.Unicode : Encoding.Default, true));
        }

        public Folder GetSpecialFolder(SpecialFolderConst SpecialFolder)
            => new Folder(System.IO.Path.GetTempPath().TrimEnd(System.IO.Path.DirectorySeparatorChar));
    }

    public class TextStream
    {
        private readonly TextReader reader;
        private readonly TextWriter writer;

        internal TextStream(TextReader reader) { this.reader = reader; }
        internal TextStream(TextWriter writer) { this.writer = writer; }

        public bool AtEndOfStream => reader.Peek() < 0;

        public string ReadLine() => reader.ReadLine();

        public void WriteLine(string Text = "")
        {
            writer.WriteLine(Text);
            writer.Flush();
        }

        public void Close()
        {
            reader?.Dispose();
            writer?.Dispose();
        }
    }
}
