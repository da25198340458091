using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic.Devices;

namespace CalreVo.Kernel.My
{
    /// <summary>The VB "My" objects for the kernel's C# code. Internal, so that the VB files in
    /// Namespace CalreVo.Kernel keep their own My.</summary>
    internal static class MyProject
    {
        public static readonly Computer Computer = new Computer();
        public static readonly ApplicationBase Application = new ApplicationBase();
    }
}
