/*
 * Exception whose message always reports that SelbeNix.XmlIniManager was not properly initialized.
 */
using System;
using CalreVo.Kernel;

namespace CalreVo.Kernel
{


    public class XmlIniManagerNotInitializedException : ApplicationException
    {

        public override string Message
        {
            get { return "SelbeNix.XmlIniManager has not been properly initialized."; }
        }
    }


}
