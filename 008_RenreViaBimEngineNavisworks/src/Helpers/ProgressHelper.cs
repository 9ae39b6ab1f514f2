/*
 * Shows a small modeless progress window that owns a cancellation source. The work runs on the
 * interface thread, so it gets the token from GetCancellationToken and the callback from
 * GetProgressCallback. Each callback moves the bar and pumps window messages, and that pumping is
 * what lets a click on Cancel reach the token. Create the helper first, which shows the window,
 * pass the token and callback to the work, then Dispose to close the window.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace RenreVia.BimEngine.Navisworks.Helpers
{
    /// <summary>
    /// 进度窗口：转换在界面线程上同步执行，进度回调更新进度条并处理界面消息，“取消”触发取消标记
    /// </summary>
    public class ProgressHelper : IDisposable
    {
        private readonly Form form;
        private readonly ProgressBar progressBar;
        private readonly CancellationTokenSource cancellation = new CancellationTokenSource();

        public ProgressHelper(Form owner, string message, int max)
        {
            form = new Form
            {
                Text = owner?.Text ?? message,
                FormBorderStyle = FormBorderStyle.FixedDialog,
                ControlBox = false,
                ShowInTaskbar = false,
                StartPosition = FormStartPosition.CenterParent,
                ClientSize = new Size(420, 110)
            };
            form.Controls.Add(new Label { Text = message, Location = new Point(12, 12), Size = new Size(396, 20) });
            progressBar = new ProgressBar { Minimum = 0, Maximum = max, Location = new Point(12, 38), Size = new Size(396, 22) };
            form.Controls.Add(progressBar);
            Button cancel = new Button { Text = Languages.Strings.ButtonCancel, Location = new Point(333, 72), Size = new Size(75, 26) };
            // After the first click the token stays cancelled and the button is disabled, so
            // further clicks do nothing. The work has to poll the token itself to stop.
            cancel.Click += (s, e) => { cancellation.Cancel(); cancel.Enabled = false; };
            form.Controls.Add(cancel);
            // Show is modeless and returns at once, so DoEvents is needed to paint the window
            // before the blocking work starts.
            form.Show(owner);
            Application.DoEvents();
        }

        public CancellationToken GetCancellationToken()
        {
            return cancellation.Token;
        }

        public Action<int> GetProgressCallback()
        {
            return value =>
            {
                // ProgressBar.Value throws when set outside Minimum..Maximum, so the value is
                // clamped first. For example, with max 100 a value of 120 becomes 100 and -5
                // becomes 0.
                progressBar.Value = Math.Max(progressBar.Minimum, Math.Min(progressBar.Maximum, value));
                Application.DoEvents();
            };
        }

        public void Dispose()
        {
            // The form is closed and disposed before the token source, so the window is gone
            // before the token is released.
            form.Close();
            form.Dispose();
            cancellation.Dispose();
        }
    }
}
