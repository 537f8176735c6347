using Microsoft.VisualBasic.CompilerServices;

namespace VTInteractiveBrokers70
{
    // Main module
    // -----------
    [StandardModule]
    internal static class modMain
    {
        internal const string PROJECT_NAME = "Interactive Brokers Brokerage Library";
        internal const string PROJECT_NAME_SHORT = "Interactive Brokers";
        internal const string PROJECT_NAMESPACE = "VTInteractive Brokers70";
        internal const string PROJECT_ASSEMBLY_KEY = @"V:\VB60\Dlls\InteractiveBrokers.snk";
    }
}
