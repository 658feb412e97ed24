using System.Web;
using System.Xml.Xsl;
using Microsoft.VisualC;

namespace CLibrary

{
    /// <summary>
    /// Has no fields or methods, so instances carry no state.
    /// </summary>
    public class AdiHelpers
    {
        public AdiHelpers() { 
        }
     



    } // class
} // namespace
