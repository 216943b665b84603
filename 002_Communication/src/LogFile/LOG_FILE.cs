using System;
using System.IO;

namespace LogFile
{
	/// <summary>
	/// Application error log: each call appends one line, starting with date and time, to
	/// Filepath (beside the running assembly by default).
	/// </summary>
	public class LOG_FILE
	{
		#region Properties
		public static string Filepath { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOG_FILE.log");
		#endregion

		#region Fields
		private static readonly object _lockingObject = new object();
		#endregion

		#region Methods
		/// <summary>
		/// Grava uma exceção no log
		/// </summary>
		public static void FileLog(Exception ex)
		{
			FileLog(ex.GetType().Name + ": " + ex.Message + " " + (ex.StackTrace ?? string.Empty).Replace("\r", " ").Replace("\n", " "));
		}

		/// <summary>
		/// Grava uma mensagem no log
		/// </summary>
		public static void FileLog(string message)
		{
			try
			{
				lock (_lockingObject)
				{
					File.AppendAllText(Filepath, string.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1}\r\n", DateTime.Now, message));
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
			}
		}
		#endregion
	}
}
