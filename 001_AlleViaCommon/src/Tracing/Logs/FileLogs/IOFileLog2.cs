/*
 * Collects trace messages from the LangTrace singleton, serializes each one to an XElement and
 * appends it as a line to a text file on a background consumer, with optional rotation by size.
 * The listener's handler only serializes and enqueues. A single consumer task, started in the
 * constructor, drains the queue and writes through a StreamWriter guarded by fileLock, which Flush
 * also takes. Write or consumer failures complete the queue so no more input is accepted, and are
 * recorded in dump files instead of being thrown. Dispose unregisters the listener, completes the
 * queue and waits until the consumer has drained it and closed the writer.
 */
using AlleVia.Common.Tracing.Serialization;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using System.IO;
using System.Threading;

namespace AlleVia.Common.Tracing.Logs.FileLogs
{
    /// <summary>
    /// An analog to FileLog intended to use async input queue to collect messages and then
    /// asynchronously write to the target file.
    /// </summary>
    public class IOFileLog2 : IDisposable
    {
        private const string EVENT_LOG_NAME = "Application";

        private const string EVENT_LOG_SOURCE = "AlleViaFileLog";

        /// <summary>
        /// Input queue that stored items for async optimization.
        /// </summary>
        private BlockingCollection<XElement> inputQueue;
        /// <summary>
        /// Internal listener that receives messages from Tracing.
        /// </summary>
        private TraceFileLogListener listener;
        /// <summary>
        /// Internal filter that allows to filter messages also by activity.
        /// </summary>
        private TraceFileLogFilter filter;

        /// <summary>
        /// Serializer that serializes messages to XML.
        /// </summary>
        private AlleVia.Common.Tracing.Serialization.ILangTraceSerializer serializer;

        private string basePath;
        private string currentFilePath;
        /// <summary>
        /// StreamWriter buffer size in characters. With autoWrite off, data reaches the file only
        /// when this buffer fills, on Flush, or when the writer closes.
        /// </summary>
        private int bufferReleaseSize;
        private bool autoWrite;
        /// <summary>
        /// Null turns off rotation. Otherwise the file is archived once its on-disk length reaches
        /// this many bytes.
        /// </summary>
        private long? maxFileSize;
        /// <summary>
        /// Guards currentLogFileStreamWriter between the consumer thread and external Flush
        /// callers.
        /// </summary>
        private object fileLock;

        private StreamWriter currentLogFileStreamWriter;
        private ManualResetEvent consumerFinishedWaitHandle;

        /// <summary>
        /// Create instance of async file log.
        /// </summary>
        public IOFileLog2(string path,
            AlleVia.Common.Tracing.Serialization.ILangTraceSerializer serializer,
            TraceEventType level = TraceEventType.Critical, 
            string activityKey = "",
            int bufferReleaseSize = 10 * 1024,
            long? maxFileSize = null)
        {
            inputQueue = new BlockingCollection<XElement>(new ConcurrentQueue<XElement>());
            basePath = path;
            this.bufferReleaseSize = bufferReleaseSize;
            this.maxFileSize = maxFileSize;
            // A negative size turns on flush-after-every-item. For example, -1 gives autoWrite
            // true and a 655360-character buffer, while the default 10240 keeps autoWrite false.
            if (bufferReleaseSize < 0)
            {
                autoWrite = true;
                this.bufferReleaseSize = 64 * 10 * 1024;
            }
            else
            {
                autoWrite = false;
            }
            
            fileLock = new object();
            this.serializer = serializer;
            filter = new TraceFileLogFilter(level, activityKey);
            listener = new TraceFileLogListener(filter);
            listener.OnLogRecieved += OnLogRecievedEventHandler;
            // Events may arrive from here on, so the queue, serializer and filter are set up
            // before registration.
            Singleton<LangTrace>.Instance.RegisterListener(listener);
            consumerFinishedWaitHandle = new ManualResetEvent(false);
            // Started last so the worker sees every field already set. It runs until the queue is
            // completed and empty.
            Task.Factory.StartNew(InputQueueConsumerWorker);
        }
        

        private string GetFileLog()
        {
            string path = basePath;

            // basePath is assigned only in the constructor, so this branch opens the writer on the
            // first call and later calls reuse it.
            if (currentFilePath != path)
            {
                currentFilePath = path;
                currentLogFileStreamWriter = new StreamWriter(
                    path,
                    append: true, 
                    encoding: Encoding.UTF8,
                    bufferSize: this.bufferReleaseSize
                );
            }

            if (!maxFileSize.HasValue)
            {
                //bypass max file size limitation
                return path;
            }
            else
            {               
                FileInfo info = new FileInfo(path);
                // Length counts only bytes already on disk, not data still in the writer buffer.
                // CloseCurrentFileLogStreamWriter flushes that data before the file is moved.
                if (info.Exists && info.Length >= maxFileSize)
                {
                    CloseCurrentFileLogStreamWriter();
                    try
                    {
                        Archivate(path);
                    }
                    catch { }

                    //re-initialize in all cases:
                    currentFilePath = path;
                    // Opened in append mode, so if Archivate failed and the file stayed in place,
                    // writing continues on the same oversized file.
                    currentLogFileStreamWriter = new StreamWriter(
                        path,
                        append: true,
                        encoding: Encoding.UTF8,
                        bufferSize: this.bufferReleaseSize
                    );
                }

                return path;
            }
        }

