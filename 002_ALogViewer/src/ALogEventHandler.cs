/*
 * Declares a parameterless delegate type that returns nothing.
 */
namespace ALogViewer
{
    public delegate void ALogEventHandler();
}
