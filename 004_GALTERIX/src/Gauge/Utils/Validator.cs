/*
 * Converts text to a double with current-culture parsing, returning 0 whenever parsing fails.
 */
namespace GALTERIX.Gauge.Utils;

public static class Validator
{
    public static double ValidateString(string str)
    {
        var value = 0.0;

        if (double.TryParse(str, out value))
            return value;
        return 0;
    }
}
