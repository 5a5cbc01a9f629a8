/// <summary>
/// Holds run options, and SharedState keeps one process-wide Options instance that starts in
/// RunMode.Default.
/// </summary>
public class Options
{
    public RunMode Mode;

    public Options()
    {
        Mode = RunMode.Default;
    }
}

//-------------------------------------------------------
[Microsoft.VisualBasic.CompilerServices.StandardModule]
internal sealed class SharedState
{
    /// <summary>
    /// The static constructor sets this before its first access, so it is non-null until something
    /// reassigns it.
    /// </summary>
    public static Options Current;

    static SharedState()
    {
        Current = new Options();
        Current.Mode = RunMode.Default;
    }

}

public enum RunMode
{
    /// <summary>
    /// The enum's only member, which every new Options starts with.
    /// </summary>
    Default
}
