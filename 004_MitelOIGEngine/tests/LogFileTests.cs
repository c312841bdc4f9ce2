using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Xunit;

namespace MitelOIGEngine.Tests
{
    public class LogFileTests
    {
        // A holder that shares the log (another process, here a thread) ends while it holds the
        // log's mutex: the next line is still written, and the mutex is let go for the other writers.
        [Fact]
        public void Log_writes_on_after_a_holder_of_its_mutex_ended_without_releasing_it()
        {
            string folder = Path.Combine(Path.GetTempPath(), "oiglog-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            var log = new LogFile();
            Assert.True(log.Open(folder, "Debug", "txt", 7, LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL, LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_FILE, null, null));
            var mutex = (Mutex)typeof(LogFile).GetField("mMutex", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(log);
            var holder = new Thread(() => mutex.WaitOne());
            holder.Start();
            holder.Join();
            log.LogNormal("first line");
            var writer = new Thread(() => log.LogNormal("second line"));
            writer.Start();
            writer.Join();
            log.Close();

            string text = string.Join("\n", Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Select(File.ReadAllText));
            Directory.Delete(folder, true);
            Assert.Contains("first line", text);
            Assert.Contains("second line", text);
        }
    }
}
