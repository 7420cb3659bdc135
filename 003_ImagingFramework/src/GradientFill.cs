/*
 * Holds the settings for a solid, linear or radial fill and builds a matching GDI+ brush on
 * demand, caching it between calls. Each setting's setter discards the cached brush only when the
 * value actually changes. GetBrush rebuilds the brush lazily for the rectangle it is given, and
 * reuses a cached gradient brush only while that rectangle is unchanged. A brush assigned from
 * outside is returned as it is and never disposed here. A brush built here is owned and disposed
 * whenever it is discarded.
 */
namespace Imaging.Framework
{
    using System.Drawing;
    using System.Drawing.Drawing2D;

    internal class GradientFill
    {
        private bool _gammaCorrection = true;
        private Brush _brush;
        /// <summary>
        /// True when _brush was built by GetBrush and so belongs to this object. False for a brush
        /// assigned through Brush, or when none is cached. InvalidateBrush disposes _brush only
        /// when this is true.
        /// </summary>
        private bool _cachedBrush;
        private System.Drawing.Color _color1 = System.Drawing.Color.Transparent;
        private System.Drawing.Color _color2 = System.Drawing.Color.Transparent;
        private FillMode _gradient;
        private Blend _blend;
        private ColorBlend _colorBlend;
        /// <summary>
        /// Percent of the fill rectangle's width and height. The default (50, 50) puts a radial
        /// gradient's center in the middle.
        /// </summary>
        private Point _centerPoint = new Point(50, 50);

        public FillMode FillStyle
        {
            get
            {
                return this._gradient;
            }
            set
            {
                if (this._gradient != value)
                {
                    this._gradient = value;
                    this.InvalidateBrush();
                }
            }
        }

        public bool GammaCorrection
        {
            get
            {
                return this._gammaCorrection;
            }
            set
            {
                if (this._gammaCorrection != value)
                {
                    this._gammaCorrection = value;
                    this.InvalidateBrush();
                }
            }
        }

        public System.Drawing.Color StartColor
        {
            get
            {
                return this._color1;
            }
            set
            {
                // An empty color is stored as Transparent, so StartColor never returns
                // Color.Empty. GetBrush treats Transparent as no color.
                if (value.IsEmpty)
                {
                    value = System.Drawing.Color.Transparent;
                }
                if (this._color1 != value)
                {
                    this._color1 = value;
                    this.InvalidateBrush();
                }
            }
        }

        public System.Drawing.Color EndColor
        {
            get
            {
                return this._color2;
            }
            set
            {
                if (value.IsEmpty)
                {
                    value = System.Drawing.Color.Transparent;
                }
                if (this._color2 != value)
                {
                    this._color2 = value;
                    this.InvalidateBrush();
                }
            }
        }

        public Blend Blend
        {
            get
            {
                return this._blend;
            }
            set
            {
                // Compared by reference, so changing values inside the same Blend instance does
                // not rebuild the brush.
                if (!object.ReferenceEquals(this._blend, value))
                {
                    this._blend = value;
                    this.InvalidateBrush();
                }
            }
        }

        public ColorBlend InterpolationColors
        {
            get
            {
                return this._colorBlend;
            }
            set
            {
                if (!object.ReferenceEquals(this._colorBlend, value))
                {
                    this._colorBlend = value;
                    this.InvalidateBrush();
                }
            }
        }

        public Point CenterPoint
        {
            get
            {
                return this._centerPoint;
            }
            set
            {
                if (this._centerPoint != value)
                {
                    this._centerPoint = value;
                    // Only radial brushes use the center point, so other fill styles keep their
                    // cached brush.
                    if (this.FillStyle == FillMode.Radial)
                    {
                        this.InvalidateBrush();
                    }
                }
            }
        }

        public Brush Brush
        {
            get
            {
                return this._brush;
            }
            set
            {
                // Any owned brush is disposed first. A null value just leaves the fill with no
                // cached brush.
                this.InvalidateBrush();
                if (value != null)
                {
                    this._brush = value;
                    this._cachedBrush = false;
                    // Fields are written directly rather than through FillStyle and StartColor,
                    // because those setters call InvalidateBrush and would throw away the brush
                    // just stored. The fill becomes solid and takes its start color from a
                    // SolidBrush, or Transparent for any other brush.
                    this._gradient = FillMode.None;
                    SolidBrush brush = value as SolidBrush;
                    this._color1 = (brush != null) ? brush.Color : System.Drawing.Color.Transparent;
                    this._color2 = System.Drawing.Color.Transparent;
                }
            }
        }

