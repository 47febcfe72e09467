/*
 * Runs a list of cancellable actions in order on a worker thread once the form is shown, advancing
 * the bar by one after each. LoadActions must be called before the form is shown, since it
 * supplies both the list and the bar's maximum. Bar updates and the final close are sent back to
 * the UI thread with BeginInvoke. Cancel signals the token and closes the form at once.
 */
using Microsoft.Office.Interop.PowerPoint;
using System;
using System.Drawing;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Translation.Dialog
{
    /// <summary>Runs the actions one after the other off the UI thread and shows their progress.</summary>
    public class TranslateProgressDialog : Form
    {
        private readonly ProgressBar _progress = new ProgressBar { Location = new Point(12, 12), Width = 276 };
        private readonly CancellationTokenSource _cancel = new CancellationTokenSource();
        private Action<CancellationToken>[] _actions = [];

        public TranslateProgressDialog(Application app)
        {
            Text = "Translating…";
            ClientSize = new Size(300, 80);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Button cancel = new Button { Text = "Cancel", Location = new Point(205, 45) };
            cancel.Click += (sender, e) =>
            {
                _cancel.Cancel();
                Close();
            };
            Controls.AddRange(new Control[] { _progress, cancel });
        }

        public void LoadActions(Action<CancellationToken>[] actions)
        {
            _actions = actions;
            _progress.Maximum = actions.Length;
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            Task.Run(() =>
            {
                foreach (Action<CancellationToken> action in _actions)
                {
                    // Cancellation is checked only between actions; an action already running sees
                    // it only through its token.
                    if (_cancel.IsCancellationRequested)
                    {
                        return;
                    }

                    action(_cancel.Token);
                    BeginInvoke(new Action(() => _progress.Value++));
                }

                // This is reached only when every action ran without cancellation, and it closes
                // the form with OK.
                BeginInvoke(new Action(() =>
                {
                    DialogResult = DialogResult.OK;
                    Close();
                }));
            });
        }
    }
}
