/*
 * Declares the part of the ADO COM automation interfaces that the program calls: reading and
 * writing a field's value through a keyed fields collection, and saving a stream to disk. Each
 * type carries its ADO GUID, so the runtime matches it to the registered library by identity.
 * Calls go through IDispatch using the listed dispatch IDs.
 */
namespace ADODB
{
    using System;
    using System.CodeDom.Compiler;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), DefaultMember("Value"), Guid("00000569-0000-0010-8000-00AA006D2EA4"), TypeIdentifier]
    public interface Field : Field20
    {
        /// <summary>
        /// DispId 0 makes Value the default member, so an indexed field can be assigned directly;
        /// marshalling it as Struct passes a VARIANT, so strings, numbers or null all travel as one
        /// object.
        /// </summary>
        [DispId(0)]
        object Value { [DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; [DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
    }

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier, DefaultMember("Value"), Guid("0000054C-0000-0010-8000-00AA006D2EA4")]
    public interface Field20 : _ADO
    {
        [DispId(0)]
        object Value { [DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; [DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
    }

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier, Guid("00000506-0000-0010-8000-00AA006D2EA4")]
    public interface Fields15 : _Collection
    {
        /// <summary>
        /// The index is a VARIANT, so either a position or a name such as a configuration URI can
        /// select a field.
        /// </summary>
        [DispId(0)]
        Field this[[In, MarshalAs(UnmanagedType.Struct)] object Index] { [DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    [ComImport, TypeIdentifier, Guid("0000054D-0000-0010-8000-00AA006D2EA4"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface Fields20 : Fields15
    {
        /// <summary>
        /// Redeclares the inherited indexer under the same DispId 0, so calls through either
        /// interface reach the same member.
        /// </summary>
        [DispId(0)]
        Field this[[In, MarshalAs(UnmanagedType.Struct)] object Index] { [DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    [Guid("0000057C-0000-0010-8000-00AA006D2EA4"), TypeIdentifier("b691e011-1797-432e-907a-4d8c69339129", "ADODB.SaveOptionsEnum")]
    public enum SaveOptionsEnum
    {
        /// <summary>
        /// This is the default for SaveToFile and creates the file only when it does not already
        /// exist.
        /// </summary>
        adSaveCreateNotExist = 1,
        adSaveCreateOverWrite = 2
    }

    [ComImport, Guid("00000565-0000-0010-8000-00AA006D2EA4"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier]
    public interface _Stream
    {
        /// <summary>
        /// MHTML passes overwrite explicitly, so a rerun replaces an earlier output file instead of
        /// using the create-only default.
        /// </summary>
        [DispId(0x11)]
        void SaveToFile([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In] ADODB.SaveOptionsEnum Options = ADODB.SaveOptionsEnum.adSaveCreateNotExist);
    }
}
