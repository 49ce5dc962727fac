/*
 * IStringList wraps a native COM list of strings, each marshalled as a BSTR. It offers indexed
 * reading and writing, insertion at either end or at a given position, removal and clearing.
 */
namespace Viewpoint {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;


    [TypeLibType(((short)(4160)))]
    [Guid("95E877AF-25D7-49D6-AFC2-A94F11FAECEA")]
    [ComImport()]
    public interface IStringList {

        [DispId(1)]
        int length { get; }

        [IndexerName("item")]
        [DispId(2)]
        string this[[In()] int Index] { [return: MarshalAs(UnmanagedType.BStr)] get; [param: In()] [param: MarshalAs(UnmanagedType.BStr)] set; }

        [DispId(3)]
        void AddFront([In()] [MarshalAs(UnmanagedType.BStr)] string str);

        [DispId(5)]
        void AddBack([In()] [MarshalAs(UnmanagedType.BStr)] string str);

        [DispId(6)]
        void Remove([In()] int Index);

        [DispId(7)]
        void Clear();

        [DispId(8)]
        void Insert([In()] int Index, [In()] [MarshalAs(UnmanagedType.BStr)] string str);   
    
        [DispId(9)]
        int maxLength { get; [param: In()] set; }
    }
}
