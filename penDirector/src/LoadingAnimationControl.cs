/*
 * Draws a 270-degree arc that a timer turns by 30 degrees every 100 ms, giving a spinner over a
 * parent control. createLoadingAnimationControl must run first: it centres the control in its
 * parent and adds it there. ShowLoadingAnimation and HideLoadingAnimation then switch visibility
 * together with the timer, so no repaints are asked for while it is hidden.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace penDirector
{
    /// <summary>
    /// A turning arc laid over a group box while a pen panel reads the pen in the background.
    /// </summary>
    public class LoadingAnimationControl : Control
    {
        private Timer _timer = new Timer();
        private int _angle;

        public LoadingAnimationControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint, true);
            Size = new Size(32, 32);
            Visible = false;
            _timer.Interval = 100;
            // Each tick advances 30 degrees, so 12 ticks (1.2 s) make a full turn. The modulo
            // keeps the angle between 0 and 330.
            _timer.Tick += (s, e) => { _angle = (_angle + 30) % 360; Invalidate(); };
        }

        /// <summary>
        /// Places the animation in the middle of the parent, hidden until shown.
        /// </summary>
        public void createLoadingAnimationControl(Control parent)
        {
            BackColor = parent.BackColor;
            // Centred from the parent's size at this moment, e.g. a 200x100 parent puts the 32x32
            // control at (84, 34). Anchor None keeps it centred when the parent is resized.
            Location = new Point((parent.Width - Width) / 2, (parent.Height - Height) / 2);
            Anchor = AnchorStyles.None;
            parent.Controls.Add(this);
        }

        public void ShowLoadingAnimation()
        {
            Visible = true;
            // Raises it above the parent's other children so the arc is not hidden behind them.
            BringToFront();
            _timer.Start();
        }

        public void HideLoadingAnimation()
        {
            _timer.Stop();
            Visible = false;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Pen pen = new Pen(SystemColors.Highlight, 4))
            {
                // The 4-pixel inset keeps the 4-pixel-wide stroke inside the control; at 32x32 the
                // arc's rectangle is 23x23.
                e.Graphics.DrawArc(pen, 4, 4, Width - 9, Height - 9, _angle, 270);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The timer is a plain field, not a designer component, so it has to be released
                // here.
                _timer.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
