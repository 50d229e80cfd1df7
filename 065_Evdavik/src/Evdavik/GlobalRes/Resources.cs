/*
 * Supplies the culture for localized resources and picks language-specific files. The culture is
 * taken lazily from the app environment of Central.Instance, and setting a different instance
 * raises PropertyChanged. NativeFile prefers a same-named file tagged with that culture's language
 * and otherwise falls back to the requested path.
 */
#pragma warning disable 1591

namespace Evdavik.GlobalRes {
    using System;
    using System.ComponentModel;
    using System.Globalization;
    
    public class Resources:IResourceCulture,INotifyPropertyChanged {
        private System.Globalization.CultureInfo resourceCulture;
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        public System.Globalization.CultureInfo Culture {
            get {
                // A null culture, including one set explicitly, is refetched from the environment
                // on the next read and then cached.
                if ((object.ReferenceEquals(resourceCulture, null))) {
                    resourceCulture = Evdavik.Services._EnvironmentExtension.AppEnvironment(Central.Instance).CurrentCulture;
                }
                return resourceCulture;
            }
            set {
                // The check compares references, so an equal but separate CultureInfo still
                // replaces the culture and raises the event.
                if ((object.ReferenceEquals(resourceCulture, value)) == false) {
                    resourceCulture = value;
                    if (PropertyChanged != null) {
                        PropertyChanged(this, new PropertyChangedEventArgs("Culture"));
                    }
                }
            }
        }

        public System.IO.FileInfo NativeFile(string requestedfile) {
            var bobo = OtherCultureFile(requestedfile, Culture);
            if (bobo.Exists) {
                return bobo;
            } else {
                return new System.IO.FileInfo(requestedfile);
            }
        }
        public static System.IO.FileInfo OtherCultureFile(string requestedfile, System.Globalization.CultureInfo culture) {
            // For example, "docs/help.txt" with a French culture yields "docs/help.fr.txt".
            return new System.IO.FileInfo(System.IO.Path.Combine (System.IO.Path.GetDirectoryName(requestedfile),System.IO.Path.GetFileNameWithoutExtension(requestedfile) + "." + culture.TwoLetterISOLanguageName.ToLower() + System.IO.Path.GetExtension(requestedfile)));
        }
    }
}
#pragma warning restore 1591
