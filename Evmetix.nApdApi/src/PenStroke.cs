namespace Evmetix.nApdApi
{
    using System;
    using System.Drawing;

    /// <summary>
    /// Pen Stroke.
    /// </summary>
    public class PenStroke : ApdResource, ApdDrawableObject, ApdTimedObject
    {
        /// <summary>
        /// Internal, so strokes are only created by this library around an existing native handle.
        /// </summary>
        internal PenStroke(IntPtr handle)
            : base(handle)
        {
        }

        #region ApdTimedObject

        /// <summary>
        /// Gets the system time of the Pen Stroke.
        /// The system time is the time when the Pen Stroke was generated in the pen.
        /// </summary>
        public DateTime SystemTime
        {
            get
            {
                int millisecond;
                // Each native call is checked as it returns, so a failing call raises before the
                // next one runs.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetSystemMillisecond(_resourceHandle, out millisecond));

                int second;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetSystemSecond(_resourceHandle, out second));

                return TimeConverter.APDTimeToDateTime(second, millisecond);
            }
        }

        #endregion

        /// <summary>
        /// delta / sample
        /// </summary>
        /// <returns>an array with the length of two times the number of Pen Stroke samples.</returns>
        public int[] Delta
        {
            get
            {
                /* First call is to get number of elements in the array */
                uint arraySize;
                // Two-call pattern: a null buffer asks only for the element count, and the second
                // call fills an array of exactly that size.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetDelta(_resourceHandle, null, out arraySize));

                // A count of zero yields an empty array, not null; per the summary there are two
                // entries per sample.
                int[] array = new int[arraySize];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetDelta(_resourceHandle, array, out arraySize));

                return array;
            }
        }

        /// <summary>
        /// Gets Pen stroke Bounds. The Bounds is the Rectangle the penstroke where drawn within. 
        /// This could be used to calculate Pen stroke height, width and z-order.
        /// </summary>
        public Rectangle Bounds
        {
            get
            {
                IntPtr boundsHandle;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetBounds(_resourceHandle, out boundsHandle));
                
                Bounds ApdBounds = new Bounds(boundsHandle);
                // The parent link ties the bounds resource to this stroke.
                ApdBounds.Parent = this;
                
                return ApdBounds.Rectangle;
            }
        }

        /// <summary>
        /// Gets or sets Pen stroke Line width.
        /// Valid line width is a positive number from 1 to 48. 
        /// In addition to this range there are two magic numbers; 
        /// 0 is the default width and 255 means that no width has been set.
        /// </summary>
        public byte LineWidth
        {
            get
            {
                byte lineWidth;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetLineWidth(_resourceHandle, out lineWidth));
                
                return lineWidth;
            }
            set
            {
                // The value is passed through unchecked; any rejection of values outside 1 to 48,
                // 0 and 255 comes only from the native result.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeSetLineWidth(_resourceHandle, value));
            }
        }

        /// <summary>
        /// Gets or sets Pen stroke Color
        /// </summary>
        public Color Color
        {
            get
            {
                int color;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetColor(_resourceHandle, out color));
                
                // A color built from a Win32 value is always fully opaque.
                return ColorTranslator.FromWin32(color);
            }
            set
            {
                // Win32 color packs red in the low byte, then green and blue, and has no alpha, so
                // any transparency in value is lost.
                int color = ColorTranslator.ToWin32(value);
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeSetColor(_resourceHandle, color));
            }
        }

        /// <summary>
        /// Gets Pen stroke Duration in milliseconds.
        /// </summary>
        public int Duration
        {
            get
            {
                int duration;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetDuration(_resourceHandle, out duration));
                
                return duration;
            }
        }

        /// <summary>
        /// Gets Pen stroke StartTime.
        /// </summary>
        public DateTime StartTime
        {
            get
            {
                int second;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetStartSecond(_resourceHandle, out second));
                int millisecond;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetStartMillisecond(_resourceHandle, out millisecond));
                
                return TimeConverter.APDTimeToDateTime(second, millisecond);
            }
        }

        /// <summary>
        /// Gets Pen stroke StartTime in milliseconds.
        /// </summary>
        public UInt64 StartTimeMilliseconds
        {
            get
            {
                int second;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetStartSecond(_resourceHandle, out second));
                int millisecond;
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetStartMillisecond(_resourceHandle, out millisecond));

                // Cast second to UInt64 before multiplying so the product cannot overflow int;
                // e.g. second 1500000000 and millisecond 250 give 1500000000250.
                return (UInt64)second * 1000 + (UInt64)millisecond;
            }
        }

        /// <summary>
        /// force [0...255]; 255/sample.
        /// </summary>
        public int[] Force
        {
            get
            {
                /* First call is to get number of elements in the array */
                uint arraySize;
                // Same two-call pattern as Delta; one force value per sample.
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetForce(_resourceHandle, null, out arraySize));

                int[] array = new int[arraySize];
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetForce(_resourceHandle, array, out arraySize));

                return array;
            }
        }

        /// <summary>
        /// This property is a helper that combines the X and Y arrays to a single array
        /// </summary>
        public PointF[] StrokeSamples
        {
            get
            {
                float[] xArray = GetX();
                float[] yArray = GetY();
                PointF[] points = new PointF[xArray.Length];
                // The loop length comes from X only, so X and Y must report the same sample count;
                // a shorter Y array would throw IndexOutOfRangeException.
                for (int i = 0; i < xArray.Length; i++)
                {
                    points[i].X = xArray[i];
                    points[i].Y = yArray[i];
                }
                return points;
            }
        }

        /// <summary>
        /// pixel_x / sample
        /// </summary>
        /// <returns>an array with the length of the number of Pen Stroke samples.</returns>
        private float[] GetX()
        {
            /* First call is to get number of elements in the array */
            uint arraySize;
            // Same two-call pattern; a null buffer returns only the count.
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetX(_resourceHandle, null, out arraySize));

            float[] array = new float[arraySize];
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetX(_resourceHandle, array, out arraySize));

            return array;
        }

        /// <summary>
        /// pixel_y / sample
        /// </summary>
        /// <returns>the array has the length of the number of Pen Stroke samples.</returns>
        private float[] GetY()
        {
            /* First call is to get number of elements in the array */
            uint arraySize;
            // Same two-call pattern as GetX.
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetY(_resourceHandle, null, out arraySize));

            float[] array = new float[arraySize];
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdPenStrokeGetY(_resourceHandle, array, out arraySize));

            return array;
        }

        ~PenStroke()
        {
        }
    }
}
