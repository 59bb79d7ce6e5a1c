/*
 * Converts a ContentAlignment into the horizontal and vertical StringAlignment pair that
 * StringFormat's Alignment and LineAlignment properties take.
 */
using System.Drawing;

namespace RalroVio
{
    public class Utility
    {
        /// <summary>
        /// Columns map Left to Near, Center to Center and Right to Far; rows map Top to Near,
        /// Middle to Center and Bottom to Far. Every branch assigns both out parameters, as the
        /// compiler requires.
        /// </summary>
        public static void ContentAlignmentToStringAlignement(
            ContentAlignment Align, out StringAlignment HAlign, out StringAlignment VAlign)
        {
            switch (Align)
            {
                case ContentAlignment.BottomCenter:
                    {
                        HAlign = StringAlignment.Center;
                        VAlign = StringAlignment.Far;
                        break;
                    }
                case ContentAlignment.BottomLeft:
                    {
                        HAlign = StringAlignment.Near;
                        VAlign = StringAlignment.Far;
                        break;
                    }
                case ContentAlignment.BottomRight:
                    {
                        HAlign = StringAlignment.Far;
                        VAlign = StringAlignment.Far;
                        break;
                    }
                case ContentAlignment.MiddleCenter:
                    {
                        HAlign = StringAlignment.Center;
                        VAlign = StringAlignment.Center;
                        break;
                    }
                case ContentAlignment.MiddleLeft:
                    {
                        HAlign = StringAlignment.Near;
                        VAlign = StringAlignment.Center;
                        break;
                    }
                case ContentAlignment.MiddleRight:
                    {
                        HAlign = StringAlignment.Far;
                        VAlign = StringAlignment.Center;
                        break;
                    }
                case ContentAlignment.TopCenter:
                    {
                        HAlign = StringAlignment.Center;
                        VAlign = StringAlignment.Near;
                        break;
                    }
                case ContentAlignment.TopLeft:
                    {
                        HAlign = StringAlignment.Near;
                        VAlign = StringAlignment.Near;
                        break;
                    }
                case ContentAlignment.TopRight:
                    {
                        HAlign = StringAlignment.Far;
                        VAlign = StringAlignment.Near;
                        break;
                    }
                // Any value outside the nine named ones, such as a combination of flags, falls
                // back to Center and Near, the same result as TopCenter.
                default:
                    {
                        HAlign = StringAlignment.Center;
                        VAlign = StringAlignment.Near;
                        break;
                    }
            }
        }

    }
}
