using Microsoft.VisualBasic.CompilerServices;

namespace VTInteractiveBrokers70
{
    // Declarations for UUIDs
    // ----------------------
    [StandardModule]
    internal static class modGUIDs
    {
        internal const string ASSEMBLY_GUID = "F95C0997-5F9F-457E-B921-F7EB963219A1";
    }
}
