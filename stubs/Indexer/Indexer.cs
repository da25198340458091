// Stand-in for volume_elnovia_indexer.exe (another program, not rebuilt here), which the monitor
// starts with Shell(<monitor folder>/volume_elnovia_indexer.exe, AppWinStyle.Hide) and does not wait
// for. The real program builds the design indexes the service reads (index.<MFG|ARD|STD>.<n>.xml in
// the Elnovia configuration folder); this plain stand-in only starts, says so and ends: it writes no
// index, so the service falls back to walking the root folders as it does when an index is missing.
using System;

namespace Indexer
{
    static class Program
    {
        static int Main(string[] args)
        {
            Console.WriteLine("volume_elnovia_indexer (stand-in): nothing indexed.");
            return 0;
        }
    }
}
