using System;

//Этот синтаксис подразумевает соглашение, что флаг CLSCompliant будет применяться ко 
//всем открытым (public), защищенным (protected), внутренним (internal) или защищенным 
//внутренним (protected internal) членам раздела, к которым он применяется. 
[assembly: System.CLSCompliant(true)]
namespace CynoDor {

	/// <summary>
	/// Хранение переменной INI-файла.
	/// </summary>
	[CLSCompliant(true)]
	public class INI {

		#region Private/protected variables

		// Полный путь к ini-файлу.
		private string _fileName;

		// Прямой доступ и хранение ini-файла.
		private IniFile _iniFile;

		#endregion /Private/protected variables

		#region Public constructors

		/// <summary>
		/// Объявление объекта ini-файла.
		/// </summary>
		/// <param name="fileName">Путь к ini-файлу.</param>
		public INI(string fileName) {
			// Only the path is kept here. No file is opened or checked until the first read or
			// write.
			_fileName = fileName;
		}

		#endregion /Public constructors
		
		#region Properties

		/// <summary>
		/// Получение/установка файла ini-файла.
		/// </summary>
		public string FileName 
		{
			 get {return _fileName;}
			 // A new path set here drops the cached file object, so the next read or write uses
			 // the new path.
			 set {_fileName = value; _iniFile = null;}
		}

		/// <summary>
		/// Доступ к ini-файлу.
		/// </summary>
		private IniFile IniFile {
			get { 
				if (_iniFile == null) {
					// Created once, on the first read or write, from the path held at that moment.
					// The cached object is reset when FileName is set.
					_iniFile = new IniFile(FileName);
				}
				return _iniFile;
			}
		}
		#endregion /Properties

		#region Public functions

		/// <summary>
		/// Считывание строки из ini-файла.
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="key">Ключ.</param>
		/// <param name="default">Значение по умолчанию.</param>
		/// <returns>Считанная строка из ini-файла.</returns>
		public string GetString(string section, string key, string @default){
			// Every public read and write goes through the lazy property, so whichever one is
			// called first opens the file.
			return this.IniFile.GetString(section, key, @default);
		}
		
		/// <summary>
		/// Считывание числа из ini-файла.
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="key">Ключ.</param>
		/// <param name="default">Значение по умолчанию.</param>
		/// <returns>Считанное число из ini-файла.</returns>
		public int GetInteger(string section, string key, int @default){
			return this.IniFile.GetInteger(section, key, @default);
		}
		
		/// <summary>
		/// Считывание из ini-файла логической константы. 
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="key">Ключ.</param>
		/// <param name="default">Значение по умолчанию.</param>
		/// <returns>Считанная логическая константа из ini-файла.</returns>
		public bool GetBoolean(string section, string key, bool @default){
			return this.IniFile.GetBoolean(section, key, @default);
		}

        /// <summary>
		/// Запись в ini-файл.
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="key">Ключ.</param>
		/// <param name="value">Запись.</param>
		public void WriteString(string section, string key, string value){
			this.IniFile.WriteString(section, key, value);
		}

		/// <summary>
		/// Запись в ini-файл.
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="key">Ключ.</param>
		/// <param name="value">Запись.</param>
		public void WriteInteger(string section, string key, int value){
			this.IniFile.WriteInteger(section, key, value);
		}
		
		/// <summary>
		/// Запись в ini-файл.
		/// </summary>
		/// <param name="section">Секция.</param>
		/// <param name="key">Ключ.</param>
		/// <param name="value">Запись.</param>
		public void WriteBoolean(string section, string key, bool value){
			this.IniFile.WriteBoolean(section, key, value);
		}
		#endregion /Public functions
	}
}
