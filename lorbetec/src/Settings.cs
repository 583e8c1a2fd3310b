using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace lorbetec
{
	public delegate void ProgressEventHandler(object sender, ProgressEventArgs pe);

	/// <summary>
	/// Provides a class that abstracts the saving and retrieval of data
	/// </summary>
	public class Settings
	{
		#region " Protected Settings & Fields "

		/// <summary>
		/// Represents a serializable chunk of setting data
		/// </summary>
		/// <remarks>This structure is used by the FetchSettings and
		/// SaveSettings methods</remarks>
		[Serializable] 
			public struct PersistData
		{
			public string Key;
			public string Value;
		}

		/// <summary>
		/// Represents an application setting
		/// </summary>
		/// <remarks>This class is used by the FetchSettings and
		/// SaveSettings methods</remarks>
		protected class SettingData
		{
			public int ID;
			public string Group;
			public string Key;
			public bool Persist;
			public bool IsDirty;
			private string m_Value;

			public SettingData()
			{ }
	
			public SettingData(PersistData Data)
			{
				Key = Data.Key;
				m_Value = Data.Value;
				IsDirty = false;
				Persist = true;
			}
	
			public SettingData(string Key, string Value)
			{
				this.Key = Key;
				m_Value = Value;
				IsDirty = true;
				Persist = false;
			}

			/// <summary>
			/// Sets and returns the string value associated with this setting
			/// </summary>
			/// <remarks>The setting will be marked dirty if you assign a new
			/// value.</remarks>
			public string Value
			{
				set
				{
					if (m_Value != value)
					{
						IsDirty = true;
						m_Value = value;
					}
				}
				get { return m_Value; }
			}

			public PersistData GetData()
			{
				PersistData Data = new PersistData();
				Data.Key = Key;
				Data.Value = Value;
				return Data;
			}

			public override int GetHashCode()
			{
				return HashCode(Key);
			}

			public static int HashCode(string Key)
			{
				return Key.ToUpper().GetHashCode();
			}
		}

		/// <summary>
		/// Limits deserialization of the settings file to setting records
		/// </summary>
		private sealed class PersistDataBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				if (typeName == typeof(PersistData).FullName) return typeof(PersistData);
				if (typeName == typeof(PersistData[]).FullName) return typeof(PersistData[]);
				throw new SerializationException("Unexpected type in settings file: " + typeName);
			}
		}

		/// <summary>
		/// Limits deserialization of a setting value to the type of its default value,
		/// the types its serializable fields hold, and the types of the default's own assembly
		/// </summary>
		private sealed class SettingValueBinder : SerializationBinder
		{
			private readonly Type _expected;
			private readonly Hashtable _allowed = new Hashtable();

			public SettingValueBinder(Type expected)
			{
				_expected = expected;
				Allow(expected);
			}

			private void Allow(Type t)
			{
				if (t == null || t.FullName == null || _allowed.ContainsKey(t.FullName)) return;
				_allowed[t.FullName] = t;
				if (t.HasElementType) Allow(t.GetElementType());
				if (t.IsGenericType) foreach (Type argument in t.GetGenericArguments()) Allow(argument);
				for (Type declaring = t; declaring != null; declaring = declaring.BaseType)
					foreach (FieldInfo field in declaring.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
						if (!field.IsNotSerialized) Allow(field.FieldType);
			}

			public override Type BindToType(string assemblyName, string typeName)
			{
				if (_allowed.ContainsKey(typeName)) return (Type)_allowed[typeName];
				Type t = _expected.Assembly.GetType(typeName);
				if (t != null && _expected.Assembly != typeof(object).Assembly)
					return t;
				throw new SerializationException("Unexpected type in setting value: " + typeName);
			}
		}

		protected bool _autoSave;

		/// <summary>
		/// Settings collection
		/// </summary>
		/// <remarks>Use the GetSetting method to access settings</remarks>
		protected Hashtable _settings;
		protected string _settingsFile = string.Empty;
		protected readonly Encoding CodePage1252 = Encoding.GetEncoding(1252);

		#endregion

		#region " Constructors & Destructors "

		/// <summary>Constructs a settings persistor manager instance</summary>
		/// <param name="settingsFile">string containing the path to the settings file</param>
		public Settings(string settingsFile)
		{
			_settingsFile = settingsFile;
		}

		#endregion

		#region " Public Methods & Properties "

		/// <summary>
		/// When true, provider will save changes automatically
		/// </summary>
		public bool AutoSave
		{
			set { _autoSave = value; }
			get { return _autoSave; }
		}

		/// <summary>
		/// Get a setting from storage
		/// </summary>
		/// <param name="Key">Name of the setting</param>
		/// <param name="DefaultValue">Default setting value, for when it is not
		/// found in storage.</param>
		public object GetSetting(string Key, object DefaultValue)
		{
			InitCache();

			if (_settings.ContainsKey(Settings.SettingData.HashCode(Key))) 
			{
				Settings.SettingData setting = null;
				setting = (Settings.SettingData) _settings[Settings.SettingData.HashCode(Key)];
				string SettingValue = setting.Value;

				// Check for deleted setting
				if (SettingValue == null)
				{
					return DefaultValue;
				}

				// Handle simple serializable types
				if (DefaultValue is DateTime)
				{
					return new DateTime(long.Parse(SettingValue));
				}
				else if (DefaultValue is IConvertible)
				{
					if (DefaultValue.GetType().IsEnum)
					{
						return Enum.Parse(DefaultValue.GetType(), SettingValue);
					}
					else
					{
						return Convert.ChangeType(SettingValue, DefaultValue.GetType());
					}
				}

				// Handle complex object serialization, either directly via the
				// ISerializable interface or one of these cases:
				// 1- value type (e.g. struct) 2- array 3- null default 4- marked serializable
				else if (DefaultValue is ISerializable || DefaultValue is ValueType || DefaultValue is Array || DefaultValue == null || (DefaultValue.GetType().IsSerializable))
				{
					BinaryFormatter Deserializer = new BinaryFormatter();
					if (DefaultValue != null) Deserializer.Binder = new SettingValueBinder(DefaultValue.GetType());
					byte [] RawData = CodePage1252.GetBytes(SettingValue);
					MemoryStream RawStream = new MemoryStream(RawData);
					try
					{
						return Deserializer.Deserialize(RawStream);
					}
					catch
					{
						return DefaultValue;
					}
				}

				// otherwise, we do not know how to handle it
				else
				{
					throw new ArgumentException("Unable to restore value of type '" + DefaultValue.GetType().Name + "'.");
				}

			}
			else
			{
				return DefaultValue;
			}
		}

		/// <summary>Save a setting to storage</summary>
		/// <param name="Key">string containing the name of the setting</param>
		/// <param name="Value">The value to save</param>
		public void SaveSetting(string Key, object Value, bool Persist)
		{
			InitCache();

			string SettingValue = null;
			int KeyHashCode = Settings.SettingData.HashCode(Key);
			Settings.SettingData change = null;

			if (Value == null)
			{
				// Handle delete case
				if (_settings.ContainsKey(KeyHashCode))
				{
					change = (Settings.SettingData)_settings[KeyHashCode];
					_settings.Remove(KeyHashCode);
					if (Persist && AutoSave)
					{
						DeleteDataItem(change);
					}
				}
			}
			else
			{
				if (Value is DateTime)
				{
					SettingValue = ((DateTime)Value).Ticks.ToString();
				}
				else if (Value is IConvertible)
				{
					SettingValue = Convert.ToString(Convert.ChangeType(Value, TypeCode.String));
				}
				else if (Value is ISerializable || Value is ValueType || Value is Array || Value.GetType().IsSerializable)
				{
					MemoryStream RawStream = new MemoryStream();
					BinaryFormatter Serializer = new BinaryFormatter();
					try
					{
						Serializer.Serialize(RawStream, Value);
						SettingValue = CodePage1252.GetString(RawStream.GetBuffer());
					}
					catch
					{
						throw new ArgumentException("Unable to serialize value of type '" + Value.GetType().Name + "'.");
					}
				}
				else
				{
					throw new ArgumentException("Unable to save value of type '" + Value.GetType().Name + "'.");
				}

				if (_settings.ContainsKey(KeyHashCode))
				{
					change = (Settings.SettingData)_settings[KeyHashCode];
					if (change.Value == SettingValue) return;
					change.Value = SettingValue;
					if (Persist && AutoSave)
					{
						UpdateDataItem(change);
					}
				}
				else
				{
					change = new Settings.SettingData(Key, SettingValue);
					change.Persist = Persist;
					_settings.Add(KeyHashCode, change);
					if (Persist && AutoSave)
					{
						SaveNewDataItem(change);
					}
				}
			}
		}

		#endregion

		#region " Private Methods & Properties "

		/// <summary>Check if settings collection was already created</summary>
		private void InitCache()
		{
			if (_settings == null) FetchSettings();
		}

		/// <summary>
		/// returns file name
		/// </summary>
		/// <returns>string</returns>
		public string DefaultFileName()
		{
			return "";
		}    
	
		/// <summary>
		/// Fetches all settings into memory
		/// </summary>
		public void FetchSettings()
		{
			_settings = new Hashtable();
			if (File.Exists(_settingsFile))
			{
				// Open persisted settings file
				PersistData [] Data = null;
				BinaryFormatter Deserializer = new BinaryFormatter();
				Deserializer.Binder = new PersistDataBinder();
				FileStream SettingStream = null;
				try
				{
					SettingStream = File.OpenRead(_settingsFile);
				}
				catch (Exception ex)
				{
					throw new Exception("Unable to read from file: " + ex.Message, ex);
				}
			
				// Attempt to read persisted settings
				try
				{
					Data = (PersistData [])Deserializer.Deserialize(SettingStream);
				}
				catch (Exception ex)
				{
					// Close the file if stream serialization failed
					CloseStream(SettingStream);
					throw new Exception("Unable to deserialize: " + ex.Message, ex);
				}

				// Attempt to close it, but ignore errors, if any.
				try {SettingStream.Close();} catch {}

				// Cache all persisted setting data
				int i = 0;
				Settings.SettingData LoadedSetting = null;
			
				// Add setting data to cache
				for (i = 0; i <= Data.Length - 1; i++)
				{
					LoadedSetting = new Settings.SettingData(Data[i]);
					_settings.Add(LoadedSetting.GetHashCode(), LoadedSetting);
				}
			}
		}

		/// <summary>Closes a stream and ignores errors, if any.</summary>
		private void CloseStream(Stream stream)
		{
			try {stream.Close();}
			catch {}
		}
	
		/// <summary>Writes all cached changes to persist storage</summary>
		public void SaveSettings()
		{
			// Overwrite file with cached application settings
			if (_settings != null)
			{
				DictionaryEntry kvp = new DictionaryEntry();
				Settings.SettingData LoadedSetting = null;

				FileStream SettingStream = null;

				Settings.PersistData [] PersistData = null;
				int j = 0;
			
				// Build array of structures containing setting items to persist
				PersistData = new Settings.PersistData[_settings.Count + 1];

				foreach (DictionaryEntry tempLoopVariable_kvp in _settings)
				{
					kvp = tempLoopVariable_kvp;
					LoadedSetting = (Settings.SettingData) kvp.Value;
					if (LoadedSetting.Persist)
					{
						PersistData[j] = LoadedSetting.GetData();
						j++;
					}
				}

				// Remove the original settings file
				if (File.Exists(_settingsFile))
				{
					try
					{
						File.Delete(_settingsFile);
					}
					catch (Exception ex)
					{
						throw new Exception("Unable to remove file: " + _settingsFile + "\r\n" + ex.Message, ex);
					}
				}

				// Don't write an empty settings file
				if (j == 0)
				{
					return;
				}
			
				// Trim settings array to reflect actual count of non-default settings
				Array.Resize(ref PersistData, j);
			
				// Open stream for settings file
				FileInfo fi = new FileInfo(_settingsFile);
				try
				{
					if (!Directory.Exists(fi.Directory.FullName))
					{
						Directory.CreateDirectory(fi.Directory.FullName);
					}
					SettingStream = File.Create(_settingsFile);
				}
				catch (Exception ex)
				{
					throw new Exception("Unable to create file: " + _settingsFile + "\r\n" + ex.Message, ex);
				}
			
				// Save setting array
				BinaryFormatter Save = new BinaryFormatter();
				try
				{
					Save.Serialize(SettingStream, PersistData);
				}
				catch (Exception ex)
				{
					throw new Exception("Serialization failed: " + ex.Message, ex);
				}

				try {SettingStream.Close();} catch {}
			}
		}

		/// <summary>
		/// Marks a setting as deleted in persist storage
		/// </summary>
		private void DeleteDataItem(Settings.SettingData Setting)
		{
			throw new Exception("DeleteDataItem is not coded!");
		}

		/// <summary>
		/// Stores a new setting in persist storage
		/// </summary>
		private void SaveNewDataItem(Settings.SettingData Setting)
		{
			throw new Exception("SaveNewDataItem is not coded!");
		}
	
		/// <summary>
		/// Updates the current setting in persist storage
		/// </summary>
		private void UpdateDataItem(Settings.SettingData Setting)
		{
			throw new Exception("UpdateDataItem is not coded!");
		}

		#endregion
    }
}
