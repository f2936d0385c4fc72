using System.ComponentModel;
using Microsoft.VisualBasic.ApplicationServices;

namespace InstallAction.My
{
    /// <summary>
    /// The program's own My namespace, as a Windows Forms project of Visual Basic has it: the
    /// application object (with its command line) and the default instance of each form.
    /// </summary>
    internal static class MyProject
    {
        private static readonly MyApplication m_Application = new MyApplication();
        private static readonly MyForms m_Forms = new MyForms();

        internal static MyApplication Application => m_Application;

        internal static MyForms Forms => m_Forms;

        [EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class MyApplication : WindowsFormsApplicationBase
        {
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class MyForms
        {
            private global::InstallAction.InstallAction m_InstallAction;

            /// <summary>The default instance: made on first use, and again once disposed.</summary>
            public global::InstallAction.InstallAction InstallAction
            {
                get
                {
                    if (m_InstallAction == null || m_InstallAction.IsDisposed)
                    {
                        m_InstallAction = new global::InstallAction.InstallAction();
                    }

                    return m_InstallAction;
                }
            }
        }
    }
}