        public Brush GetBrush(Rectangle rect)
        {
            if (rect.Width < 1 || rect.Height < 1)
                return null;
            // The brush area grows by one pixel on each side, so a 10x10 rectangle at (0, 0)
            // becomes (-1, -1, 12, 12). Cached gradient brushes are compared against this inflated
            // rectangle.
            rect.Inflate(1, 1);
            if (this._brush != null)
            {
                // An outside brush, or an owned solid brush, is reused whatever the rectangle. An
                // owned gradient brush is reused only while its rectangle matches; otherwise it is
                // disposed and rebuilt below.
                if (!this._cachedBrush)
                {
                    return this._brush;
                }
                if (this._brush is SolidBrush)
                {
                    return this._brush;
                }
                LinearGradientBrush brush = this._brush as LinearGradientBrush;
                if ((brush != null) && (brush.Rectangle == rect))
                {
                    return this._brush;
                }
                PathGradientBrush brush2 = this._brush as PathGradientBrush;
                if ((brush2 != null) && (brush2.Rectangle == rect))
                {
                    return this._brush;
                }
                this.InvalidateBrush();
            }
            // Nothing is painted when the start color is Transparent and either the fill is solid
            // or the end color is Transparent too.
            if (this._color1 == System.Drawing.Color.Transparent && (this._gradient == FillMode.None || this._color2 == System.Drawing.Color.Transparent))
            {
                return null;
            }
            if (this._gradient == FillMode.None)
            {
                this._brush = new SolidBrush(this._color1);
                this._cachedBrush = true;
                return this._brush;
            }
            if (this._gradient == FillMode.Radial)
            {
                GraphicsPath path = new GraphicsPath();
                Rectangle ellipse = rect;
                // The ellipse reaches a quarter of the width and height past each side, so a
                // 100x40 rectangle gives a 150x60 ellipse whose edge lies outside the corners.
                ellipse.Inflate(rect.Width / 4, rect.Height / 4);
                path.AddEllipse(ellipse);
                PathGradientBrush brush2 = new PathGradientBrush(path);
                path.Dispose();
                // The end color sits at the center and the start color around the edge.
                brush2.CenterColor = this._color2;
                brush2.SurroundColors = new System.Drawing.Color[]
                {
                    this._color1
                };
                // The percent center is mapped into the inflated rectangle. With Left -1, Width
                // 102 and CenterPoint.X 50, X is -1 + 51 = 50.
                brush2.CenterPoint = new Point(rect.Left + (int)((this._centerPoint.X * rect.Width) / 100f), rect.Top + (int)((this._centerPoint.Y * rect.Height) / 100f));
                if (this._blend != null)
                {
                    // Blend is applied before InterpolationColors, so when both are set the
                    // ColorBlend is assigned last.
                    brush2.Blend = this._blend;
                }
                if (this._colorBlend != null)
                {
                    brush2.InterpolationColors = this._colorBlend;
                }
                this._brush = brush2;
            }
            else
            {
                float angle = 0f;
                // GDI+ measures this angle clockwise from the x-axis. A fill style not listed
                // keeps 0.
                switch (this._gradient)
                {
                    case FillMode.Vertical:
                        angle = 0f;
                        break;

                    case FillMode.Horizontal:
                        angle = 90f;
                        break;

                    case FillMode.ForwardDiagonal:
                        angle = 135f;
                        break;

                    case FillMode.BackwardDiagonal:
                        angle = 45f;
                        break;
                }
                LinearGradientBrush brush3 = new LinearGradientBrush(rect, this._color1, this._color2, angle);
                brush3.GammaCorrection = this._gammaCorrection;
                if (this._blend != null)
                {
                    brush3.Blend = this._blend;
                }
                if (this._colorBlend != null)
                {
                    brush3.InterpolationColors = this._colorBlend;
                }
                this._brush = brush3;
            }
            this._cachedBrush = true;
            return this._brush;
        }

        public GradientFill Clone()
        {
            // MemberwiseClone copies the brush reference along with the Blend and ColorBlend
            // references. An owned brush is dropped from the copy so the two objects never dispose
            // the same brush, and the copy builds its own on its next GetBrush. An outside brush
            // stays shared.
            GradientFill brush = (GradientFill)this.MemberwiseClone();
            if (this._cachedBrush)
            {
                brush._cachedBrush = false;
                brush._brush = null;
            }
            return brush;
        }

        private void InvalidateBrush()
        {
            // Only a brush built here is disposed. An outside brush is just forgotten.
            if ((this._brush != null) && this._cachedBrush)
            {
                this._brush.Dispose();
            }
            this._brush = null;
            this._cachedBrush = false;
        }
    }
}
