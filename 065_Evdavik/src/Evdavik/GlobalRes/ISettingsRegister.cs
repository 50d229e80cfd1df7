/*
 * Contract for collecting user settings definitions and exposing application settings, which
 * SetSettings assigns with a service acceptor and a provider name.
 */
using System.Configuration;

namespace Evdavik.GlobalRes
{
  public interface ISettingsRegister
  {
    void AddDefinition(UserSettingsDefinition def);

    ApplicationSettingsBase ApplicationSettings { get; }

    void SetSettings(ICentralServiceAcceptor services, ApplicationSettingsBase value, string provider = "LocalFileSettingsProvider");
  }
}
