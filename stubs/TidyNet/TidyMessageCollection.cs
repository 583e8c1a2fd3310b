// Stand-in for TidyNet: the messages of one Parse call.
using System.Collections.ObjectModel;

namespace TidyNet
{
    /// <summary>Parse adds one line for each problem found in the input.</summary>
    public class TidyMessageCollection : Collection<string>
    {
    }
}
