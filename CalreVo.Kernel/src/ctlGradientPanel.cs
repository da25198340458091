/*
 * A Panel that, when ShowGradientColor is on, fills its client area with a linear gradient from
 * GradientColorStart to GradientColorEnd at angle GradientAlpha before the normal Panel painting
 * runs. The colour and angle setters repaint only while the gradient is shown. Switching
 * ShowGradientColor repaints either way, so the gradient appears or disappears at once.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace CalreVo.Kernel
{
    public class ctlGradientPanel : Panel
    {
        private bool _ShowGradientColor;
        private Color _GradientColorStart = Color.Transparent;
        private Color _GradientColorEnd = Color.Transparent;
        private float _GradientAlpha;

        [Category("Gradient"), DefaultValue(false)]
        public bool ShowGradientColor
        {
            get
            {
                return _ShowGradientColor;
            }
            set
            {
                _ShowGradientColor = value;
                Invalidate();
            }
        }

        [Category("Gradient"), DefaultValue("System.Drawing.Color.Transparent")]
        public Color GradientColorStart
        {
            get
            {
                return _GradientColorStart;
            }
            set
            {
                _GradientColorStart = value;
                if (_ShowGradientColor)
                {
                    this.Invalidate();
                }
            }
        }

        [Category("Gradient"), DefaultValue("System.Drawing.Color.Transparent")]
        public Color GradientColorEnd
        {
            get
            {
                return _GradientColorEnd;
            }
            set
            {
                _GradientColorEnd = value;
                if (_ShowGradientColor)
                {
                    this.Invalidate();
                }
            }
        }

        [Category("Gradient"), DefaultValue(0)]
        public float GradientAlpha
        {
            get
            {
                return _GradientAlpha;
            }
            set
            {
                _GradientAlpha = value;
                if (_ShowGradientColor)
                {
                    this.Invalidate();
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (_ShowGradientColor)
            {
                // The brush spans the current client rectangle and is rebuilt on every paint, so
                // resizing reshapes the gradient. GradientAlpha is the angle in degrees that
                // LinearGradientBrush expects, where 0 runs left to right.
                LinearGradientBrush g = new LinearGradientBrush(this.ClientRectangle, _GradientColorStart, _GradientColorEnd, _GradientAlpha);
                e.Graphics.FillRectangle(g, this.ClientRectangle);
                g.Dispose();
            }
            // The base call comes after the fill, so the base painting and any Paint handlers draw
            // on top of the gradient.
            base.OnPaint(e);
        }
    }
}
