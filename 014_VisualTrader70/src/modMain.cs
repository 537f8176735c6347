using Microsoft.VisualBasic.CompilerServices;
using VTBase70;

namespace VisualTrader70
{
    [StandardModule]
    public static class modMain
    {
        /// <summary>
        /// The application core; IVTEXE.Init sets it, and every handler of the windows of this
        /// program calls into it.
        /// </summary>
        public static IVTMDIMain goConverted;
    }
}
