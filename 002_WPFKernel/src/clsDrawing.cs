/*
 * Static helpers build WPF shapes and text elements for a Canvas, or draw text straight into a
 * DrawingContext. Canvas elements are placed through the attached Canvas.Left and Canvas.Top
 * properties, except lines, which carry their own end points. The rectangle and frame helpers
 * accept two corners in either order and always produce a non-negative width and height. The text
 * helpers measure text with FormattedText, using the current culture and left-to-right flow. They
 * then shift the anchor point by the measured size so that the given point sits at the requested
 * alignment. The vertical-text helper is built on DrawCanvasText and on the TextBlock measuring
 * overloads.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

using Microsoft.VisualBasic.CompilerServices;

namespace WPFKernel
{
    public class clsDrawing
    {
        public clsDrawing()
        {
        }

        #region Wrapper für Canvas
        /// <summary>
        /// Accepts the corners in any order: the smaller coordinate becomes Canvas.Left or
        /// Canvas.Top, and the difference becomes the size. For example, x1 = 50 and x2 = 10 give
        /// Left 10 and Width 40. No stroke is set, so only the fill is visible.
        /// </summary>
        public static Rectangle DrawCanvasRectangle(Brush Fill, double x1, double y1, double x2, double y2)
        {
            var MyRect = new Rectangle() { Fill = Fill };
            if (x1 > x2)
            {
                MyRect.SetValue(Canvas.LeftProperty, x2);
                MyRect.Width = x1 - x2;
            }
            else
            {
                MyRect.SetValue(Canvas.LeftProperty, x1);
                MyRect.Width = x2 - x1;
            }

            if (y1 > y2)
            {
                MyRect.SetValue(Canvas.TopProperty, y2);
                MyRect.Height = y1 - y2;
            }
            else
            {
                MyRect.SetValue(Canvas.TopProperty, y1);
                MyRect.Height = y2 - y1;
            }

            return MyRect;
        }

        /// <summary>
        /// Converts centre and radius into a bounding box: Left = xM − Radius, Top = yM − Radius,
        /// and each side is 2·Radius. For example, (100, 60) with radius 10 gives Left 90, Top 50
        /// and a 20×20 box. A negative radius makes Width negative, which WPF rejects with an
        /// exception, so the catch returns null and callers must check for null.
        /// </summary>
        public static Ellipse DrawCanvasKreis(Brush Fill, Brush FrameColor, double Thickness, double xM, double yM, double Radius)
        {
            try
            {
                var MyCircle = new Ellipse() { Fill = Fill, Stroke = FrameColor, StrokeThickness = Thickness };
                MyCircle.SetValue(Canvas.LeftProperty, xM - Radius);
                MyCircle.SetValue(Canvas.TopProperty, yM - Radius);
                MyCircle.Width = 2d * Radius;
                MyCircle.Height = 2d * Radius;
                return MyCircle;
            }
            catch (Exception)
            {
                return null;
            }
        }
        #endregion
        #region DrawRectFrame
        /// <summary>
        /// Uses the same corner normalisation as DrawCanvasRectangle but draws only the outline.
        /// The transparent fill, unlike a null fill, keeps the interior hit-testable.
        /// </summary>
        public static Rectangle DrawCanvasFrame(Brush FrameColor, double Thickness, double x1, double y1, double x2, double y2)
        {
            var RectFrame = new Rectangle() { Stroke = FrameColor, Fill = new SolidColorBrush(Colors.Transparent), StrokeThickness = Thickness };
            if (x1 > x2)
            {
                RectFrame.SetValue(Canvas.LeftProperty, x2);
                RectFrame.Width = x1 - x2;
            }
            else
            {
                RectFrame.SetValue(Canvas.LeftProperty, x1);
                RectFrame.Width = x2 - x1;
            }

            if (y1 > y2)
            {
                RectFrame.SetValue(Canvas.TopProperty, y2);
                RectFrame.Height = y1 - y2;
            }
            else
            {
                RectFrame.SetValue(Canvas.TopProperty, y1);
                RectFrame.Height = y2 - y1;
            }

            return RectFrame;
        }

        #endregion




        #region CalcWith
        /// <summary>
        /// Measures the text as a single unwrapped layout; the brush plays no part in the size.
        /// </summary>
        public static double TextActualWidth(string Text, Brush br, double FontGroesse, Typeface FontTypeface)
        {
            var txtForm = new FormattedText(Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, FontTypeface, FontGroesse, br);
            return txtForm.Width;
        }

        /// <summary>
        /// For text that contains line breaks, the height covers all lines.
        /// </summary>
        public static double TextActualHeight(string Text, Brush br, double FontGroesse, Typeface FontTypeface)
        {
            var txtForm = new FormattedText(Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, FontTypeface, FontGroesse, br);
            return txtForm.Height;
        }

        /// <summary>
        /// Builds a Typeface from the TextBlock's own font properties so that the measurement
        /// matches how its Text renders. Padding and wrapping on the TextBlock are not taken into
        /// account.
        /// </summary>
        public static double TextActualWidth(TextBlock tb)
        {
            var tf = new Typeface(tb.FontFamily, tb.FontStyle, tb.FontWeight, tb.FontStretch);
            var txtForm = new FormattedText(tb.Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, tf, tb.FontSize, tb.Foreground);
            return txtForm.Width;
        }

        public static double TextActualHeight(TextBlock tb)
        {
            var tf = new Typeface(tb.FontFamily, tb.FontStyle, tb.FontWeight, tb.FontStretch);
            var txtForm = new FormattedText(tb.Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, tf, tb.FontSize, tb.Foreground);
            return txtForm.Height;
        }
        #endregion

        #region DrawText

        /// <param name="Text">String</param>
        /// <param name="Horizontal">HorizontalAlignment.Right / .Left / .Center</param>
        /// <param name="Vertikal">VerticalAlignment.Top  / .Bottom / .Center</param>
        public static TextBlock DrawCanvasText(ref string Text, double x, double y, Brush Foreground, double FontGroesse, FontFamily Font, HorizontalAlignment Horizontal = HorizontalAlignment.Center, VerticalAlignment Vertikal = VerticalAlignment.Top)
        {
            // The Alignment properties set below do nothing on a Canvas. Placement comes from the
            // measured shift further down: Center subtracts half the size, Right or Bottom
            // subtract the full size, and Left, Top and Stretch leave the point unchanged. For
            // example, a width of 80 with Center and x = 200 gives Left 160.
            var MyText = new TextBlock();
            MyText.Foreground = Foreground;
            MyText.FontFamily = Font;
            MyText.FontSize = FontGroesse;
            MyText.Text = Text;
            MyText.HorizontalAlignment = Horizontal;
            MyText.VerticalAlignment = Vertikal;
            double TxtWidth = TextActualWidth(MyText);
            double TxtHeight = TextActualHeight(MyText);
            switch (Horizontal)
            {
                case HorizontalAlignment.Center:
                    {
                        x -= TxtWidth / 2d;
                        break;
                    }
                case HorizontalAlignment.Right:
                    {
                        x -= TxtWidth;
                        break;
                    }
            }

            switch (Vertikal)
            {
                case VerticalAlignment.Center:
                    {
                        y -= TxtHeight / 2d;
                        break;
                    }
                case VerticalAlignment.Bottom:
                    {
                        y -= TxtHeight;
                        break;
                    }
            }

            MyText.SetValue(Canvas.LeftProperty, x);
            MyText.SetValue(Canvas.TopProperty, y);
            return MyText;
        }

        /// <summary>
        /// Wraps a TextBlock in a Border with a border thickness and corner radius of 1 and uniform
        /// padding. A null brush leaves that property at its default.
        /// </summary>
        public static Border DrawCanvasTextBorder(ref string Text, double x, double y, double FontGroesse, FontFamily Font, Brush Foreground = null, Brush Background = null, Brush BorderBrush = null, HorizontalAlignment Horizontal = HorizontalAlignment.Left, VerticalAlignment Vertikal = VerticalAlignment.Top, double Padding = 1d)
        {
            var MyBorder = new Border();
            {
                var MyText = new TextBlock();
                MyBorder.Child = MyText;
                if (Foreground is not null)
                {
                    MyText.Foreground = Foreground;
                }

                MyText.FontFamily = Font;
                MyText.FontSize = FontGroesse;
                MyText.Text = Text;
                MyText.HorizontalAlignment = Horizontal;
                MyText.VerticalAlignment = Vertikal;
                if (BorderBrush is not null)
                {
                    MyBorder.BorderBrush = BorderBrush;
                }

                if (Background is not null)
                {
                    MyBorder.Background = Background;
                }

                MyBorder.BorderThickness = new Thickness(1d);
                MyBorder.CornerRadius = new CornerRadius(1d);
                MyBorder.Padding = new Thickness(Padding);
                // Only the bare text is measured, so the offsets add padding and border by hand.
                // Left moves 1 unit right. Center subtracts half the text width, the padding, and
                // 2. Right subtracts the full width, twice the padding, and 3. Stretch keeps x as
                // given. For example, width 60, Padding 1, Right and x = 200 give Left 200 − 60 −
                // 2 − 3 = 135.
                double TxtWidth = TextActualWidth(MyText);
                double TxtHeight = TextActualHeight(MyText);
                switch (Horizontal)
                {
                    case HorizontalAlignment.Left:
                        {
                            x += 1d;
                            break;
                        }
                    case HorizontalAlignment.Center:
                        {
                            x = x - TxtWidth / 2d - Padding - 2d;
                            break;
                        }
                    case HorizontalAlignment.Right:
                        {
                            x = x - TxtWidth - 2d * Padding - 3d;
                            break;
                        }
                }

                // Mirrors the horizontal rules: Top moves down 1 unit, Center and Bottom subtract
                // the height with padding and border, and Stretch keeps y.
                switch (Vertikal)
                {
                    case VerticalAlignment.Top:
                        {
                            y += 1d;
                            break;
                        }
                    case VerticalAlignment.Center:
                        {
                            y = y - TxtHeight / 2d - Padding - 2d;
                            break;
                        }
                    case VerticalAlignment.Bottom:
                        {
                            y = y - TxtHeight - 2d * Padding - 3d;
                            break;
                        }
                }

                MyBorder.SetValue(Canvas.LeftProperty, x);
                MyBorder.SetValue(Canvas.TopProperty, y);
            }
            return MyBorder;
        }

        /// <summary>
        /// Rotates left- and top-anchored text by −90° (counterclockwise) about its top-left
        /// corner, so it reads from bottom to top. The text is then shifted so that its right edge
        /// lies on x and it is centred vertically on y. For example, width 80, height 16 and (100,
        /// 200) give Left 84 and Top 240, so the rotated text covers x 84–100 and y 160–240.
        /// </summary>
        public static TextBlock DrawCanvasTextVertical(ref string Text, double x, double y, Brush Foreground, double FontGroesse, FontFamily Font)
        {
            var MyText = DrawCanvasText(ref Text, x, y, Foreground, FontGroesse, Font, HorizontalAlignment.Left, VerticalAlignment.Top);
            var DrehUm = new RotateTransform();
            // Both sizes are measured from the unrotated text. A RenderTransform does not change
            // the measurement in any case.
            double TxtWidth = TextActualWidth(MyText);
            double TxtHeight = TextActualHeight(MyText);
            DrehUm.Angle = -90d;
            DrehUm.CenterX = 0d;
            DrehUm.CenterY = 0d;
            MyText.RenderTransform = DrehUm;
            // GetValue returns object, so the Visual Basic runtime Operators perform late-bound
            // arithmetic on the boxed double.
            MyText.SetValue(Canvas.TopProperty, Operators.AddObject(MyText.GetValue(Canvas.TopProperty), TxtWidth / 2d));
            MyText.SetValue(Canvas.LeftProperty, Operators.SubtractObject(MyText.GetValue(Canvas.LeftProperty), TxtHeight));
            return MyText;
        }
        #endregion

        #region Lines
        /// <summary>
        /// Copies each dash value into a new collection so that later changes to one collection
        /// leave the other untouched. A null input returns null.
        /// </summary>
        public static DoubleCollection GetDashArrayClone(DoubleCollection da)
        {
            DoubleCollection dc = null;
            if (da is not null)
            {
                dc = new DoubleCollection();
                foreach (double d in da)
                    dc.Add(d);
            }
            return dc;
        }

        /// <summary>
        /// The end points are set directly on the Line, with no Canvas.Left or Canvas.Top. The dash
        /// collection is assigned as given, not copied; GetDashArrayClone produces a separate copy.
        /// </summary>
        public static Line DrawLine(Brush Foreground, double Thickness, double x1, double y1, double x2, double y2, DoubleCollection StrokeDashArray = null)
        {
            var MyLine = new Line() { Stroke = Foreground, StrokeThickness = Thickness, X1 = x1, Y1 = y1, X2 = x2, Y2 = y2 };
            if (StrokeDashArray is not null)
            {
                MyLine.StrokeDashArray = StrokeDashArray;
            }

            return MyLine;
        }

        #endregion

        #region Text ohne Background
        /// <param name="VerticalAlignment">Vertical Alignment Top,Bottom,Center</param>
        public static void ZeichneText(ref DrawingContext dc, ref string Text, Brush br, double FontGroesse, Point Position, Typeface Font, double MaxTextWidth = 0.0d, TextAlignment Alignment = TextAlignment.Center, VerticalAlignment VerticalAlignment = VerticalAlignment.Top)
        {
            // Null or empty text draws nothing. Position is a copy, so the vertical shift does not
            // reach the caller. Center moves the text up by half its height, Bottom by its full
            // height, and Top or Stretch draw at Position. With MaxTextWidth of 0 or less, no
            // wrapping width is applied, and horizontal placement follows TextAlignment relative
            // to Position.
            if (!string.IsNullOrEmpty(Text))
            {
                var txtForm = new FormattedText(Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Font, FontGroesse, br);
                if (MaxTextWidth > 0.0d) // Max width is set
                {
                    txtForm.MaxTextWidth = MaxTextWidth;
                }

                txtForm.TextAlignment = Alignment;
                switch (VerticalAlignment)
                {
                    case VerticalAlignment.Center:
                        {
                            Position.Y -= txtForm.Height / 2d;
                            break;
                        }
                    case VerticalAlignment.Bottom:
                        {
                            Position.Y -= txtForm.Height;
                            break;
                        }
                }

                dc.DrawText(txtForm, Position);
            }
        }
        #endregion
        #region Drehen
        /// <summary>
        /// The pivot is Position itself, so the text turns about its drawing origin. A positive
        /// Drehwinkel turns clockwise on screen. Unlike ZeichneText, no empty-text check is made
        /// and no vertical alignment is applied.
        /// </summary>
        public static void RotateText(ref DrawingContext dc, ref string Text, Brush br, double FontGroesse, Point Position, Typeface Font, double Drehwinkel, double MaxTextWidth = 0d, TextAlignment Alignment = TextAlignment.Center)
        {
            var txtForm = new FormattedText(Text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Font, FontGroesse, br);
            if (MaxTextWidth > 0.0d) // Max width is set
            {
                txtForm.MaxTextWidth = MaxTextWidth;
            }

            txtForm.TextAlignment = Alignment;
            var DrehUm = new RotateTransform(Drehwinkel, Position.X, Position.Y);
            // The pushed rotation must be popped straight after drawing. Otherwise every later
            // draw on the same context would stay rotated.
            dc.PushTransform(DrehUm);
            dc.DrawText(txtForm, Position);
            dc.Pop();
        }
        #endregion

        #region DreieckGeometry
        /// <summary>
        /// The path runs P1 → P3 → P2 and closes back to P1. Visiting P3 before P2 reverses the
        /// winding relative to the argument order; the filled area of a lone triangle is the same
        /// either way.
        /// </summary>
        public static Geometry DreieckGeometry(Point P1, Point P2, Point P3)
        {
            var pg = new PathGeometry();
            var pf1 = new PathFigure();
            pg.Figures.Add(pf1);
            pf1.StartPoint = P1;
            pf1.Segments.Add(new LineSegment(P3, true));
            pf1.Segments.Add(new LineSegment(P2, true));
            pf1.IsClosed = true;
            return pg;
        }

        #endregion

        #region PolygonGeometry

        /// <summary>
        /// Starts at Poly[0] and adds a straight segment to each following point in list order.
        /// IsClosed stays false, so no closing edge is stroked, although a fill still covers the
        /// implied closed area. An empty list throws on Poly[0], and a single point gives a figure
        /// with no segments.
        /// </summary>
        public static Geometry PolygonGeometry(System.Collections.Generic.List<Point> Poly)
        {
            var pg = new PathGeometry();
            var pf1 = new PathFigure();
            pg.Figures.Add(pf1);
            pf1.StartPoint = Poly[0];
            int loopTo = Poly.Count - 1;
            for (int i = 1; i <= loopTo; i++)
                pf1.Segments.Add(new LineSegment(Poly[i], true));
            return pg;
        }
        #endregion
    }

}
