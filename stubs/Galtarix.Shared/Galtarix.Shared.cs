// Stand-in for the product's shared library (Galtarix.Shared and Galtarix.Transformation.Shared.Registry):
// culture from the registry, label colours, the error dialog and the per-user settings store.
using System;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Infragistics.Win.Misc;

namespace Galtarix.Shared
{
    public static class Culture
    {
        private static CultureInfo s_oldCulture, s_oldUICulture;

        // Sets the thread's cultures to the name stored as "Culture" under HKCU\<registryPath>, if there is one.
        public static void InitializeCulture(string registryPath)
        {
            var name = Transformation.Shared.Registry.RegistryAccessor.Instance.GetValue(registryPath, "Culture", "") as string;
            if (string.IsNullOrEmpty(name)) return;
            var culture = new CultureInfo(name);
            s_oldCulture = Thread.CurrentThread.CurrentCulture;
            s_oldUICulture = Thread.CurrentThread.CurrentUICulture;
            Thread.CurrentThread.CurrentCulture = culture;
            Thread.CurrentThread.CurrentUICulture = culture;
        }

        public static void UninitializeCulture()
        {
            if (s_oldCulture == null) return;
            Thread.CurrentThread.CurrentCulture = s_oldCulture;
            Thread.CurrentThread.CurrentUICulture = s_oldUICulture;
            s_oldCulture = s_oldUICulture = null;
        }
    }

    public static class Colorize
    {
        public static void RefreshUltraLabel(UltraLabel label)
        {
            label.Appearance = label.Appearance;
        }
    }

    public static class dlgErrorMessage
    {
        // Shows the error (with the two texts above it when given) and returns Abort, Retry or Ignore.
        public static DialogResult ShowErrorEx(Exception exception, string s1, string s2)
        {
            string text = "";
            if (!string.IsNullOrEmpty(s1)) text += s1 + Environment.NewLine;
            if (!string.IsNullOrEmpty(s2)) text += s2 + Environment.NewLine;
            text += exception.GetType().Name + ": " + exception.Message + Environment.NewLine + Environment.NewLine + exception.StackTrace;
            return MessageBox.Show(text, Application.ProductName, MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error);
        }
    }
}

namespace Galtarix.Transformation.Shared.Registry
{
    // Per-user settings under HKEY_CURRENT_USER\<key>; empty parts of the key (from "\\") are dropped.
    public class RegistryAccessor
    {
        private static readonly RegistryAccessor s_instance = new RegistryAccessor();
        public static RegistryAccessor Instance { get { return s_instance; } }

        private static string KeyPath(string key)
        {
            return string.Join("\\", key.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries));
        }

        public object GetValue(string key, string name, object defaultValue)
        {
            using (var k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KeyPath(key)))
                return k == null ? defaultValue : k.GetValue(name, defaultValue);
        }

        public void SetValue(string key, string name, object value)
        {
            using (var k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(KeyPath(key)))
                k.SetValue(name, value ?? "");
        }
    }
}
