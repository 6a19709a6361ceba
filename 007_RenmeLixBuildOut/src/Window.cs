namespace RenmeLix.BuildOut
{
    /// <summary>
    /// Window texts shared by the build-out command's message boxes.
    /// </summary>
    internal static class Window
    {
        public const string RenmeLix_Title = "RenmeLix";
    }
}
