// Stand-in for SimCadXLib.SimCadX, the simulator of the CAD system's COM class that the service's claCadX.vb
// creates with CreateObject("SimCadXLib.SimCadX") in simulation mode (-sim, -simerr). It opens
// designs like the CADXLib.CadX stand-in; the ProgId attribute and the full name both match the
// name CreateObject is given.
using System.Runtime.InteropServices;

namespace SimCadXLib
{
    [ProgId("SimCadXLib.SimCadX")]
    public class SimCadX : CADXLib.CadX
    {
    }
}
