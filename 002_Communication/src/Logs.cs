using System;
using System.Diagnostics;
using System.IO;

namespace Communication
{
	/// <summary>
	/// Appends one XML-like line per message to a file; nothing is written until Enabled is set.
	/// </summary>
	public class Logs
	{

		#region Properties
		/// <summary>
		/// Caminho deste arquivo de log
		/// </summary>
		public string Filepath
		{
			get { return _filepath; }
		}

		/// <summary>
		/// Ativa/desativa a gravação deste log
		/// </summary>
		public bool Enabled
		{
			get { return _enabled; }
			set { _enabled = value; }
		}
		#endregion

		#region Fields
		private string _filepath = string.Empty;
		private bool _enabled = false;

		#endregion

		#region Methods
		/// <summary>
		/// Construtor parametrizado
		/// </summary>
		/// <param name="filepath">Caminho do arquivo</param>
		public Logs(string filepath)
		{
			_filepath = filepath.Trim();
		}

		/// <summary>
		/// Grava uma mensagem de log
		/// </summary>
		/// <param name="title">Título da mensagem</param>
		/// <param name="message">Conteúdo da mensagem</param>
		public void WriteLog(string title, string message)
		{
			if (Enabled)
			{
				if (!File.Exists(_filepath))
					File.Create(_filepath).Dispose();

				try
				{
					// Single quotes are removed from title and message so the quoted attributes
					// stay well formed.
					File.AppendAllText(_filepath, string.Format("<log title='{0}' message='{1}' />\r\n", title.Replace("'", "").Trim(), message.Replace("'", "").Trim()));
				}
				catch (Exception ex)
				{
					Debug.WriteLine(ex.Message);
				}
			}
		}
		#endregion
	}
}