        private void Archivate(string path)
        {
            // For app.log this gives app_arch, then a yyMMdd_HHmmss_ffff local timestamp, then
            // .log, in the same directory.
            string newName = Path.Combine(
                Path.GetDirectoryName(path),
                $"{Path.GetFileNameWithoutExtension(path)}_arch{DateTime.Now:yyMMdd_HHmmss_ffff}{Path.GetExtension(path)}");
            File.Move(path, newName);
        }

        private void OnLogRecievedEventHandler(
            TraceEventCache eventCache,
            string source,
            LangTrace.TraceInfo? activityInfo,
            TraceEventType eventType,
            IEnumerable<LangTrace.TraceInfo> infos)
        {
            if (infos == null)
                return;

            foreach (LangTrace.TraceInfo info in infos)
            {
                try
                {
                    // Once Dispose or a write failure has completed the queue, the remaining infos
                    // of this event are dropped rather than passed to Add.
                    if (inputQueue.IsAddingCompleted)
                    {
                        //do not add items anymore:
                        break;
                    }

                    XElement item = serializer.Serialize(eventCache, source, activityInfo, eventType, info);
                    inputQueue.Add(item);
                }
                catch (Exception ex)
                {
                    //log exception and swallow it to bypass log error:
                    LogFileLogError(
                        $"Parsing or processing of received message of key '{info.key}' " +
                        $"failed in file log consumer with exception {ex}.");
                }
            }
        }

        private void InputQueueConsumerWorker()
        {
            if (Thread.CurrentThread.Name == null)
                Thread.CurrentThread.Name = "IOFileLog consumer worker";

            try
            {
                // Blocks until an item arrives. The loop ends only after CompleteAdding and once
                // the queue is empty, so items already queued are still written during shutdown.
                foreach (XElement item in inputQueue.GetConsumingEnumerable())
                {
                    WriteQueueToFile(item);
                    if (autoWrite)
                        Flush();
                }

                CloseCurrentFileLogStreamWriter();
            }
            catch (Exception ex)
            {
                //always swallow exceptions to prevent process from crashing:
                inputQueue.CompleteAdding();
                // Taken so a concurrent Flush does not use the writer while it is being disposed
                // and cleared.
                lock (fileLock)
                {
                    try { currentLogFileStreamWriter?.Dispose(); } catch { }
                    currentLogFileStreamWriter = null;
                }
                LogFileLogError($"Processing input queue messages failed with exception '{ex}'.");
            }
            finally
            {
                // Set on every exit path, so the WaitOne in Dispose returns even after a consumer
                // failure.
                consumerFinishedWaitHandle.Set();
            }
        }

        private void WriteQueueToFile(XElement item)
        {
            if (item == null)
                return;

            lock (fileLock)
            {
                try
                {
                    GetFileLog();
                    currentLogFileStreamWriter.WriteLine(item);
                }
                catch (Exception ex)
                {
                    // Stops new messages from being queued. Items already in the queue still
                    // arrive here and each one tries the write again.
                    inputQueue.CompleteAdding();
                    LogFileLogError(
                        $"Message '{item.Value}' cannot be written to the base file log '{basePath}' " +
                        $"with exception '{ex}'.");
                }
            }
        }

        private void CloseCurrentFileLogStreamWriter()
        {
            if (currentLogFileStreamWriter != null)
            {
                currentLogFileStreamWriter.Flush();
                currentLogFileStreamWriter.Close();
                currentLogFileStreamWriter.Dispose();
                currentLogFileStreamWriter = null;
            }
        }

        private void LogFileLogError(string message)
        {
            try
            {
                //overcome file access denied forbidden problem:
                string path = $"{basePath}.{DateTime.Now.ToString("yyMMdd_HHmmss")}.dump";
                // Writes the dump beside the log as basePath plus a yyMMdd_HHmmss timestamp and
                // .dump. WriteAllText replaces any existing file with the same name.
                File.WriteAllText(path, message);
            }
            catch { }
        }

        /// <summary>
        /// Dispose file log.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    // Unregistering first stops new events. CompleteAdding then ends the consumer
                    // loop, and WaitOne blocks until queued items are written and the writer is
                    // closed.
                    Singleton<LangTrace>.Instance.UnregisterListener(listener);
                    inputQueue.CompleteAdding();
                    consumerFinishedWaitHandle.WaitOne();
                    consumerFinishedWaitHandle.Dispose();
                }
                catch { }
            }
        }

        public void Flush()
        {
            lock (fileLock)
            {
                if (currentLogFileStreamWriter != null)
                {
                    currentLogFileStreamWriter.Flush(); //first writer buffer to stream
                    // Pushes the FileStream's own buffer out after the writer's buffer has been
                    // moved into it.
                    currentLogFileStreamWriter.BaseStream.Flush();
                }
            }
        }

        /// <summary>
        /// Dispose file log.
        /// </summary>
        public void Dispose()
        {
            // Dispose of unmanaged resources.
            Dispose(true);
            // Suppress finalization.
            GC.SuppressFinalize(this);
        }
    }
}
