
/// <summary>
/// Holds one static method taking an error code and allocating a 256-byte label buffer.
/// </summary>
class ErrorClass
{
    static public void DisplayErrorMessage(uint errorCode)
    {
        byte[] pErrorLabel = new byte[256];//255 + '\0'
    }
}
