using System.Windows.Forms;

namespace Evdavik.Basics
{
    /// <summary>
    /// Keeps an ICultureChanged object in the current language: its texts are set at once and set
    /// again whenever the central Resources service reports a change (its Culture); a control is
    /// let go when it is disposed.
    /// </summary>
    public static class ResourceCulture
    {
        public static void Handle(ICultureChanged target)
        {
            target.OnCultureChanged();
            Central.Instance.Subscribe(target, Sole.Resources.ID, (sender, key) => Changed(target));
            if (target is Control control)
                control.Disposed += (sender, args) => Central.Instance.Unsubscribe(target, Sole.Resources.ID);
        }

        private static void Changed(ICultureChanged target)
        {
            var control = target as Control;
            if (control != null && control.IsHandleCreated && control.InvokeRequired)
                control.BeginInvoke((MethodInvoker)target.OnCultureChanged);
            else
                target.OnCultureChanged();
        }
    }
}
