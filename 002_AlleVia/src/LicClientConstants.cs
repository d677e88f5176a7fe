/// <summary>
/// Holds a native library's file name as one shared constant.
/// </summary>
internal class LicClientConstants
{
    public const string NativeLibName = "NativeLib4.5.32.0.dll";
}
