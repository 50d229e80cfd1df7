using System;
using System.Collections.Generic;
using System.Configuration;

namespace Evdavik.GlobalRes
{
  /// <summary>
  /// A setting the application keeps: its name, scope, value type and default.
  /// </summary>
  public abstract class UserSettingsDefinition
  {
    protected UserSettingsDefinition(string name, SettingsScope scope, Type valueType, object defaultValue)
    {
      Name = name;
      Scope = scope;
      ValueType = valueType;
      DefaultValue = defaultValue;
    }
    public string Name { get; }
    public SettingsScope Scope { get; }
    public Type ValueType { get; }
    public object DefaultValue { get; }
  }

  public class UserSettingsDefinition<T> : UserSettingsDefinition
  {
    public UserSettingsDefinition(string name, SettingsScope scope, T defaultValue)
      : base(name, scope, typeof(T), defaultValue) { }
  }

  /// <summary>
  /// Settings register of the application: definitions are collected (before or after binding)
  /// and become properties of the bound .NET settings, which serve as the ISettings service.
  /// </summary>
  public class My : ISettingsRegister
  {
    public static readonly CentralKey<ISettingsRegister> SettingsRegister = "SettingsRegister";

    private static readonly List<UserSettingsDefinition> s_definitions = new List<UserSettingsDefinition>();
    private static string s_provider;

    public static ApplicationSettingsBase ApplicationSettings { get; private set; }

    public static void AddDefinition(UserSettingsDefinition def)
    {
      s_definitions.Add(def);
      if (ApplicationSettings != null)
        AddProperty(ApplicationSettings, def);
    }

    /// <summary>
    /// Binds the definitions to value and registers it as Sole.Settings.
    /// </summary>
    public static void SetSettings(ICentralServiceAcceptor services, ApplicationSettingsBase value, string provider = "LocalFileSettingsProvider")
    {
      ApplicationSettings = value;
      s_provider = provider;
      foreach (var def in s_definitions)
        AddProperty(value, def);
      services.Set(Sole.Settings, new ApplicationSettingsStore(value));
    }

    internal static void AddProperty(ApplicationSettingsBase settings, UserSettingsDefinition def)
    {
      if (settings.Properties[def.Name] != null)
        return;
      var property = new SettingsProperty(def.Name)
      {
        PropertyType = def.ValueType,
        DefaultValue = def.DefaultValue,
        SerializeAs = AsString(def.ValueType) ? SettingsSerializeAs.String : SettingsSerializeAs.Xml,
        Provider = FindProvider(settings),
      };
      // Only application scope is kept read-only on disk; session and user settings are stored
      // per user.
      if (def.Scope == SettingsScope.application)
        property.Attributes.Add(typeof(ApplicationScopedSettingAttribute), new ApplicationScopedSettingAttribute());
      else
        property.Attributes.Add(typeof(UserScopedSettingAttribute), new UserScopedSettingAttribute());
      settings.Properties.Add(property);
    }

    /// <summary>
    /// Strings and primitives are stored as text, everything else as XML.
    /// </summary>
    private static bool AsString(Type type) => type == typeof(string) || type.IsPrimitive || type.IsEnum || type == typeof(decimal);

    private static SettingsProvider FindProvider(ApplicationSettingsBase settings)
    {
      var provider = s_provider == null ? null : settings.Providers[s_provider];
      if (provider == null)
      {
        foreach (SettingsProvider p in settings.Providers)
          return p;
        provider = new LocalFileSettingsProvider();
        provider.Initialize(null, null);
        settings.Providers.Add(provider);
      }
      return provider;
    }

    #region ISettingsRegister
    void ISettingsRegister.AddDefinition(UserSettingsDefinition def) => AddDefinition(def);
    ApplicationSettingsBase ISettingsRegister.ApplicationSettings => ApplicationSettings;
    void ISettingsRegister.SetSettings(ICentralServiceAcceptor services, ApplicationSettingsBase value, string provider) => SetSettings(services, value, provider);
    #endregion
  }

  /// <summary>
  /// ISettings over .NET application settings; an unknown name reads as default and is defined
  /// as a user setting when written.
  /// </summary>
  public class ApplicationSettingsStore : ISettings
  {
    private readonly ApplicationSettingsBase m_settings;

    public ApplicationSettingsStore(ApplicationSettingsBase settings)
    {
      m_settings = settings ?? throw new ArgumentNullException(nameof(settings));
    }

    public T Get<T>(string name)
    {
      if (m_settings.Properties[name] == null)
        return default(T);
      return m_settings[name] is T value ? value : default(T);
    }
    public T Get<T>(SettingsKey<T> key) => Get<T>(key.Name);

    public void Set<T>(string name, T value)
    {
      if (m_settings.Properties[name] == null)
        My.AddProperty(m_settings, new UserSettingsDefinition<T>(name, SettingsScope.user, default(T)));
      m_settings[name] = value;
    }
    public void Set<T>(SettingsKey<T> key, T value) => Set<T>(key.Name, value);

    public bool HasValue(string name)
    {
      return m_settings.Properties[name] != null && m_settings[name] != null;
    }
  }
}
