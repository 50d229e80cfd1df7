/*
 * A resource dictionary that merges in the application's resources.xaml. The file is loaded once
 * into a static field, and every later instance merges that same dictionary.
 */
using System;
using System.Windows;

namespace ControlsApp.Extensions
{
    [System.Reflection.DefaultMember("Item")]
    [System.Windows.Markup.UsableDuringInitialization(true)]
    [System.Windows.Markup.Ambient]
    public class ComponentResources : ResourceDictionary
    {
        static ResourceDictionary _inst;
        public ComponentResources()
        {
            if (_inst == null)
                _inst = (ResourceDictionary)Application.LoadComponent(new Uri("/ControlsApp;component/resources.xaml", UriKind.Relative));
            this.MergedDictionaries.Add(_inst);
        }
    }
}
