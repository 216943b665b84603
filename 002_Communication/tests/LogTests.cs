/*
 * Covers both loggers: a Logs instance that writes only while Enabled, and the static LOG_FILE
 * that adds a dated line for each message or exception.
 */
using System;
using System.IO;
using LogFile;
using Xunit;

namespace Communication.Tests
{
	public class LogTests
	{
		[Fact]
		public void WriteLog_AppendsOnlyWhileEnabled()
		{
			string file = Path.Combine(Path.GetTempPath(), "commtest_device.log");
			File.Delete(file);
			Logs log = new Logs(file);
			log.WriteLog("off", "not written");
			Assert.False(File.Exists(file));
			log.Enabled = true;
			log.WriteLog("it's", "on");
			log.Enabled = false;
			log.WriteLog("off", "not written");
			// A single line is expected: neither disabled call wrote anything, and the enabled
			// call's title "it's" comes out as "its".
			Assert.Equal(new[] { "<log title='its' message='on' />" }, File.ReadAllLines(file));
		}

		[Fact]
		public void FileLog_AppendsADatedLine()
		{
			// Filepath is static, so this redirect applies to every LOG_FILE caller in the
			// process.
			LOG_FILE.Filepath = Path.Combine(Path.GetTempPath(), "commtest_LOG_FILE.log");
			File.Delete(LOG_FILE.Filepath);
			LOG_FILE.FileLog("message");
			LOG_FILE.FileLog(new InvalidOperationException("boom"));
			string[] lines = File.ReadAllLines(LOG_FILE.Filepath);
			Assert.Equal(2, lines.Length);
			Assert.StartsWith(DateTime.Now.ToString("yyyy-MM-dd") + " ", lines[0]);
			Assert.EndsWith(" message", lines[0]);
			// An exception line holds the type name, a colon and the message.
			Assert.Contains("InvalidOperationException: boom", lines[1]);
		}
	}
}
