/*
 * Describes the CDO message interface used to download a web page as an MHTML body and return it
 * as an ADO stream. Flags choose which parts of the page are left out.
 */
namespace CDO
{
    using ADODB;
    using System;
    using System.CodeDom.Compiler;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    [TypeIdentifier("cd000000-8b95-11d1-82db-00c04fb1625d", "CDO.CdoMHTMLFlags")]
    public enum CdoMHTMLFlags
    {
        cdoSuppressNone = 0,
        cdoSuppressImages = 1,
        cdoSuppressBGSounds = 2,
        cdoSuppressFrames = 4,
        cdoSuppressObjects = 8,
        cdoSuppressStyleSheets = 0x10,
        /// <summary>
        /// These are bit values that combine with OR; cdoSuppressAll is 0x1f, the sum 1+2+4+8+16 of
        /// the other five flags.
        /// </summary>
        cdoSuppressAll = 0x1f
    }

    [ComImport, TypeIdentifier, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("CD000020-8B95-11D1-82DB-00C04FB1625D")]
    public interface IMessage
    {
        /// <summary>
        /// Holds the fields CDO reads when fetching, such as the HTTP cookies field.
        /// </summary>
        [DispId(0x7f)]
        CDO.Configuration Configuration { [DispId(0x7f)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(0x7f)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// Only URL is required; Flags defaults to cdoSuppressNone, and user name and password are
        /// optional.
        /// </summary>
        [DispId(0x98)]
        void CreateMHTMLBody([In, MarshalAs(UnmanagedType.BStr)] string URL, [In, Optional, DefaultParameterValue(CDO.CdoMHTMLFlags.cdoSuppressNone)] CDO.CdoMHTMLFlags Flags, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x9f)]
        ADODB.Stream GetStream();
    }
}
