/*
 * Double spinner that shows and accepts values as ratios of the form "a : b".
 */
using System;
using Xceed.Wpf.Toolkit;

namespace AutoCAD.Extensions.Civil.UI
{
    public class RatioInput : DoubleUpDown
    {
        #region Static Construktor

        static RatioInput()
        {
            UpdateMetadata(typeof(RatioInput), 1,
                double.NegativeInfinity, double.PositiveInfinity);
        }

        #endregion

        protected override string ConvertValueToText()
        {
            if (Value.HasValue)
            {
                // Values under 1 in magnitude are shown inverted. For example, 0.25 shows as "1 :
                // 4" and 2 as "2 : 1", with digits formatted by FormatString.
                if (Math.Abs(Value.Value) < 1)
                    return $"1 : {(1 / Value.Value).ToString(FormatString)}";
                return $"{Value.Value.ToString(FormatString)} : 1";
            }
            return base.ConvertValueToText();
        }

        protected override double? ConvertTextToValue(string text)
        {
            if (text.Contains(":"))
            {
                var strings = text.Split(':');
                // Only the first two parts are used, and TryParse accepts surrounding spaces, so
                // "1 : 4" yields 0.25. Text that fails to parse falls through to the base
                // conversion.
                if (double.TryParse(strings[0], out var numerator)
                    && double.TryParse(strings[1], out var denominator))
                    return numerator / denominator;
            }
            else
            {
                if (double.TryParse(text, out var ratio))
                    return ratio;
            }
            return base.ConvertTextToValue(text);
        }
    }
}
