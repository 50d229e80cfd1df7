/*
 * Turns the appSettings entry for a settings key into a path in the executable's directory, and
 * returns null when the entry is missing or empty.
 */
using Evdavik.Services;
using System;
using System.Configuration;
using System.IO;
namespace Evdavik
{
	public static class configfile
	{
		public static string filename(SettingsKey<string> key)
		{
			string name = System.Configuration.ConfigurationSettings.AppSettings.Get(key.Name);
			if (String.IsNullOrEmpty(name))
				return null;

			string exepath =
				Path.GetDirectoryName(Central.Instance.AppEnvironment().ExecutablePath);
			return Path.Combine(exepath, name);
		}
	}
}
