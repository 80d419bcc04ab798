/*
 * Queues log lines from any thread and appends them to a text file on a background task. Info,
 * Debug and the Error overloads filter by Level, tag the text and add it to a BlockingCollection.
 * ProcessMessages takes each entry, optionally masks mail addresses, timestamps it and appends it
 * to the file. Reset empties the file under the same lock the consumer holds while appending. File
 * errors on both paths are swallowed.
 */
using System;
using System.IO;
using System.Collections.Concurrent;
using System.Threading.Tasks;
using System.Text;
using System.Text.RegularExpressions;

namespace DranoNia.Logging
{
	public class Logger
	{
		#region Types

		/// <summary>
		/// Levels are checked by explicit equality, not numeric order: Error logs only errors, Info
		/// adds info messages, Debug logs everything, and Off logs nothing.
		/// </summary>
		public enum LoggingLevel
		{
			Debug = 0,
			Error = 1,
			Info = 2,
			Off = 3
		}

		#endregion

		#region Properties

		public bool AnonymizeData
		{
			get { return m_anonymizeData; }
			set { m_anonymizeData = value; }
		}

		public string FilePath
		{
			get { return m_filePath; }
			set { m_filePath = value; }
		}

		public LoggingLevel Level
		{
			get { return m_level; }
			set { m_level = value; }
		}

		#endregion

		#region Constructors

		public Logger(string filePath) : this(filePath, LoggingLevel.Error)
		{
		}

		public Logger(string filePath, LoggingLevel level)
		{
			m_filePath = filePath;
			m_level = level;
			m_messages = new BlockingCollection<string>();
			m_writeLock = new object();

			// Each instance starts its own background consumer that writes queued messages. The
			// consumer holds the logger only through a weak reference, so a discarded logger is
			// finalized, and the finalizer's CompleteAdding ends the consumer.
			WeakReference<Logger> self = new WeakReference<Logger>(this, true);
			BlockingCollection<string> messages = m_messages;
			Task.Run(() => ProcessMessages(self, messages));
		}

		~Logger()
		{
			m_messages.CompleteAdding();
		}

		#endregion

		#region Methods

		private string AnonymizeMailAddresses(string text)
		{
			return Regex.Replace(text,
				@"\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*",
				"user@provider.tld");
		}

		public void Info(string message)
		{
			if(m_level == LoggingLevel.Debug || m_level == LoggingLevel.Info)
				m_messages.Add("[INFO] " + message);
		}

		public void Debug(string message)
		{
			if(m_level == LoggingLevel.Debug)
				m_messages.Add("[DEBUG] " + message);
		}

		public void Error(string message, Exception ex)
		{
			if(m_level != LoggingLevel.Off)
				m_messages.Add("[ERROR] " + message + Environment.NewLine + FormatException(ex));
		}

		public void Error(Exception ex)
		{
			if(m_level != LoggingLevel.Off)
				m_messages.Add("[ERROR] " + FormatException(ex));
		}

		public void Error(string message)
		{
			if(m_level != LoggingLevel.Off)
				m_messages.Add("[ERROR] " + message);
		}

		private string FormatException(Exception ex)
		{
			return ex.Message + Environment.NewLine + ex.StackTrace;
		}

		private static void ProcessMessages(WeakReference<Logger> self, BlockingCollection<string> messages)
		{
			byte[] bytes;
			string msg = string.Empty;
			Logger logger = null;

			try
			{
				while(!messages.IsCompleted)
				{
					try
					{
						// Take blocks until an item arrives. Once CompleteAdding has run and the
						// queue is empty, it throws; the inner catch swallows that, and the loop
						// ends on IsCompleted.
						msg = messages.Take();

						// The logger is held only while this message is written.
						if(!self.TryGetTarget(out logger))
							continue;

						// The flag is read at write time, so changing AnonymizeData also affects
						// messages already queued.
						if(logger.m_anonymizeData)
							msg = logger.AnonymizeMailAddresses(msg);

						// The timestamp records when the entry is written, not when it was logged.
						msg = "[" + DateTime.Now.ToString() + "] " + msg;

						// Entries are separated by a leading newline, so a new file starts without
						// a blank line and never ends with one.
						if(File.Exists(logger.m_filePath))
							msg = Environment.NewLine + msg;

						bytes = Encoding.Default.GetBytes(msg);

						// This lock is shared with Reset so a truncation cannot interleave with an
						// append.
						lock(logger.m_writeLock)
						{
							string directory = Path.GetDirectoryName(logger.m_filePath);
							if(!string.IsNullOrEmpty(directory) && !Directory.Exists(directory))
								Directory.CreateDirectory(directory);

							using(FileStream fs = new FileStream(logger.m_filePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite, 4096, true))
							{
								fs.Write(bytes, 0, bytes.Length);
							}
						}
					}

					catch
					{
					}
					finally
					{
						logger = null;
					}
				}
			}

			catch
			{
			}
		}

		public void Reset()
		{
			try
			{
				lock(m_writeLock)
				{
					string directory = Path.GetDirectoryName(m_filePath);
					if(!string.IsNullOrEmpty(directory) && !Directory.Exists(directory))
						Directory.CreateDirectory(directory);

					// FileMode.Create truncates an existing file to zero length or creates an
					// empty one.
					using(FileStream fs = new FileStream(m_filePath, FileMode.Create, FileAccess.Write, FileShare.ReadWrite, 4096, true))
					{
					}
				}
			}

			catch
			{
			}
		}

		#endregion

		#region Members

		private bool m_anonymizeData = false;
		private string m_filePath = string.Empty;
		private LoggingLevel m_level = LoggingLevel.Error;
		private BlockingCollection<string> m_messages = null;
		private object m_writeLock = null;

		#endregion
	}
}
