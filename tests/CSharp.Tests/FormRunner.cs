using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace Dormevo.Tests
{
    /// <summary>
    /// Runs a form test on a thread of its own and answers the message boxes that the form shows,
    /// keeping their texts; other modal dialogs go to OnDialog, once each.
    /// </summary>
    public sealed class FormRunner : IDisposable
    {
        public readonly List<string> Messages = new List<string>();
        public DialogResult Answer = DialogResult.OK;
        /// <summary>A failure here closes the dialog and fails the test.</summary>
        public Action<Form> OnDialog;
        private readonly List<Form> Seen = new List<Form>();
        private readonly System.Windows.Forms.Timer Watch = new System.Windows.Forms.Timer { Interval = 50 };
        private Exception Failure;

        private FormRunner()
        {
            Watch.Tick += Tick;
            Watch.Start();
        }

        public static void Run(Action<FormRunner> test)
        {
            Exception failure = null;
            Thread worker = new Thread(() =>
            {
                using (FormRunner runner = new FormRunner())
                {
                    try { test(runner); }
                    catch (Exception ex) { failure = ex; }
                    if (runner.Failure != null) failure = runner.Failure;
                }
            });
            worker.SetApartmentState(ApartmentState.STA);
            worker.Start();
            worker.Join();
            if (failure != null) throw new Exception(failure.Message, failure);
        }

        private void Tick(object sender, EventArgs e)
        {
            foreach (Form form in new ArrayList(Application.OpenForms))
            {
                if (form.GetType().Name == "MessageBoxForm" && form.DialogResult == DialogResult.None)
                {
                    Messages.Add((string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
                    form.DialogResult = Answer;
                }
                else if (OnDialog != null && form.Modal && form.Visible && !Seen.Contains(form))
                {
                    Seen.Add(form);
                    try { OnDialog(form); }
                    catch (Exception ex) { Failure = ex; form.Close(); }
                }
            }
        }

        /// <summary>Calls a protected member, as the control's own input would.</summary>
        public static void Raise(object target, string method, object args)
        {
            target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new[] { args });
        }

        public void Dispose()
        {
            Watch.Dispose();
        }
    }
}
