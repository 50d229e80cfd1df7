using System;
using System.Collections.Generic;
using Evdavik.Framework.Infrastructure;

namespace Evdavik.Aggr
{
	/// <summary>
	/// The user's view settings kept with a document (document member "Evdavik.US"): typed values
	/// by name, e.g. the histogram compare's property sets (089/011) or the chosen results of the
	/// 3D charts (012). Names ignore case.
	/// </summary>
	public class UserSettings : IUserSettings
	{
		readonly Dictionary<string, object> m_values = new Dictionary<string, object>(StringComparer.InvariantCultureIgnoreCase);

		public T GetValue<T>(UserSettingKey<T> key, T defaultValue = default)
		{
			return m_values.TryGetValue(key.Name, out var value) && value is T t ? t : defaultValue;
		}

		public void SetValue<T>(UserSettingKey<T> key, T value)
		{
			m_values[key.Name] = value;
		}
	}
}
