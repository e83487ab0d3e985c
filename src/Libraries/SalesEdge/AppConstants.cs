namespace SalesEdge
{
    /// <summary>Return values of the form methods; the same as the GetData status.</summary>
    public static class AppConstants
    {
        public const int RET_SUCCESS = 1;
        public const int RET_FAILURE = -1;
    }

    /// <summary>DATA_TYPE of a custom property (0 whole number, 1 text, 2 decimal, 3 date).</summary>
    public enum DataType { DateValue = 3 }
}
