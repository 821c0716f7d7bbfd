/*
 * Appends caller-supplied text to one log file, and all Logger instances share a single static
 * lock for their writes.
 */
using System;
using System.IO;

namespace LordeRio.Infrastructure.Services.Logger
{
    public class Logger : ILogger
    {
        /// <summary>
        /// The lock is static, so separate Logger instances cannot append to the file at the same
        /// time.
        /// </summary>
        private static readonly object fileLock = new object();
        private readonly string filePath;

        public Logger()
        {
            // The path is relative, so the file is created in the process's current working
            // directory.
            filePath = "Communication_log.txt";
        }

        public void AddMessage(string textToAppend)
        {
            lock (fileLock)
            {
                try
                {
                    using (StreamWriter sw = File.AppendText(filePath))
                    {
                        // Uses Write, not WriteLine, so callers must include their own line
                        // breaks.
                        sw.Write(textToAppend);
                    }
                }
                catch (Exception exc)
                {
                }
            }
        }
    }
}
