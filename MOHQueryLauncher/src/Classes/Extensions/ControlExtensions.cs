/*
 * Runs an action on the thread that owns the synchronizing object: Invoke marshals it and blocks
 * when called from another thread, otherwise the action runs inline, once.
 */
using System;
using System.ComponentModel;

namespace MOHQueryLauncher.Classes.Extensions
{
    public static class ControlExtensions
    {
        public static void InvokeEx<T>(this T control, Action<T> action) where T : ISynchronizeInvoke
        {
            if (control.InvokeRequired)
            {
                control.Invoke(action, new object[] { control });
                return;
            }
            action(control);
        }
    }
}
