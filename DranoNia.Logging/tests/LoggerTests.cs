/*
 * xUnit tests that create a Logger writing to a log file in a temporary directory, log messages
 * through it, and then read the file back to check what was written. xUnit makes a new instance of
 * the class for each test, so every test gets its own directory, and Dispose removes that
 * directory afterwards. Most tests call WaitForText to wait for an expected line before asserting
 * on the whole file.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;
using DranoNia.Logging;
using Xunit;

namespace DranoNia.Logging.Tests
{
	public class LoggerTests : IDisposable
	{
		/// <summary>
		/// The GUID in "N" format gives each instance its own directory name, so tests running in
		/// parallel never share a log file.
		/// </summary>
		private readonly string m_directory = Path.Combine(Path.GetTempPath(), "LoggerTests-" + Guid.NewGuid().ToString("N"));

		private string LogPath
		{
			get { return Path.Combine(m_directory, "log.txt"); }
		}

		public void Dispose()
		{
			// Any cleanup error is swallowed, for example when the directory was never created, so
			// Dispose never fails a test.
			try { Directory.Delete(m_directory, true); } catch { }
		}

		// The logger writes from a background task, so the file is polled until the text appears.
		private string WaitForText(string text)
		{
			Stopwatch watch = Stopwatch.StartNew();
			string content = string.Empty;
			// Reads every 50 ms for up to 10 seconds. On timeout the failure message includes the
			// last content read, to show what the log actually held.
			while(watch.Elapsed < TimeSpan.FromSeconds(10))
			{
				content = ReadLog();
				if(content.Contains(text))
					return content;
				Thread.Sleep(50);
			}
			throw new Xunit.Sdk.XunitException("'" + text + "' was not written; the log holds: " + content);
		}

		private string ReadLog()
		{
			try
			{
				// Sharing ReadWrite and Delete lets this read succeed while the logger still has
				// the file open for writing.
				using(FileStream fs = new FileStream(LogPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
				using(StreamReader reader = new StreamReader(fs))
					return reader.ReadToEnd();
			}
			catch(IOException)
			{
				// A missing or locked file counts as empty, so the polling loop simply tries
				// again.
				return string.Empty;
			}
		}

		[Fact]
		public void InfoLevelWritesInfoButNotDebug()
		{
			Logger logger = new Logger(LogPath, Logger.LoggingLevel.Info);

			logger.Debug("debug line");
			logger.Info("info line");

			string content = WaitForText("[INFO] info line");
			Assert.DoesNotContain("debug line", content);
		}

		[Fact]
		public void ErrorWithExceptionWritesMessageAndExceptionText()
		{
			Logger logger = new Logger(LogPath);

			logger.Error("loading failed", new InvalidOperationException("the file is locked"));

			string content = WaitForText("the file is locked");
			Assert.Contains("[ERROR] loading failed", content);
		}

		[Fact]
		public void OffWritesNothing()
		{
			Logger logger = new Logger(LogPath, Logger.LoggingLevel.Off);

			logger.Error("hidden error");
			logger.Info("hidden info");
			// Raising the level partway through shows that only the two messages logged at Off
			// were filtered out.
			logger.Level = Logger.LoggingLevel.Error;
			logger.Error("marker");

			// Messages are written in the order they are queued, so once the marker is there an
			// earlier message would be too.
			string content = WaitForText("marker");
			Assert.DoesNotContain("hidden", content);
		}

		[Fact]
		public void AnonymizeDataMasksMailAddresses()
		{
			Logger logger = new Logger(LogPath, Logger.LoggingLevel.Info);
			logger.AnonymizeData = true;

			logger.Info("sent to a.b@example.com today");

			// The whole address is replaced by a fixed placeholder, and the words around it stay
			// unchanged.
			string content = WaitForText("sent to user@provider.tld today");
			Assert.DoesNotContain("example.com", content);
		}

		[Fact]
		public void ResetEmptiesTheLog()
		{
			Logger logger = new Logger(LogPath, Logger.LoggingLevel.Info);
			logger.Info("before reset");
			// Waiting first makes sure the file has content, so a length of zero afterwards shows
			// that Reset cleared it rather than that nothing had been written yet.
			WaitForText("before reset");

			logger.Reset();

			Assert.True(File.Exists(LogPath));
			Assert.Equal(0, new FileInfo(LogPath).Length);
		}

		[Fact]
		public void DiscardedLoggerIsFinalizedAfterWritingItsMessages()
		{
			WeakReference logger = LogAndDiscard("last words");

			WaitForText("last words");
			Stopwatch watch = Stopwatch.StartNew();
			// Collection is repeated because a single pass may not reclaim the logger. The loop
			// gives up after 10 seconds.
			while(logger.IsAlive && watch.Elapsed < TimeSpan.FromSeconds(10))
			{
				GC.Collect();
				GC.WaitForPendingFinalizers();
				Thread.Sleep(50);
			}
			Assert.False(logger.IsAlive);
		}

		// The logger is made in a method of its own, so that no local of the test keeps it alive.
		[MethodImpl(MethodImplOptions.NoInlining)]
		private WeakReference LogAndDiscard(string message)
		{
			Logger logger = new Logger(LogPath, Logger.LoggingLevel.Info);
			logger.Info(message);
			return new WeakReference(logger);
		}
	}
}
