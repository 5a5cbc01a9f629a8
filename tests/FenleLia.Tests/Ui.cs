using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace FenleLia.Tests
{
    /// <summary>
    /// Drives the program's windows as a user would: on a thread with a message loop, answering
    /// each dialog in turn as it opens.
    /// </summary>
    internal sealed class Ui : IDisposable
    {
        private readonly Queue<KeyValuePair<Func<Form, bool>, Action<Form>>> answers = new Queue<KeyValuePair<Func<Form, bool>, Action<Form>>>();
        private readonly System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 300 };

        public Ui()
        {
            // An answer is taken off the queue and acts after the tick, since acting may open a
            // dialog whose own message loop must tick the timer again.
            timer.Tick += (sender, e) =>
            {
                Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && f.Modal);
                if (form != null && form.GetType().Name == "MessageBoxForm" && (answers.Count == 0 || !answers.Peek().Key(form)))
                {
                    // A message nobody waits for is kept and closed, so a failing job does not
                    // hang the test.
                    Unexpected.Add(MessageText(form));
                    form.BeginInvoke((Action)(() => Controls(form).OfType<Button>().First().PerformClick()));
                    return;
                }
                if (form != null && answers.Count > 0 && answers.Peek().Key(form))
                {
                    Action<Form> answer = answers.Dequeue().Value;
                    form.BeginInvoke((Action)(() => answer(form)));
                }
            };
            timer.Start();
        }

        public int Pending { get { return answers.Count; } }

        public List<string> Unexpected { get; } = new List<string>();

        /// <summary>
        /// Answers the next dialog of the type once it is the topmost modal window.
        /// </summary>
        public Ui Answer<T>(Action<T> answer) where T : Form
        {
            answers.Enqueue(new KeyValuePair<Func<Form, bool>, Action<Form>>(form => form is T, form => answer((T)form)));
            return this;
        }

        /// <summary>
        /// Presses a button of the next message box and keeps its text.
        /// </summary>
        public Ui AnswerMessageBox(string button, List<string> texts = null)
        {
            answers.Enqueue(new KeyValuePair<Func<Form, bool>, Action<Form>>(form => form.GetType().Name == "MessageBoxForm", form =>
            {
                if (texts != null)
                    texts.Add(MessageText(form));
                Controls(form).OfType<Button>().First(b => b.Text.Replace("&", "") == button).PerformClick();
            }));
            return this;
        }

        public void Dispose()
        {
            timer.Stop();
            timer.Dispose();
        }

        private static string MessageText(Form messageBox)
        {
            return string.Join(" ", messageBox.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic).Where(f => f.FieldType == typeof(string)).Select(f => f.GetValue(messageBox)));
        }

        public static IEnumerable<Control> Controls(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                yield return control;
                foreach (Control child in Controls(control))
                    yield return child;
            }
        }

        public static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
        }

        public static void Call(object owner, string method, params object[] arguments)
        {
            owner.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public).Invoke(owner, arguments);
        }

        public static void Click(object owner, string button)
        {
            Field<Button>(owner, button).PerformClick();
        }

        /// <summary>
        /// Runs the action on a thread with a Windows Forms message loop, as the program does.
        /// </summary>
        public static void Run(Action action)
        {
            Exception failure = null;
            var thread = new Thread(() =>
            {
                try { action(); }
                catch (Exception ex) { failure = ex; }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (failure != null)
                throw new InvalidOperationException(failure.Message, failure);
        }
    }
}
